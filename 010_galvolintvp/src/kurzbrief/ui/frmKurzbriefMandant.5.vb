' Event handlers for the short-letter form: Load sets it up by StartProg and parameter 283, Shown
' resets the inputs once, and the handlers that follow validate the address and text combos and
' route keys and the end option. Load must run before Shown because it saves optEnde's caption
' into msSaveCaption and clears it, and Shown rebuilds the caption from that value for WV, AB and
' GT. The EAkte helpers send each read or write either to the XpsAbschluss1 check boxes, when
' parameter 283 is on, or to the standalone chkEAkte. Address and text choices end up as the
' selected combo entry or as ini entries under section KB in TextIniPfad.
Imports System.ComponentModel
Imports System.Data.Common

Imports talrevik.business
Imports talrevik.business.datenexport.crypt
Imports Selvolio.Central.Audio
Imports Selvolio.Central.Help
Imports Selvolio.Central.UI.Dialogs
Imports Selvolio.Central.Documents.Channels
Imports talrevik.business.documentmanager
Imports talrevik.business.documentmanager.interfaces
Imports talrevik.business.stammdaten
Imports talrevik.business.stammdaten.ui
Imports talrevik.business.starttextverarbeitung
Imports talrevik.business.textverarbeitung
Imports talrevik.central.compression
Imports talrevik.central.global.definitions
Imports talrevik.central.generic.output
Imports talrevik.central.generic.output.Interfaces
Imports talrevik.central.routines
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.stm
Imports galvolin.ui
Imports galvolin.ui.XPSAbschluss
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports TXTextControl

