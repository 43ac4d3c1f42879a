' Collects the print settings of the frmDrucken2017 dialog and hands them on as a
' printword.Druckparameter2017 object. HoleDruckparameter reads the dialog's text boxes, check
' boxes, picture buttons and combo boxes into its ByRef result, deriving combined values such as
' duplex, fax mode, page range and zoom along the way. Some settings are not held in controls but
' in the oDruckschemen object, which the private Anlage properties read and write, so that object
' has to be assigned before those properties or HoleDruckparameter are used. Write-only properties
' let a caller pass values into the form's own fields.
Imports Selvolio.Office.Scanmodul
Imports tessnet2
Imports talrevik.tvp.com.modContainerInfoOld
Imports talrevik.central.global.definitions
Imports galvolin.common.contracts

Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

#Region " Deklarationen und Konstanten "

    Public WithEvents lblAnlagen As System.Windows.Forms.Label
    Public WithEvents lblKurzbrief As System.Windows.Forms.Label
    Public WithEvents lblGrussformel As System.Windows.Forms.Label
    Public WithEvents chkRASaveDD2 As galvolin.ui.XPCheckButton
    Public WithEvents chkRASaveText2 As galvolin.ui.XPCheckButton
    Public WithEvents cbRotzettel As System.Windows.Forms.CheckBox
    Public WithEvents cbEVersand As System.Windows.Forms.CheckBox
    Public WithEvents chkSofortnachricht As galvolin.ui.XPCheckButton

    Public Event OnCenterDialog As OnCenterDialogEventHandler

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in the partial class can react to its events; it
    ''' also backs the four Anlage properties and supplies the fax printer.
    ''' </summary>
    Private WithEvents oDruckschemen As printword.DruckschemenVerwaltung
    Private WithEvents oTimer As Timer
    Private WithEvents oTimerValidate As Timer


