' Fills a public list of open-item codes and texts from the code file named in CCommon.OPKZFile.
' Each line is converted with RAToAnsi and split on tabs, with the first field becoming the code
' and the second its text.
Option Explicit On

Imports galvolin.common.ramain

Namespace OPliste

Public Class OPKennzeichentexte

    Public listOPKennzeichen As New List(Of OPKennzeichen)

    Public Function Get_OPKennzeichentexte() As Boolean
        ' The list is cleared first, so a failed read leaves it empty and returns False.
        listOPKennzeichen.Clear()
        Try
            Dim zeilen() As String = Split(RARuntime.Instance.RAToAnsi(FileIO.FileSystem.ReadAllText(CCommon.OPKZFile, System.Text.Encoding.Default)), vbCrLf)
            Dim kennzeichen As OPKennzeichen
            Dim felder() As String
            For i As Integer = 0 To zeilen.Count - 1
                ' Any line containing a semicolon is skipped, as are blank lines. Lines without a
                ' tab are also dropped, and fields after the second are ignored.
                If Not zeilen(i).Contains(";") AndAlso zeilen(i).Trim.Length > 0 Then
                    felder = Split(zeilen(i), vbTab)
                    If felder.Length > 1 Then
                        kennzeichen = New OPKennzeichen
                        kennzeichen.OPKZ = felder(0)
                        kennzeichen.OPKZText = felder(1)
                        listOPKennzeichen.Add(kennzeichen)
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