Namespace kurzbrief.ui
Partial Public Class frmKurzbriefMandant
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only when the typed text matches no list entry. A number is looked up by the
    ''' seven-character prefix of each entry, then in the address data. Any other text is added
    ''' as-is.
    ''' </summary>
    Private Sub cmbAdr_Validating(sender As Object, e As CancelEventArgs) Handles cmbAdr.Validating
        Dim sAdr As String
        Dim sText As String
        Dim lAdrNr As Integer
        Dim iIdx As Integer
        Dim iPos As Integer
        Dim oAdresse As Adresse = Nothing
        Try
            If cmbAdr.SelectedIndex = -1 Then
                sAdr = cmbAdr.Text
                If IsNumeric(sAdr) Then
                    iPos = -1
                    lAdrNr = Val(sAdr)
                    If lAdrNr < 1 Or lAdrNr > 9999999 Then
                        MsgBox("Adressnummer außerhalb des gültigen Bereichs.", MsgBoxStyle.Exclamation)
                        cmbAdr.Text = String.Empty
                        e.Cancel = True
                        Exit Sub
                    Else
                        For iIdx = 0 To cmbAdr.ListCount - 1
                            ' Entries start with the address number right-aligned in seven
                            ' characters. For example "     42" followed by tabs and a name gives
                            ' Val = 42, which matches a typed "42".
                            If lAdrNr = CInt(Val(Strings.Left(cmbAdr.Items(iIdx).ToString, 7))) Then
                                iPos = iIdx
                                Exit For
                            End If
                        Next
                    End If
                    If iPos > -1 Then
                        cmbAdr.SelectedIndex = iPos
                    Else
                        Dim oAdressenClass As New AdressenClass
                        ' Fetches the address by number into oAdresse. An empty Nr afterwards
                        ' means no such address exists.
                        oAdressenClass.GetAdresse(lAdrNr.ToString, oAdresse, "", "", True, False)
                        If Len(oAdresse.Nr) = 0 Then
                            MsgBox("Die Adresse " & sAdr & " existiert nicht.", MsgBoxStyle.Exclamation)
                            cmbAdr.Text = String.Empty
                            e.Cancel = True
                            Exit Sub
                        Else
                            ' Builds the display text as "Name, Vorname", or just the name when
                            ' the first name is blank.
                            sText = Trim(oAdresse.Vor)
                            If Len(sText) <> 0 Then
                                sText = Trim(oAdresse.Nam) & ", " & sText
                            Else
                                sText = Trim(oAdresse.Nam)
                            End If
                            cmbAdr.Add(Strings.Right(Space(7) & lAdrNr, 7) & vbTab & vbTab & sText)
                            cmbAdr.SelectedIndex = cmbAdr.ListCount - 1
                        End If
                    End If
                Else
                    ' Blank input is cleared without cancelling, so focus can leave an empty
                    ' combo.
                    If Len(Trim(sAdr)) = 0 Then
                        cmbAdr.Text = String.Empty
                        Exit Sub
                    Else
                        ' Free text is kept as a new entry. The early exit skips enabling cmdLaden
                        ' and Erlaubnis(1) below.
                        cmbAdr.Add(sAdr)
                        cmbAdr.SelectedIndex = cmbAdr.ListCount - 1
                        Exit Sub
                    End If
                End If
            End If
            ' Reached when an entry was already selected, or after a numeric entry was matched or
            ' added. The load button stays untouched for WV, AB and GT.
            If StartProg <> "WV" And StartProg <> "AB" And StartProg <> "GT" Then
                XpsAbschluss1.Button(cmdLaden).Enabled = True
            End If
            Erlaubnis(1)
        Catch ex As Exception
            MsgBox($"{Err.Number.ToString}:{Err.Description}", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "cmbAdr_Validate - Fehler")
            If cmbAdr.ListCount = -1 Then
                cmbAdr.Text = String.Empty
            End If
            ' Any exception keeps focus in the combo by cancelling validation.
            e.Cancel = True
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Shared by both text combos; the sender's name decides which one. The ini key is the text
    ''' after the last tab, or the whole text when there is no tab, because InStrRev then returns 0
    ''' and Mid starts at 1.
    ''' </summary>
    Private Sub cmbOrg_Leave(sender As Object, e As EventArgs) Handles cmbOrg0.Leave, cmbOrg1.Leave
        Dim sOrg As String
        Dim sIniKey As String
        If CType(sender, XPComfo).Name.ToLower = "cmborg1" Then
            sOrg = cmbOrg1.Text
            sIniKey = Mid(sOrg, InStrRev(sOrg, vbTab) + 1)
            ' The greeting combo stores its key without any format check.
            SetIniEntryFromFile("KB", "GrusTxt", sIniKey, TextIniPfad)
        Else
            sOrg = cmbOrg0.Text
            sIniKey = Mid(sOrg, InStrRev(sOrg, vbTab) + 1)
            ' Only keys of the form textl plus 1 to 99 are accepted. "textl12" passes, while
            ' "textl0", "textl100" and "textl1a" are rejected. For "textl1a", Val gives 1 but
            ' IsNumeric fails.
            If LCase(Strings.Left(sIniKey, 5)) = "textl" Then
                Dim iLVal As Integer = Val(Mid(sIniKey, 6))
                If iLVal = 0 OrElse iLVal > 99 OrElse Not IsNumeric(Mid(sIniKey, 6)) Then
                    RARuntime.Instance.RAMsgBoxEx(
                        $"Ungültiger Kurzbrieftext: {sIniKey}." & vbCr & "Zulässig sind nur textl1 bis textl99.",
                        MsgBoxStyle.Information, Text, "", 0)
                    cmbOrg0.Text = String.Empty
                    Exit Sub
                Else
                    SetIniEntryFromFile("KB", "KurzTxt", sIniKey, TextIniPfad)
                End If
            Else
                ' An empty combo writes nothing and shows no message.
                If Len(sOrg) > 0 Then
                    RARuntime.Instance.RAMsgBoxEx($"Ungültiger Kurzbrieftext: {sIniKey}." & vbCr & "Bitte überprüfen Sie Ihre Maske textl.msk.", MsgBoxStyle.Information, Text, "", 0)
                    cmbOrg0.Text = String.Empty
                    Exit Sub
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does nothing for a Nebenbenutzer without write permission, so the check box stays hidden as
    ''' Load left it.
    ''' </summary>
    Private Sub EAkteSetVisible(bValue As Boolean)
        If Not IsNebenbenutzerOhneSchreibrecht() Then
            If AufParameterAktiv(283, 0) Then
                XpsAbschluss1.CheckBoxEAkteVisible = bValue
            Else
                chkEAkte.Visible = bValue
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike the setters around it, this has no permission guard. Without parameter 283 it changes
    ''' chkEAkte.Enabled; with it, the call goes to the XpsAbschluss1 check box.
    ''' </summary>
    Private Sub EAkteSetEnabled(bValue As Boolean)
        If AufParameterAktiv(283, 0) Then
            XpsAbschluss1.CheckBoxEAkteVisible = bValue
        Else
            chkEAkte.Enabled = bValue
        End If
    End Sub
    ''' <summary>
    ''' Reads from whichever check box parameter 283 selects, so callers need not know which one is
    ''' on screen.
    ''' </summary>
    Private Function EAkteGetChecked() As Boolean
        If AufParameterAktiv(283, 0) Then
            Return XpsAbschluss1.CheckBoxEAkteChecked
        Else
            Return chkEAkte.Checked
        End If
    End Function
    ''' <summary>
    ''' Does nothing for a Nebenbenutzer without write permission, so the check state keeps its
    ''' designer default there.
    ''' </summary>
    Private Sub EAkteSetValue(bValue As Boolean)
        If Not IsNebenbenutzerOhneSchreibrecht() Then
            If AufParameterAktiv(283, 0) Then
                XpsAbschluss1.CheckBoxEAkteChecked = bValue
            Else
                chkEAkte.Checked = bValue
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles Shown, not Activated. bAngezeigt limits the body to the first display. The Return
    ''' inside Try also skips the focus steps after End Try on later shows.
    ''' </summary>
    Private Sub frmXPKurzbriefe_Activated(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If bAngezeigt = True Then
                Return
            Else
                bAngezeigt = True
                BringToFront()
                LeereAdressComfo()
                sKorrBstben = String.Empty
                txtUser.Text = String.Empty
                AdrNr = String.Empty
                ' WV, AB and GT get the same fixed single-copy layout. "Extern" and all other
                ' programs share the ini-driven setup; they differ only in what Load adds.
                Select Case StartProg
                    Case "WV"
                        anz.Text = "1"
                        cmdSave = 1
                        anz.Visible = False
                        anz.Enabled = False
                        Label6.Visible = False
                        briefe.Visible = False
                        briefe.Enabled = False
                        XpFrame1.Visible = False
                        XpFrame1.Enabled = False
                        ChkScheckFormular.Visible = False
                        ChkScheckFormular.Enabled = False
                        ' msSaveCaption holds the caption Load saved. For example, a caption
                        ' containing "fe" loses its "e" there.
                        optEnde.Text = Replace(msSaveCaption, "fe", "f")
                        optEnde.Tag = "1"
                        optEnde.Checked = True
                    Case "AB"
                        anz.Text = "1"
                        cmdSave = 1
                        anz.Visible = False
                        anz.Enabled = False
                        Label6.Visible = False
                        briefe.Visible = False
                        briefe.Enabled = False
                        XpFrame1.Visible = False
                        XpFrame1.Enabled = False
                        ChkScheckFormular.Visible = False
                        ChkScheckFormular.Enabled = False
                        optEnde.Text = Replace(msSaveCaption, "fe", "f")
                        optEnde.Tag = "1"
                        optEnde.Checked = True
                    Case "GT"
                        anz.Text = "1"
                        cmdSave = 1
                        anz.Visible = False
                        anz.Enabled = False
                        Label6.Visible = False
                        briefe.Visible = False
                        briefe.Enabled = False
                        XpFrame1.Visible = False
                        XpFrame1.Enabled = False
                        ChkScheckFormular.Visible = False
                        ChkScheckFormular.Enabled = False
                        optEnde.Text = Replace(msSaveCaption, "fe", "f")
                        optEnde.Tag = "1"
                        optEnde.Checked = True
                    Case "Extern"
                        ' Number of copies comes from ini key AnzAusdr (default 1). A stored 0 is
                        ' raised to 1.
                        anz.Text = CStr(RARuntime.Instance.RAGetProfileInteger("Allgemein", "AnzAusdr", 1, TextIniPfad))
                        If anz.Text = "0" Then
                            anz.Text = "1"
                        End If
                        SetLoeschenEnabledByCircumstance()
                        optEnde.Visible = False
                        optEnde.Checked = False
                        ' chkEAkte takes the place of the hidden optEnde.
                        chkEAkte.Top = optEnde.Top
                        If (UseEAkte() Or mbELOstattEAkte) Then
                            ' The E-Akte box defaults to checked unless RADat(601) contains an
                            ' upper-case "H" (binary compare); mbELOstattEAkte always forces it
                            ' checked.
                            If (InStr(RARuntime.Instance.RADat(601), "H", CompareMethod.Binary) = 0 Or mbELOstattEAkte) Then
                                EAkteSetValue(True)
                            Else
                                EAkteSetValue(False)
                            End If
                            EAkteSetEnabled(True)
                        Else
                            EAkteSetValue(False)
                            EAkteSetEnabled(False)
                        End If
                        EAkteSetVisible(True)
                        Erlaubnis(0)
                    Case Else
                        anz.Text = CStr(RARuntime.Instance.RAGetProfileInteger("Allgemein", "AnzAusdr", 1, TextIniPfad))
                        If anz.Text = "0" Then
                            anz.Text = "1"
                        End If
                        SetLoeschenEnabledByCircumstance()
                        optEnde.Visible = False
                        optEnde.Checked = False
                        chkEAkte.Top = optEnde.Top
                        If (UseEAkte() Or mbELOstattEAkte) Then
                            If (InStr(RARuntime.Instance.RADat(601), "H", CompareMethod.Binary) = 0 Or mbELOstattEAkte) Then
                                EAkteSetValue(True)
                            Else
                                EAkteSetValue(False)
                            End If
                            EAkteSetEnabled(True)
                        Else
                            EAkteSetValue(False)
                            EAkteSetEnabled(False)
                        End If
                        EAkteSetVisible(True)
                        Erlaubnis(0)
                End Select
            End If
            ' Runs after every branch of the Select on the first show, so this final unchecked and
            ' hidden state overrides what the branch set.
            EAkteSetValue(bValue:=False)
            chkEAkte.Visible = False
            AppActivate(Text)
            BringToFront()
            If AktenCtrl.Enabled Then
                AktenCtrl.Focus()
            End If
        Catch ex As Exception
            ' Errors are only traced when debugging is switched on; otherwise they pass silently
            ' and the form stays open.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.ALL) Then
                oXPTrace.Monitor("frmKbMandant_Shown", "Fehler", String.Empty, ex.Message, ex.StackTrace)
            End If
        End Try
        ' Forces validation of the file-number control before focus is set, and only when that
        ' control can take focus.
        AktenCtrl.Validate()
        If AktenCtrl.CanFocus AndAlso AktenCtrl.Enabled = True Then AktenCtrl.Focus()
    End Sub
    Private Sub frmXPKurzbriefe_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If bAbbruch Then
            sSystem = String.Empty 'Abbruch in Kurzbriefselect dient der Verhinderung des Folgedialogs
        End If
    End Sub
    Private Sub frmXPKurzbriefe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Key codes 13 and 27 are Enter and Escape, mapped to the OK and cancel buttons.
        If e.KeyCode = 13 Then
            XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).PerformClick()
        ElseIf e.KeyCode = 27 Then
            XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).PerformClick()
        End If
        ' The cancel button is re-enabled after every key, whatever else happened.
        XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).Enabled = True
    End Sub
    Private Sub frmXPKurzbriefe_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        Select Case e.KeyChar
            Case Chr(13)
                ' Enter is swallowed for everything except buttons and txtUser, so a button still
                ' clicks and txtUser still sees it.
                If Not TypeOf Me.ActiveControl Is XPButton Then
                    If Me.ActiveControl.Name <> "txtUser" Then e.Handled = True
                End If
                ' Outside tbEingabe, Enter goes to RA_Keys. In txtUser this happens only while it
                ' is empty, so typed text stays there.
                If Me.ActiveControl.Name <> "tbEingabe" Then
                    Dim RA_Key As New RAclsRAKeys
                    If Me.ActiveControl.Name <> "txtUser" Then
                        RA_Key.RA_Keys(True, New KeyEventArgs(Keys.Enter))
                    Else
                        If Len(txtUser.Text) = 0 Then
                            RA_Key.RA_Keys(True, New KeyEventArgs(Keys.Enter))
                        End If
                    End If
                Else
                    ' From tbEingabe, Enter jumps to the address input that is visible.
                    If AdrControl1.Visible Then
                        AdrControl1.Focus()
                    Else
                        cmbAdr.Focus()
                    End If
                End If
            Case Chr(27)
                XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).PerformClick()
                XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).Enabled = True
        End Select
    End Sub
    Private Sub frmXPKurzbriefe_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sSave As String
        Try
            ' mbELOstattEAkte is set from RADat(607) and drives the E-Akte defaults in Shown and
            ' in these helpers.
            mbELOstattEAkte = (InStr(RARuntime.Instance.RADat(607), "ELO") > 0)
            If mbELOstattEAkte Then chkEAkte.Text = "&Speichern in ELO"
            ' The per-user temp file in the pool path prefers the .tmp name. It falls back to .txt
            ' when RAFileExist returns 0 for the .tmp file.
            ttKB_name = RARuntime.Instance.RAPlatz.sPoolPath & "\ttkb-" & RARuntime.Instance.RABenutzer.lNummer & ".tmp"
            If RARuntime.Instance.RAFileExist(ttKB_name) = 0 Then ttKB_name = RARuntime.Instance.RAPlatz.sPoolPath & "\ttkb-" & RARuntime.Instance.RABenutzer.lNummer & ".txt"
            WriteHwndForm(Handle, "HWnd")
            ' Set up front so that FormClosing treats a close as cancellation and clears sSystem,
            ' unless the flag is reset before closing.
            bAbbruch = True
            ' A 1 ms interval makes the timer fire as soon as the message loop runs after Load.
            Timer1.Interval = 1
            Timer1.Start()
            Cursor = Cursors.Default
            Select Case StartProg
                Case "WV", "AB", "GT"
                    'Keine Ergänzungen erforderlich
                Case "Extern"
                    ' Only the Extern program gets the delete button on the toolbar.
                    Löschen = CType(XpToolBar1.AddToolCtrl(XPToolBar.TBControlTyp.tbtButton, XPButton.BtnStdType.Papierkorb, AddressOf Löschen_Click), ToolStripButton)
                    XpToolBar1.AddTool(XPToolBar.TBControlTyp.tbtButton, "Löschen", XPButton.BtnStdType.Papierkorb, AddressOf Löschen_Click)
            End Select
            If IsNebenbenutzerOhneSchreibrecht() Then
                chkEAkte.Visible = False
            Else
                ' In parameter 283 mode without mbELOstattEAkte, the E-Akte and print boxes inside
                ' XpsAbschluss1 replace chkEAkte. The OK button starts with the email look, which
                ' optEnde_Click later switches.
                If AufParameterAktiv(283, 0) And Not mbELOstattEAkte Then
                    XpsAbschluss1.CheckBoxEAkteVisible = True
                    XpsAbschluss1.CheckBoxDruckenVisible = True
                    XpsAbschluss1.CheckBoxDruckenChecked = True
                    XpsAbschluss1.ButtonOKType = CType(btnStdOKType.EmailGruen, XPSAbschluss.BtnStdOKType)
                    chkEAkte.Visible = False
                End If
            End If
            ' Only 32TV gets a new colKurzbriefe and the help file hd-k.chm. The check form is
            ' shown there only without parameter 283.
            If StartProg = "32TV" Then
                If AufParameterAktiv(283, 0) Then
                    ChkScheckFormular.Visible = False
                    ChkScheckFormular.Enabled = False
                Else
                    ChkScheckFormular.Visible = True
                    ChkScheckFormular.Enabled = True
                End If
                mColBriefe = New colKurzbriefe
                RaHelpProvider1.SetHelpKeyword(Me, "460")
                RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAPlatz.sHelpPath & "\hd-k.chm"
            Else
                ChkScheckFormular.Visible = False
                Select Case StartProg
                    Case "WV", "AB", "GT"
                        ' WV, AB and GT open with the file number from KBAkte and show its data at
                        ' once.
                        AktenCtrl.Aktennummer = KBAkte
                        RaHelpProvider1.SetHelpKeyword(Me, "440")
                        RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAPlatz.sHelpPath & "\e-akte.chm"
                        zeige_AktDaten(String.Empty, String.Empty, Nothing)
                    Case "2000"
                        RaHelpProvider1.SetHelpKeyword(Me, "511")
                        ' Program 2000 prefers hd-mo.chm and falls back to hd-m.chm when that file
                        ' is missing.
                        sSave = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-mo.chm"
                        Icon = GetActualIconWord(False)
                        If RARuntime.Instance.RAFileExist(sSave) Then
                            RaHelpProvider1.HelpNamespace = sSave
                        Else
                            RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-m.chm"
                        End If
                End Select
            End If
            xpBtnRechnung.Enabled = False
            xpBtnRechnung.Visible = False
            ' Saves the designer caption for Shown and leaves optEnde blank until a program sets
            ' its own text.
            msSaveCaption = optEnde.Text
            optEnde.Text = String.Empty
            RaHelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
            RaHelpProvider1.SetShowHelp(Me, True)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.ALL) Then
                oXPTrace.Monitor("frmKbMandant_Load", "Fehler", String.Empty, ex.Message, ex.StackTrace)
            End If
            MsgBox("Fehler beim Laden der Kurzbriefmaske:" & vbCr & Err.Description & " (" & Err.Number & ")")
        End Try
        ' Runs outside the Try, so an exception here is not caught by this handler. Parameter
        ' 60079 compacts the texts button next to xpTexte.
        If AufParameterAktiv(60079, 0) Then
            XpFrame0.Text = ""
            xpBtnTexte.Size = New Size(xpTexte.Height + 4, xpTexte.Height - 10)
            xpBtnTexte.Location = New Point(xpBtnTexte.Location.X - 5, xpBtnTexte.Location.Y)
        End If
        XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).Enabled = True
    End Sub
    Private Sub optEnde_Click(sender As Object, e As EventArgs) Handles optEnde.Click
        'Hier wird in allen Programmen außer dem Einzelbrief gesetzt, ob der Brief gleich gedruckt oder die Datei erst geschrieben werden soll.
        If cmdNext <> 0 Then
            XpsAbschluss1.Button(cmdNext).Enabled =
            If(IsRMMobilBox(), False, optEnde.Enabled)
        End If
        ' Checked with no next button means save only. The E-Akte and print boxes then disappear
        ' in parameter 283 mode, and otherwise the OK button shows the disk icon. Any other state
        ' restores them, or the email icon, matching the default set in Load.
        If optEnde.Checked And cmdNext = 0 Then
            If AufParameterAktiv(283, 0) Then
                XpsAbschluss1.CheckBoxEAkteVisible = False
                XpsAbschluss1.CheckBoxDruckenVisible = False
            Else
                XpsAbschluss1.ButtonOKType = CType(btnStdOKType.DisketteGruen, XPSAbschluss.BtnStdOKType)
            End If
        Else
            If AufParameterAktiv(283, 0) Then
                XpsAbschluss1.CheckBoxEAkteVisible = True
                XpsAbschluss1.CheckBoxDruckenVisible = True
            Else
                XpsAbschluss1.ButtonOKType = CType(btnStdOKType.EmailGruen, XPSAbschluss.BtnStdOKType)
            End If
        End If
    End Sub
End Class
End Namespace