#End Region

    ''' <summary>
    ''' Write-only: the value is just stored in sAdressNummer and cannot be read back through this
    ''' property.
    ''' </summary>
    WriteOnly Property AdressNummer As String
        Set(value As String)
            sAdressNummer = value
        End Set
    End Property

    WriteOnly Property AltGrFunktions As Boolean
        Set(value As Boolean)
            bAltGrFkt = value
        End Set
    End Property

    Public Property DMSDocFlds As bu.dms.Data.DMSDocumentFields
        Get
            Return oDMSDocFlds
        End Get
        Set(value As bu.dms.Data.DMSDocumentFields)
            oDMSDocFlds = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to oDruckschemen, so the flag lives in the scheme object rather than
    ''' in the form; the same holds for the next three properties.
    ''' </summary>
    Private Property AnlageBemerkung As Boolean
        Get
            Return oDruckschemen.AnlageBemerkungAlsStempel
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlageBemerkungAlsStempel = value
        End Set
    End Property


    Private Property AnlageEinPDF As Boolean
        Get
            Return oDruckschemen.AnlageGesammeltEinePDF
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlageGesammeltEinePDF = value
        End Set
    End Property

    Private Property AnlageImmerPDF As Boolean
        Get
            Return oDruckschemen.AnlagenImmerPDF
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlagenImmerPDF = value
        End Set
    End Property

    Private Property AnlageWieOriginal As Boolean
        Get
            Return oDruckschemen.AnlageWieOriginal
        End Get
        Set(value As Boolean)
            oDruckschemen.AnlageWieOriginal = value
        End Set
    End Property

    ' Avois-Id 105950
    ' Property zum Setzen des übergebenen Sclip Dateinamens
    Public Property SclipFileName() As String
        Get
            Return msSclipFileName
        End Get
        Set(value As String)
            msSclipFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Fills oResult field by field from the current dialog state; because it is ByRef and not
    ''' recreated, values the caller set beforehand, such as iSeitenanzahl, stay unless overwritten
    ''' here.
    ''' </summary>
    Private Sub HoleDruckparameter(ByRef oResult As printword.Druckparameter2017)

        ' Entry is traced only under the TVP debug flag, the exit at the end only under TVPDetail.
        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP) Then oXPTrace.Monitor("HoleDruckparameter")

        With oResult
            ' Val returns 0 for empty or non-numeric text, so a blank range field yields page 0.
            .iVonSeite = Val(txtDruckbereichVon.Text)
            .iBisSeite = Val(txtDruckbereichBis.Text)
            ' A last page equal to the page count already in oResult is stored as 0, meaning
            ' open-ended; for example with iSeitenanzahl 5, a range of 1 to 5 becomes 1 and 0.
            If .iBisSeite = .iSeitenanzahl Then .iBisSeite = 0

            ' Continuing the example, 1 and 0 gives True, while 2 and 0 or 1 and 3 give False; a
            ' blank end field also gives 0 and so counts as all pages when starting at 1.
            .bAlleSeiten = (.iVonSeite = 1 And .iBisSeite = 0)

            .bAufdruckAbschrift = chkAufdruckAbschrift.Checked
            .bAufdruckBegAbschrift = chkAufdruckBeglaubigteAbschrift.Checked
            .bAufdruckOrigin = chkAufdruckOriginal.Checked

            .bDuplexS1Original = chkOriginalDuplexS1.Checked
            .bDuplexS1Abschrift = chkAbschriftDuplexS1.Checked
            .bDuplexS1LAbschrift = chkLAbschriftDuplexS1.Checked

            .bDuplexFOriginal = chkOriginalDuplexF.Checked
            .bDuplexFAbschrift = chkAbschriftDuplexF.Checked
            .bDuplexFLAbschrift = chkLAbschriftDuplexF.Checked

            ' Each combined duplex flag is True only when both the S1 and the F duplex box of that
            ' copy type are checked.
            .bDuplexOriginal = .bDuplexS1Original AndAlso .bDuplexFOriginal
            .bDuplexAbschrift = .bDuplexS1Abschrift AndAlso .bDuplexFAbschrift
            .bDuplexLAbschrift = .bDuplexS1LAbschrift AndAlso .bDuplexFLAbschrift

            ' Fax with print checked counts as additional fax, fax without print as fax of the
            ' original; with fax unchecked both flags are False.
            .bFaxZusätzlich = chkFax.Checked And chkDruck.Checked
            .bFaxOriginal = chkFax.Checked And Not chkDruck.Checked

            .bMarkierungLABschrift = PictureButtonIsChecked(btnMarkLA)
            .bSignetLAbschrift = PictureButtonIsChecked(btnSignLA)
            .bSignetAbschrift = PictureButtonIsChecked(btnSignA)
            .bSignetOriginal = PictureButtonIsChecked(btnSignO)


            .iAnzAbschrift = Val(txtAnzahlAbschrift.Text)
            .iAnzBegAbschrift = Val(txtAnzahlBeglaubigteAbschrift.Text)
            .iAnzFreiAbschrift = Val(txtAnzahlAbschriftFrei.Text)
            .iAnzOrig = Val(txtAnzahlOriginal.Text)
            .iAnzLAbschrift = Val(txtAnzahlLAbschrift.Text)
            .iAnzEntwurf = Val(txtAnzahlEntwurf.Text)

            'Prüfen, ob erste Leerzeile ausgewählt ist (value = string.empty)
            If cmbAufdruckAbschrift.SelectedIndex = 0 Then
                .strAufdruckFreiAbschrift = String.Empty
            Else
                .strAufdruckFreiAbschrift = IIf(cmbAufdruckAbschrift.Enabled,
                                            cmbAufdruckAbschrift.Text, String.Empty).ToString
            End If

            'Prüfen, ob erste Leerzeile ausgewählt ist (value = string.empty)
            If cmbAufdruckLAbschrift.SelectedIndex = 0 Then
                .strAufdruckLAbschrift = String.Empty
            Else
                .strAufdruckLAbschrift = cmbAufdruckLAbschrift.Text
            End If

            .strDruckerAbschrift = cmbDruckerAbschrift.Text
            .strDruckerLAbschrift = cmbDruckerLAbschrift.Text
            .strDruckerOriginal = cmbDruckerOriginal.Text

            .strSchachtFAbschrift = cmbSchachtFolgeAbschrift.Text
            .strSchachtFLAbschrift = cmbSchachtFolgeLAbschrift.Text
            .strSchachtFOriginal = cmbSchachtFolgeOriginal.Text
            .strSchachtS1Abschrift = cmbSchachtS1Abschrift.Text
            .strSchachtS1LAbschrift = cmbSchachtS1LAbschrift.Text
            .strSchachtS1Original = cmbSchachtS1Original.Text

            .bVersandPDFFile = chkEMailPDF.Checked
            .bVersandTextFile = chkEMailText.Checked
            .bVersandMitKurzbrief = chkEMailKB.Checked

            .bDruckMitKurzbrief = chkKBdruck.Checked
            .bChkZustellAnschreiben = chkAutoZustell.Checked
            .bChkEB = chkEB.Checked
            .bZA2Fach = optZA2.Checked
            .bEBrief = chkEBrief.Checked
            .bEBriefOriginal = chkEBriefOriginal.Checked
            .bEBriefPDF = chkEBriefNew.Checked
            .bSignaturmappe = chkSignaturmappe.Checked
            .bBEA = chkBeA.Checked

            ' With a single page both zoom factors are forced to 1, whatever zoom boxes are
            ' checked.
            If miAnzahlSeiten = 1 Then
                .iZoomOriginal = 1
                .iZoomAbschriften = 1
            Else
                ' Factor 2 takes precedence over 4 if both boxes are checked; neither checked
                ' gives 1.
                If XpChkZoomO2.Checked Then
                    .iZoomOriginal = 2
                ElseIf XpChkZoomO4.Checked Then
                    .iZoomOriginal = 4
                Else
                    .iZoomOriginal = 1
                End If
                If XpChkZoomA2.Checked Then
                    .iZoomAbschriften = 2
                ElseIf XpChkZoomA4.Checked Then
                    .iZoomAbschriften = 4
                Else
                    .iZoomAbschriften = 1
                End If
            End If

            .oAnlagen = listAnlagen

            'Default zu Beginn
            .bChangeAttachmentsToPDF = False

            ' bzw. später aus Druckschema prüfen, ob Anlagen als PDF konvertiert
            ' werden sollen, allerdings soll die Downwards-Kompatibilität erhalten
            ' bleiben.

            .bAnlagenGesammelt = Me.AnlageEinPDF
            ' These values come through the properties that read oDruckschemen, so it has to be
            ' set at this point; bChangeAttachmentsToPDF replaces the False default set above.
            .bAnlagenstempelBemerkung = Me.AnlageBemerkung
            .bChangeAttachmentsToPDF = Me.AnlageImmerPDF
            .bAnlageOriginal = Me.AnlageWieOriginal
            .bAnlagenSortierfunktion = useSortFunction
            .bAnlagenMitNullbeginnen = startSortWithZero

            ' Saving and e-file flags are reset on every call and printing is switched on, so any
            ' other values have to be set on oResult after this method returns.
            .bDokumentSpeichern = False
            .bChkEAkte = False
            .bDokumentSpeicherText = False
            .bTextUndAnlageZusammenPDF = False
            .bChkDrucken = True
            ' With no scheme object the fax printer falls back to Nothing instead of reading
            ' oDruckschemen.
            If Not oDruckschemen Is Nothing Then
                .sFaxdrucker = oDruckschemen.Faxdrucker
            Else
                .sFaxdrucker = Nothing
            End If
            .sAktennummer = msAktennummer

            .oZusatzanschreiben = oZusatzschreiben



        End With

        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVPDetail) Then oXPTrace.Monitor("HoleDruckparameter")
    End Sub

End Class
