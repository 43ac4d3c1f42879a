''' <summary>
''' On activation, walks one lock file per year from 1970 to the current year and releases every
''' record held by the user number in mvarlBenutzerNr. Each file is opened as random access with
''' 200-byte records and exclusive sharing, and matching records are rewritten in place. The label
''' shows the year and the progress bar shows the record position. The form then closes itself.
''' </summary>
Friend Class frmWarten

    ''' <summary>
    ''' Record layout: four Shorts (8 bytes) plus 11 and 181 fixed characters give 200 bytes, the
    ''' record length used in FileOpen.
    ''' </summary>
    Private Structure lockdattype1
        Dim benutzernr As Short
        Dim wieoft As Short
        Dim task As Short
        Dim wo As Short
        <VBFixedString(11), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=11)> Public gebuehrenumsatz As String
        <VBFixedString(181), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=181)> Public reserve As String
    End Structure
    Private Sub frmWarten_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
        Dim lcfilenum As Short
        Dim anzsatz As Integer
        Dim lcnr As Short
        Dim lockdat As String = String.Empty
        Dim lockrec As lockdattype1

        Try
            For lcnr = 1970 To Year(Now)
                ' Only the last two digits of the year name the file, e.g. 1999 becomes pl-99.
                lockdat = mvarsPoolPath & "\pr\pl-" & Microsoft.VisualBasic.Right(CStr(lcnr), 2)
                lcfilenum = FreeFile()
                FileOpen(lcfilenum, lockdat, OpenMode.Random, OpenAccess.ReadWrite,
            OpenShare.LockReadWrite, 200)
                _Label1_2.Text = CStr(lcnr)
                Application.DoEvents()
                ' Record count is the file length divided by 200, e.g. 6000 bytes gives 30
                ' records.
                If (LOF(lcfilenum) \ 200) > 1 Then
                    ProgressBar1.Minimum = 1
                    ProgressBar1.Maximum = (LOF(lcfilenum) \ 200)
                End If
                ' Read from file.
                For anzsatz = 1 To (LOF(lcfilenum) \ 200)
                    ' The bar is refreshed only on every 30th record.
                    If anzsatz Mod 30 = 0 Then ProgressBar1.Value = anzsatz
                    FileGet(lcfilenum, lockrec, anzsatz)
                    If lockrec.benutzernr = mvarlBenutzerNr Then
                        ' Only the four numeric fields are cleared; the text fields are written
                        ' back unchanged.
                        lockrec.benutzernr = 0
                        lockrec.task = 0
                        lockrec.wieoft = 0
                        lockrec.wo = 0
                        FilePut(lcfilenum, lockrec, anzsatz)
                    End If
                Next
                FileClose(lcfilenum)
            Next
        Catch

            ' Any error ends the loop, so later years are not processed.
            MsgBox("Fehler:" & Str(Err.Number) & " beim Öffnen der Datei: " & lockdat)
        End Try

        Me.Close()

    End Sub

    Private Sub frmWarten_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
