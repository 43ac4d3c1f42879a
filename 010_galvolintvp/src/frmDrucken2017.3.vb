' Drives a modal print-and-save dialog. The constructor reads INI and rights settings and creates
' the printer cache, the print schemes, the mailbox rights and the save-options manager, so it
' must run before ShowAndReturnData. ShowAndReturnData seeds the page count, file number, save
' options and mailbox list, then shows the form modally. On OK it copies the print parameters back
' through HoleDruckparameter and the save structure through FillStructureForReturn. On either
' outcome it writes the beA sender and recipient, the document date and the reserved print-file
' number. PasseLeistenAn and SetTabStopButtonTrue adjust the form's layout and focus behaviour.
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.tvp.saveword
Imports galvolin.common.ramain
Imports galvolin.common.stringrecord
Imports galvolin.common.win32prozess
Imports galvolin.central.ui.components.sprachneutral
Imports galvolin.business.dms
Imports Selvolio.Office.Druckdateien
Imports Selvolio.beA.Export
Imports galvolin.bu.dms
Imports galvolin.common.xptrace
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms.Data
Imports System.Windows.Forms
Imports talrevik.business.textverarbeitung

Imports Selvolio.Central.Help
Imports Selvolio.Central.EVersand.interfaces

Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    Private bInit As Boolean = False
    Private mbInitPK As Boolean = False
    Private bSetDuplex As Boolean = False
    ''' <summary>
    ''' Set by the constructor: False when a printer-control preset exists, otherwise True unless
    ''' the INI value Abschrift/Komplett is 2. It is passed to the PrinterInfoCache.
    ''' </summary>
    Private bStandardModus As Boolean = False

    ''' <summary>
    ''' Defaults to standard mode; the constructor always overwrites it with the requested
    ''' PrintModus.
    ''' </summary>
    Private iTVPrintMode As printword.TV_PrintMode = printword.TV_PrintMode.TV_PrintMode_Standard

    Private iAnzahltETB As Integer = 0

    ''' <summary>
    ''' Stays 1 until ShowAndReturnData copies the caller's page count.
    ''' </summary>
    Private miAnzahlSeiten As Integer = 1
    Private miAnzahlAbschriftOld As Integer = -1
    Private miAnzahlBeglOld As Integer = -1
    Private miAnzahlOrigOld As Integer = -1

    Private bSchieb As Boolean = False
    Private miActiveTab As Integer = 0

    '################ DD /DokNr / E-Akte #################################
    '################ DD /DokNr / E-Akte ENDE  ############################

    Private LastBemerkung As String = String.Empty
    Private LastBemerkungPos As Integer = 0

#Region "Schnittstelle"
    ''' <summary>
    ''' All three parameters are in/out. Print and save data, and the DMS fields, are written back
    ''' only when the dialog ends with OK. beA data, the document date and the reserved number are
    ''' written back even on cancel. Returns True only for OK.
    ''' </summary>
    Public Function ShowAndReturnData(ByRef oDataPrint As printword.Druckparameter2017,
                             ByRef oDataDD As printword.SpeichernParameter2017,
                             ByRef DMSDocFlds As DMSDocumentFields) As Boolean
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPT_Prozedur) Then oXPTrace.Monitor("ShowAndReturnData")
        ' Cached in fields before ShowDialog so they are available while the dialog is open.
        miAnzahlSeiten = oDataPrint.iSeitenanzahl
        msAktennummer = oDataPrint.sAktennummer
        '1.Verwaltung für Speicheroptionen und Modis generieren
        oDDSpWerteVerwaltung.Init(oDataDD, String.Empty, False, String.Empty)
        '2.im Objekt die Postkörbe erfragen
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "lies Postkorb-Liste")
        If oDataDD.iPostkorbIN > -1 Then
            Dim t As String = oDataDD.iPostkorbIN.ToString
        End If
        Dim PkListe As String()
        ' FuellePostkorbCombo returning False leaves the combo unbound. Otherwise the returned
        ' entries are split into user information with the same separator that
        ' FillStructureForReturn later replaces by "_". The caller's iPostkorbIN becomes the
        ' current user before the preselection is applied.
        If Not oDDSpWerteVerwaltung.FuellePostkorbCombo(cboPostkorb, PkListe) Then 'false weil kein Postkorb?
            cboPostkorb.DataSource = Nothing
        Else
            mPostkorbRecht.ExtractUserInformation(PkListe, oDDSpWerteVerwaltung.Trenner)
            mPostkorbRecht.AktuellerBenutzer = oDataDD.iPostkorbIN
            oDDSpWerteVerwaltung.SetPostkorbVorauswahl(cboPostkorb)
        End If

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "before ShowDialog")

        ' Held in a field while the dialog runs; the caller's reference is replaced with it only
        ' after OK.
        oDMSDocFlds = DMSDocFlds
        Dim blFormExecuteOK As Boolean = (Me.ShowDialog() = System.Windows.Forms.DialogResult.OK)

        If blFormExecuteOK Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "after ShowDialog OK")
            ' Print parameters and the save structure are filled only on OK, so a cancelled dialog
            ' leaves the caller's values as they were.
            HoleDruckparameter(oDataPrint)
            FillStructureForReturn(oDataDD)
            DMSDocFlds = oDMSDocFlds
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "after ShowDialog cancelled")
        End If

        ' Runs after cancel too. The acknowledgement flag EEB is copied from chkEB onto the chosen
        ' recipient.
        If cmbBEAvon.SelectedItem IsNot Nothing Then
            oDataPrint.beaAbsender = CType(cmbBEAvon.SelectedItem, Selvolio.beA.Export.Absender)
        End If

        If cmbBEAan.SelectedItem IsNot Nothing Then
            oDataPrint.beaEmpfaenger = CType(cmbBEAan.SelectedItem, Selvolio.beA.Export.Empfaenger)
            oDataPrint.beaEmpfaenger.EEB = chkEB.Checked
        End If

        Dim dDateValue As Date
        ' A parsed date that falls on today keeps its time of day; any other day is stored at
        ' midnight. If parsing fails, the current date and time are used.
        If Date.TryParse(XpDatumN1.Value.ToString, dDateValue) Then
            If dDateValue.ToShortDateString = Date.Today.ToShortDateString Then
                oDataDD.dtDocumentDate = dDateValue 'Mit Uhrzeit
            Else
                oDataDD.dtDocumentDate = dDateValue.Date 'Ohne Uhrzeit
            End If
        Else
            oDataDD.dtDocumentDate = Now
        End If

        ' With a print file on OK, the manager's reserved number is adopted only when the caller
        ' has none, it differs from sDDNr and it is non-empty. Otherwise an empty caller value is
        ' always replaced, even by Nothing.
        If blFormExecuteOK And oDataDD.bMitDruckdatei Then ''''''''''''''''' es wird eine DD gedruckt
            If String.IsNullOrEmpty(oDataDD.sReservierteDDNr) AndAlso oDataDD.sDDNr <> oDDSpWerteVerwaltung.DDNrReserviert AndAlso
                Not String.IsNullOrEmpty(oDDSpWerteVerwaltung.DDNrReserviert) Then
                'ReservierteDDNr darf hier überschrieben werden, es ist z.B. druck2speicher-szenario
                oDataDD.sReservierteDDNr = oDDSpWerteVerwaltung.DDNrReserviert 'kann auch nothing sein
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "merk die neue DDNr")
            End If
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "ReservierteDDNr=" & IIf(oDataDD.sReservierteDDNr Is Nothing, "Nothing", oDataDD.sReservierteDDNr).ToString)
        Else      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' nur aktualisieren, keine DD
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "nicht DD")
            If String.IsNullOrEmpty(oDataDD.sReservierteDDNr) Then oDataDD.sReservierteDDNr = oDDSpWerteVerwaltung.DDNrReserviert 'kann auch nothing sein
        End If
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ShowAndReturnData", "before Close")
        Me.Close()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XXP_Exit) Then oXPTrace.Monitor("ShowAndReturnData")
        Return blFormExecuteOK
    End Function

    ''' <summary>
    ''' Copies the three save flags from the checkboxes. Every other field is written only when at
    ''' least one of print file, E-Akte or text directory is chosen. Otherwise those fields keep the
    ''' caller's values.
    ''' </summary>
    Private Sub FillStructureForReturn(ByRef oDataSave As printword.SpeichernParameter2017)
        'Ausgabedaten bereitstellen
        oDataSave.bMitDruckdatei = chkRASaveDD2.Checked 'DD
        oDataSave.bMitEAkte = chkRASaveEAkte.Checked 'E-Akte

        oDataSave.bMitTextverzeichnis = chkRASaveText2.Checked 'Textverzeichnis

        ' DKS Vorbereitungen
        Dim strDKSVonAn As String
        'Adressbezug immer wenn DD oder nur Textverzeichnis

        If oDataSave.bMitDruckdatei Or oDataSave.bMitEAkte Or oDataSave.bMitTextverzeichnis Then
            oDataSave.eEmpfaengerArt = cboAbsenderEmpfaenger.SelectedEmpfaengerArt
            ' The route object is attached before TheStoringValue is read, so the stored DKS text
            ' is taken after the route is set. Outside DKS mode it is empty.
            If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Dokumentenkennsystem) Then
                CtrlDKSVonAn1.TheDKSValueObject.TheWeg = CmbDKSWeg1.TheDKSValueObject
                strDKSVonAn = CtrlDKSVonAn1.TheDKSValueObject.TheStoringValue
            Else
                strDKSVonAn = String.Empty
            End If

            oDataSave.sDKSvonAn = strDKSVonAn

            'Speicherformate der EAkte
            If oDataSave.bMitEAkte Then

                ' E-Akte combined with a print file or text directory accepts only the
                ' link/archive formats. E-Akte alone maps pdf, doc and docpdfarch. An unexpected
                ' format shows a message and leaves eSaveFormat unchanged.
                If (oDataSave.bMitDruckdatei Or oDataSave.bMitTextverzeichnis) Then
                    Dim sf = oSpeicherformat.GetSpeicherformat
                    Select Case sf
                        Case clsSpeicherformat.SFormate.doclink
                            oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_DOCLINK
                        Case clsSpeicherformat.SFormate.docpdflink
                            oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_DOCPDFLINK
                        Case clsSpeicherformat.SFormate.docpdfarch
                            oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_DOCPDFARCH
                        Case Else
                            MsgBox("Falsches Format: " & oSpeicherformat.GetSpeicherformat.ToString, , "Speichern alles")
                    End Select
                Else
                    Dim sf = oSpeicherformat.GetSpeicherformat
                    Select Case sf
                        Case clsSpeicherformat.SFormate.pdf
                            ' iID is tested as a Boolean: any non-zero ID selects the
                            ' final-version (Endfassung) format, and zero selects the archive
                            ' format.
                            If oDataSave.iID Then
                                oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_ENDFASSUNG_PDF
                            Else
                                oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_PDF
                            End If
                        Case clsSpeicherformat.SFormate.doc
                            If oDataSave.iID Then
                                oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_ENDFASSUNG_DOC
                            Else
                                oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_DOCARCH
                            End If
                        Case clsSpeicherformat.SFormate.docpdfarch
                            If oDataSave.iID Then
                                oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_ENDFASSUNG_DOCPDF
                            Else
                                oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_DOCPDFARCH
                            End If
                        Case Else
                            MsgBox("Falsches Format: " & oSpeicherformat.GetSpeicherformat.ToString, , "nur e-akte")
                    End Select
                End If
            Else
                ' Without E-Akte, a print file or text directory is saved as text.
                If oDataSave.bMitDruckdatei Or oDataSave.bMitTextverzeichnis Then
                    oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_TEXT
                Else
                    oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_NONE
                End If
            End If
            '###################################################
            ' Automatische Formatumschaltung wegen Aufträge der RAKanzlei
            If oDDSpWerteVerwaltung.Var_StatusDDundPK <> WerteVW_DDSpeichern.PkStatus.KEINE_DD Then
                Select Case oDataSave.eSaveFormat
                    Case printword.SaveFormat.FORMAT_PDF
                        oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_ENDFASSUNG_PDF
                    Case printword.SaveFormat.FORMAT_DOCARCH
                        oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_ENDFASSUNG_DOC
                    Case printword.SaveFormat.FORMAT_DOCPDFARCH
                        oDataSave.eSaveFormat = printword.SaveFormat.FORMAT_ENDFASSUNG_DOCPDF
                End Select
            End If
            '###################################################
            oDataSave.iWorkprogressStatus2 = cmbDokStatus.DokumentBearbeitungStatus
            ' An invalid processing status is stored as 0.
            If oDataSave.iWorkprogressStatus2 = UNGUELTIGER_STATUS Then oDataSave.iWorkprogressStatus2 = 0

            oDataSave.sAbsenderEmpfaenger = cboAbsenderEmpfaenger.Text

            Dim s_Akte As String
            ' Without a selected file, both the file number and the clerk become Nothing.
            If Not AktenNr.Akte Is Nothing Then
                s_Akte = AktenNr.Akte.sAktennummer
                oDataSave.sSachbearbeiter = AktenNr.Akte.sAktensachbearbeiter
            Else
                s_Akte = Nothing
                oDataSave.sSachbearbeiter = Nothing
            End If
            oDataSave.sAktennummer = s_Akte

            oDataSave.sBemerkung = msBemerkung

            ' Choosing a new print file clears the reserved number and resets iID to 0. An
            ' existing selection keeps both.
            If oDataSave.bMitDruckdatei Then 'DD
                oDataSave.sDateiExtension = DdNummerAuswahl1.SaveFormat
                oDataSave.sDDNr = DdNummerAuswahl1.Druckdateinummer
                If DdNummerAuswahl1.AuswahlNeueDD Then
                    oDataSave.sReservierteDDNr = Nothing
                    oDataSave.iID = 0
                End If
            ElseIf oDataSave.bMitTextverzeichnis Then  'Textverzeichnis
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FillStructureForReturn", "old:", oDataSave.sDDNr.ToUpper)
                Dim newddnr = XpComfo1.Text
                ' The comparison ignores case. "abc" replaced by "ABC" keeps iID, while a
                ' different name resets it to 0 and the new text is stored.
                If oDataSave.sDDNr.ToUpper <> newddnr.ToUpper Then
                    oDataSave.iID = 0
                End If
                oDataSave.sDDNr = newddnr
                oDataSave.sDateiExtension = Nothing
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FillStructureForReturn", "new:", oDataSave.sDDNr.ToUpper)
            Else
                ' Neither a print file nor a text directory: number and extension are cleared.
                oDataSave.sDateiExtension = Nothing
                oDataSave.sDDNr = Nothing
            End If

            If chkRASavePK2.Checked Then
                ' The separator used to build the mailbox list is replaced by "_" in the returned
                ' mailbox name. An unchecked mailbox option returns an empty string.
                oDataSave.sPostkorbOUT = cboPostkorb.Text.Replace(oDDSpWerteVerwaltung.Trenner, "_")
            Else
                oDataSave.sPostkorbOUT = String.Empty
            End If

            ' Rubric, keyword and subfolder are returned only when their mode is active, otherwise
            ' as empty strings.
            If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Rubrik) Then
                oDataSave.sRubrik = cboRubrik.Text
            Else
                oDataSave.sRubrik = String.Empty
            End If
            If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Schlagwort) Then
                oDataSave.sSchlagwort = cboSchlagwort.Text
            Else
                oDataSave.sSchlagwort = String.Empty
            End If
            If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Unterordner) Then
                oDataSave.sUnterordner = oDDSpWerteVerwaltung.GetUnterordnerGefiltert(cboUnterordner)

            Else
                oDataSave.sUnterordner = String.Empty
            End If

            oDataSave.bWebAkte = chkRASaveWeb2.Checked
            oDataSave.bSofortnachricht = chkSofortnachricht.Checked
            ' ELO output is always switched off by this dialog.
            oDataSave.bELO = False
        End If

    End Sub

