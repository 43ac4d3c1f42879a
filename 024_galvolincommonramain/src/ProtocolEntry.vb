' Base protocol record whose public fields the writers fill in, treating zero UserNr and MinValue
' DateTime as unset. ProtocolEntryAccessTypes holds the German action labels stored in AccessType.
Imports System.Runtime.InteropServices

<ComVisible(True)> <ProgId("galvolin.common.ramain.ProtocolEntry")> _
Public Class ProtocolEntry
    Public DateTime As DateTime
    Public UserNr As Integer
    Public Comment As String

    Public AccessType As String
    Public Sub New()

    End Sub
    Public Sub New(accessType As String)
        Me.AccessType = accessType
    End Sub
End Class

Public Class ProtocolEntryAccessTypes
    Public Shared ReadOnly Read As String = "gelesen"
    Public Shared ReadOnly Created As String = "angelegt"
    Public Shared ReadOnly Changed As String = "geändert"
    Public Shared ReadOnly Deleted As String = "gelöscht"
    Public Shared ReadOnly Exported As String = "exportiert"
End Class
