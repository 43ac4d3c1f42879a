Imports galvolin.common.xptrace


Namespace KTV.Briefköpfe
  ''' <summary>
  ''' Sorted by letterhead number. Add throws when the number is already present.
  ''' </summary>
  Public Class KTVBriefköpfe
    Inherits System.Collections.Generic.SortedList(Of Integer, KTVBriefkopf)

#Region "Konstruktor"

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks>instanziiert über die Factory-Methoden des BK-Controllers</remarks>
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

  End Class
End Namespace
