''' <summary>
''' Record kinds of a journal booking as the EÜR reads them (JournalTabRow.SAR): AR an income, AUG an
''' expense. RARuntime.Instance.finanzbuchhaltung hands them out.
''' </summary>
Public Class Finanzbuchhaltung
    Public Const AR As String = "AR"
    Public Const AUG As String = "AUG"
End Class
