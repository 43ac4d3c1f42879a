' Manages the receipt stamp of the archive save dialog. A checkbox, a date picker, a
' deadline/resubmission link and a preview link decide whether the internal document, or each
' attachment when the attachments grid is shown, carries a temporary XFDF receipt-stamp attribute
' file. A stamp is made by first getting a PDF from createPDFIfNecessary and then either calling
' the PDF library in createDefaultReceiptStamp or opening the external editor in editXFDFFile.
' After each change, refreshButtonState reads the stamp attributes back and syncs the controls and
' the grid's stamp column, which the grid paint and click handlers draw and toggle per row.
' Temporary files are passed to addTmpFile2Delete, and the deadline and resubmission values in
' _sFRDate and _sWVDate are shared by all stamps created.
Imports System.Runtime.CompilerServices
Imports System.Runtime.ExceptionServices
Imports System.Security
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.out.General.FileSystem
Imports galvolin.common.ramain

Partial Class DMSDocumentSaveDialogArchive
    Inherits galvolin.ui.XPForm

#Region "DataSource eines zu archivierenden DMSDokumentes in temp. Dateiliste aufnehmen"
    ''' <summary>
    ''' Kills every path listed in _lstFile2Delete but leaves the list itself unchanged, so a second
    ''' call repeats the deletions for the same paths.
    ''' </summary>
    Private Sub deleteAllTmpFiles()
        For Each stmpFile As String In _lstFile2Delete
            KillFile(stmpFile, False)
        Next
    End Sub

    ''' <summary>
    ''' Deletes one temporary file and drops it from _lstFile2Delete; if the path was never listed,
    ''' the list is left as it was.
    ''' </summary>
    Private Sub deleteTmpFile(ByVal sTmpFile As String)
        KillFile(sTmpFile, False)
        _lstFile2Delete.Remove(sTmpFile)
    End Sub
#End Region

#Region "Handling abhängig von FileType"
    ''' <summary>
    ''' Custom painting for the attachments grid; True means the cell was fully painted here. Header
    ''' cells get the stamp icon in the stamp column and default content elsewhere. Body cells in
    ''' the stamp column get a background plus a coloured or grey stamp icon, depending on the row's
    ''' AttributeFileReceiptStamp flag.
    ''' </summary>
    Private Function attrFile_grdAttachments_CellPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) As Boolean
        If e.RowIndex < 0 Then
            'zeichne Bilder in die Column Header für Icons
            If e.ColumnIndex = clmEingangsstempel.Index Then
                Dim b As Bitmap = My.Resources.Stempel_16x16
                Dim offset As Integer = 2
                ' Centres the icon horizontally, then shifts it right by offset and shrinks it by
                ' offset. For a 40-pixel-wide cell and a 16x16 bitmap with offset 2: left = Left +
                ' 20 - 8 + 2 = Left + 14, top = Top + 7, size 14x14.
                Dim rect1 = New Rectangle(e.CellBounds.Left + (e.CellBounds.Width / 2) - (b.Width / 2) + offset, e.CellBounds.Top + (b.Height - offset) / 2, b.Width - offset, b.Height - offset)
                e.Graphics.DrawImage(b, rect1)
            Else
                ' Hintergründe und Rahmen wie gewünscht zeichnen
                e.PaintContent(e.CellBounds)
            End If
            ' Marking the event handled keeps the grid from painting its default content over the
            ' icon.
            e.Handled = True
            Return e.Handled
        End If
        If (e.ColumnIndex = clmEingangsstempel.Index) Then
            'Zeichne Buttonähnliche Oberfläche
            If e.RowIndex = C_ATT_SELECT_ALL Then
                e.Paint(e.CellBounds, DataGridViewPaintParts.Background)
            Else
                e.Paint(e.CellBounds, DataGridViewPaintParts.Background)
                Dim b As Bitmap
                ' The grid row index is used directly as an index into m_ColAttachments4Grid, so
                ' grid rows and that collection must stay in the same order.
                If m_ColAttachments4Grid(e.RowIndex).AttributeFileReceiptStamp Then
                    b = My.Resources.Stempel_16x16
                Else
                    b = My.Resources.Stempel_grau_16x16
                End If
                Dim offset As Integer = 4
                ' Same layout with offset 4. For a 40-pixel cell and a 16x16 bitmap: left = Left +
                ' 20 - 8 + 4 = Left + 16, top = Top + 6, size 12x12.
                Dim rect1 = New Rectangle(e.CellBounds.Left + (e.CellBounds.Width / 2) - (b.Width / 2) + offset, e.CellBounds.Top + (b.Height - offset) / 2, b.Width - offset, b.Height - offset)
                e.Graphics.DrawImage(b, rect1)
            End If
            e.Handled = True
            Return e.Handled
        End If

        ' False lets the grid paint every other cell itself.
        Return False
    End Function

    ''' <summary>
    ''' Click handling for the attachments grid; True means the click was consumed. Stamp-column
    ''' clicks in the header or in row 0 are swallowed without action, and stamp-column clicks in
    ''' other rows toggle that row's stamp.
    ''' </summary>
    Private Function attrFile_grdAttachments_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) As Boolean
        If (e.RowIndex <= 0) AndAlso (e.ColumnIndex = clmEingangsstempel.Index) Then
            Return True
        End If
        If e.ColumnIndex = clmEingangsstempel.Index Then
            doEditEingangsstempel(e.RowIndex)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Toggles one row's receipt stamp: it removes the temporary stamp attribute if the row shows
    ''' one, otherwise it creates a default stamp. refreshButtonState then rewrites every row's flag
    ''' and the checkbox from the actual attribute files.
    ''' </summary>
    Private Sub doEditEingangsstempel(ByVal row As Integer)
        Dim doc = m_ColAttachments4Grid(row).DMSDocFields
        If (m_ColAttachments4Grid(row).AttributeFileReceiptStamp) Then
            doc.removeAttrFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
        Else
            createDefaultReceiptStamp(doc)
        End If
        refreshButtonState()
    End Sub
