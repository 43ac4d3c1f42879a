' Applies a saved print schema to the print dialog. A schema is one pipe-separated string whose
' fields are assigned by position, so field z always goes to oControls(z). WendeDruckschemaAn
' resolves the schema name, falling back to the profile entry for the current schema, and looks it
' up in oDruckschemata. It then writes each field into the matching ComboBox, RadioButton,
' CheckBox or TextBox, checking printer and tray combos against available printers and trays with
' one of three fallback strategies chosen by parameters 50003 and 70006. Dependent control
' handlers are called directly with bInit cleared, ÄndereSchemaDefinition can optionally be
' attached to each control's change event, and printer profiles are reloaded at the end unless
' parameter 50003 is active.
Imports System.Data.OleDb
Imports Selvolio.Office.Druckdateien
Imports talrevik.business.documentmanager
Imports talrevik.business.datenexport
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.windowsdatamanager
Imports galvolin.common.contracts
Imports Selvolio.Central.Documents.Channels
Imports Selvolio.Central.EVersand
Imports Selvolio.VFS
Imports talrevik.business.stammdaten
Imports ra.business.cloudbox
Imports ra.framework.documentmanager.interfaces
Imports galvolin.ui

Imports galvolin.common.routines.schriftfeldfunktionen

Namespace ui

