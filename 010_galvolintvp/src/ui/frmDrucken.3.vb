' Sets up the print dialog before it is shown. InitFormular reads document variables and numbered
' parameters, and from them builds the oControls array, the window title, the high-DPI layout and
' the iSaveModiPoss flags. It then moves and enables controls, runs InitDrucker, InitCombos and
' LeseDruckschemata, and finally applies a named Druckschema if one is given. The DDSpeichern and
' EAkteSpeichern helpers read or set either the chkSend or the chkSave checkboxes, depending on
' mbLogik2016. AnlagedateienEintragen turns the sAnlagedateien string into the Egvp1 command
' string, and TabControl1_DrawItem paints the tab headers itself.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports talrevik.business.datenexport.crypt.AESCrypt
Imports talrevik.business.windowsdatamanager.clsrecipientcache
Imports talrevik.central.common.xml
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports talrevik.central.user.interface.components
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.Extensions
Imports galvolin.common.ramain
Imports galvolin.common.Selvolio
Imports talrevik.ebeis.soap
Imports galvolin.tvp.datenmodell
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports Selvolio.Central.Documents.Channels
Imports Selvolio.Legacy.Interface
Imports Selvolio.OfficeControls
Imports talrevik.business.documentmanager.dataservices
Imports System.Security
Imports talrevik.business.stammdaten
Imports talrevik.central.trace
Imports System.Threading
Imports System.Xml.XPath
Imports talrevik.business.datenexport

