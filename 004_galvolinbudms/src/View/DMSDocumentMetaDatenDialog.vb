Imports galvolin.bu.dms.Data

Namespace View

    ''' <summary>
    ''' Kapselt den Aufruf des DMSDocumentSaveFileDialogs, zum Aufruf als Meatadaten-Dialog
    ''' </summary>
    Public Class DMSDocumentMetaDatenDialog

        Public Sub New(ByVal dmsdoc As DMSDocumentFields)
            _TheDocument = dmsdoc
            ' Takes a snapshot of Bemerkung when the dialog is built, readable as
            ' TheOrigBemerkung. Later edits to dmsdoc do not change it. A Nothing dmsdoc throws
            ' here.
            _TheOrigBemerkung = dmsdoc.Bemerkung
        End Sub

        Public Property WindowTitle As String = "Dokument-Metadaten"
        ''' <summary>
        ''' Datums-Steuerelement gemäß FRA 02/259 ggf. verstecken
        ''' </summary>
        Public Property HideDateControl As Boolean = False
        Public Property AllowEditAktenNummer As Boolean = False
        Public Property NoAutoSaveOnOK As Boolean = False

        ''' <summary>
        ''' Gemäß FRA 0/254 soll der Scan-Tiger "Email-Betreff" als Bemerkung
        ''' in den Import-Dialog übernehmen
        ''' </summary>
        Public Property chkUseEmailSubjectVisible As Boolean = False
        ''' <summary>
        ''' und wer diese Funktionalität nutzen will, der kann den Titel selbst festlegen
        ''' </summary>
        Public Property chkUseEMailSubjectTitle As String = "Bemerkung aus E-Mail-Betreff:"
        ''' <summary>
        ''' Gemäß FRA 0/259 ist die Verwendung des Email-Betreffs standardmäßig ausgewählt
        ''' </summary>
        Public Property UseEmailSubjectChecked As Boolean = True

        Private _TheDocument As DMSDocumentFields = Nothing
        Public ReadOnly Property TheDocument() As DMSDocumentFields
            Get
                Return _TheDocument
            End Get
        End Property

        Public Property UseDMSSubFolder As Boolean = False
        Friend ReadOnly Property TheOrigBemerkung() As String = String.Empty

        Public Function showDialog() As DialogResult
            ' The flags combine with Or. ShowAsDokumentMetaDatenDialog is always added, and
            ' HideDateControl only on request.
            Dim options As DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags = DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.DefaultView
            options = options Or DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog
            If Me.HideDateControl Then
                options = options Or DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideDateControl
            End If

            ' Only an unset flag is derived. An explicit True is kept. The derived value stays on
            ' this object after the call.
            If Me.UseDMSSubFolder = False Then
                Me.UseDMSSubFolder = Me.chkUseEmailSubjectVisible AndAlso Me.NoAutoSaveOnOK
            End If

            Dim f As New DMSDocumentSaveDialog()
            ' Passes this wrapper so the save dialog can read the options above.
            f.MetaDatenDialogOption = Me
            Return f.ShowDialog(TheDocument, options)
        End Function

    End Class
End Namespace
