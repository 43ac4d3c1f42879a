' Holds the state of a document save/archive dialog form and manages its receipt-stamp handling.
' The fields cover the attachments grid, save-format and destination flags, toggle-button bitmaps
' for the e-Versand, Rotzettel, Sclip and Kostenblatt options, and temporary files to remove
' later. OnLoad_Eingangsstempel reads the dialog flags and a runtime setting to decide whether the
' stamp panel and grid column are shown, and adapts the attachments grid to that choice.
' loadEingangsStempel takes a stored document's receipt-stamp attribute file and attaches it to
' the document fields as a temporary attribute file. addTmpFile2Delete gathers file paths without
' duplicates.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
imports galvolin.bu.dms.Data
imports galvolin.bu.dms.Data.DataSources
imports galvolin.bu.dms.ui
imports galvolin.bu.dms.View
Imports galvolin.common.ramain

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DMSDocumentSaveDialogArchive
    Inherits galvolin.ui.XPForm

    ''' <summary>
    ''' Paths are stored lowercase, so paths that differ only in case are kept once. The list must
    ''' exist before addTmpFile2Delete runs, because that method uses it without a null check.
    ''' </summary>
    Private _lstFile2Delete As List(Of String)

    Private _sFRDate As String
    Private _sWVDate As String

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private _saveDlgLogic As DMSDocumentSaveDialog
    Private m_DMSDocumentFields_Intern As DMSDocumentFields
    Private m_DMSDocumentFields_Extern As DMSDocumentFields

    ''' <summary>
    ''' Row indexes into grdAttachments. C_ATT_SELECT_ALL names the row whose third cell
    ''' OnLoad_Eingangsstempel replaces.
    ''' </summary>
    Private C_ATT_SELECT_ALL As Integer
    Private C_ATT_MAINDOC_IDX As Integer
    Private C_ATT_START_ATTACHMENT_IDX As Integer

    Private m_SubDirs As Boolean
    Private m_EAkteAlsPDF As Boolean
    Private m_EAkteAlsText As Boolean
    Private m_WebAkte As Boolean
    Private m_BinAkte As Boolean
    Private m_Akte As galvolin.stm.clsAkte

    Private m_MandantNr As Integer
    Private m_AktenInfo As String
    Private m_AktenBezeichnung As String
    Private m_SaveFormat As EAkteDocumentType

    Private m_DialogFlags As DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags

    Private _LastCommittedSaveFormat As DMSDocumentSaveDialog.ScanSaveFormat
    Private _OCRAvailable As Boolean

    Private Const gcs_PARENTNODEIDNOTSET As String = "PARENTNODEIDNOTSET"


    Private _emandantenAkte As clsEMandantenAkteInterf
    Private _WebAdressen As Dictionary(Of Integer, String)

    Private m_bEAkteBtnOk As Boolean


    Private Const _RABOXDATAKEY_OTHERSCAPTION_ As String = "DefaultDestinationCaption"
    Private Const _RABOXDATAKEY_DEFAULTDESTINATIONCHECKED_ As String = "DefaultDestinationChecked"
    Private Const _RABOXDATAKEY_NACHRICHTENCHECKED_ As String = "NachrichtenChecked"
    Private Const _RABOXDATAKEY_DESTINATIONPATHSSELECTED_ As String = "DestinationPathsSelected"
    Private Const _RABOXDATAKEY_OTHERSPATH_ As String = "DefaultDestinationPath"

    Public Event ConvertFile As ConvertFileEventHandler
    Public Event PdfFileRequired As EventHandler(Of PdfFileRequiredEventArgs)


    Private _poolpath As String
    Private _sBetreffLable As String

    Private _bAuswahlErfolgEvent As Boolean
    Private _bAktNrNoEvent As Boolean
    Private _webAkteExists As Boolean
    Private _cmbDokStatusChanged As Boolean
    Private _MessageWindow As Form

    Private foreColorBrush As System.Drawing.SolidBrush
    Private BackColorBrush As System.Drawing.SolidBrush

    Private Const C_VERF_CAPTION As String = "Verfügung"
    Private Const C_NOTIZ_CAPTION As String = "Notiz"

    Private _xpbtn_EVersand_ID As Integer
    Private _bSendenAnEVersand As Boolean
    Private _xpbtn_Rotzettel_ID As Integer
    Private _bSendenAnRotzettel As Boolean
    Private _bmpChkEVersandOn As Bitmap
    Private _bmpChkEVersandOff As Bitmap
    Private _bmpChkRotzettelOn As Bitmap
    Private _bmpChkRotzettelOff As Bitmap

    Private _bmpSclip As Bitmap
    Private _bmpSclipOn As Bitmap
    Private _xpbtn_Sclip_ID As Integer
    Private Const C_SCLIP_FILE_PREFIX As String = "E-Akte_Sclip_SPDLG_"
    Private _sSclipFile2Save As String

    Private Const C_INI_SECTION_SPEICHERDIALOG As String = "Speicherdialog.Net"
    Private Const C_INI_KEY_KOSTENBLATT_CHECKED As String = "KostenblattChecked"

    Private _xpbtn_KostenBlatt_ID As Integer
    Private _bmpChkKostenBlattOn As Bitmap
    Private _bmpChkKostenBlattOff As Bitmap
    Private _bCallKostenBlatt As Boolean
    Private _eVersand As clsSendToEVersand

    ''' <summary>
    ''' In metadata-dialog mode the stamp panel and column are always hidden, and the method returns
    ''' before any other flag is checked.
    ''' </summary>
    Private Sub OnLoad_Eingangsstempel()
        If DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) Then
            pnlEingangStempel.Visible = False
            clmEingangsstempel.Visible = False
            Return
        End If

        ' Stamps stay hidden unless the ShowReceiptStampControls flag is set or RADat(283)
        ' contains "#60991"; either one enables them. With neither present and attachments shown,
        ' the grid's column headers are hidden as well.
        If Not DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowReceiptStampControls) AndAlso Not RARuntime.Instance.RADat(283).Contains("#60991") Then
            pnlEingangStempel.Visible = False
            clmEingangsstempel.Visible = False
            If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                grdAttachments.ColumnHeadersVisible = False
            End If
        Else
            ' The headers are blanked and the stamp column is bound to AttributeFileReceiptStamp.
            ' The select-all row's cell at index 2 is swapped for a plain text box cell, so that
            ' row gets no cell of the column's own type.
            If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
                clmSelected.HeaderText = String.Empty
                clmBemerkung.HeaderText = String.Empty
                clmEingangsstempel.HeaderText = String.Empty
                clmEingangsstempel.HeaderCell.SetBold(False)
                clmEingangsstempel.DataPropertyName = "AttributeFileReceiptStamp"
                grdAttachments.Rows(C_ATT_SELECT_ALL).Cells(2) = New DataGridViewTextBoxCell()
            End If
            lblFRWFStempel.Visible = ShouldShowFRWVStamps
            ' Button state is refreshed only after the stamp label's visibility has been set, so
            ' it sees the final layout.
            refreshButtonState()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for documents with RecordID 0 or below. If doc is already a DMSDocument, it is
    ''' used directly. Otherwise a temporary DMSDocument is built over doc and disposed by the Using
    ''' block once the path has been read.
    ''' </summary>
    Private Sub loadEingangsStempel(ByVal doc As DMSDocumentFields)
        If doc.RecordID > 0 Then
            Dim sStampFile As String = Nothing
            If TypeOf doc Is DMSDocument Then
                sStampFile = DirectCast(doc, DMSDocument).getAttributeFile(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
            Else
                Using dmsDoc As New DMSDocument(DataSource, doc)
                    sStampFile = dmsDoc.getAttributeFile(DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp)
                End Using
            End If
            ' An empty or missing stamp path means the document has no stamp, and nothing is
            ' attached.
            If Not String.IsNullOrEmpty(sStampFile) Then
                doc.addAttributeFileTmp(sStampFile, DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp, True)
            End If
        End If
    End Sub

    Private Sub addTmpFile2Delete(ByVal sFile As String)
        ' Empty results are skipped. For example, C:\Tmp\A.pdf and c:\tmp\a.pdf both become the
        ' single entry c:\tmp\a.pdf.
        Dim sFileLower As String = sFile.RANoNothing().ToLower()
        If Not String.IsNullOrEmpty(sFileLower) AndAlso Not _lstFile2Delete.Contains(sFileLower) Then
            _lstFile2Delete.Add(sFileLower)
        End If
    End Sub

End Class
