Imports System.IO
Imports galvolin.common.ramain

''' <summary>
''' The pool's index of the addresses' communication data (phone, mobile, fax, e-mail) that AdressenClass keeps
''' up to date on writing and deleting an address: adr\KommIndex.txt, one line per address number, tab separated.
''' </summary>
Public Class CommunicationIndexFileRoutines
    Public Const DATEINAME As String = "KommIndex.txt"

    ''' <summary>The pool folder; by default the pool of the workstation.</summary>
    Public Property PoolPath As String = RARuntime.Instance.RAPlatz.sPoolPath

    Private ReadOnly Property IndexFile As String
        Get
            Return Path.Combine(PoolPath, "adr", DATEINAME)
        End Get
    End Property

    Private Function ReadLines() As List(Of String)
        If Not File.Exists(IndexFile) Then Return New List(Of String)
        Return File.ReadAllLines(IndexFile).ToList()
    End Function

    Private Shared Function IsLineOf(line As String, nr As String) As Boolean
        Return line.StartsWith(nr.Trim() & vbTab)
    End Function

    Public Sub WriteCommunicationIndexFileData(adr As Adresse)
        If adr Is Nothing OrElse String.IsNullOrWhiteSpace(adr.Nr) Then Return
        Dim lines As List(Of String) = ReadLines()
        lines.RemoveAll(Function(l) IsLineOf(l, adr.Nr))
        lines.Add(String.Join(vbTab, adr.Nr.Trim(), adr.Tel, adr.Tel_2, adr.sMobilTelefon, adr.fax, adr.MAIL))
        Directory.CreateDirectory(Path.GetDirectoryName(IndexFile))
        File.WriteAllLines(IndexFile, lines)
    End Sub

    Public Sub DeleteCommunicationIndexFileData(adr As Adresse)
        If adr Is Nothing OrElse String.IsNullOrWhiteSpace(adr.Nr) OrElse Not File.Exists(IndexFile) Then Return
        Dim lines As List(Of String) = ReadLines()
        If lines.RemoveAll(Function(l) IsLineOf(l, adr.Nr)) > 0 Then File.WriteAllLines(IndexFile, lines)
    End Sub
End Class