Namespace ui
Partial Class frmDrucken
    Inherits Form

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Die Objektreferenzen und Variablen initialisieren.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub InitFormular()
        Dim sContext As String
        Dim sAdressNr_1 As String ' Adressnummer des Versandkontakts
        Dim sAdressnummer As String ' Adressnummer des Vorgangs (bestimmt z.B. Abkürzungsverzeichnis f. Versendeprozess)
        Dim iAktivDMS As Integer


        ' The two arrays differ only in the send-text and send-PDF slots: the "2" checkboxes are
        ' used when parameter 20202 is active. Every other slot, including the two Nothing
        ' placeholders, keeps the same index in both variants.
        If Helper.AufParameterAktiv(20202, 0) Then 'ERV
            oControls = {cmbDruckschema, txtAnzahlOriginal, chkAufdruckOriginal, txtAnzahlBeglaubigteAbschrift, chkAufdruckBeglaubigteAbschrift, txtAnzahlAbschrift, chkAufdruckAbschrift, txtAnzahlAbschriftFrei, cmbAufdruckAbschrift,
                 Nothing, Nothing, txtAnzahlEntwurf, txtAnzahlLAbschrift, cmbAufdruckLAbschrift, chkDokumentSpeichern, radDruckenAlleSeiten, radDruckenSeitenbereich, txtDruckbereichVon, txtDruckbereichBis, chkSignetOriginal, cmbDruckerOriginal,
                 cmbSchachtS1Original, cmbSchachtFolgeOriginal, chkOriginalDuplex, chkOriginalDuplexS1, chkOriginalDuplexF, chkSignetAbschrift,
                 cmbDruckerAbschrift, cmbSchachtS1Abschrift, cmbSchachtFolgeAbschrift, chkAbschriftDuplex, chkAbschriftDuplexS1, chkAbschriftDuplexF,
                 chkSignetLAbschrift, chkMarkLAbschrift, cmbDruckerLAbschrift, cmbSchachtS1LAbschrift, cmbSchachtFolgeLAbschrift, chkLAbschriftDuplex, chkLAbschriftDuplexS1, chkLAbschriftDuplexF,
                 chkFaxZusätzlich, chkVersandText2, chkVersandPDF2, chkSignaturmappe, chkAnlageGesammelt, chkAnlagestempelBemerkung, 'neuer EVersandreiter
                radAnlageOriginal, radAnlageAbschrift}
        Else
            oControls = {cmbDruckschema, txtAnzahlOriginal, chkAufdruckOriginal, txtAnzahlBeglaubigteAbschrift, chkAufdruckBeglaubigteAbschrift, txtAnzahlAbschrift, chkAufdruckAbschrift, txtAnzahlAbschriftFrei, cmbAufdruckAbschrift,
                 Nothing, Nothing, txtAnzahlEntwurf, txtAnzahlLAbschrift, cmbAufdruckLAbschrift, chkDokumentSpeichern, radDruckenAlleSeiten, radDruckenSeitenbereich, txtDruckbereichVon, txtDruckbereichBis, chkSignetOriginal, cmbDruckerOriginal,
                 cmbSchachtS1Original, cmbSchachtFolgeOriginal, chkOriginalDuplex, chkOriginalDuplexS1, chkOriginalDuplexF, chkSignetAbschrift,
                 cmbDruckerAbschrift, cmbSchachtS1Abschrift, cmbSchachtFolgeAbschrift, chkAbschriftDuplex, chkAbschriftDuplexS1, chkAbschriftDuplexF,
                 chkSignetLAbschrift, chkMarkLAbschrift, cmbDruckerLAbschrift, cmbSchachtS1LAbschrift, cmbSchachtFolgeLAbschrift, chkLAbschriftDuplex, chkLAbschriftDuplexS1, chkLAbschriftDuplexF,
                 chkFaxZusätzlich, chkVersandText, chkVersandPDF, chkSignaturmappe, chkAnlageGesammelt, chkAnlagestempelBemerkung, 'neuer EVersandreiter
                radAnlageOriginal, radAnlageAbschrift}
        End If

        ' The normalised file number in sContext is reused later for the title, the Mandant e-mail
        ' lookup, chkSendMandKB and the Egvp1 command string. When it is empty, each of those
        ' steps is skipped or disabled.
        sContext = clsTVFunktionen.wrGetDokumentVariable("Aktennummer")
        sContext = Helper.SepariereAktennummer(sContext)
        If Not String.IsNullOrEmpty(sContext) Then Me.Text = Me.Text & " zu Akte " & sContext

        ' The shortcut shown in the title depends on clsTVFunktionen.bAltGr(): when it returns
        ' True the hint reads Strg+#, otherwise AltGr+#.
        If clsTVFunktionen.bAltGr() Then
            Me.Text = Me.Text & " (Strg+#)"
        Else
            Me.Text = Me.Text & " (AltGr+#)"
        End If

        ' The schema list is emptied here so that LeseDruckschemata, called later in this method,
        ' starts from an empty collection.
        oDruckschemata.Clear()

        ' The icon variant is chosen when parameter 60024 is inactive, or when the screen runs at
        ' 144 DPI with parameter 60023 active. The block below tests the same DPI condition.
        Icon = Helper.GetActualIconWord(Not Helper.AufParameterAktiv(60024, 0) OrElse (CreateGraphics.DpiX = 144 AndAlso Helper.AufParameterAktiv(60023, 0)))

        ' At 144 DPI (1.5 times the standard 96) with parameter 60023 active, the form is scaled
        ' by 1.3 in both directions. Every control listed below gets its font enlarged by 3.2
        ' points, for example from 8.25 pt to 11.45 pt.
        If CreateGraphics.DpiX = 144 AndAlso Helper.AufParameterAktiv(60023, 0) Then
            Dim scaleFactor As New SizeF(1.3F, 1.3F)
            Me.Scale(scaleFactor)
            Dim oCtrls() As Control =
                         {Me.TabControl1, TabDrucken, TabAnlagen, TabEVersand, GroupBox1, cmbDruckschema, btnDruckschemaNeu, btnDruckschemaSpeichern, GroupBox2, txtAnzahlOriginal, txtAnzahlBeglaubigteAbschrift, txtAnzahlAbschrift, txtAnzahlAbschriftFrei, txtAnzahlEntwurf, txtAnzahlLAbschrift, Label1, Label2, Label3, Label4, Label6, Label8, chkAufdruckOriginal, chkAufdruckBeglaubigteAbschrift,
                          chkAufdruckAbschrift, cmbAufdruckAbschrift, Label7, cmbAufdruckLAbschrift, GroupBox4, chkDokumentSpeichern, chkSaveEAkte, chkSaveDruckdatei, radDruckenAlleSeiten, radDruckenSeitenbereich, txtDruckbereichVon, txtDruckbereichBis, Label27, GroupBox3, Label10, Label11, chkSignetOriginal, Label14, cmbDruckerOriginal, chkOriginalDuplex, lblOriginalSchachtS1, cmbSchachtS1Original,
                          chkOriginalDuplexS1, lblOriginalSchachtF, cmbSchachtFolgeOriginal, chkOriginalDuplexF, Label16, Label15, Label18, Label17, chkSignetAbschrift, chkSignetLAbschrift, cmbDruckerAbschrift, chkAbschriftDuplex, cmbSchachtS1Abschrift, chkAbschriftDuplexS1, lblAbschriftSchachtF, cmbSchachtFolgeAbschrift, chkAbschriftDuplexF, Label26, Label25, chkMarkLAbschrift,
                          cmbDruckerLAbschrift, lblLAbschriftSchachtS1, chkLAbschriftDuplex, lblAbschriftSchachtS1, cmbSchachtS1LAbschrift, chkLAbschriftDuplexS1, lblLAbschriftSchachtF, cmbSchachtFolgeLAbschrift, chkLAbschriftDuplexF, chkAnlagestempelBemerkung, chkAnlageGesammelt, radAnlageOriginal,
                          radAnlageAbschrift, GrpERV, chkSignaturmappe, chkRAepost, GroupBox7, chkVersandText, chkVersandPDF, GroupBox8, chkFaxZusätzlich, GrpDateibehandlung, chkChngAttachToPDF, chkEinePDF, XpsAbschluss1}
            For Each oCtrl As Control In oCtrls
                oCtrl.Font = New Font(oCtrl.Font.Name, oCtrl.Font.Size + 3.2F, oCtrl.Font.Style)
            Next

            ' Unlike the listed controls, the toolbar font shrinks by 0.95 pt and the Egvp1 font
            ' by 3.0 pt.
            Dim oToolBarCtrls() As Control = {XpToolBar1}
            For Each oCtrl As Control In oToolBarCtrls
                oCtrl.Font = New Font(oCtrl.Font.Name, oCtrl.Font.Size - 0.95F, oCtrl.Font.Style)
            Next

            Dim oToolBarCtrls2() As Control = {Egvp1}
            For Each oCtrl As Control In oToolBarCtrls2
                oCtrl.Font = New Font(oCtrl.Font.Name, oCtrl.Font.Size - 3.0F, oCtrl.Font.Style)
            Next

            ' The event is raised only after scaling has changed the form size, so a listener
            ' receives the already resized form.
            RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(Me))

            ' Image scaling is switched off so these two toolstrip images keep their native pixel
            ' size on the enlarged form.
            ToolStripEinstellungen.ImageScaling = ToolStripItemImageScaling.None
            ToolStripDropDownButton1.ImageScaling = ToolStripItemImageScaling.None

            ' Under high DPI the new-schema button moves up 4 px, and the save button becomes a
            ' flat 30x30 button with the 32x32 save image.
            btnDruckschemaNeu.Location = New Point(btnDruckschemaNeu.Location.X, btnDruckschemaNeu.Location.Y - 4)
            btnDruckschemaSpeichern.Style = galvolin.ui.XPButton.BtnStyle.Flat
            btnDruckschemaSpeichern.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Diskette
            btnDruckschemaSpeichern.Image = My.Resources.speichern_32x32_Image
            btnDruckschemaSpeichern.Size = New Size(30, 30)
        End If

        ' iSaveModiPoss is a set of Save_Modi_Poss flags. It starts at NONE, gains EAKTE when
        ' Helper.KeineEAkteImDatenpool(False) returns False, and gains DD further down. Later
        ' steps test single flags with And and compare the whole value with NONE and BOTH.
        iSaveModiPoss = Save_Modi_Poss.SAVE_MODE_NONE
        If Helper.KeineEAkteImDatenpool(False) = False Then iSaveModiPoss = Save_Modi_Poss.SAVE_MODE_EAKTE

        ' mbLogik2016 must be assigned before any DDSpeichern or EAkteSpeichern helper runs,
        ' because those helpers use it to pick which checkbox to touch.
        mbLogik2016 = Helper.AufParameterAktiv(70066, 0)
        ' In this mode the three save checkboxes are hidden. The page-range controls move up by
        ' the gap between radDruckenAlleSeiten and chkDokumentSpeichern, and GroupBox4 shrinks by
        ' the same gap. grpSpeichern then takes GroupBox4's old place on the first tab, and
        ' GroupBox4 moves below it with a 6 px margin.
        If mbLogik2016 Then
            chkSaveEAkte.Visible = False
            chkSaveDruckdatei.Visible = False
            chkDokumentSpeichern.Visible = False

            Dim dblDelta As Integer = radDruckenAlleSeiten.Top - chkDokumentSpeichern.Top
            radDruckenAlleSeiten.Location = New Point(radDruckenAlleSeiten.Location.X, radDruckenAlleSeiten.Location.Y - dblDelta)
            radDruckenSeitenbereich.Location = New Point(radDruckenSeitenbereich.Location.X, radDruckenSeitenbereich.Location.Y - dblDelta)
            txtDruckbereichVon.Location = New Point(txtDruckbereichVon.Location.X, txtDruckbereichVon.Location.Y - dblDelta)
            Label27.Location = New Point(Label27.Location.X, Label27.Location.Y - dblDelta)
            txtDruckbereichBis.Location = New Point(txtDruckbereichBis.Location.X, txtDruckbereichBis.Location.Y - dblDelta)
            GroupBox4.Height -= dblDelta

            grpSpeichern.Parent = TabControl1.TabPages(0)
            grpSpeichern.Location = GroupBox4.Location
            GroupBox4.Location = New Point(GroupBox4.Location.X, GroupBox4.Location.Y + grpSpeichern.Height + 6)

            ' This is the net extra height: grpSpeichern plus the 6 px margin, minus the gap
            ' already reclaimed. For example, an 80 px group and a 20 px gap give 66 px, so the
            ' attachment controls move down by 66 and the form and GroupBox3 each grow by 66.
            dblDelta = grpSpeichern.Height + 6 - dblDelta
            chkAnlagestempelBemerkung.Location = New Point(chkAnlagestempelBemerkung.Location.X, chkAnlagestempelBemerkung.Location.Y + dblDelta)
            chkAnlageGesammelt.Location = New Point(chkAnlageGesammelt.Location.X, chkAnlageGesammelt.Location.Y + dblDelta)
            radAnlageOriginal.Location = New Point(radAnlageOriginal.Location.X, radAnlageOriginal.Location.Y + dblDelta)
            radAnlageAbschrift.Location = New Point(radAnlageAbschrift.Location.X, radAnlageAbschrift.Location.Y + dblDelta)

            Me.Height = Me.Height + dblDelta
            GroupBox3.Height = GroupBox3.Height + dblDelta

            ' Without a file number, chkSendMandKB cannot be used in this mode.
            If String.IsNullOrEmpty(sContext) Then
                chkSendMandKB.Enabled = False
            End If
        End If


        ' Speichermodus festlegen: EAkte, Druckdatei
        iAktivDMS = CInt(RARuntime.Instance.RAGetActiveDMSModes())
        ' The DD flag is added only when the bit with value 4 is set in the active DMS modes and
        ' Helper.KeinDruckdateispeichern() returns False.
        If (iAktivDMS And 4) <> 0 AndAlso Not Helper.KeinDruckdateispeichern() Then
            iSaveModiPoss = iSaveModiPoss Or Save_Modi_Poss.SAVE_MODE_DD
        End If

        ' With parameter 60024 active the background turns white, and the help button is hidden
        ' when Helper.IsRMMobilBox() returns True.
        If Helper.AufParameterAktiv(60024, 0) Then
            Me.BackColor = System.Drawing.Color.White
            If Helper.IsRMMobilBox() Then XpToolBar1.Button(galvolin.ui.BtnIds.idHilfe).Visible = False
        End If

        ' sAdressnummer drives the ERV address check outside the 20202 branch. sAdressNr_1 drives
        ' that check inside the branch and the Mandant e-mail lookup.
        sAdressnummer = clsTVFunktionen.wrGetDokumentVariable("Adressnummer")
        sAdressNr_1 = clsTVFunktionen.wrGetDokumentVariable("AdressNrV") ' Adressnummer

        If String.IsNullOrEmpty(sAdressNr_1) Then sAdressNr_1 = sAdressnummer 'Wenn AdressNrV leer => Versandkontakt Auftraggeber

        If Helper.AufParameterAktiv(20202, 0) Then 'ERV
            ' GroupBox7 is replaced by grpAbschrift2, which moves to the third tab.
            ' GrpDateibehandlung and GroupBox8 shift by the height difference between the two
            ' groups; for example, 120 px against 80 px shifts them down 40 px.
            Dim diff = grpAbschrift2.Height - GroupBox7.Height
            GrpDateibehandlung.Location = New Point(GrpDateibehandlung.Location.X, GrpDateibehandlung.Location.Y + diff)
            GroupBox8.Location = New Point(GroupBox8.Location.X, GroupBox8.Location.Y + diff)
            GroupBox7.Visible = False
            grpAbschrift2.Parent = TabControl1.TabPages(2)

            ' Val reads the leading digits of the address number, and an empty or non-numeric
            ' value gives 0. A count of 0 disables the Mandant, text-block and greeting combos,
            ' clears their selection and disables all three E-Brief options. With exactly one
            ' entry, the iWert3 of its ItemData is cast to a DocumentChannel, and the options are
            ' disabled only when HakNenVersandwegAn returns True for it.
            Dim iAnz As Integer = LiesMandantenEMails(sContext, CInt(Val(sAdressNr_1)))
            If iAnz = 0 Then
                'Es liegen keinerlei Kommunikationsdaten vor. Leider können E-Brief oder
                '   E-Mail (Textverarbeitung) /Fax (E-Mail-Programm) nicht angeboten werden.
                cmbMandanten.Enabled = False
                cboTextbaustein.SelectedIndex = -1
                cboTextbaustein.Enabled = False
                cboGrussformel.SelectedIndex = -1
                cboGrussformel.Enabled = False
                optEBrief1.Enabled = False
                optEBrief2.Enabled = False
                optEBrief3.Enabled = False
            ElseIf iAnz = 1 AndAlso HakNenVersandwegAn(CType(CType(modExtensions.CboItem(cmbMandanten, 0).ItemData, Helper.WerteListe).iWert3, DocumentChannel)) Then
                optEBrief1.Enabled = False
                optEBrief2.Enabled = False
                optEBrief3.Enabled = False
            End If
        End If

        ' Reiter "Nachverfolgung" nicht aufrufen
        TabControl1.TabPages.RemoveAt(3)

        ' The flag is True only when parameter 20043 is active and RADat(670) contains "K". It is
        ' False in every other case.
        mbGEohneAktenretent = False
        If Helper.AufParameterAktiv(20043, 0) Then ' Gesetzliche Ermächtigung ohne Aktenretent
            mbGEohneAktenretent = RARuntime.Instance.RADat(670).Contains("K")
        End If

        ' In both branches chkRAepost is preset from RADat(642) containing "L" only when it and
        ' chkSignaturmappe are both enabled. Outside the ERV branch, chkRAepost is enabled when
        ' RAlHwnd32ra is non-zero or Helper.TestRMXRunning("") returns True.
        If Helper.AufParameterAktiv(20202, 0) Then  'ERV
            chkRAepost.Enabled = True 'func reicht, da immer an gleichem Server
            chkSignaturmappe.Enabled = Helper.CheckAdresseERV(sAdressNr_1, oXPTrace, Nothing)
            If chkRAepost.Enabled And chkSignaturmappe.Enabled Then
                chkRAepost.Checked = RARuntime.Instance.RADat(642).Contains("L")
            End If
        Else
            chkSignaturmappe.Enabled = Helper.CheckAdresseERV(sAdressnummer, oXPTrace, Nothing)
            chkRAepost.Enabled = ((RARuntime.Instance.RAlHwnd32ra <> 0) Or Helper.TestRMXRunning(""))
            If chkRAepost.Enabled AndAlso chkSignaturmappe.Enabled Then chkRAepost.Checked = RARuntime.Instance.RADat(642).Contains("L")
        End If

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("Init Druck", "SaveModi= " & iSaveModiPoss.ToString)

        ' With no save mode, every save checkbox is disabled, hidden and unchecked, so nothing can
        ' be saved from this dialog.
        If iSaveModiPoss = Save_Modi_Poss.SAVE_MODE_NONE Then
            chkDokumentSpeichern.Enabled = False
            chkDokumentSpeichern.Visible = False
            chkDokumentSpeichern.Checked = False

            chkSaveEAkte.Visible = False
            chkSaveEAkte.Enabled = False
            chkSaveDruckdatei.Enabled = False
            chkSaveDruckdatei.Visible = False

            chkSaveEAkte.Checked = False
            chkSaveDruckdatei.Checked = False
        Else
            ' Without the DD flag, the main checkbox reads "Dokument archivieren" and the
            ' print-file option is disabled, unchecked and hidden. Outside mbLogik2016, the e-file
            ' option is also forced on, locked and hidden, so archiving always targets the e-file.
            If (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = 0 Then
                chkDokumentSpeichern.Text = "Dokument archivieren"
                DDSpeichernAblen(False)
                Call DDSpeichernSetCheck(False)
                chkSaveDruckdatei.Visible = False
                If Not mbLogik2016 Then
                    EAkteSpeichernAblen(False)
                    chkSaveEAkte.Checked = True
                    chkSaveEAkte.Visible = False
                End If
            ElseIf (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_EAKTE) = 0 Then
                chkSaveEAkte.Visible = False
                chkSaveEAkte.Enabled = False
                chkSaveDruckdatei.Enabled = False
                chkSaveDruckdatei.Visible = False
                chkSaveEAkte.Checked = False
                chkSaveDruckdatei.Checked = True
            Else
                ' When both modes are possible and mbGEohneAktenretent is set, the e-file option
                ' is locked in the checked state.
                If mbGEohneAktenretent And Not mbLogik2016 Then
                    EAkteSpeichernAblen(False)
                    chkSaveEAkte.Checked = True
                End If
            End If

            ' When the EAKTE flag is present, mbGEohneAktenretent is set and mbLogik2016 is off,
            ' saving is forced on and cannot be unticked. The LAbschrift count and imprint
            ' controls are disabled in that case.
            If mbGEohneAktenretent And Not mbLogik2016 And (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_EAKTE) = Save_Modi_Poss.SAVE_MODE_EAKTE Then
                chkDokumentSpeichern.Checked = True
                chkDokumentSpeichern.Enabled = False
                txtAnzahlLAbschrift.Enabled = False
                cmbAufdruckLAbschrift.Enabled = False
            End If
        End If

        ' These three calls run after the save controls are settled. A schema named in
        ' sBKDrkSchema is applied only after all three have run.
        InitDrucker()
        InitCombos()
        LeseDruckschemata()

        ' Aufdruck der Abschrift
        If clsTVFunktionen.PrüfeAufAbschriftenPlatzhalter() Is Nothing Then
            ' When PrüfeAufAbschriftenPlatzhalter returns Nothing, no imprint option stays
            ' enabled.
            chkAufdruckOriginal.Enabled = False
            chkAufdruckBeglaubigteAbschrift.Enabled = False
            chkAufdruckAbschrift.Enabled = False
            cmbAufdruckAbschrift.Enabled = False
            cmbAufdruckLAbschrift.Enabled = False
        End If

        ' The management right checked here also controls the delete and rename menu items, so all
        ' three schema actions are enabled or disabled together.
        btnDruckschemaNeu.Enabled = HatErDasVerwalterRecht("InitFormular")
        DruckschemaLöschenToolStripMenuItem.Enabled = btnDruckschemaNeu.Enabled
        DruckschemaUmbenennenToolStripMenuItem.Enabled = btnDruckschemaNeu.Enabled

        ' #C270
        If iTVModus = TV_Modus.TV_MODUS_LIBREOFFICE Then
            ' The fax option needs a non-empty fax printer entry in sIniFile. LibreOffice mode
            ' reads "Ausgabe"/"Fax" and Word mode reads "Abschrift"/"cmbPrinterFax"; any other
            ' mode disables the option.
            chkFaxZusätzlich.Enabled = RARuntime.Instance.RAGetProfile("Ausgabe", "Fax", String.Empty, sIniFile).Length > 0
        ElseIf iTVModus = TV_Modus.TV_MODUS_WORD Then
            chkFaxZusätzlich.Enabled = RARuntime.Instance.RAGetProfile("Abschrift", "cmbPrinterFax", String.Empty, sIniFile).Length > 0
        Else
            chkFaxZusätzlich.Enabled = False
        End If
        ' Unchecking here keeps a disabled fax box from staying checked.
        If Not chkFaxZusätzlich.Enabled Then chkFaxZusätzlich.Checked = False

        ' Texte korrigieren (beA)
        chkRAepost.Text = "E-Brief"
        picEBrief.Visible = False

        ' This step can only disable GrpERV, never enable it: an enabled group stays enabled only
        ' when RAlHwnd32ra is non-zero.
        If GrpERV.Enabled Then
            GrpERV.Enabled = RARuntime.Instance.RAlHwnd32ra <> 0
        End If

        ' With attachment files, AnlagedateienEintragen builds the full command. Otherwise only
        ' "Akte=<number>" is set, without a trailing semicolon; with no file number, the command
        ' is left as it was.
        If Not String.IsNullOrEmpty(sAnlagedateien) Then
            Call AnlagedateienEintragen(sContext)
        Else
            If Not String.IsNullOrEmpty(sContext) Then
                Egvp1.CommandString = "Akte=" & sContext
            End If
        End If

        ' bInit is cleared only when a schema is applied here. Otherwise, with the DD flag set,
        ' users with the "InitFormular2" right or on the mobile box (outside mbLogik2016) get the
        ' print-file and e-file options linked to the main save checkbox. The e-file option stays
        ' locked while mbGEohneAktenretent is set.
        If Not String.IsNullOrEmpty(sBKDrkSchema) Then  '#BKNutzer
            WendeDruckschemaAn(sBKDrkSchema, True)
            bInit = False
        Else
            If (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = Save_Modi_Poss.SAVE_MODE_DD Then
                If (HatErDasVerwalterRecht("InitFormular2") Or Helper.IsRMMobilBox()) AndAlso Not mbLogik2016 Then
                    chkSaveDruckdatei.Enabled = chkDokumentSpeichern.Checked
                    EAkteSpeichernAblen(chkDokumentSpeichern.Checked And Not mbGEohneAktenretent)
                End If
            End If
        End If
        '#9479
        GrpDateibehandlung.Visible = True

        ' Under mbLogik2016 without DD, chkSendDD ends up disabled and unchecked. Otherwise, when
        ' both modes are possible, both save options are shown.
        If mbLogik2016 Then
            If (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = 0 Then
                chkSendDD.Enabled = False
                chkSendDD.Checked = False
            End If
        Else
            If iSaveModiPoss = Save_Modi_Poss.SAVE_MODE_BOTH Then
                chkSaveDruckdatei.Visible = True
                chkSaveEAkte.Visible = True
            End If
        End If

        Me.StartPosition = FormStartPosition.CenterScreen
        chkAnlagestempelBemerkung.Text = "Bemerkung als Anlagestempel"

        ToolTip1.SetToolTip(chkAnlagestempelBemerkung, "Druckt die Bemerkung, z. B. Anlage K 1," & vbNewLine &
                                                    "als Anlagestempel auf die Anlage.")

        ToolTip1.SetToolTip(chkAnlageGesammelt, "Sämtliche Anlage-Dateien sind in einer" & vbNewLine &
                                                "PDF-Datei zusammengefasst und werden" & vbNewLine &
                                                "als ein PDF-Dokument gedruckt.")
        ToolTip1.SetToolTip(radAnlageOriginal, "Druckt die Anlage-Dateien auf" & vbNewLine &
                                               "demselben Drucker wie das Original.")
        ToolTip1.SetToolTip(radAnlageAbschrift, "Druckt die Anlage-Dateien auf" & vbNewLine &
                                                "demselben Drucker wie die Abschrift.")

        ' The beA checkbox is drawn in the colour RGB 63, 148, 172.
        chkBEA.Text = "beA"
        chkBEA.ForeColor = Color.FromArgb(63, 148, 172)

    End Sub


    ''' <summary>
    ''' DDSpeichernGetChecked and the five helpers after it each address chkSendDD or chkSendEAkte
    ''' when mbLogik2016 is True, and chkSaveDruckdatei or chkSaveEAkte otherwise. This lets callers
    ''' stay the same across both layouts.
    ''' </summary>
    Private Function DDSpeichernGetChecked() As Boolean
        If mbLogik2016 Then
            DDSpeichernGetChecked = chkSendDD.Checked
        Else
            DDSpeichernGetChecked = chkSaveDruckdatei.Checked
        End If
    End Function

    Private Sub DDSpeichernSetCheck(ByVal bChecked As Boolean)
        If mbLogik2016 Then
            chkSendDD.Checked = bChecked
        Else
            chkSaveDruckdatei.Checked = bChecked
        End If
    End Sub

    Private Sub DDSpeichernAblen(bEnable As Boolean)
        If mbLogik2016 Then
            chkSendDD.Enabled = bEnable
        Else
            chkSaveDruckdatei.Enabled = bEnable
        End If
    End Sub

    ''' <summary>
    ''' Only the Enabled state changes here; visibility and the checked state are left as they are.
    ''' </summary>
    Private Sub EAkteSpeichernAblen(bEnable As Boolean)
        If mbLogik2016 Then
            chkSendEAkte.Enabled = bEnable
        Else
            chkSaveEAkte.Enabled = bEnable
        End If
    End Sub

    Private Sub EAkteSpeichernSetCheck(ByVal bChecked As Boolean)
        If mbLogik2016 Then
            chkSendEAkte.Checked = bChecked
        Else
            chkSaveEAkte.Checked = bChecked
        End If
    End Sub

    Private Function EAkteSpeichernGetChecked() As Boolean
        If mbLogik2016 Then
            EAkteSpeichernGetChecked = chkSendEAkte.Checked
        Else
            EAkteSpeichernGetChecked = chkSaveEAkte.Checked
        End If
    End Function


    ''' <summary>
    ''' Each call paints the white resource over the whole control, then draws every tab header, not
    ''' just e.Index. Each text goes in black, 2 px lower and 6 px wider than its tab rectangle,
    ''' inside a white outline that hides the default border. Every page's BorderStyle is also set
    ''' to FixedSingle on each paint.
    ''' </summary>
    Private Sub TabControl1_DrawItem(sender As Object, e As DrawItemEventArgs) Handles TabControl1.DrawItem
        Dim g As Graphics = e.Graphics
        Dim sTabText As String
        Dim oBrush As System.Drawing.Brush
        Dim tabRect As Rectangle
        Dim tabTextArea As RectangleF
        Dim bgImage As System.Drawing.Image
        Dim p As Pen

        bgImage = My.Resources.White
        g.DrawImage(bgImage, 0, 0, TabControl1.Width, TabControl1.Height)

        For i As Integer = 0 To TabControl1.TabPages.Count - 1
            sTabText = TabControl1.TabPages(i).Text
            TabControl1.TabPages(i).BorderStyle = BorderStyle.FixedSingle
            p = New Pen(Color.White)
            oBrush = New SolidBrush(Color.Black)
            tabRect = Me.TabControl1.GetTabRect(i)
            tabTextArea = CType(Me.TabControl1.GetTabRect(i), RectangleF)
            tabTextArea.Y = tabTextArea.Y + 2
            tabTextArea.Width = tabTextArea.Width + 6
            g.DrawString(sTabText, Me.TabControl1.Font, oBrush, tabTextArea)
            g.DrawRectangle(p, tabRect)
        Next
    End Sub

    ''' <summary>
    ''' sAnlagedateien holds "@"-separated entries of "path|label" or "path|label|sign". Entries
    ''' with fewer than two parts, or whose file does not exist, are skipped and traced. For
    ''' example, "C:\a.pdf|Anlage K 1@C:\b.pdf|Anlage K 2|n" with both files present, parameter
    ''' 13007 active and file number 123 gives "Akte=123;Datei=C:\a.pdf|C:\b.pdf;Bezeichnung=Anlage
    ''' K 1|Anlage K 2;Signieren=j|n".
    ''' </summary>
    Private Sub AnlagedateienEintragen(ByVal sAktenNr As String)
        Dim sAnlagen2() As String
        Dim saAnlagedateien(), saAnlagebezeichnungen(), saAnlageSignieren() As String
        Dim listAnlagedateien As New List(Of String)
        Dim listAnlagebezeichnungen As New List(Of String)
        Dim listAnlageSignieren As New List(Of String)
        Dim sEgvpCmdStr As String = Nothing
        Try
            For Each sAnlagen As String In Split(sAnlagedateien, "@")
                sAnlagen2 = Split(sAnlagen, "|")
                If sAnlagen2.Length >= 2 Then
                    If System.IO.File.Exists(sAnlagen2(0)) Then
                        ' Anlage existiert --> hinzufügen
                        listAnlagedateien.Add(sAnlagen2(0))
                        listAnlagebezeichnungen.Add(sAnlagen2(1))
                        ' The sign list is filled only under parameter 13007, taking the third
                        ' part when there is one and "j" otherwise. This keeps it the same length
                        ' and order as the file list.
                        If Helper.AufParameterAktiv(13007, 0) Then
                            If sAnlagen2.Length = 3 Then
                                listAnlageSignieren.Add(sAnlagen2(2))
                            Else
                                listAnlageSignieren.Add("j")
                            End If

                        End If
                    Else
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.TraceDataContainer) Then oXPTrace.Monitor("AnlagedateienEintragen", "Datei nicht gefunden: " & sAnlagen2(0))
                    End If
                Else
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.TraceDataContainer) Then oXPTrace.Monitor("AnlagedateienEinfügen", "Anlagenstring fehlerhaft")
                End If
            Next
            ' A count of zero gives ReDim to -1, which is an empty array. The Count > 0 check
            ' below keeps empty arrays out of the command.
            ReDim saAnlagedateien(listAnlagedateien.Count - 1)
            ReDim saAnlagebezeichnungen(listAnlagebezeichnungen.Count - 1)
            If Helper.AufParameterAktiv(13007, 0) Then
                ReDim saAnlageSignieren(listAnlageSignieren.Count - 1)
                listAnlageSignieren.CopyTo(saAnlageSignieren)
            End If
            listAnlagedateien.CopyTo(saAnlagedateien)
            listAnlagebezeichnungen.CopyTo(saAnlagebezeichnungen)
            ' sEgvpCmdStr starts as Nothing, and VB string concatenation treats Nothing as empty.
            ' Without a file number the command starts directly with "Datei=". With neither a file
            ' number nor any valid file it stays Nothing, and Egvp1.CommandString is left
            ' unchanged.
            If Not String.IsNullOrEmpty(sAktenNr) Then
                sEgvpCmdStr = "Akte=" & sAktenNr & ";"
            End If
            If listAnlagedateien.Count > 0 Then
                If Helper.AufParameterAktiv(13007, 0) Then
                    sEgvpCmdStr += "Datei=" & Join(saAnlagedateien, "|") & ";Bezeichnung=" & Join(saAnlagebezeichnungen, "|") & ";Signieren=" & Join(saAnlageSignieren, "|")
                Else
                    sEgvpCmdStr += "Datei=" & Join(saAnlagedateien, "|") & ";Bezeichnung=" & Join(saAnlagebezeichnungen, "|")
                End If
            End If
            If (Not String.IsNullOrEmpty(sEgvpCmdStr)) Then
                Egvp1.CommandString = sEgvpCmdStr
            End If
        Catch ex As Exception
            ' Any exception is only traced when the debug flag is on. In that case
            ' Egvp1.CommandString keeps its previous value.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TraceDataContainer) Then oXPTrace.Monitor("AnlagedateienEintragen", "Fehler: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
