Imports System.Runtime.InteropServices

''' <summary>
''' One line of the address change protocol: the address number (a trailing Z marks a temporary
''' address), the access type and a comment. COM clients create it by ProgId.
''' </summary>
<ComVisible(True)> <ProgId("galvolin.common.ramain.AddressProtocolEntry")>
Public Class AddressProtocolEntry
    Inherits ProtocolEntry

    Public AddressNrStr As String
    Public IsTemporaryAddress As Boolean

    Public Sub New()
    End Sub

    Public Sub New(addressNrStr As String, comment As String)
        Me.AddressNrStr = addressNrStr
        Me.Comment = comment
    End Sub
End Class

Partial Friend Class AddressProtocolToFileWriter
    ''' <summary>The writer of the running program: its user number and pool path.</summary>
    Friend Sub New()
        Me.New(Function() RARuntime.Instance.RABenutzer.lNummer, Function() RARuntime.Instance.RAPlatz.sPoolPath)
    End Sub
End Class

Partial Friend Class AddressProtocolToSQLWriter
    ''' <summary>The writer of the running program: its user number and pool path.</summary>
    Friend Sub New()
        Me.New(Function() RARuntime.Instance.RABenutzer.lNummer, Function() RARuntime.Instance.RAPlatz.sPoolPath)
    End Sub
End Class
