Option Strict On
Option Explicit On
Option Compare Binary


Namespace General

  ''' <summary>
  ''' Objekt kann für einen oder mehrere Mandanten verwendet werden
  ''' </summary>
  ''' <remarks>denkbar ist auch das lazy create beim ersten GetInstance
  ''' Hinzufügen der jeweiligen Mandanten</remarks>
  Friend Interface ISharedObject

    ''' <summary>
    ''' The interface is Friend, so only code in this assembly can see or call it.
    ''' </summary>
    Sub Reset()

  End Interface
End Namespace