#End Region

#Region "Init"

    ''' <summary>
    ''' A tracer is required; without one an Exception is thrown before anything else runs. Rights
    ''' come from Rechtebuendel when given, otherwise from the runtime. Later steps depend on this
    ''' order: controls exist only after InitializeComponent, and the print-scheme manager needs the
    ''' rights flag.
    ''' </summary>
    Public Sub New(PrintModus As printword.TV_PrintMode, sLocalIniFile As String, sBKDruckschema As String,
                   oTracer As XPTrace, sHelp As String, _PrinterCache As Generic.Dictionary(Of String, PrinterInfo),
                   Rechtebuendel As clsRechte)

        If oTracer Is Nothing Then Throw New Exception("Keine Trace-Objekt vorhanden") Else oXPTrace = oTracer
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmDrucken2017", "New")

        Dim bRecht_VW As Boolean
        If Rechtebuendel IsNot Nothing Then
            bRecht_VW = Rechtebuendel.GetRecht_VW
        Else
            bRecht_VW = RARuntime.Instance.RAIsRecht(Rechtvariable.Schreiben_VW_oder_GBO)
        End If

        InitializeComponent()

        sIniFile = sLocalIniFile

        iTVPrintMode = PrintModus

        ' CBool of the INI text turns "0" (the default) into unchecked and "1" into checked.
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = CBool(GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjects", "0", sIniFile))
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = CBool(GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjectsA", "0", sIniFile))

        Dim bDruckersteuerungVoreinstellung = DruckersteuerungVoreinstellung()
        If bDruckersteuerungVoreinstellung Then
            bStandardModus = False
        Else

            ' Val of the profile value with default "1". Only 2 gives non-standard mode: "2"
            ' yields False, and "1" or "0" yield True.
            bStandardModus = CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) <> 2

        End If
        PrinterCache = _PrinterCache

        ' The shared printer dictionary supplied by the caller is handed to the cache along with
        ' the mode.
        oDruckerInfo = New printword.PrinterInfoCache(oXPTrace, bStandardModus, PrinterCache)


        'Druckschemen laden
        oDruckschemen = New printword.DruckschemenVerwaltung(sIniFile, oXPTrace, sBKDruckschema, bRecht_VW)

        ' In SelvoLio mode the tray labels of original, copy and second copy are renamed to first
        ' sheet and following sheets.
        If PrintModus = printword.TV_PrintMode.TV_PrintMode_SelvoLio Then
            Dim s As String = "1. Blatt"
            lblOriginalSchachtS1.Text = s
            lblAbschriftSchachtS1.Text = s
            lblLAbschriftSchachtS1.Text = s
            s = "Folgeblätter"
            lblOriginalSchachtF.Text = s
            lblAbschriftSchachtF.Text = s
            lblLAbschriftSchachtF.Text = s
        End If

        '' hilfe
        With RaHelpProvider1
            ' F1 opens help topic 1800 of the given help file, looked up by topic ID.
            .HelpNamespace = sHelp
            sHelpfile = sHelp

            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetHelpKeyword(Me, "1800")
            .SetShowHelp(Me, True)
        End With

        With ToolTip1
            .InitialDelay = 500
            .ReshowDelay = 500
        End With

        'Klassenobjekte instanzieren
        mPostkorbRecht = New saveword.PostkorbRechte
        oDDSpWerteVerwaltung = New WerteVW_DDSpeichern(oXPTrace, sIniFile)

    End Sub

#End Region

    ''' <summary>
    ''' Lays out the custom title bar, toolbar and closing bar from the current form size, so it has
    ''' to run after the form has its final width and height.
    ''' </summary>
    Private Sub PasseLeistenAn()
        'Titelleiste hinzufügen
        panLine.Size = New System.Drawing.Size(Me.Width - 2, 33)
        panLine.BackColor = Color.DimGray
        panTitle.Size = New System.Drawing.Size(panLine.Width, 32)
        Dim blnProfuBack As Boolean = False
        ' GetActualImageWord also sets blnProfuBack through its ByRef argument. When it is True,
        ' the image is stretched into a 24x24 box with a 5-pixel inset.
        picTitle.Image = Helper.GetActualImageWord(blnProfuBack)
        If blnProfuBack Then
            picTitle.SizeMode = PictureBoxSizeMode.StretchImage
            picTitle.Size = New Size(24, 24)
            picTitle.Location = New Point(5, 5)
        Else
            picTitle.Location = New Point(5, 1)
        End If
        ' Centres the title: a 200-pixel label on an 800-pixel form is placed at x 300.
        lblTitle.Location = New Point(CInt(Me.Width / 2) - CInt(lblTitle.Width / 2), 7)
        ' The buttons are right-aligned from the edge in this order: cancel, info desk, help.
        ' Example: a 32-pixel cancel button on an 800-pixel form sits at x 768.
        picCancel.Location = New Point(Me.Width - picCancel.Width, 0)
        picInfodesk.Location = New Point(Me.Width - picCancel.Width - picInfodesk.Width, 0)
        picHilfe.Location = New Point(Me.Width - picCancel.Width - picInfodesk.Width - picHilfe.Width, 0)


        ' TB nach oben schieben
        XpToolBar1.Location = New Point(1, 34)
        XpToolBar1.Size = New Size(Me.Width - 2, XpToolBar1.Height)

        'Abschlussleiste runter schieben
        XpsAbschluss1.Location = New Point(1, Me.Height - XpsAbschluss1.Height - 1)
        XpsAbschluss1.Size = New Size(Me.Width - 2, XpsAbschluss1.Height)


    End Sub

    ''' <summary>
    ''' Only direct children are searched, and only the first XPComfo found gets TabStopButton set.
    ''' Exceptions are swallowed and only traced when execution debugging is on.
    ''' </summary>
    Private Sub SetTabStopButtonTrue(ByRef oControl As Control)
        Try
            For Each o As Object In oControl.Controls
                If TypeOf o Is GALVOLIN.UI.XPComfo Then
                    DirectCast(o, GALVOLIN.UI.XPComfo).TabStopButton = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XXP_Executions) Then oXPTrace.Monitor("frmDrucken2017", "SetTabStopButtTrue", ex.Message)
        End Try
    End Sub

End Class
