' Opens the e-file browse dialog for a case with multiselect and preview on, prints its load and
' error events while it runs, and afterwards lists each picked document with its copy in the temp
' folder.
Imports System.IO
Imports SELVOLIO.Central.UI.EAFileBrowser

''' <summary>Commands of 032_SELVOLIOCentralUIEAFileBrowser: the dialog that picks documents from a case's e-file.</summary>
Public Module Cmd032

    <Command("eakte-browse", "[case-nr] [close-ms]  BrowseEAkteFileDialog on the case; prints the picked documents and their copies")>
    Public Function Browse032(args As String()) As Integer
        Dim temp = Path.Combine(Path.GetTempPath(), "eakte-browse")
        Directory.CreateDirectory(temp)
        Using dialog As New BrowseEAkteFileDialog(temp)
            dialog.AllowMultiselect = True
            dialog.AllowPreview = True
            ' A numeric first argument is not used as the case number, so in that case the dialog
            ' starts with an empty one.
            dialog.InitialReferenceNumber = If(args.Length > 0 AndAlso Not IsNumeric(args(0)), args(0), "")
            AddHandler dialog.RMEvent_DocumentsLoaded, Sub(s, e) Console.WriteLine("Loaded: " & e.ReferenceNumber & " (" & e.CountDocuments & " documents)")
            AddHandler dialog.RMEvent_ErrorMessage, Sub(s, e) Console.WriteLine("Error: " & e.Text)
            ' The Close call is handed to RunAfter before ShowDialog, which blocks until the
            ' dialog closes.
            RunAfter(CloseMs(args, 0), Sub() dialog.Close())
            Console.WriteLine("DialogResult: " & dialog.ShowDialog().ToString())
            For Each doc In dialog.SelectedDMSDocumentInfos
                Console.WriteLine(doc.OriginalFileName & " | " & doc.Date.ToString("dd.MM.yyyy") & " | " & doc.Comment & " -> " & doc.TempFile)
            Next
        End Using
        Return 0
    End Function
End Module
