' Holds public fields only, with no logic; each starts at its type default until a caller assigns
' it.
Namespace kurzbrief
  Public Class clsKBDaten

    Public bMitFenster As Boolean
    Public bSave As Boolean
    Public lAdressnr As Integer
    Public lSchacht As Integer
    Public sAktennummer As String
    Public sTextBS As String
    Public sZuSatz As String
    Public sDrucker As String
    Public sSchacht As String
  End Class
End Namespace
