' Chooses printers and paper trays for each print scheme and keeps them in the INI file, and also
' handles renaming schemes, page range and copy count validation, and the choice of tray list
' mode. LoadPrinterProfiles and SavePrinterProfiles mirror each other over three printer groups
' (original, Abschrift, LAbschrift). Each group uses section "PrinterProfiles" and a key made of a
' prefix plus the scheme name, with one key for the printer, one for the first-sheet tray and one
' for the following-sheets tray. The constructor must run first: it stores sIniFile, oXPTrace and
' the modes, and it sets bStandardModus, which every GetAvailableTrays call in this file receives.
' Renaming a scheme edits oDruckschemata, saves through the save-button handler, reloads the
' schemes and applies the renamed one.
Imports galvolin.common.word
Imports galvolin.common.ramain
Imports galvolin.common.ini
Imports galvolin.common.db
Imports galvolin.common.xptrace
Imports galvolin.common.generic
Imports galvolin.common.tvi
Imports galvolin.common.win
Imports galvolin.common.out.Printer.Printer
Imports Selvolio.Docs

Namespace ui
    Partial Public Class frmDrucken
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Set to True while the form changes its own controls (TextBoxClear, replacing a scheme
        ''' name in the rename dialog) and back to False right after.
        ''' </summary>
        Private bInit As Boolean = False
        ''' <summary>
        ''' Print schemes keyed by name; each value is a '|'-separated string whose first field is
        ''' the scheme name, which DruckschemaUmbenennen rewrites. The default comparer makes keys
        ''' case-sensitive.
        ''' </summary>
        Private oDruckschemata As New Dictionary(Of String, String)
        Private bUseAutoChangeEvent As Boolean = True
        Private bEnableUpdateSchema As Boolean = False
        Private bNeuesDruckschema As Boolean = False
        Private bKeinDruckschemaAnwenden As Boolean = False
        Private iTVModus As TV_Modus = TV_Modus.TV_MODUS_NONE
        Private iTVPrintMode As TV_PrintMode = TV_PrintMode.TV_PrintMode_Standard
        ''' <summary>
        ''' Passed as the second argument to every GetAvailableTrays call here, so it decides which
        ''' tray list is checked against on load and save; set in the constructor.
        ''' </summary>
        Private bStandardModus As Boolean = False
        Private bKonvertiere As Boolean = False
        Private bKonvertierungOK As Boolean = False
        ''' <summary>
        ''' Bit flags; chkDokumentSpeichern_CheckedChanged acts only when the SAVE_MODE_DD bit is
        ''' set.
        ''' </summary>
        Private iSaveModiPoss As Save_Modi_Poss = Save_Modi_Poss.SAVE_MODE_NONE
        Private iAnzahltETB As Integer = 0
        ''' <summary>
        ''' Help text for the copy counters: a left click adds one copy and a right click removes
        ''' one.
        ''' </summary>
        Private stETB As String = "+1 Exemplar = Klick linke Maustaste" & vbCrLf & " -1 Exemplar = Klick rechte Maustaste"
        ''' <summary>
        ''' When True, EAkteSpeichernAblen receives False from chkDokumentSpeichern_CheckedChanged,
        ''' whatever the checkbox and SaveEnabled say.
        ''' </summary>
        Private mbGEohneAktenretent As Boolean = False
        Private mbLogik2016 As Boolean = False
        Private mbVerteilerMoeglich As Boolean = False

        ''' <summary>
        ''' Restores the printer and both trays for the original, Abschrift and LAbschrift groups of
        ''' the scheme in cmbDruckschema. A stored printer is used if GetAvailablePrinters lists it,
        ''' otherwise SetAsDefaultPrinter. With no stored entry, the current combo text is kept if
        ''' that printer exists. Trays follow the same rule against the tray list of the printer now
        ''' in the combo, falling back to the first tray, or to empty if there are none. Printers
        ''' are set before their trays because tray lists are fetched by the combo's current printer
        ''' text. Nothing happens when sIniFile is empty.
        ''' </summary>
        Private Sub LoadPrinterProfiles()
            Dim sPrinter As String
            ' The displayed scheme text is appended as-is to every key, e.g. scheme "Brief" reads
            ' "PrinterO_Brief", "PrinterTrayO1_Brief" and "PrinterTrayOF_Brief".
            Dim sDruckschema As String = cmbDruckschema.Text.ToString
            If Not String.IsNullOrEmpty(sIniFile) Then

                ' Original group: printer first, because the two tray lookups below depend on
                ' cmbDruckerOriginal.Text.
                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterO_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    If GetAvailablePrinters().Contains(sPrinter) Then
                        cmbDruckerOriginal.Text = sPrinter
                    Else
                        SetAsDefaultPrinter(cmbDruckerOriginal)
                    End If
                Else
                    If Not GetAvailablePrinters().Contains(cmbDruckerOriginal.Text) Then
                        SetAsDefaultPrinter(cmbDruckerOriginal)
                    End If
                End If

                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTrayO1_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    ' SavePrinterProfiles writes tray names wrapped in double quotes, so the
                    ' quotes are stripped before comparing with Schachtname.
                    sPrinter = sPrinter.Replace("""", String.Empty)
                    If IsTrayOK(GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus), sPrinter) Then
                        cmbSchachtS1Original.Text = sPrinter
                    Else
                        ' The stored tray does not exist on the chosen printer, so the first tray
                        ' that GetAvailableTrays reports is used instead.
                        If GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus).Count > 0 Then
                            cmbSchachtS1Original.Text = GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtS1Original.Text = String.Empty
                        End If
                    End If
                Else
                    ' No stored tray: the tray already in the combo is kept if the current printer
                    ' has it; otherwise the same first-tray or empty fallback applies.
                    If Not IsTrayOK(GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus), cmbSchachtS1Original.Text) Then
                        If GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus).Count > 0 Then
                            cmbSchachtS1Original.Text = GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtS1Original.Text = String.Empty
                        End If
                    End If
                End If

                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTrayOF_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    sPrinter = sPrinter.Replace("""", String.Empty)
                    If IsTrayOK(GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus), sPrinter) Then
                        cmbSchachtFolgeOriginal.Text = sPrinter
                    Else
                        If GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus).Count > 0 Then
                            cmbSchachtFolgeOriginal.Text = GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtFolgeOriginal.Text = String.Empty
                        End If
                    End If
                Else
                    If Not IsTrayOK(GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus), cmbSchachtFolgeOriginal.Text) Then
                        If GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus).Count > 0 Then
                            cmbSchachtFolgeOriginal.Text = GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtFolgeOriginal.Text = String.Empty
                        End If
                    End If
                End If


                ' Abschrift group, same rules as the original group but driven by
                ' cmbDruckerAbschrift.
                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterA_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    If GetAvailablePrinters().Contains(sPrinter) Then
                        cmbDruckerAbschrift.Text = sPrinter
                    Else
                        SetAsDefaultPrinter(cmbDruckerAbschrift)
                    End If
                Else
                    If Not GetAvailablePrinters().Contains(cmbDruckerAbschrift.Text) Then
                        SetAsDefaultPrinter(cmbDruckerAbschrift)
                    End If
                End If

                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTrayA1_" & sDruckschema, String.Empty, sIniFile)
                sPrinter = sPrinter.Replace("""", String.Empty)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    If IsTrayOK(GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus), sPrinter) Then
                        cmbSchachtS1Abschrift.Text = sPrinter
                    Else
                        If GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtS1Abschrift.Text = GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtS1Abschrift.Text = String.Empty
                        End If
                    End If
                Else
                    If Not IsTrayOK(GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus), cmbSchachtS1Abschrift.Text) Then
                        If GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtS1Abschrift.Text = GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtS1Abschrift.Text = String.Empty
                        End If
                    End If
                End If

                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTrayAF_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    sPrinter = sPrinter.Replace("""", String.Empty)
                    If IsTrayOK(GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus), sPrinter) Then
                        cmbSchachtFolgeAbschrift.Text = sPrinter
                    Else
                        If GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtFolgeAbschrift.Text = GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtFolgeAbschrift.Text = String.Empty
                        End If
                    End If
                Else
                    If Not IsTrayOK(GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus), cmbSchachtFolgeAbschrift.Text) Then
                        If GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtFolgeAbschrift.Text = GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtFolgeAbschrift.Text = String.Empty
                        End If
                    End If
                End If


                ' LAbschrift group, same rules again, driven by cmbDruckerLAbschrift.
                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterLA_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    If GetAvailablePrinters().Contains(sPrinter) Then
                        cmbDruckerLAbschrift.Text = sPrinter
                    Else
                        SetAsDefaultPrinter(cmbDruckerLAbschrift)
                    End If
                Else
                    If Not GetAvailablePrinters().Contains(cmbDruckerLAbschrift.Text) Then
                        SetAsDefaultPrinter(cmbDruckerLAbschrift)
                    End If
                End If

                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTrayLA1_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    sPrinter = sPrinter.Replace("""", String.Empty)
                    If IsTrayOK(GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus), sPrinter) Then
                        cmbSchachtS1LAbschrift.Text = sPrinter
                    Else
                        If GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtS1LAbschrift.Text = GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtS1LAbschrift.Text = String.Empty
                        End If
                    End If
                Else
                    If Not IsTrayOK(GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus), cmbSchachtS1LAbschrift.Text) Then
                        If GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtS1LAbschrift.Text = GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtS1LAbschrift.Text = String.Empty
                        End If
                    End If
                End If

                sPrinter = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTrayLAF_" & sDruckschema, String.Empty, sIniFile)
                If Not String.IsNullOrEmpty(sPrinter) Then
                    sPrinter = sPrinter.Replace("""", String.Empty)
                    If IsTrayOK(GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus), sPrinter) Then
                        cmbSchachtFolgeLAbschrift.Text = sPrinter
                    Else
                        If GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtFolgeLAbschrift.Text = GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtFolgeLAbschrift.Text = String.Empty
                        End If
                    End If
                Else
                    If Not IsTrayOK(GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus), cmbSchachtFolgeLAbschrift.Text) Then
                        If GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus).Count > 0 Then
                            cmbSchachtFolgeLAbschrift.Text = GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus)(0).Schachtname
                        Else
                            cmbSchachtFolgeLAbschrift.Text = String.Empty
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True when some entry's Schachtname equals sTray, stopping at the first match; a
        ''' Nothing list, an empty list or no match gives False. An empty sTray matches only a tray
        ''' whose name is empty.
        ''' </summary>
        Private Function IsTrayOK(ByVal oTrays As List(Of P_Schacht), ByVal sTray As String) As Boolean
            Dim bReturn As Boolean = False
            If oTrays IsNot Nothing Then
                For Each oTray In oTrays
                    If oTray.Schachtname = sTray Then
                        bReturn = True
                        Exit For
                    End If
                Next
            End If
            Return bReturn
        End Function

        ''' <summary>
        ''' Writes the three printer groups back under the trimmed scheme name. The available
        ''' printer list is fetched once and reused. A printer that is present is written with each
        ''' tray that its own tray list confirms; a tray that is not confirmed is written as
        ''' Nothing. If the printer is not available, all three keys of that group are written as
        ''' Nothing, so LoadPrinterProfiles later takes its no-entry path. Does nothing when
        ''' sIniFile is empty.
        ''' </summary>
        Private Sub SavePrinterProfiles()
            Dim printers As List(Of String) = GetAvailablePrinters()
            Dim trays As List(Of P_Schacht)
            Dim sDruckschema As String = cmbDruckschema.Text.Trim

            If Not String.IsNullOrEmpty(sIniFile) Then
                If printers.Contains(cmbDruckerOriginal.Text) Then
                    trays = GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterO_" & sDruckschema, cmbDruckerOriginal.Text, sIniFile)
                    If IsTrayOK(trays, cmbSchachtS1Original.Text) Then
                        ' Quotes go around the tray name; LoadPrinterProfiles removes them when it
                        ' reads the value.
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayO1_" & sDruckschema, """" & cmbSchachtS1Original.Text & """", sIniFile)
                    Else
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayO1_" & sDruckschema, Nothing, sIniFile)
                    End If
                    If IsTrayOK(trays, cmbSchachtFolgeOriginal.Text) Then
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayOF_" & sDruckschema, """" & cmbSchachtFolgeOriginal.Text & """", sIniFile)
                    Else
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayOF_" & sDruckschema, Nothing, sIniFile)
                    End If
                Else
                    ' The combo holds a printer that is not installed, so its printer and both
                    ' tray keys are written as Nothing rather than with the typed text.
                    SetIniEntryFromFile("PrinterProfiles", "PrinterO_" & sDruckschema, Nothing, sIniFile)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterTrayO1_" & sDruckschema, Nothing, sIniFile)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterTrayOF_" & sDruckschema, Nothing, sIniFile)
                End If
                If printers.Contains(cmbDruckerAbschrift.Text) Then
                    trays = GetAvailableTrays(cmbDruckerAbschrift.Text, bStandardModus)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterA_" & sDruckschema, cmbDruckerAbschrift.Text, sIniFile)
                    If IsTrayOK(trays, cmbSchachtS1Abschrift.Text) Then
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayA1_" & sDruckschema, """" & cmbSchachtS1Abschrift.Text & """", sIniFile)
                    Else
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayA1_" & sDruckschema, Nothing, sIniFile)
                    End If
                    If IsTrayOK(trays, cmbSchachtFolgeAbschrift.Text) Then
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayAF_" & sDruckschema, """" & cmbSchachtFolgeAbschrift.Text & """", sIniFile)
                    Else
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayAF_" & sDruckschema, Nothing, sIniFile)
                    End If
                Else
                    SetIniEntryFromFile("PrinterProfiles", "PrinterA_" & sDruckschema, Nothing, sIniFile)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterTrayA1_" & sDruckschema, Nothing, sIniFile)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterTrayAF_" & sDruckschema, Nothing, sIniFile)
                End If
                If printers.Contains(cmbDruckerLAbschrift.Text) Then
                    trays = GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterLA_" & sDruckschema, cmbDruckerLAbschrift.Text, sIniFile)
                    If IsTrayOK(trays, cmbSchachtS1LAbschrift.Text) Then
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayLA1_" & sDruckschema, """" & cmbSchachtS1LAbschrift.Text & """", sIniFile)
                    Else
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayLA1_" & sDruckschema, Nothing, sIniFile)
                    End If
                    If IsTrayOK(trays, cmbSchachtFolgeLAbschrift.Text) Then
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayLAF_" & sDruckschema, """" & cmbSchachtFolgeLAbschrift.Text & """", sIniFile)
                    Else
                        SetIniEntryFromFile("PrinterProfiles", "PrinterTrayLAF_" & sDruckschema, Nothing, sIniFile)
                    End If
                Else
                    SetIniEntryFromFile("PrinterProfiles", "PrinterLA_" & sDruckschema, Nothing, sIniFile)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterTrayLA1_" & sDruckschema, Nothing, sIniFile)
                    SetIniEntryFromFile("PrinterProfiles", "PrinterTrayLAF_" & sDruckschema, Nothing, sIniFile)
                End If
            End If
        End Sub

        ''' <summary>
        ''' If the ERV group is enabled and chkSignaturmappe is checked, that checkbox's handler
        ''' runs again so it reacts to the new state. Then, only when SAVE_MODE_DD is set, the
        ''' result of SaveEnabled drives chkSaveDruckdatei and EAkteSpeichernAblen. Example: DD set,
        ''' chkSaveDruckdatei visible, chkDokumentSpeichern unchecked, so chkSaveDruckdatei is
        ''' disabled and EAkteSpeichernAblen gets False.
        ''' </summary>
        Private Sub chkDokumentSpeichern_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDokumentSpeichern.CheckedChanged
            If GrpERV.Enabled AndAlso CType(chkSignaturmappe, System.Windows.Forms.CheckBox).Checked Then
                chkSignaturmappe_CheckedChanged(sender, e)

            End If
            If (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = Save_Modi_Poss.SAVE_MODE_DD Then
                Dim bEnabled As Boolean = SaveEnabled()
                If CType(chkSaveDruckdatei, System.Windows.Forms.Control).Visible Then
                    ' When visible, the print-file checkbox is enabled only if saving the document
                    ' is checked and SaveEnabled is True.
                    CType(chkSaveDruckdatei, System.Windows.Forms.Control).Enabled = If(Not CType(chkDokumentSpeichern, System.Windows.Forms.CheckBox).Checked, False, bEnabled)
                    EAkteSpeichernAblen(CType(chkDokumentSpeichern, System.Windows.Forms.CheckBox).Checked And bEnabled And Not mbGEohneAktenretent)
                Else
                    ' When hidden, the document checkbox state is ignored and only SaveEnabled and
                    ' mbGEohneAktenretent count.
                    CType(chkSaveDruckdatei, System.Windows.Forms.Control).Enabled = bEnabled
                    EAkteSpeichernAblen(bEnabled And Not mbGEohneAktenretent)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the form for one print run. sIniFile and oXPTrace are assigned before
        ''' DruckersteuerungVoreinstellung is called, because that method reads both. A missing
        ''' tracer throws at once.
        ''' </summary>
        Public Sub New(ByVal iModus As TV_Modus, ByVal PrintModus As TV_PrintMode, ByVal sLocalIniFile As String,
                       ByVal sBKDruckschema As String, ByVal oTracer As XPTrace, ByVal oTVFunc As ITVFunktionen,
                       ByVal sHelp As String, ByVal _PrinterCache As Dictionary(Of String, PrinterInfo),
                       ByVal Rechtebuendel As clsRechte, ByVal iWordVersion As Integer, channelM As Global.Selvolio.Central.Documents.Channels.DocumentChannel)
            mRechtebuendel = Rechtebuendel
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()
            sIniFile = sLocalIniFile
            sBKDrkSchema = sBKDruckschema
            iTVModus = iModus
            iTVPrintMode = PrintModus
            miWordVersion = iWordVersion
            ' Without a tracer the form is not built, because DruckersteuerungVoreinstellung below
            ' and other code here call oXPTrace directly.
            If oTracer Is Nothing Then
                Throw New Exception("Keine Trace-Objekt vorhanden")
            Else
                oXPTrace = oTracer
            End If
            clsTVFunktionen = oTVFunc
            ' Outside Word mode the settings tool strip is hidden and trays are always listed with
            ' bStandardModus False.
            If iTVModus <> TV_Modus.TV_MODUS_WORD Then
                ToolStripEinstellungen.Visible = False
                bStandardModus = False
            Else
                With ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem
                    .Checked = GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjects", "0", sIniFile)
                End With
                With ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem
                    ' The Abschrift menu caption is made from the original's caption by swapping
                    ' "beim Original" for "bei Abschriften"; if that phrase is missing, the
                    ' caption stays the same.
                    .Text = ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Text.Replace("beim Original", "bei Abschriften")
                    .Checked = GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjectsA", "0", sIniFile)
                    .Visible = True
                End With

                ' bStandardModus is False when PDF printing is configured. Otherwise it is True
                ' unless "Abschrift"/"Komplett" equals 2. Example: no entry gives default "1", so
                ' True; "2" gives False; non-numeric text becomes 0 through Val, so True.
                If DruckersteuerungVoreinstellung() Then
                    bStandardModus = False
                Else

                    bStandardModus = Not _
                        (CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) = 2)
                End If
            End If
            ' In SelvoLio print mode all three tray label pairs carry the captions set on the
            ' original's labels.
            If PrintModus = TV_PrintMode.TV_PrintMode_SelvoLio Then
                lblOriginalSchachtS1.Text = "1. Blatt"
                lblOriginalSchachtF.Text = "Folgeblätter"

                lblAbschriftSchachtS1.Text = lblOriginalSchachtS1.Text
                lblAbschriftSchachtF.Text = lblOriginalSchachtF.Text

                lblLAbschriftSchachtS1.Text = lblOriginalSchachtS1.Text
                lblLAbschriftSchachtF.Text = lblOriginalSchachtF.Text
            End If
            ' Help opens by topic id with keyword "1800"; sHelpfile keeps the same path for the
            ' input box used when renaming.
            With RaHelpProvider1
                .HelpNamespace = sHelp
                sHelpfile = sHelp
                .SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
                .SetHelpKeyword(Me, "1800")
                .SetShowHelp(Me, True)
            End With
            ' Assigned last; nothing earlier in the constructor reads PrinterCache.
            PrinterCache = _PrinterCache
        End Sub
        ''' <summary>
        ''' Returns True when "Druck"/"PDFDruck" is non-zero. Val makes a missing, empty or
        ''' non-numeric value 0, so False. Any exception also gives False. The trace messages are
        ''' written only when RADebugFlag is set.
        ''' </summary>
        Private Function DruckersteuerungVoreinstellung() As Boolean
            Dim bReturn As Boolean = False
            Try
                bReturn = Not Val(RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "0", sIniFile)) = 0
                If oXPTrace.RADebugFlag Then
                    If bReturn Then
                        oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "SELVOLIO = ExtendedPDF lt GE")
                    Else
                        oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal lt GE")
                    End If
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal weil Fehler")
                End If
            End Try
            Return bReturn
        End Function

        ''' <summary>
        ''' Opens an input box to rename the selected scheme. The help keyword is switched to "5330"
        ''' for the dialog and put back afterwards if there was one. The dialog repeats while
        ''' DruckschemaUmbenennen rejects the name (empty or duplicate). Cancel, an unchanged name,
        ''' a protected entry or success ends the loop.
        ''' </summary>
        Private Sub DruckschemaUmbenennenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckschemaUmbenennenToolStripMenuItem.Click
            Dim oIniPrep As New clsIniPrepare(Nothing)

            Dim sHelpText As String = Nothing
            sHelpText = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5330")

            Dim sDruckschemaAlt As String = cmbDruckschema.Text
            Dim index As Integer

            Dim ib As frmInputBox
            Dim bOK As Boolean
            Dim sDruckschemaNeu As String

            ib = New frmInputBox(Name, sHelpfile, oXPTrace, 5330)
            clsTVFunktionen.CenterDialog(ib)
            With ib
                .Text = "Druckschema umbenennen"
                .Eingabe = sDruckschemaAlt
                .Meldungszeile = "Neue Bezeichnung:"

                Do
                    bOK = True
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        index = cmbDruckschema.FindStringExact(sDruckschemaAlt)
                        ' Entries at positions 0 to 3 of the combo cannot be renamed; only later
                        ' entries pass.
                        If index > 3 Then
                            sDruckschemaNeu = .Eingabe.Trim
                            If sDruckschemaNeu <> sDruckschemaAlt Then
                                If DruckschemaUmbenennen(sDruckschemaAlt, sDruckschemaNeu) Then
                                    ' The combo item text is replaced and the scheme saved with
                                    ' bInit True, then LeseDruckschemata reloads the list before
                                    ' the new name is looked up again and applied.
                                    bInit = True
                                    cmbDruckschema.Items(index) = sDruckschemaNeu
                                    ' Reuses the save button's handler so the renamed scheme is
                                    ' stored the same way as a manual save.
                                    btnDruckschemaSpeichern_Click(sender, e)
                                    bInit = False
                                    LeseDruckschemata()
                                    cmbDruckschema.SelectedIndex = cmbDruckschema.FindStringExact(sDruckschemaNeu)
                                    WendeDruckschemaAn(cmbDruckschema.Text, False)
                                Else
                                    bOK = False
                                End If
                            End If
                        Else
                            clsTVFunktionen.ShowMessageBox(clsTVFunktionen.MSG_INTERFACE_INFORMATION, "Dieses Druckschema kann nicht umbenannt werden!", MsgBoxStyle.Information)
                        End If
                    End If
                Loop Until bOK
                .Close()
                .Dispose()
                ib = Nothing
            End With
            If Not String.IsNullOrEmpty(sHelpText) Then
                RaHelpProvider1.SetHelpKeyword(Me, sHelpText)
            End If

        End Sub

        ''' <summary>
        ''' Renames in oDruckschemata alone. The first '|' field of the stored value is replaced and
        ''' the entry is moved to the new key, e.g. "Alt|x|y" becomes "Neu|x|y" under "Neu". An
        ''' empty new name or an existing key shows a message and returns False, so the caller keeps
        ''' the dialog open. The caller trims input, so a name of only spaces counts as empty. If
        ''' the old name is not a key, a message is shown and True is returned.
        ''' </summary>
        Private Function DruckschemaUmbenennen(ByVal sAlt As String, ByVal sNeu As String) As Boolean
            If oDruckschemata.ContainsKey(sAlt) Then
                If sNeu.Length = 0 Then
                    MsgBox("Druckschema ohne Bezeichnung nicht zulässig." &
                           vbCr & "Bitte wählen Sie eine Bezeichnung.",
                           MsgBoxStyle.OkOnly, "Druckschema umbenennen")
                    Return False
                End If
                If oDruckschemata.ContainsKey(sNeu) Then
                    MsgBox("Druckschema mit dieser Bezeichnung schon vorhanden." &
                           vbCr & "Bitte wählen Sie eine andere Bezeichnung.",
                           MsgBoxStyle.OkOnly, "Druckschema umbenennen")
                    Return False
                End If
                Dim sSchema As String = oDruckschemata.Item(sAlt)
                Dim teile As String()
                teile = Split(sSchema, "|")
                teile(0) = sNeu
                sSchema = Join(teile, "|")
                oDruckschemata.Remove(sAlt)
                oDruckschemata.Add(sNeu, sSchema)
            Else
                MsgBox("Es wurde kein Druckschema ausgewählt.", MsgBoxStyle.OkOnly, "Druckschema umbenennen")
            End If
            Return True
        End Function

        ''' <summary>
        ''' Non-numeric text cancels validation, so focus stays in the field. If the start page is
        ''' greater than the end page, the end is set to the document's page count from
        ''' wrGibAnzahlSeiten, e.g. from 5 to 3 becomes 5 to the last page.
        ''' </summary>
        Private Sub txtDruckbereichVon_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDruckbereichVon.Validating
            If IsNumeric(txtDruckbereichVon.Text) Then
                If CInt(Val(txtDruckbereichVon.Text)) > CInt(Val(txtDruckbereichBis.Text)) Then
                    txtDruckbereichBis.Text = clsTVFunktionen.wrGibAnzahlSeiten.ToString
                End If
            Else
                e.Cancel = True
            End If
        End Sub

        ''' <summary>
        ''' Same range rule, started from the end field; only the end field must be numeric here,
        ''' and a non-numeric start counts as 0 through Val.
        ''' </summary>
        Private Sub txtDruckbereichBis_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDruckbereichBis.Validating
            If IsNumeric(txtDruckbereichBis.Text) Then
                If CInt(Val(txtDruckbereichVon.Text)) > CInt(Val(txtDruckbereichBis.Text)) Then
                    txtDruckbereichBis.Text = clsTVFunktionen.wrGibAnzahlSeiten.ToString
                End If
            Else
                e.Cancel = True
            End If
        End Sub
        ''' <summary>
        ''' Val reads the leading number and ignores the rest, so "3 Stück" gives 3 and "" gives 0.
        ''' The Double is then converted to Integer with rounding, e.g. "2.7" gives 3.
        ''' </summary>
        Private Function GetAnzahlEx(ByVal oTxtBox As System.Windows.Forms.TextBox) As Integer
            Return Val(oTxtBox.Text)
        End Function
        ''' <summary>
        ''' True as soon as any of the six copy counts (original, Abschrift, certified, free,
        ''' LAbschrift, draft) is above zero, checked in that order; all empty or zero gives False.
        ''' </summary>
        Private Function WillThereBeAnyPrinting() As Boolean
            Dim bReturn As Boolean

            bReturn = GetAnzahlEx(txtAnzahlOriginal) > 0
            If bReturn = False Then
                bReturn = GetAnzahlEx(txtAnzahlAbschrift) > 0
                If bReturn = False Then
                    bReturn = GetAnzahlEx(txtAnzahlBeglaubigteAbschrift) > 0
                    If bReturn = False Then
                        bReturn = GetAnzahlEx(txtAnzahlAbschriftFrei) > 0
                        If bReturn = False Then
                            bReturn = GetAnzahlEx(txtAnzahlLAbschrift) > 0
                            If bReturn = False Then
                                bReturn = GetAnzahlEx(txtAnzahlEntwurf) > 0
                            End If
                        End If
                    End If
                End If
            End If
            Return bReturn
        End Function
        ''' <summary>
        ''' bInit is True only while the text is cleared and is set back to False afterwards.
        ''' </summary>
        Private Sub TextBoxClear(ByRef oTextBox As System.Windows.Forms.TextBox)
            bInit = True
            oTextBox.Text = String.Empty
            bInit = False
        End Sub

        ''' <summary>
        ''' Zero, negative or non-numeric counts are cleared to empty, and GetAnzahlEx reads empty
        ''' as 0 again.
        ''' </summary>
        Private Sub txtAnzahlOriginal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAnzahlOriginal.Validating
            If GetAnzahlEx(txtAnzahlOriginal) <= 0 Then
                TextBoxClear(txtAnzahlOriginal)
            End If
        End Sub

        Private Sub txtAnzahlBeglaubigteAbschrift_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAnzahlBeglaubigteAbschrift.Validating
            If GetAnzahlEx(txtAnzahlBeglaubigteAbschrift) <= 0 Then
                TextBoxClear(txtAnzahlBeglaubigteAbschrift)
            End If
        End Sub

        ''' <summary>
        ''' Whether parameter 20221 is active decides where LAbschrift counts are cleared: here on
        ''' SizeChanged when it is inactive, and in the Validating handler below when it is active.
        ''' </summary>
        Private Sub txtAnzahlLAbschrift_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnzahlLAbschrift.SizeChanged
            ' Abschriftenanzahl darf leer sein, außer Anzahl muss immer eingetragen sein
            If AufParameterAktiv(20221) = False Then
                If GetAnzahlEx(txtAnzahlLAbschrift) <= 0 Then
                    TextBoxClear(txtAnzahlLAbschrift)
                End If
            End If
        End Sub
        Private Sub txtAnzahlLAbschrift_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAnzahlLAbschrift.Validating
            If AufParameterAktiv(20221) = True Then
                If GetAnzahlEx(txtAnzahlLAbschrift) <= 0 Then
                    TextBoxClear(txtAnzahlLAbschrift)
                End If
            End If
        End Sub

        Private Sub txtAnzahlEntwurf_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAnzahlEntwurf.Validating
            If GetAnzahlEx(txtAnzahlEntwurf) <= 0 Then
                TextBoxClear(txtAnzahlEntwurf)
            End If
        End Sub

        Private Sub txtAnzahlAbschriftFrei_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAnzahlAbschriftFrei.Validating
            If GetAnzahlEx(txtAnzahlAbschriftFrei) <= 0 Then
                TextBoxClear(txtAnzahlAbschriftFrei)
            End If
        End Sub
        ''' <summary>
        ''' The picture toggles chkRAepost, but only while that checkbox is enabled, so a disabled
        ''' option cannot be changed through the picture.
        ''' </summary>
        Private Sub picEBrief_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picEBrief.Click
            If CType(chkRAepost, System.Windows.Forms.Control).Enabled Then
                CType(chkRAepost, System.Windows.Forms.CheckBox).Checked = Not CType(chkRAepost, System.Windows.Forms.CheckBox).Checked
            End If
        End Sub

        ''' <summary>
        ''' F1 on the form opens the help file stored in HelpNamespace and marks the key as handled.
        ''' </summary>
        Private Sub frmDrucken_KeyDownHilfe(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Select Case e.KeyCode
                Case Keys.F1
                    Help.ShowHelp(Me, RaHelpProvider1.HelpNamespace)
                    e.Handled = True
            End Select
        End Sub

    End Class

End Namespace