Partial Public Class frmDrucken
    Inherits Form

    ''' <summary>
    ''' Wendet ein Druckschema auf die Controls des Dialogs an
    ''' </summary>
    Public Sub WendeDruckschemaAn(ByVal sSchemaName As String, Optional ByVal bInitChangedEvents As Boolean = False)
        Dim sAlleIn() As String
        Dim z As Integer
        Dim MeinControl As Control
        Dim gewListe As String
        Dim wert As String

        ' gewListe captures the schema combo's text before anything is applied. The profile
        ' fallbacks below receive this earlier value even after the loop has overwritten
        ' cmbDruckschema from the schema.
        gewListe = Me.cmbDruckschema.Text.ToString()
        ' Layout stays suspended for the whole run. ResumeLayout sits after the Try block, so it
        ' runs whether the schema was applied, not found, or cut short by an exception.
        Me.SuspendLayout()
        Try
            ' Both "<kein>" and "0" mean that no explicit schema was given. The name is then read
            ' from the Druckschemata/SchemaAktuell entry of sIniFile, with an empty default when
            ' that entry is missing.
            If sSchemaName.Equals("<kein>") Or sSchemaName.Equals("0") Then
                sSchemaName = RARuntime.Instance.RAGetProfile("Druckschemata", "SchemaAktuell", "", sIniFile)
            End If

            ' Trimming pairs with the trimmed dictionary keys below, so a name with surrounding
            ' spaces finds the same entry as one without.
            sSchemaName = sSchemaName.Trim

            ' bIndividuell is assigned only inside the save-mode block below.
            Dim bIndividuell As Boolean
            Dim oSchemata As Dictionary(Of String, String)
            Try
                ' Keys are trimmed to match the trimmed name. If two keys differ only in
                ' surrounding spaces, trimming makes them equal and ToDictionary throws. The
                ' fallback then keeps the raw keys, and a key stored with spaces is no longer
                ' found by the trimmed name.
                oSchemata = oDruckschemata.ToDictionary(Function(x) x.Key.Trim, Function(x) x.Value)
            Catch ex As Exception
                oSchemata = oDruckschemata.ToDictionary(Function(x) x.Key, Function(x) x.Value)
            End Try

            ' An unknown name goes to the Else branch, which reports it and selects the first
            ' schema instead of applying any fields.
            If oSchemata.ContainsKey(sSchemaName) Then
                ' aktuelles Schema auch retten
                If (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = Save_Modi_Poss.SAVE_MODE_DD AndAlso Not HatErDasVerwalterRecht("WendeDruckschemaAn") Then
                    ' Or evaluates both sides, so Helper.IsRMMobilBox is read even when the name
                    ' already equals ksSchemaIndividuell.
                    bIndividuell = sSchemaName.Trim = ksSchemaIndividuell Or Helper.IsRMMobilBox
                    DDSpeichernAblen(bIndividuell)
                    ' Example: for the individual schema with mbGEohneAktenretent set,
                    ' DDSpeichernAblen gets True and EAkteSpeichernAblen gets False.
                    EAkteSpeichernAblen(bIndividuell And Not mbGEohneAktenretent)
                End If
                ' Fields are split without trimming. Example: "A||1" yields "A", "" and "1" for
                ' oControls(0), oControls(1) and oControls(2). How an empty field is treated
                ' depends on the control branch below.
                sAlleIn = Split(oSchemata(sSchemaName), "|")

                ' Fields beyond the end of oControls produce Nothing and are skipped. If the
                ' schema has fewer fields than oControls, the remaining controls keep their
                ' current values.
                For z = 0 To sAlleIn.Length - 1
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("WendeDruckschemaAn", "Index: " & z.ToString)
                    End If

                    ' --- Leerzeichen werden gebraucht bei mehrzeiligen Texten
                    wert = sAlleIn(z)

                    ' --- ControlArray: alle Controls in ControlArray schieben
                    MeinControl = If(z < oControls.Length, oControls(z), Nothing)
                    If Not MeinControl Is Nothing Then
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("WendeDruckschemaAn", "Control: " & MeinControl.Name)
                        End If

                        ' Types are compared exactly with Is. A class derived from ComboBox, or
                        ' from any other type tested below, matches no branch and only produces
                        ' the unknown-type trace.
                        If MeinControl.GetType Is GetType(ComboBox) Then
                            ' Oase 791 Drucker neu
                            ' beim Sync mit der Datenfalle Schachteinstellungen anwenden
                            If Helper.AufParameterAktiv(50003, 0) Then
                                ' With parameter 50003 active, a printer field that is empty or
                                ' not in the available list is resolved by
                                ' PrinterProfilesMitLokalEinstellung, using a prefix for the copy
                                ' type and the earlier schema name in gewListe.
                                If MeinControl Is Me.cmbDruckerOriginal Then
                                    If String.IsNullOrEmpty(wert) Then
                                        PrinterProfilesMitLokalEinstellung("PrinterO_", gewListe, Me.cmbDruckerOriginal)
                                    Else
                                        ' GetAvailablePrinters is queried again for every printer
                                        ' field. Only a listed name is written into the combo.
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then
                                            MeinControl.Text = wert
                                        Else
                                            Me.PrinterProfilesMitLokalEinstellung("PrinterO_", gewListe, Me.cmbDruckerOriginal)
                                        End If
                                    End If
                                ElseIf MeinControl Is Me.cmbDruckerAbschrift Then
                                    If String.IsNullOrEmpty(wert) Then
                                        Me.PrinterProfilesMitLokalEinstellung("PrinterA_", gewListe, Me.cmbDruckerAbschrift)
                                    Else
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then
                                            MeinControl.Text = wert
                                        Else
                                            Me.PrinterProfilesMitLokalEinstellung("PrinterA_", gewListe, Me.cmbDruckerAbschrift)
                                        End If
                                    End If
                                ElseIf MeinControl Is Me.cmbDruckerLAbschrift Then
                                    ' The LAbschrift printer uses the PrinterLA_ prefix. The three
                                    ' printer branches differ only in prefix and target combo.
                                    If String.IsNullOrEmpty(wert) Then
                                        Me.PrinterProfilesMitLokalEinstellung("PrinterLA_", gewListe, Me.cmbDruckerLAbschrift)
                                    Else
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then
                                            MeinControl.Text = wert
                                        Else
                                            Me.PrinterProfilesMitLokalEinstellung("PrinterLA_", gewListe, Me.cmbDruckerLAbschrift)
                                        End If
                                    End If
                                ElseIf MeinControl Is Me.cmbAufdruckAbschrift Or
                                       MeinControl Is Me.cmbAufdruckLAbschrift Or
                                       MeinControl Is Me.cmbDruckschema Then
                                    ' Imprint and schema combos take the field text as is, without
                                    ' checking it against their list items.
                                    MeinControl.Text = wert
                                ElseIf MeinControl Is Me.cmbSchachtS1Original Then
                                    ' Each tray field is checked against whatever text the
                                    ' matching printer combo holds at this moment. A printer's
                                    ' slot therefore has to come before its tray slots in
                                    ' oControls, or the tray is checked against the previous
                                    ' printer.
                                    If Helper.IsTrayOK(Me.cmbDruckerOriginal.Text, wert) Then
                                        Me.cmbSchachtS1Original.Text = wert
                                    Else
                                        ' An unusable tray falls back to
                                        ' SchachtProfilesMitLoKalEinstellung with a tray-specific
                                        ' prefix. The six tray branches differ only in prefix,
                                        ' tray combo and printer combo.
                                        SchachtProfilesMitLoKalEinstellung(Me.cmbDruckerOriginal.Text, "PrinterTrayO1_", gewListe, cmbSchachtS1Original)
                                    End If

                                    ' bInit is cleared while the tray's TextChanged and Validating
                                    ' handlers are called directly. Afterwards it is set to True
                                    ' rather than restored, so this block leaves bInit True even
                                    ' if it was False on entry.
                                    bInit = False
                                    cmbSchachtS1Original_TextChanged(MeinControl, System.EventArgs.Empty)
                                    ' The handlers run for the new tray whether or not an event
                                    ' was raised. The CancelEventArgs passed here is never
                                    ' inspected afterwards, so a Cancel set by the handler has no
                                    ' effect.
                                    cmbSchachtS1Original_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeOriginal Then
                                    ' The follow-page tray of the Original uses the same check
                                    ' against cmbDruckerOriginal, with the PrinterTrayOF_ prefix.
                                    If Helper.IsTrayOK(Me.cmbDruckerOriginal.Text, wert) Then
                                        Me.cmbSchachtFolgeOriginal.Text = wert
                                    Else
                                        SchachtProfilesMitLoKalEinstellung(Me.cmbDruckerOriginal.Text, "PrinterTrayOF_", gewListe, cmbSchachtFolgeOriginal)
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeOriginal_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeOriginal_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtS1Abschrift Then
                                    ' Abschrift trays are checked against cmbDruckerAbschrift, not
                                    ' against the Original printer.
                                    If Helper.IsTrayOK(Me.cmbDruckerAbschrift.Text, wert) Then
                                        Me.cmbSchachtS1Abschrift.Text = wert
                                    Else
                                        SchachtProfilesMitLoKalEinstellung(Me.cmbDruckerAbschrift.Text, "PrinterTrayA1_", gewListe, cmbSchachtS1Abschrift)
                                    End If

                                    bInit = False
                                    cmbSchachtS1Abschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1Abschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeAbschrift Then
                                    If Helper.IsTrayOK(Me.cmbDruckerAbschrift.Text, wert) Then
                                        Me.cmbSchachtFolgeAbschrift.Text = wert
                                    Else
                                        SchachtProfilesMitLoKalEinstellung(Me.cmbDruckerAbschrift.Text, "PrinterTrayAF_", gewListe, cmbSchachtFolgeAbschrift)
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtS1LAbschrift Then
                                    ' LAbschrift trays are checked against cmbDruckerLAbschrift in
                                    ' the same way.
                                    If Helper.IsTrayOK(Me.cmbDruckerLAbschrift.Text, wert) Then
                                        Me.cmbSchachtS1LAbschrift.Text = wert
                                    Else
                                        SchachtProfilesMitLoKalEinstellung(Me.cmbDruckerLAbschrift.Text, "PrinterTrayLA1_", gewListe, cmbSchachtS1LAbschrift)
                                    End If

                                    bInit = False
                                    cmbSchachtS1LAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1LAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeLAbschrift Then
                                    If Helper.IsTrayOK(Me.cmbDruckerLAbschrift.Text, wert) Then
                                        Me.cmbSchachtFolgeLAbschrift.Text = wert
                                    Else
                                        SchachtProfilesMitLoKalEinstellung(Me.cmbDruckerLAbschrift.Text, "PrinterTrayLAF_", gewListe, cmbSchachtFolgeLAbschrift)
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeLAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeLAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                End If
                            ElseIf Helper.AufParameterAktiv(70006, 0) Then
                                ' With parameter 70006 active instead, the Original and Abschrift
                                ' printers share one handling. An empty or unlisted printer falls
                                ' back to sDefaultPrinter rather than to a profile.
                                If MeinControl Is Me.cmbDruckerOriginal Or MeinControl Is Me.cmbDruckerAbschrift Then
                                    ' Bislang (Version 2) wurde für Original und Abschrift die gleiche Druckerinformation genutzt.

                                    If (String.IsNullOrEmpty(wert)) Then
                                        ' Unter V3 sehr wohl sinnvoll, eine leere Einstellung zu speichern
                                        MeinControl.Text = sDefaultPrinter
                                        ' bDruckerOriMitLokEinstellung is written for both the
                                        ' Original and the Abschrift slot. Whichever of the two
                                        ' comes later in oControls decides the value that remains.
                                        bDruckerOriMitLokEinstellung = True
                                    Else
                                        ' #Printer 2023
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then
                                            ' Wir übernehmen nur die Einstellung aus der Druckerliste.
                                            If MeinControl Is Me.cmbDruckerOriginal Then
                                                Me.cmbDruckerOriginal.Text = wert
                                            Else
                                                Me.cmbDruckerAbschrift.Text = wert
                                            End If
                                            ' False records that the schema's own printer was
                                            ' taken instead of the default.
                                            bDruckerOriMitLokEinstellung = False
                                        Else
                                            ' Schemae benötigt kein DruckerCache-Nachladen zur Abfrage existieren s87367
                                            ' Den Standard soll es immerhin geben.
                                            MeinControl.Text = sDefaultPrinter
                                            bDruckerOriMitLokEinstellung = True
                                        End If
                                    End If
                                ElseIf MeinControl Is Me.cmbDruckerLAbschrift Then
                                    ' The LAbschrift printer gets the same sDefaultPrinter
                                    ' fallback but leaves bDruckerOriMitLokEinstellung untouched.
                                    If (String.IsNullOrEmpty(wert)) Then
                                        MeinControl.Text = sDefaultPrinter
                                    Else
                                        '#Printer
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then

                                            Me.cmbDruckerLAbschrift.Text = wert
                                        Else
                                            ' Schemae benötigt kein DruckerCache-Nachladen zur Abfrage existieren s87367
                                            ' Den Standard soll es immerhin geben.
                                            MeinControl.Text = sDefaultPrinter
                                        End If
                                    End If

                                ElseIf MeinControl Is Me.cmbAufdruckAbschrift Or
                                       MeinControl Is Me.cmbAufdruckLAbschrift Or
                                       MeinControl Is Me.cmbDruckschema Then
                                    ' Each of the three combos is assigned by its own test, with
                                    ' the same effect as the 50003 branch: the text is copied
                                    ' unchecked.
                                    If MeinControl Is Me.cmbAufdruckAbschrift Then
                                        Me.cmbAufdruckAbschrift.Text = wert
                                    End If
                                    If MeinControl Is Me.cmbAufdruckLAbschrift Then
                                        Me.cmbAufdruckLAbschrift.Text = wert
                                    End If
                                    If MeinControl Is Me.cmbDruckschema Then
                                        Me.cmbDruckschema.Text = wert
                                    End If
                                ElseIf MeinControl Is Me.cmbSchachtS1Original Then
                                    ' Here the tray name must match a Schachtname in the Trays of
                                    ' the PrinterCache entry for the current printer text.
                                    ' Example: for field "B" with trays "A" and "B" the count is 1
                                    ' and the text is set. With no match, the first list item is
                                    ' selected, and an empty list leaves the combo unchanged.
                                    If (From k In Me.PrinterCache(Me.cmbDruckerOriginal.Text).Trays
                                        Where k.Schachtname = wert).Count > 0 Then
                                        MeinControl.Text = wert
                                    ElseIf Me.cmbSchachtS1Original.Items.Count > 0 Then
                                        Me.cmbSchachtS1Original.SelectedIndex = 0
                                    End If

                                    ' The same bInit handling as in the 50003 branch: cleared for
                                    ' the direct handler calls, then set to True.
                                    bInit = False
                                    cmbSchachtS1Original_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1Original_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeOriginal Then
                                    ' The follow-page Original tray uses the same cache lookup
                                    ' against cmbDruckerOriginal.
                                    If (From k In Me.PrinterCache(Me.cmbDruckerOriginal.Text).Trays
                                        Where k.Schachtname = wert).Count > 0 Then
                                        MeinControl.Text = wert
                                    ElseIf Me.cmbSchachtFolgeOriginal.Items.Count > 0 Then
                                        Me.cmbSchachtFolgeOriginal.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeOriginal_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeOriginal_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtS1Abschrift Then
                                    ' Abschrift trays look up the cache entry of
                                    ' cmbDruckerAbschrift.
                                    If (From k In Me.PrinterCache(Me.cmbDruckerAbschrift.Text).Trays
                                        Where k.Schachtname = wert).Count > 0 Then
                                        MeinControl.Text = wert
                                    ElseIf Me.cmbSchachtS1Abschrift.Items.Count > 0 Then
                                        Me.cmbSchachtS1Abschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtS1Abschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1Abschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeAbschrift Then
                                    If (From k In Me.PrinterCache(Me.cmbDruckerAbschrift.Text).Trays
                                        Where k.Schachtname = wert).Count > 0 Then
                                        MeinControl.Text = wert
                                    ElseIf Me.cmbSchachtFolgeAbschrift.Items.Count > 0 Then
                                        Me.cmbSchachtFolgeAbschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtS1LAbschrift Then
                                    ' LAbschrift trays look up the cache entry of
                                    ' cmbDruckerLAbschrift.
                                    If (From k In Me.PrinterCache(Me.cmbDruckerLAbschrift.Text).Trays
                                        Where k.Schachtname = wert).Count > 0 Then
                                        MeinControl.Text = wert
                                    ElseIf Me.cmbSchachtS1LAbschrift.Items.Count > 0 Then
                                        Me.cmbSchachtS1LAbschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtS1LAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1LAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeLAbschrift Then
                                    If (From k In Me.PrinterCache(Me.cmbDruckerLAbschrift.Text).Trays
                                        Where k.Schachtname = wert).Count > 0 Then
                                        MeinControl.Text = wert
                                    ElseIf Me.cmbSchachtFolgeLAbschrift.Items.Count > 0 Then
                                        Me.cmbSchachtFolgeLAbschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeLAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeLAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                End If
                            Else
                                ' Without either parameter, an empty or unlisted printer is reset
                                ' by SetAsDefaultPrinter on the combo itself.
                                ' bDruckerOriMitLokEinstellung records whether that fallback was
                                ' used, and again the later of the two slots wins.
                                If MeinControl Is Me.cmbDruckerOriginal Or MeinControl Is Me.cmbDruckerAbschrift Then
                                    If String.IsNullOrEmpty(wert) Then
                                        If oXPTrace.RADebugFlag Then
                                            oXPTrace.Monitor("WendeDruckschemaAn", "sWert leer")
                                        End If

                                        ' The combo itself is passed to SetAsDefaultPrinter, so
                                        ' the fallback is written straight into the control; the
                                        ' trace that follows shows the resulting text.
                                        SetAsDefaultPrinter(DirectCast(MeinControl, ComboBox))

                                        If oXPTrace.RADebugFlag Then
                                            oXPTrace.Monitor("WendeDruckschemaAn", "Drucker: " & MeinControl.Text)
                                        End If

                                        bDruckerOriMitLokEinstellung = True
                                    Else
                                        If oXPTrace.RADebugFlag Then
                                            oXPTrace.Monitor("WendeDruckschemaAn", "sWert = " & wert)
                                        End If

                                        ' #printer
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then
                                            If oXPTrace.RADebugFlag Then
                                                oXPTrace.Monitor("WendeDruckschemaAn", "gültiger Drucker")
                                            End If

                                            MeinControl.Text = wert
                                            bDruckerOriMitLokEinstellung = False
                                        Else
                                            If oXPTrace.RADebugFlag Then
                                                oXPTrace.Monitor("WendeDruckschemaAn", "UNgültiger Drucker")
                                            End If

                                            ' An unlisted printer is handled exactly like an empty
                                            ' field.
                                            SetAsDefaultPrinter(DirectCast(MeinControl, ComboBox))

                                            bDruckerOriMitLokEinstellung = True
                                        End If
                                    End If

                                    If oXPTrace.RADebugFlag Then
                                        oXPTrace.Monitor("WendeDruckschemaAn", "Drucker durch")
                                    End If
                                ElseIf MeinControl Is Me.cmbDruckerLAbschrift Then
                                    ' The LAbschrift printer uses the same fallback but does not
                                    ' touch bDruckerOriMitLokEinstellung.
                                    If String.IsNullOrEmpty(wert) Then
                                        SetAsDefaultPrinter(DirectCast(MeinControl, ComboBox))
                                    Else
                                        ' #Printer 2023
                                        If galvolin.common.[out].Printer.Printer.GetAvailablePrinters().Contains(wert) Then
                                            MeinControl.Text = wert
                                        Else
                                            SetAsDefaultPrinter(DirectCast(MeinControl, ComboBox))
                                        End If
                                    End If

                                ElseIf MeinControl Is Me.cmbAufdruckAbschrift Or
                                       MeinControl Is Me.cmbAufdruckLAbschrift Or
                                       MeinControl Is Me.cmbDruckschema Then
                                    MeinControl.Text = wert
                                ElseIf MeinControl Is Me.cmbSchachtS1Original Then
                                    ' Trays are checked with Helper.IsTrayOK against the current
                                    ' printer text. On failure the first entry is selected if the
                                    ' list has any; no profile lookup is made in this mode.
                                    If Helper.IsTrayOK(Me.cmbDruckerOriginal.Text, wert) Then
                                        Me.cmbSchachtS1Original.Text = wert
                                    ElseIf Me.cmbSchachtS1Original.Items.Count > 0 Then
                                        Me.cmbSchachtS1Original.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtS1Original_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1Original_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeOriginal Then
                                    If Helper.IsTrayOK(Me.cmbDruckerOriginal.Text, wert) Then
                                        Me.cmbSchachtFolgeOriginal.Text = wert
                                    ElseIf Me.cmbSchachtFolgeOriginal.Items.Count > 0 Then
                                        Me.cmbSchachtFolgeOriginal.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeOriginal_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeOriginal_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtS1Abschrift Then
                                    If Helper.IsTrayOK(Me.cmbDruckerAbschrift.Text, wert) Then
                                        Me.cmbSchachtS1Abschrift.Text = wert
                                    ElseIf Me.cmbSchachtS1Abschrift.Items.Count > 0 Then
                                        Me.cmbSchachtS1Abschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtS1Abschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1Abschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeAbschrift Then
                                    If Helper.IsTrayOK(Me.cmbDruckerAbschrift.Text, wert) Then
                                        Me.cmbSchachtFolgeAbschrift.Text = wert
                                    ElseIf Me.cmbSchachtFolgeAbschrift.Items.Count > 0 Then
                                        Me.cmbSchachtFolgeAbschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtS1LAbschrift Then
                                    If Helper.IsTrayOK(Me.cmbDruckerLAbschrift.Text, wert) Then
                                        Me.cmbSchachtS1LAbschrift.Text = wert
                                    ElseIf Me.cmbSchachtS1LAbschrift.Items.Count > 0 Then
                                        Me.cmbSchachtS1LAbschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtS1LAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtS1LAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                ElseIf MeinControl Is Me.cmbSchachtFolgeLAbschrift Then
                                    If Helper.IsTrayOK(Me.cmbDruckerLAbschrift.Text, wert) Then
                                        Me.cmbSchachtFolgeLAbschrift.Text = wert
                                    ElseIf Me.cmbSchachtFolgeLAbschrift.Items.Count > 0 Then
                                        Me.cmbSchachtFolgeLAbschrift.SelectedIndex = 0
                                    End If

                                    bInit = False
                                    cmbSchachtFolgeLAbschrift_TextChanged(MeinControl, System.EventArgs.Empty)
                                    cmbSchachtFolgeLAbschrift_Validating(MeinControl, New System.ComponentModel.CancelEventArgs())
                                    bInit = True
                                End If
                            End If

                            ' The subscription is added only after the value has been set, so
                            ' applying the schema does not fire ÄndereSchemaDefinition for combos.
                            ' Each call with bInitChangedEvents True adds one more subscription.
                            If bInitChangedEvents Then
                                AddHandler DirectCast(MeinControl, ComboBox).TextChanged, AddressOf ÄndereSchemaDefinition
                            End If

                        ElseIf MeinControl.GetType Is GetType(RadioButton) Or
                               MeinControl.GetType Is GetType(XPRadioButton) Then

                            ' An empty field counts as False. CBool accepts numeric strings such
                            ' as "1" and "0" as well as "True" and "False". Any other text throws,
                            ' and the outer Catch then ends the loop for all remaining controls.
                            If String.IsNullOrEmpty(wert) Then wert = "0"

                            If MeinControl.GetType Is GetType(RadioButton) Then
                                ' As with combos, the handler is attached after Checked is set, so
                                ' this assignment does not reach ÄndereSchemaDefinition.
                                DirectCast(MeinControl, RadioButton).Checked = CBool(wert)

                                If bInitChangedEvents Then
                                    AddHandler DirectCast(MeinControl, RadioButton).CheckedChanged, AddressOf ÄndereSchemaDefinition
                                End If
                            Else
                                DirectCast(MeinControl, XPRadioButton).Checked = CBool(wert)

                                If bInitChangedEvents Then
                                    AddHandler DirectCast(MeinControl, XPRadioButton).CheckedChanged, AddressOf ÄndereSchemaDefinition
                                End If
                            End If

                        ElseIf MeinControl.GetType Is GetType(CheckBox) Or
                               MeinControl.GetType Is GetType(XPCheckButton) Then

                            ' chkSignaturmappe is skipped entirely: its schema field is ignored
                            ' and no change handler is attached.
                            If (MeinControl Is chkSignaturmappe) Then
                                ' Unterdrücke ChangeHandler, so dass Änderungen immer überschreiben
                            Else

                                If String.IsNullOrEmpty(wert) Then wert = "0"

                                If MeinControl.GetType Is GetType(CheckBox) Then
                                    ' A plain CheckBox takes the value and the optional handler;
                                    ' unlike XPCheckButtons, no dependent handler is called
                                    ' directly.
                                    DirectCast(MeinControl, CheckBox).Checked = CBool(wert)

                                    If bInitChangedEvents Then
                                        AddHandler DirectCast(MeinControl, CheckBox).CheckedChanged, AddressOf ÄndereSchemaDefinition
                                    End If

                                ElseIf MeinControl.Name = "chkDokumentSpeichern" Then
                                    ' chkDokumentSpeichern keeps its current state when documents
                                    ' cannot be saved, because of mbGEohneAktenretent or
                                    ' SAVE_MODE_NONE. In that case no handler is attached either.
                                    If mbGEohneAktenretent Or iSaveModiPoss = Save_Modi_Poss.SAVE_MODE_NONE Then
                                        ' Die App muß das Häkchen raus nehmen.
                                    Else
                                        DirectCast(MeinControl, XPCheckButton).Checked = CBool(wert)

                                        If bInitChangedEvents Then
                                            AddHandler DirectCast(MeinControl, XPCheckButton).CheckedChanged, AddressOf ÄndereSchemaDefinition
                                        End If
                                        ' bInit is set True here even though this branch never
                                        ' cleared it.
                                        bInit = True
                                    End If

                                Else
                                    ' Versand-Checkboxen nur aktualisieren, wenn sie auch aktiv sind, da sie sonst durch devAuswertungAktualisieren von falsch auf wahr gesetzt werden.
                                    If MeinControl.Enabled Or Not MeinControl.Name.StartsWith("chkVersand") Then
                                        ' A disabled chkVersand box keeps its state. Every other
                                        ' XPCheckButton takes the field whether or not it is
                                        ' enabled.
                                        DirectCast(MeinControl, XPCheckButton).Checked = CBool(wert)
                                    End If

                                    ' The handler is attached whether or not the value was taken,
                                    ' so a skipped chkVersand box still reports later changes.
                                    If bInitChangedEvents Then
                                        AddHandler DirectCast(MeinControl, XPCheckButton).CheckedChanged, AddressOf ÄndereSchemaDefinition
                                    End If

                                    ' The duplex handlers are called directly with bInit cleared,
                                    ' so that dependent controls follow the new check state. Other
                                    ' XPCheckButtons only pass through the bInit reset.
                                    bInit = False
                                    If MeinControl Is Me.chkOriginalDuplexF Then
                                        chkOriginalDuplexF_CheckedChanged(MeinControl, System.EventArgs.Empty)
                                    ElseIf MeinControl Is Me.chkOriginalDuplexS1 Then
                                        chkOriginalDuplexS1_CheckedChanged(MeinControl, System.EventArgs.Empty)
                                    ElseIf MeinControl Is Me.chkAbschriftDuplexF Then
                                        chkAbschriftDuplexF_CheckedChanged(MeinControl, System.EventArgs.Empty)
                                    ElseIf MeinControl Is Me.chkAbschriftDuplexS1 Then
                                        chkAbschriftDuplexS1_CheckedChanged(MeinControl, System.EventArgs.Empty)
                                    ElseIf MeinControl Is Me.chkLAbschriftDuplexF Then
                                        chkLAbschriftDuplexF_CheckedChanged(MeinControl, System.EventArgs.Empty)
                                    ElseIf MeinControl Is Me.chkLAbschriftDuplexS1 Then
                                        chkLAbschriftDuplexS1_CheckedChanged(MeinControl, System.EventArgs.Empty)
                                    End If
                                    bInit = True
                                End If

                            End If
                        ElseIf MeinControl.GetType Is GetType(TextBox) Then
                            ' For text boxes the handler is attached before ResetText and the
                            ' assignment. With bInitChangedEvents True, both changes can therefore
                            ' fire ÄndereSchemaDefinition during this call.
                            If bInitChangedEvents Then
                                AddHandler DirectCast(MeinControl, TextBox).TextChanged, AddressOf ÄndereSchemaDefinition
                            End If

                            ' Every path below starts from an empty box.
                            MeinControl.ResetText()
                            If MeinControl.Name.StartsWith("txtAnzahl") Then
                                ' Val parses the leading number, and CInt's result is used as a
                                ' Boolean, so any nonzero value counts. "3" keeps "3"; "0", "" and
                                ' "abc" clear the box; "2,5" parses to 2 and keeps "2,5"; "0.5"
                                ' rounds to 0 and clears it. The raw field text is stored, not the
                                ' parsed number.
                                If CInt(Val(wert)) Then
                                    ' Without document retention the LAbschrift count is always
                                    ' cleared, whatever the schema holds.
                                    If mbGEohneAktenretent AndAlso MeinControl.Name = "txtAnzahlLAbschrift" Then
                                        MeinControl.Text = String.Empty
                                    Else
                                        MeinControl.Text = wert
                                    End If
                                Else
                                    MeinControl.Text = String.Empty
                                End If
                            Else
                                ' bInit is cleared only around the print-range assignment, so that
                                ' box's TextChanged logic runs in its non-initialising state while
                                ' the new text is set.
                                If MeinControl.Name.StartsWith("txtDruckbereich") Then bInit = False
                                MeinControl.Text = wert
                                If MeinControl.Name.StartsWith("txtDruckbereich") Then bInit = True
                            End If
                        ElseIf oXPTrace.RADebugFlag(XPtraceSysDebug.Bit2) Then
                            oXPTrace.Monitor("WendeDruckschemaAn", "unbekannter Control-Typ")
                        End If
                        ' Refresh repaints each processed control right away, because
                        ' SuspendLayout stops layout but not painting.
                        MeinControl.Refresh()
                    End If
                Next z
            Else
                'gewünschtes Schema gibt es nicht mehr
                clsTVFunktionen.ShowMessageBox(clsTVFunktionen.MSG_INTERFACE_ERROR,
                               "Druckschema <" & sSchemaName & "> nicht gefunden!",
                               MsgBoxStyle.Information
                               )
                ' After the message, the first schema in the list is selected if there is one; no
                ' field of the requested schema is applied.
                If Me.cmbDruckschema.Items.Count > 0 Then
                    Me.cmbDruckschema.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            ' Any exception ends the loop. Controls handled before it keep their new values, and
            ' the error is traced only when the Bit2 flag is set.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Bit2) Then
                oXPTrace.Monitor("WendeDruckschemaAn", "Fehler: " & ex.Message)
            End If
        End Try

        ' Outside the 50003 mode the printer profiles are reloaded after every call, including
        ' when the schema was missing or the loop stopped on an error.
        If Not Helper.AufParameterAktiv(50003, 0) Then
            LoadPrinterProfiles()
        End If

        Me.ResumeLayout()
    End Sub

End Class

End Namespace
