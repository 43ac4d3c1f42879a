' Shows a print setup dialog where the user picks a printer, a paper tray and whether attachments
' are printed, then hands the chosen files to a print handler and to an asynchronous multi-file
' print. PrintFilesWithPrinterSetupDialog copies the save dialog's printer settings into the
' form's properties before ShowDialog, and on OK writes them back and calls PrintFiles. Inside the
' form, OnLoad selects the printer, which fires the printer handler that fills the tray list,
' whose own handler keeps PaperSourceName current. PrintFiles lets the event handler filter the
' list, deletes the files it dropped and prints the rest.
Imports galvolin.ui
Imports galvolin.common.out.Printing
Imports galvolin.common.out.MyFile
Imports System.Drawing.Printing
Imports galvolin.common.eakte.DMSDocumentsaveDialog
Imports galvolin.common.out

Namespace View
Friend Class frmPrintSetup
    Inherits XPForm

    Private Shared _hideAttachmentsFrame As Boolean

    Public Sub New()
        MyBase.New()
        ' Both names are cleared here, so callers must set them after construction and before
        ' ShowDialog, because OnLoad and the printer handler read them.
        PrinterName = Nothing
        PaperSourceName = Nothing
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.Icon = Tools.EAkteIcon
        ' The attachment frame shows only when there is more than one file.
        If Files IsNot Nothing AndAlso Files.Count > 1 Then
            Me.fraAnlagen.Visible = True
        Else
            Me.fraAnlagen.Visible = False
        End If

        '' zentrieren zu parent
        Me.Location = New Drawing.Point(Display_Rectangle.Left + (Display_Rectangle.Width - Me.Width) \ 2, _
                                        Display_Rectangle.Top + (Display_Rectangle.Height - Me.Height) \ 2)

        '' Drucker laden
        With New PrinterSettings
            If (Not String.IsNullOrEmpty(.PrinterName)) Then
                cmbPrinter.PName = .PrinterName
            End If
        End With

        ' FindStringExact returns -1 when PrinterName is Nothing or not listed, which leaves no
        ' printer selected; a match raises SelectedIndexChanged, which loads the trays.
        cmbPrinter.SelectedIndex = cmbPrinter.FindStringExact(PrinterName)

        ' When the first file is Nothing or empty, attachments are forced on and the box is
        ' locked, so the remaining files are still printed.
        If (String.IsNullOrEmpty(Files.FirstOrDefault())) Then
            chkPrintAttachments.Checked = True
            chkPrintAttachments.Enabled = False
        Else
            chkPrintAttachments.Checked = PrintAttachments
        End If
    End Sub

    Private Sub cmbPrinter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPrinter.SelectedIndexChanged
        If (cmbPrinter.SelectedItem IsNot Nothing) Then
            Me.cmbTray.DataSource = Printer.Printer.GetAvailableTrays(cmbPrinter.SelectedItem.ToString(), False)
            If Not String.IsNullOrEmpty(PaperSourceName) Then
                Me.cmbTray.SelectedIndex = Me.cmbTray.FindStringExact(PaperSourceName)
                ' Runs when the exact search found nothing (-1) or landed on the first entry (0);
                ' entries are then compared after trimming both sides, so a stored "Tray 1 " still
                ' matches a listed "Tray 1".
                If (Me.cmbTray.SelectedIndex <= 0) AndAlso (Me.cmbTray.DataSource IsNot Nothing) Then
                    For Each entry As Object In Me.cmbTray.Items
                        Dim Item As String = entry.ToString()
                        If Item.Trim().Equals(PaperSourceName.Trim()) Then
                            Me.cmbTray.SelectedIndex = Me.cmbTray.FindStringExact(Item)
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            Me.cmbTray.DataSource = Nothing
        End If
    End Sub

    Private Sub cmbTray_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTray.SelectedIndexChanged
        Try
            ' If the selection is empty or not a P_Schacht, the cast or member access throws and
            ' the name is cleared.
            PaperSourceName = (CType(CType(Me.cmbTray.SelectedItem, Object), Printer.Printer.P_Schacht)).Schachtname
        Catch ex As Exception
            PaperSourceName = String.Empty
        End Try
    End Sub

    Property PrintAttachments As Boolean

    Property Display_Rectangle As Drawing.Rectangle

    Property Files As IEnumerable(Of String)

    Property PrinterName As String

    Property PaperSourceName As String

    Private Sub chkPrintAttachments_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrintAttachments.CheckedChanged
        ' Keeps the property in step with the box so the caller can read the choice after the form
        ' closes.
        Me.PrintAttachments = Me.chkPrintAttachments.Checked
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        '' Drucker übernehmen
        PrinterName = Me.cmbPrinter.SelectedItem.ToString()

        '' Papierschacht übernehmen
        Try
            ' On failure PaperSourceName keeps the value set by the tray handler or by the caller.
            PaperSourceName = (CType(CType(Me.cmbTray.SelectedItem, Object), Printer.Printer.P_Schacht)).Schachtname
        Catch ex As Exception
            '' Kein P_Schacht-Element ausgewählt. Möglicherweise wurde kein Schacht konfiguriert oder die Konfiguration ist veraltet.
        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Shared Sub PrintFilesWithPrinterSetupDialog( _
        saveDlg As DMSDocumentSaveDialog, _
        files As IEnumerable(Of String), _
        displayRectangle As Rectangle, _
        sender As Object, e As EventHandler(Of PrintFileEventArgs))

        Using printingForm = New frmPrintSetup()
            printingForm.Display_Rectangle = displayRectangle
            printingForm.Files = files
            printingForm.PrinterName = saveDlg.PrinterName
            printingForm.PaperSourceName = saveDlg.PrinterPaperSourceName
            printingForm.PrintAttachments = saveDlg.PrintAttachments
            printingForm.ShowDialog()
            If printingForm.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim filesToPrint As IEnumerable(Of String)
                If (printingForm.PrintAttachments = False) Then
                    ' Without attachments only the first file is kept, e.g. {"a.pdf","b.pdf"}
                    ' becomes {"a.pdf"}; a Nothing entry is removed later in PrintFiles.
                    filesToPrint = {files.FirstOrDefault()}
                Else
                    filesToPrint = files.Where(Function(item) item IsNot Nothing).Select(Function(item) item)
                End If
                ' Settings go back to saveDlg only on OK, so Cancel leaves the earlier values in
                ' place.
                saveDlg.PrinterName = printingForm.PrinterName
                saveDlg.PrinterPaperSourceName = printingForm.PaperSourceName
                saveDlg.PrintAttachments = printingForm.PrintAttachments
                PrintFiles(filesToPrint, printingForm.PrintAttachments, sender, e, printingForm.PrinterName, printingForm.PaperSourceName)
            End If
        End Using
    End Sub

    Public Shared Sub PrintFiles( _
        files As IEnumerable(Of String), _
        printAttachments As Boolean, _
        sender As Object, e As EventHandler(Of PrintFileEventArgs), _
        ByVal PrinterName As String, _
        ByVal PaperSourceName As String)

        ' The handler gets a fresh list without Nothing entries and may remove entries from it
        ' before printing.
        Dim args As New PrintFileEventArgs With { _
            .FilesToPrint = New List(Of String)(files.Where(Function(item) item IsNot Nothing)), _
            .PrintAttachments = printAttachments}
        e(sender, args)

        '' Die ausgefilterten Items löschen
        For Each item In files.Except(args.FilesToPrint)
            If (item IsNot Nothing) Then
                KillFile(item, False)
            End If
        Next

        ' Nothing entries the handler may have added are dropped again; if the list ends up empty,
        ' nothing is printed.
        Dim filesToPrint As LinkedList(Of String) = New LinkedList(Of String)(args.FilesToPrint.Where(Function(item) item IsNot Nothing))

        If filesToPrint.Count > 0 _
        Then
            '' Mehrdateidruck abwickeln
            PrintFile.PrintFilesAsync(filesToPrint.ToArray(), PrinterName, PaperSourceName)
        End If
    End Sub

End Class
End Namespace
