Namespace kurzbrief
  ''' <summary>
  ''' Carries one short letter's clipboard text and flag; both start empty or False.
  ''' </summary>
  Public Class cKurzBrief
    'Daten für ClipBoard
    Public sKurzbriefDaten As String = String.Empty
    'Kurzbrief mit Seitenunterscheid:
    Public bMitScheck As Boolean = False
  End Class
End Namespace