#End Region

    Private Sub chkEingangsStempel_Click(sender As Object, e As EventArgs) Handles chkEingangsStempel.Click
        ' The static myTurn flag blocks re-entry into this handler while it runs; Finally clears
        ' it again even after an error.
        Static myTurn As Boolean
        Try
            If myTurn Then Return
            myTurn = True
            Dim sFile As String = Nothing
            If (chkEingangsStempel.Checked) Then
                ' Only the internal document is stamped here, even when attachments are shown; a
                ' Nothing result means the type is unsupported or stamping failed.
                sFile = createDefaultReceiptStamp(m_DMSDocumentFields_Intern)
            Else
                m_DMSDocumentFields_Intern.removeAttrFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
            End If
            ' The box ends up checked only if a stamp file was actually produced; on unchecking,
            ' sFile stays Nothing, so the box stays unchecked.
            chkEingangsStempel.Checked = Not String.IsNullOrEmpty(sFile)

            If (chkEingangsStempel.Checked = False) Then
                ' Unchecking, or a failed creation, strips stamps from all documents and clears
                ' the deadline and resubmission values.
                removeAllStamps()
            Else
                refreshButtonState()
            End If

        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            myTurn = False
        End Try
    End Sub
    ''' <summary>
    ''' Vorschau des Einganstempels in einer XFDF Eingabeaske vornehmen.
    ''' </summary>
    Private Sub lblVorschauBtn_Click(sender As Object, e As EventArgs) Handles lblVorschauBtn.Click
        Try

            ' With the attachments grid shown, the current row chooses the document to edit when
            ' its index is at least C_ATT_MAINDOC_IDX; lower rows use the internal document.
            If DialogFlags.Contains(View.DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                If grdAttachments.CurrentRow.Index >= C_ATT_MAINDOC_IDX Then
                    Dim Docfields As DMSDocumentFields = m_ColAttachments4Grid(C_ATT_MAINDOC_IDX).DMSDocFields
                    editXFDFFile(m_ColAttachments4Grid(grdAttachments.CurrentRow.Index).DMSDocFields)
                Else
                    editXFDFFile(m_DMSDocumentFields_Intern)
                End If
            Else
                editXFDFFile(m_DMSDocumentFields_Intern)
            End If

        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Neue Fristen/Wiedervorlagen erstellen
    ''' </summary>
    Private Sub lblFRWFStempel_Click(sender As Object, e As EventArgs) Handles lblFRWFStempel.Click
        ' Only a True result from the deadline/resubmission dialog rebuilds the stamps, using the
        ' current _sFRDate and _sWVDate.
        If ExternCalls.dlgDatumFristenWiedervorlagen(m_DMSDocumentFields_Intern.Akte, _sFRDate, _sWVDate) Then
            recreateAllStamps()
        End If
    End Sub

    Private Sub xpEingDatum_ValueChanged(sender As Object, e As EventArgs) Handles xpEingDatum.ValueChanged
        Try
            ' Every change of the receipt date rebuilds the existing stamps so they carry the new
            ' date; errors are only logged.
            recreateAllStamps()
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Aufruf des XFDF Editors für DMSDokument
    ''' </summary>
    ''' <returns>Manipulierte XFDF-Datei, nicht Nothing wenn sich Daten ändern</returns>
    Private Function editXFDFFile(ByVal doc As DMSDocumentFields) As String
        ' Stays Nothing when the editor is cancelled, the type is unsupported or PDF creation
        ' fails; an empty string means the user removed the stamp.
        Dim sOutFile As String = Nothing

        Try
            'Es muss immer die KonversionsQuelle angegeben werden, da es unmöglich ist, anhand des Objektnamens 
            'festzustellen, ob das Objekt schon als bearbeitet im Archiv vorliegt (da dann Objekt im Archiv gesucht werden müsste)
            'Workaround: es wird das letzte bearbeitete/konvertierte Objekt als PDF verwendet. Falls noch keine Konvertierung vorliegt, 
            'wird das Originalobjekt aus dem Archiv konvertiert
            Dim sActualFilename = doc.Dateiname
            ' Falls back to the original file name when no working name is set; the name only
            ' decides whether PDF conversion is supported.
            If String.IsNullOrEmpty(doc.Dateiname) Then sActualFilename = doc.DateinameOrg
            If galvolin.common.out.FileConversion.ConversionSupported(sActualFilename, contracts.PreviewType.PDF) Then
                Dim pdfFileIn As String = Nothing
                pdfFileIn = createPDFIfNecessary(doc)
                If String.IsNullOrWhiteSpace(pdfFileIn) Then
                    RARuntime.Instance.RAMsgBoxEx("Es ist ein Problem bei der Erstellung des Stempels aufgetreten.", Me.Text, MessageBoxIcon.Hand, MessageBoxButtons.OK)
                Else
                    ' An existing temporary stamp is the editor's starting point. For an already
                    ' stored record (RecordID > 0) without one, the stamp attribute file is
                    ' fetched through DMSDocument and queued for deletion.
                    Dim pdfFileOut As String = doc.getAttributeFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                    If String.IsNullOrEmpty(pdfFileOut) AndAlso doc.RecordID > 0 Then
                        Using d As New DMSDocument(DataSource, doc)
                            pdfFileOut = d.getAttributeFile(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                            addTmpFile2Delete(pdfFileOut)
                        End Using
                    End If
                    If (Not String.IsNullOrEmpty(pdfFileIn)) Then
                        _tracer.logInfo("Editor IN: {0}, {1}", pdfFileIn, pdfFileOut.RANoNothing)

                        ' The editor gets the PDF, the current stamp file (possibly empty), a
                        ' display name and the picker's date as a short date string.
                        sOutFile = ExternCalls.dummyXFDFEditor(pdfFileIn, DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp, pdfFileOut, doc.GetFriendlyFileName, xpEingDatum.Value.Date.ToShortDateString)

                        If (sOutFile Is Nothing) Then
                            _tracer.logInfo("Editor abgebrochen")
                        ElseIf (Not String.IsNullOrEmpty(sOutFile)) Then
                            ' im Dialog sind neue Änderungen gemacht worden. Die geänderte Datei muss als Attribute gespeichert werden.
                            doc.addAttributeFileTmp(sOutFile, DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp, True)
                            ' hier testen, ob neuer Eingangsstempel vorliegt, aus XFDF-Datei lesen. Da die neu erstellte Datei noch im lokalen
                            ' Temp liegt (noch nicht archiviert), kann noch nicht aktualisiert werden welches Datum der Eingangsstempel hat
                            ' Daher hier im Dialog aktualisieren
                            Dim sDate As String = galvolin.tvp.PDFTronLib.GetReceiptStampValue(sOutFile)
                            ' The deadline and resubmission values read from the edited file
                            ' replace the shared fields, so later recreation of the other stamps
                            ' uses them.
                            _sFRDate = galvolin.tvp.PDFTronLib.GetDeadlineStampValue(sOutFile)
                            _sWVDate = galvolin.tvp.PDFTronLib.GetResubmissionStampValue(sOutFile)
                            If (Not String.IsNullOrEmpty(sDate)) Then
                                Dim dt As Date
                                ' Assigning a different date to xpEingDatum raises ValueChanged,
                                ' whose handler already calls recreateAllStamps. That is why only
                                ' the other branches call it directly.
                                If (Date.TryParse(sDate, dt)) AndAlso (dt <> xpEingDatum.Value) Then
                                    ' das Datum im Stempel hat sich geändert
                                    xpEingDatum.Value = dt
                                Else
                                    ' trotzdem alle Stempel auf das jetzt vorhandene Datum aktualisieren (xpEingDatum.Value ist nicht mehr gültig --> alle Stempl updaten)
                                    recreateAllStamps()
                                End If
                            Else
                                ' trotzdem alle Stempel auf das jetzt vorhandene Datum aktualisieren (es wird kein EingangsStempelDatum geliefert --> alle Stempl updaten)
                                recreateAllStamps()
                            End If
                        Else
                            ' Editor lieferte sOutfile='' --> Stempel gelöscht 
                            doc.removeAttrFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                            ' Only this document loses its stamp; refreshButtonState then updates
                            ' the checkbox and the grid column.
                            refreshButtonState()
                        End If
                        _tracer.logInfo("Editor OUT: {0}", sOutFile.RANoNothing)
                    End If

                End If
            Else
                ' Shows the file extension so the user can see which type cannot be stamped.
                RARuntime.Instance.RAMsgBoxEx($"An diesem Dateityp ({IO.Path.GetExtension(sActualFilename)}) kann kein Eingangsstempel angebracht werden.", Me.Text, MessageBoxIcon.Hand, MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try

        Return sOutFile
    End Function


    ''' <summary>
    ''' Default Eingangsstempel mit dem Eingangsdatum des Dokumentes erstellen.
    ''' Datum kommt aus CONTROL !!!
    ''' </summary>
    ''' <remarks></remarks>
    <HandleProcessCorruptedStateExceptions, SecurityCritical>
    Private Function createDefaultReceiptStamp(ByVal doc As DMSDocumentFields) As String
        ' Stamps one document with the date from xpEingDatum and stores the result as its
        ' temporary receipt-stamp attribute. Returns the stamp file path, or Nothing for an
        ' unsupported type, a failed PDF creation or a failed stamp call.
        Dim sFile As String = Nothing


        Dim sActualFilename = doc.Dateiname
        If String.IsNullOrEmpty(doc.Dateiname) Then sActualFilename = doc.DateinameOrg
        If galvolin.common.out.FileConversion.ConversionSupported(sActualFilename, contracts.PreviewType.PDF) Then   'nicht nur Bilddateien, sondern auch office dokumente konvertieren
            Dim pdffile As String = createPDFIfNecessary(doc)
            If String.IsNullOrWhiteSpace(pdffile) Then
                RARuntime.Instance.RAMsgBoxEx("Es ist ein Problem bei der Erstellung des Stempels aufgetreten.", Me.Text, MessageBoxIcon.Hand, MessageBoxButtons.OK)
            Else
                ' Reusing the existing temporary stamp path makes recreation write to the same
                ' file; otherwise Tools.GetTempFile supplies a new .xfdf path.
                Dim rsFileOut As String = doc.getAttributeFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                If String.IsNullOrEmpty(rsFileOut) Then
                    rsFileOut = Tools.GetTempFile(".xfdf", "$ea")
                End If
                If (Not String.IsNullOrEmpty(pdffile)) Then
                    _tracer.logInfo("IN: {0}, {1}", pdffile, rsFileOut.RANoNothing)
                    Try
                        ' When ShouldShowFRWVStamps is True, the deadline and resubmission values
                        ' are stamped as well as the receipt date.
                        If ShouldShowFRWVStamps Then
                            Dim xfdfFile As String = rsFileOut
                            ' With a debugger attached, the combined stamps are written to
                            ' rsFileOut with -workaround.xfdf appended, not to rsFileOut itself.
                            If Debugger.IsAttached Then
                                xfdfFile &= "-workaround.xfdf"
                            End If
                            sFile = galvolin.tvp.PDFTronLib.CreateStamps(pdffile, xfdfFile, xpEingDatum.Value.Date.ToShortDateString, _sFRDate, _sWVDate)
                        Else
                            sFile = galvolin.tvp.PDFTronLib.CreateReceiptStamp(pdffile, rsFileOut, xpEingDatum.Value.Date.ToShortDateString)
                        End If
                    Catch ex As Exception
                        ' An exception from the PDF library is only logged; sFile then keeps its
                        ' value and the existence check below decides the outcome.
                        _tracer.logErr(ex)
                    End Try
                    ' IO.File.Exists returns False for Nothing, so a failed or thrown stamp call
                    ' removes any earlier temporary stamp and returns Nothing.
                    If IO.File.Exists(sFile) Then
                        doc.addAttributeFileTmp(sFile, DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp, True)
                    Else
                        doc.removeAttrFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                        sFile = Nothing
                    End If
                End If
            End If
        Else
            RARuntime.Instance.RAMsgBoxEx($"An diesem Dateityp ({IO.Path.GetExtension(sActualFilename)}) kann kein Eingangsstempel angebracht werden.", Me.Text, MessageBoxIcon.Hand, MessageBoxButtons.OK)
        End If

        Return sFile
    End Function

    Private ReadOnly Property ShouldShowFRWVStamps As Boolean
        Get
            ' The static value is per dialog instance, so the setting is read only on first
            ' access; later changes to it are not seen.
            Static ShowFR_WV As Integer = 0   ' 0: noch nicht abgefragt, 1: nein, 2: ja
            If ShowFR_WV = 0 Then
                ShowFR_WV = 1
                ' The extra stamps are switched on only when this runtime setting contains the
                ' marker text.
                If (RARuntime.Instance.RADat(283).Contains("#79173")) Then    'Prospekthefte-Deaktivierung des FR-WV Stempels
                    ShowFR_WV = 2 ' aktiv
                End If
            End If
            Return ShowFR_WV = 2
        End Get
    End Property

    ''' <summary>
    ''' Alle Stempel von Dokumenten entfernen
    ''' </summary>
    Private Sub removeAllStamps()
        ' With the attachments grid shown, stamps are removed from every attachment in
        ' m_ColAttachments; otherwise only from the internal document.
        Try

            If DialogFlags.Contains(View.DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                For Each item As DMSDocument.Attachment In m_ColAttachments
                    item.DMSDocFields.removeAttrFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                Next
            Else
                m_DMSDocumentFields_Intern.removeAttrFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
            End If
            ' Clearing both values makes refreshButtonState drop the bold font of the deadline
            ' link.
            _sFRDate = String.Empty
            _sWVDate = String.Empty
            refreshButtonState()
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Bstehende Stempel neu erstellen. Fristen/Wiedervorlagen-Stempel ebenfalls neu erstellen.
    ''' </summary>
    Private Sub recreateAllStamps()
        Try

            ' Only attachments that already have a temporary stamp are restamped, so unstamped
            ' rows stay unstamped. Without the grid, the internal document is stamped
            ' unconditionally, even if it had none.
            If DialogFlags.Contains(View.DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                For Each item As DMSDocument.Attachment In m_ColAttachments
                    Dim Docfields As DMSDocumentFields = item.DMSDocFields
                    If Not String.IsNullOrEmpty(Docfields.getAttributeFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)) Then
                        createDefaultReceiptStamp(Docfields)
                    End If
                Next
            Else
                createDefaultReceiptStamp(m_DMSDocumentFields_Intern)
            End If

            refreshButtonState()
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derives all stamp UI from the temporary stamp attributes: any stamped document checks the
    ''' box and enables the date picker, both links and the grid column. Each attachment's
    ''' AttributeFileReceiptStamp flag is rewritten here for the grid painter.
    ''' </summary>
    Private Sub refreshButtonState()
        Dim bHasStamp As Boolean = False

        Try

            If DialogFlags.Contains(View.DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                For Each item As DMSDocument.Attachment In m_ColAttachments
                    If Not String.IsNullOrEmpty(item.DMSDocFields.getAttributeFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)) Then
                        bHasStamp = True
                        item.AttributeFileReceiptStamp = True
                    Else
                        item.AttributeFileReceiptStamp = False
                    End If
                Next
            Else
                bHasStamp = Not String.IsNullOrEmpty(m_DMSDocumentFields_Intern.getAttributeFileTmp(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp))
            End If


            chkEingangsStempel.Checked = bHasStamp
            xpEingDatum.Enabled = bHasStamp
            lblFRWFStempel.Enabled = bHasStamp
            lblVorschauBtn.Enabled = bHasStamp
            ' The deadline link is bold whenever a deadline or a resubmission value is set,
            ' regardless of bHasStamp.
            lblFRWFStempel.Font = lblFRWFStempel.Font.SetBold(Not String.IsNullOrEmpty(_sFRDate) OrElse Not String.IsNullOrEmpty(_sWVDate))
            clmEingangsstempel.Visible = bHasStamp
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a local PDF path for the document, trying in order: the print file name, then the
    ''' working file if it is already a PDF, then a conversion of the working file. Errors are
    ''' logged and lead to an empty result.
    ''' </summary>
    Private Function createPDFIfNecessary(ByVal doc As DMSDocumentFields) As String
        Dim sPdfFile As String = Nothing

        Try

            ' A known print file is reused: an archived one is fetched as PDF and queued for
            ' deletion, a local one is returned as is.
            If Not String.IsNullOrEmpty(doc.DateinameDruck) Then
                If DataSource.IstImArchiv(doc.DateinameDruck) Then
                    Using d As New DMSDocument(DataSource, doc)
                        sPdfFile = d.GetPDFFile(Nothing)
                        addTmpFile2Delete(sPdfFile)
                    End Using
                Else
                    ' Pfad aus lokalem Temp-Ordner zurückliefern
                    sPdfFile = doc.DateinameDruck
                End If
            Else
                ' Without a working file name this is only logged; the result stays Nothing, so
                ' the callers show their error message.
                If (String.IsNullOrEmpty(doc.Dateiname)) Then
                    _tracer.logErr("XFDF: Keine Datei für das Dokument {0} vorhanden!!!", doc.Bemerkung.RANoNothing)
                ElseIf (IO.Path.GetExtension(doc.Dateiname).ToLower = ".pdf") Then
                    If DataSource.IstImArchiv(doc.Dateiname) Then
                        Using d As New DMSDocument(DataSource, doc)
                            sPdfFile = d.GetPDFFile(Nothing)
                            addTmpFile2Delete(sPdfFile)
                        End Using
                    Else
                        sPdfFile = doc.Dateiname
                    End If
                Else

                    ' Archivkopie holen
                    Dim sTmpOrgFile As String = Nothing

                    Try
                        Dim datei As String

                        ' For a non-PDF file, an archived original is copied to a temp file that
                        ' the Finally block deletes again; a local file is used in place.
                        If DataSource.IstImArchiv(doc.Dateiname) Then
                            Using d As New DMSDocument(DataSource, doc)
                                datei = d.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)
                                sTmpOrgFile = datei
                            End Using
                        Else
                            datei = doc.Dateiname
                        End If


                        ' Handlers of PdfFileRequired may supply a ready PDF in e.PdfFile. It is
                        ' used only if RAFileHelper reports a PDF document; otherwise the file is
                        ' converted with FileConversion.
                        Dim e As View.PdfFileRequiredEventArgs = New View.PdfFileRequiredEventArgs(datei)

                        ' Hinweis wenn Aktenakteneinsicht zum Bearbeiten der pdf existiert und Workaround angesagt!!!
                        _tracer.logInfo("Raise event PdfFileRequired: {0}", datei)
                        RaiseEvent PdfFileRequired(Me, e)

                        If String.IsNullOrWhiteSpace(e.PdfFile) OrElse RAFileHelper.GetFileType(e.PdfFile, "") <> FileType.PdfDocument Then

                            ' keine pdf an dialog übergeben worden -> hole pdf
                            _tracer.logInfo("No pdf file for {0}-> creating new", datei)
                            Using fc As New galvolin.common.out.FileConversion
                                sPdfFile = fc.Convert(datei, contracts.PreviewType.PDF)
                            End Using
                        Else
                            _tracer.logInfo("pdf file from caller: {0}", e.PdfFile)
                            sPdfFile = e.PdfFile
                        End If


                        ' The PDF becomes the print file name, so later stamp calls for this
                        ' document take the print-file branch instead of converting again.
                        doc.DateinameDruck = sPdfFile
                        addTmpFile2Delete(sPdfFile)


                    Catch ex As Exception
                        ' Rethrowing still runs the Finally cleanup and passes the error to the
                        ' outer Catch, which logs it.
                        Throw
                    Finally
                        If Not String.IsNullOrEmpty(sTmpOrgFile) Then
                            KillFile(sTmpOrgFile, False)
                        End If
                    End Try
                End If

            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        ' An empty or Nothing result makes the stamp routines show their error message box.
        Return sPdfFile
    End Function

End Class
