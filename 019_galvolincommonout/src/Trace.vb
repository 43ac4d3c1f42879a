Imports galvolin.common.ramain
Imports galvolin.common.utilities


''' <summary>
''' Die Klasse Trace erm?glicht das Sammeln von Tracemeldungen.
''' Alle Meldungen werden per Monitor abgesetzt.
''' </summary>
''' <remarks></remarks>

Friend Class Trace


  ''' <summary>
  ''' Created on first access and shared by every caller after that.
  ''' </summary>
  Public Shared ReadOnly Property clsDebug As xptrace.XPTrace
    Get
      If m_clsDebug Is Nothing Then
        m_clsDebug = New xptrace.XPTrace("out.interfaces", contracts.XPtraceAssemblyDebug.traceOutputInterface)
      End If
      Return m_clsDebug
    End Get
  End Property
  Private Shared m_clsDebug As xptrace.XPTrace
  '*** siehe Modulbeschreibung am Anfang des Moduls


  ''' <summary>
  ''' Ruft die letzte Fehlermeldung aus dem Fehlerspeicher ab
  ''' </summary>
  ''' <returns>kein: 0, sonst Errornumber</returns>
  ''' <remarks></remarks>
  Public Shared Function ErrorMessage(ByVal ex As Exception) As Long
    ' Same as calling the overload with bSilent = False.
    Return Trace.ErrorMessage(ex, False)
  End Function


  ''' <summary>
  ''' Ruft die letzte Fehlermeldung aus dem Fehlerspeicher ab
  ''' </summary>
  ''' <param name="sMessageText"></param>
  ''' <returns>kein: 0, sonst Errornumber</returns>
  ''' <remarks></remarks>
  Public Shared Function ErrorMessage(ByVal ex As Exception, ByVal sMessageText As String) As Long
    ' Every overload writes ex.ToString under the name of the method that threw and returns 0.
    ' ex must be a thrown exception with a TargetSite, otherwise this line throws.
    clsDebug.Trace(contracts.XPtraceSysDebug.sysError, ex.TargetSite.Name, ex.ToString)
    Return 0
  End Function


  ''' <summary>
  ''' Ruft die letzte Fehlermeldung aus dem Fehlerspeicher ab
  ''' </summary>
  ''' <param name="bSilent">key</param>
  ''' <returns>kein: 0, sonst Errornumber</returns>
  ''' <remarks></remarks>
  Public Shared Function ErrorMessage(ByVal ex As Exception, ByVal bSilent As Boolean) As Long
    clsDebug.Trace(contracts.XPtraceSysDebug.sysError, ex.TargetSite.Name, ex.ToString)
    Return 0
  End Function


End Class
