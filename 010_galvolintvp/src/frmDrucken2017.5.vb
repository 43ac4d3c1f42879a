' Event handlers for a print dialog form. When the form is shown it applies pending values and
' sets the initial checkbox state. While the form is open it keeps the cboBemerkung text across a
' loss of focus, lets the user drag the window by its title, and enables the mail and letter
' options from the clients that oZusatzschreiben loads. On OK it validates and normalises the save
' path in txtSave, creating folders if the user agrees, then writes schema and mailbox settings
' and hides the form. Me_KeyDown stores the text in LastBemerkung and LastBemerkungPos, and
' Me_Activated writes it back once and clears it. Closing stops the two timers, and disposing
' releases the shared helper references.
Imports System.Drawing.Drawing2D
Imports System.IO

Imports galvolin.tvp.printword
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm
Imports galvolin.tvp.saveword


Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form


    Private Sub Me_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If oXPTrace.RADebugFlag(Global.galvolin.common.contracts.XPtraceSysDebug.INITEVENT) Then
            oXPTrace.Monitor("frmDrucken2017", "Shown")
        End If

        ' A Tag of "1" on cboRubrik is a one-shot flag: Ziffernwahl is switched on and the Tag is
        ' cleared, so later Shown events do not repeat it.
        With Me.cboRubrik
            If .Tag IsNot Nothing AndAlso .Tag = "1" Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("frmDrucken2017", "Ziffernwahl setzen")
                End If
                .Ziffernwahl = True
                .Tag = Nothing
            End If
        End With

        ' wichtig: Englischsprachiges Windows
        Me.BringToFront()
        Me.Activate()
        Me.Focus()

        ' The DD number selector can only be used while chkRASaveDD2 is checked; this sets its
        ' starting state to match.
        Me.DdNummerAuswahl1.Enabled = chkRASaveDD2.Checked

        ' msAktennummer is consumed once: it is copied into AktenNr and cleared so a later Shown
        ' does not apply it again, then AktenNr is validated with the new value.
        If Not String.IsNullOrEmpty(msAktennummer) Then
            Me.AktenNr.Aktennummer = msAktennummer
            msAktennummer = String.Empty
            Me.AktenNr.Validate()
        End If
        Me.btnDruckschemaSpeichern.Enabled = False

        ' A non-empty conversion text from oDruckschemen is shown in a message box before focus
        ' moves to the schema combo.
        Dim sMsg As String = oDruckschemen.Konvertierungstext
        If Not String.IsNullOrEmpty(sMsg) Then
            MsgBox(sMsg)
        End If
        If Me.cmbDruckschema.Enabled Then Me.cmbDruckschema.Focus()

        ' Mailbox saving is unticked when the mailbox user is not addressable and either a new DD
        ' is selected or EAkte saving is ticked without DD saving. CheckPostkorbEnabled then runs
        ' on the final checkbox state.
        If Me.chkRASavePK2.Checked AndAlso Not mPostkorbRecht.IstBenutzerAddressierbar(cboPostkorb.Text) Then
            If Me.DdNummerAuswahl1.AuswahlNeueDD OrElse (Not Me.chkRASaveDD2.Checked AndAlso Me.chkRASaveEAkte.Checked) Then
                Me.chkRASavePK2.Checked = False
            End If
        End If
        Me.CheckPostkorbEnabled()
        BlauMarkierungEntfernen(Me.cboPostkorb)

        If oXPTrace.RADebugFlag(XPtraceSysDebug.EXITEVENT) Then
            oXPTrace.Monitor("frmDrucken2017", "Shown")
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a disabled combo. It enables the combo briefly, sets a zero-length selection at
    ''' position 0 and disables it again, so the combo is left with no highlighted text.
    ''' </summary>
    Private Sub BlauMarkierungEntfernen(ByRef oCombo As ComboBox)
        If Not oCombo.Enabled Then
            oCombo.Enabled = True
            oCombo.SelectionStart = 0
            oCombo.SelectionLength = 0
            oCombo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' With no Akte, every mail, KB-print and e-letter option is disabled and unticked, and the
    ''' display falls back to AktualisiereZustellAnwaelteOhneAkte. Otherwise oZusatzschreiben
    ''' reloads lawyers and clients for oAkte, and the options are enabled only when MandantenAnzahl
    ''' is above 0 after the reload.
    ''' </summary>
    Private Sub LeseZustellanwaelteNeu(ByVal oAkte As clsAkte)
        ' wurde LeseZustellanwaelte-Unteroutine
        Dim bNochWieUnsicher As Boolean = True

        If oAkte Is Nothing Then
            Me.chkEMailText.Enabled = False
            Me.chkEMailPDF.Enabled = False
            Me.chkEMailKB.Enabled = False
            Me.chkKBdruck.Enabled = False

            Me.chkKBdruck.Checked = False
            Me.chkEMailText.Checked = False
            Me.chkEMailPDF.Checked = False
            Me.chkEMailKB.Checked = False

            Me.chkEBriefNew.Enabled = False
            Me.chkEBriefOriginal.Enabled = False
            Me.AktualisiereZustellAnwaelteOhneAkte()
            Exit Sub
        End If

        ' Both values are read before GibAlleAnwaelteUndMandantenZurAkte reloads oZusatzschreiben.
        ' Example: MandantenAnzahl 0 before and 2 after gives bAnwaelteProfilvorzugPrüfen False,
        ' so the mail checkboxes take their values from the active schema. With 2 before, the
        ' user's current ticks are left alone.
        Dim bAnwaelteProfilvorzugPrüfen As Boolean = oZusatzschreiben.MandantenAnzahl > 0
        Dim iAnwaelteAnzahlVorher As Integer = oZusatzschreiben.AnwaelteAnzahl

        ' Or, unlike OrElse, evaluates the lookup call in every case. Because bNochWieUnsicher is
        ' True, the block is entered whatever the call returns.
        If oZusatzschreiben.GibAlleAnwaelteUndMandantenZurAkte(oAkte) Or bNochWieUnsicher Then
            Dim bMandantenExistieren As Boolean

            ' ACHTUNG: Wichtig nicht nach oben verlegen:
            ' Zeile muss NACH LesealleAnwaelte!!!!!
            Dim bKBdruckChecked As Boolean = Me.chkKBdruck.Checked
            ' The KB-print tick is saved and then cleared. It is put back only if clients exist,
            ' so without clients it ends unchecked.
            Me.chkKBdruck.Checked = False
            bMandantenExistieren = (oZusatzschreiben.MandantenAnzahl > 0)
            Me.chkEMailText.Enabled = bMandantenExistieren
            Me.chkEMailPDF.Enabled = bMandantenExistieren

            Me.chkEMailKB.Enabled = bMandantenExistieren
            Me.chkKBdruck.Enabled = bMandantenExistieren

            Me.chkEBriefNew.Enabled = bMandantenExistieren
            Me.chkEBriefOriginal.Enabled = bMandantenExistieren

            ' chkSignatur follows the enabled state of chkSignaturmappe, not the client count.
            Me.chkSignatur.Enabled = chkSignaturmappe.Enabled

            If bMandantenExistieren Then
                Me.chkKBdruck.Checked = bKBdruckChecked
                If Not bAnwaelteProfilvorzugPrüfen Then
                    ' Without an active schema the checkboxes keep their current values and only a
                    ' trace entry is written.
                    If oDruckschemen IsNot Nothing AndAlso oDruckschemen.SchemaAktiv IsNot Nothing Then
                        chkEMailKB.Checked = oDruckschemen.SchemaAktiv.GetValueBool(DSchemawerte.Mandant_KBemail)
                        chkEMailText.Checked = oDruckschemen.SchemaAktiv.GetValueBool(DSchemawerte.Versand_Text)
                        chkEMailPDF.Checked = oDruckschemen.SchemaAktiv.GetValueBool(DSchemawerte.Versand_PDF)
                    Else
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEINTERNAL) Then
                            oXPTrace.Monitor("LeseZustellanwaelteNeu", "kein aktives Schema")
                        End If
                    End If
                End If

            Else
                ' Without clients the mail options are unticked as well as disabled, so no
                ' disabled option stays selected.
                chkEMailText.Checked = False
                chkEMailPDF.Checked = False
                chkEMailKB.Checked = False
            End If

            ' The lawyer count from before the reload is passed on, so the called method receives
            ' both the old count and the reloaded data.
            AktualisiereZustellAnwaelte(iAnwaelteAnzahlVorher)
        End If
    End Sub

    ''' <summary>
    ''' Only traces; closing is not cancelled here.
    ''' </summary>
    Private Sub Me_FormKlossing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Me_FormClosing")
        End If
    End Sub

    ''' <summary>
    ''' Each timer is stopped only if it exists and is running, so no further ticks are raised once
    ''' the form has closed.
    ''' </summary>
    Private Sub Me_FormKlosett(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Me_FormClosed")
        End If
        If oTimer IsNot Nothing AndAlso oTimer.Enabled Then oTimer.Stop()
        If oTimerValidate IsNot Nothing AndAlso oTimerValidate.Enabled Then oTimerValidate.Stop()
    End Sub

    ''' <summary>
    ''' Drops the form's references to the schema, storage-format and value-management objects and
    ''' to both timers when the form is disposed.
    ''' </summary>
    Private Sub Me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Me_Disposed")
        End If
        oDruckschemen = Nothing
        oSpeicherformat = Nothing
        oDDSpWerteVerwaltung = Nothing
        If oTimer IsNot Nothing Then oTimer = Nothing
        If oTimerValidate IsNot Nothing Then oTimerValidate = Nothing
    End Sub

    ''' <summary>
    ''' Alt+Enter is only traced. Alt alone or the left Windows key, while cboBemerkung is the
    ''' active control, stores the combo's text and selection for Me_Activated to restore. Every
    ''' other key is passed to RAclsRAKeys in the "32word" context.
    ''' </summary>
    Private Sub Me_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Alt And e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("Me_KeyDown", "Alt + Enter!")
            End If
        ElseIf (e.Alt AndAlso e.KeyCode = Keys.Menu) OrElse e.KeyCode = Keys.LWin Then
            'Wenn Keys.LWin gedrückt wird, entzieht das Windows dem Formular automatisch den Fokus. Somit kann das Menü nicht geöffnet werden und es erscheint also auch kein Bemerkungstext.
            If Me.ActiveControl.Name = "cboBemerkung" Then
                ' Only the first capture is kept until Me_Activated clears LastBemerkung, and an
                ' empty combo stores nothing.
                If String.IsNullOrEmpty(LastBemerkung) Then
                    If cboBemerkung.Text.Length > 0 Then
                        LastBemerkung = cboBemerkung.Text
                        ' Example: text "Abc" fully selected (SelectionLength 3 equals Length 3)
                        ' stores -1, meaning select all on restore. A caret after "A" with no
                        ' selection stores 1.
                        If (cboBemerkung.SelectionLength = cboBemerkung.Text.Length) Then
                            LastBemerkungPos = -1
                        Else
                            LastBemerkungPos = cboBemerkung.SelectionStart
                        End If
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("Me_KeyDown", LastBemerkung)
                        End If
                    End If
                End If
            End If
        Else
            ' The new KeyEventArgs is built from e.KeyCode, which holds no modifier bits, so Alt,
            ' Ctrl and Shift are not passed on.
            Dim oKey As New RAclsRAKeys
            oKey.RA_Keys(True, New KeyEventArgs(e.KeyCode), "32word")
        End If
    End Sub

    ''' <summary>
    ''' Restores the stored remark only if the combo now shows different text. In both cases
    ''' LastBemerkung is then cleared, so each capture is used at most once.
    ''' </summary>
    Private Sub Me_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        If Not String.IsNullOrEmpty(LastBemerkung) Then
            If Not cboBemerkung.Text = LastBemerkung Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("Me_Activated", "restore Bemerkung:", LastBemerkung)
                End If
                cboBemerkung.Text = LastBemerkung
                Try

                    ' -1 selects the whole text; any other value puts the caret at the stored
                    ' position with nothing selected. Errors while selecting are caught and only
                    ' traced.
                    If LastBemerkungPos = -1 Then
                        cboBemerkung.SelectAll()
                    Else
                        cboBemerkung.SelectionStart = LastBemerkungPos
                        cboBemerkung.SelectionLength = 0
                    End If
                Catch
                    If oXPTrace.RADebugFlag(Global.galvolin.common.contracts.XPtraceSysDebug.TRACEINTERNAL) Then
                        oXPTrace.Monitor("Me_Activated", "select Bemerkung")
                    End If
                End Try
            Else
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("Me_Activated", "ignore Bemerkung:", LastBemerkung)
                End If
            End If
            LastBemerkung = String.Empty
        Else
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("Me_Activated")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only traces the remark stored at that moment; nothing is saved here.
    ''' </summary>
    Private Sub Me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("Me_Deactivate", LastBemerkung)
        End If
    End Sub

    ''' <summary>
    ''' Draws a one-pixel frame over the normal background: DimGray when accentColor is White,
    ''' otherwise accentColor. The rectangle ends at Width-1 and Height-1 because DrawRectangle's
    ''' outline includes its end pixel. For a Width of 400 the right edge lands on x=399.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        Dim myRectBgColor As Rectangle
        myRectBgColor = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        If accentColor = Color.White Then
            e.Graphics.DrawRectangle(Pens.DimGray, myRectBgColor)
        Else
            e.Graphics.DrawRectangle(New Pen(accentColor), myRectBgColor)
        End If
    End Sub

    ''' <summary>
    ''' Each hover handler gives its icon a light-gray background and a tooltip. The matching leave
    ''' handler makes the background transparent again and removes the tooltip.
    ''' </summary>
    Private Sub picInfodesk_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfodesk.MouseHover
        picInfodesk.BackColor = System.Drawing.Color.LightGray
        ToolTip1.SetToolTip(picInfodesk, "Infodesk")
    End Sub

    Private Sub picInfodesk_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfodesk.MouseLeave
        picInfodesk.BackColor = System.Drawing.Color.Transparent
        ToolTip1.SetToolTip(picInfodesk, Nothing)
    End Sub

    Private Sub picHilfe_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHilfe.MouseHover
        picHilfe.BackColor = System.Drawing.Color.LightGray
        ToolTip1.SetToolTip(picHilfe, "Hilfe")
    End Sub

    Private Sub picHilfe_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHilfe.MouseLeave
        picHilfe.BackColor = System.Drawing.Color.Transparent
        ToolTip1.SetToolTip(picHilfe, Nothing)
    End Sub

    Private Sub picCancel_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseHover
        picCancel.BackColor = System.Drawing.Color.LightGray
        ToolTip1.SetToolTip(picCancel, "Abbruch + Schließen")
    End Sub

    Private Sub picCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseLeave
        picCancel.BackColor = System.Drawing.Color.Transparent
        ToolTip1.SetToolTip(picCancel, Nothing)
    End Sub

    ''' <summary>
    ''' Dragging works through the title panel, label or picture. The first move with the left
    ''' button held records the pointer offset and sets bSchieb. Later moves shift the form by the
    ''' pointer's distance from that offset. Example: start (10,5), pointer at (15,8) moves the form
    ''' 5 right and 3 down. Any move without the left button ends the drag.
    ''' </summary>
    Private Sub Title_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panTitle.MouseMove, lblTitle.MouseMove, picTitle.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If bSchieb Then
                Me.Location = New System.Drawing.Point(Me.Left + e.X - iXstart, Me.Top + e.Y - iYstart)
            Else
                bSchieb = True
                iXstart = e.X
                iYstart = e.Y
            End If
        Else
            bSchieb = False
        End If
    End Sub

    ''' <summary>
    ''' Runs only when Helper.HauptmenueGestartet is set. It sends Ctrl+Alt+F1 to RAclsRAKeys with
    ''' False as the first argument, whereas Me_KeyDown passes True.
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick, picInfodesk.Click
        If Helper.HauptmenueGestartet Then
            Dim oKey As New RAclsRAKeys
            oKey.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Control Or Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F1), "32word") '32word-Keys sind stärker!
        End If
    End Sub

    ''' <summary>
    ''' Sets Cancel and hides the form instead of closing it, so this handler does not dispose it
    ''' and the caller can still read its state.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick, picCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel ' da hilft die Form-Eigenschaft aber nicht
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' Checked only when EAkte saving is ticked and the ELOstattEAkte mode is off. The DKS key
        ' must pass IsDKSkeyGoodEnough and AktenNr must have an Akte; otherwise the handler
        ' returns before setting DialogResult.
        If chkRASaveEAkte.Checked And Not MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.ELOstattEAkte) Then
            If Not oDDSpWerteVerwaltung.IsDKSkeyGoodEnough(CtrlDKSVonAn1) Then
                Exit Sub
            End If
            If AktenNr.Akte Is Nothing Then
                Helper.NewHinweis("Aktennummer fehlt!", "Problem Speichern", "")
                If AktenNr.CanFocus Then
                    AktenNr.Focus()
                End If
                Exit Sub
            End If
        End If

        ' OK is set before IsNameUndPfadOK runs because GibProblembeschreibungAus picks its
        ' message style from DialogResult. On failure the result goes back to None, so the dialog
        ' stays open for correction.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        If chkRASaveText2.Checked Then
            Dim bSilent As Boolean = False
            Dim bOverwrite As Boolean = False
            If Not IsNameUndPfadOK(bSilent, bOverwrite) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit Sub
            End If
        End If

        SavePrinterProfiles()

        ' After validation the schema name last used and the four attachment options are stored,
        ' and SchreibEinstellungenAnlagen writes them out.
        If oDruckschemen IsNot Nothing Then
            With oDruckschemen
                .SchemaLastUsed_Set(cmbDruckschema.Text)
                .AnlageBemerkungAlsStempel = chkAnlagestempelBemerkung.Checked
                .AnlageGesammeltEinePDF = chkAnlageGesammelt.Checked
                .AnlageWieOriginal = radAnlageOriginal.Checked
                .AnlagenImmerPDF = chkAnlagenalsPDF.Checked
                .SchreibEinstellungenAnlagen()
            End With
        End If

        ' The mailbox preset is written only when the checkbox is both ticked and enabled.
        If chkRASavePK2.Checked AndAlso chkRASavePK2.Enabled Then
            oDDSpWerteVerwaltung.SchreibVoreinstellungPostkorb(cboPostkorb.Text)
        End If

        ' The remark is copied to msBemerkung before hiding, so the caller can read it after the
        ' dialog ends.
        msBemerkung = cboBemerkung.Text
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A RADirExist result of 0 leads to RACreatePath, and a create result of 0 sets iResult to 1.
    ''' Any other non-zero existence result is kept. Example: exists 0 and create 0 returns True;
    ''' exists 0 and create 5 returns False with sFehler unchanged. An exception stores its message
    ''' in sFehler.
    ''' </summary>
    Private Function CreateFolderIfNecessary(ByVal sPath As String, ByRef sFehler As String) As Boolean
        Dim iResult As Integer
        Try
            iResult = RARuntime.Instance.RADirExist(sPath)
            If iResult = 0 Then
                If RARuntime.Instance.RACreatePath(sPath) = 0 Then
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("CreateFolderIfNecessary", "created OK")
                    End If
                    iResult = 1
                ElseIf oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEINTERNAL) Then
                    oXPTrace.Monitor("CreateFolderIfNecessary", "creation failed")
                End If
            ElseIf oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("CreateFolderIfNecessary", "exists")
            End If
        Catch ex As Exception
            sFehler = ex.Message
        End Try
        Return iResult <> 0
    End Function

    ''' <summary>
    ''' Splits the path at backslashes and skips empty parts. The first non-empty part is kept as
    ''' the root and never created; each longer prefix is checked or created in turn. Example:
    ''' "C:\Daten\Neu" checks "C:\Daten" and then "C:\Daten\Neu". The first failure shows the error
    ''' and that prefix and stops the loop.
    ''' </summary>
    Private Function CreateAllFolders(ByVal sPath As String) As Boolean
        Dim bOK As Boolean = True
        Dim sCombined As String = String.Empty
        Dim sFehler As String = Nothing
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.INITEVENT) Then
                oXPTrace.Monitor("CreateAllFolders", sPath)
            End If
            For Each sPart As String In Split(sPath, "\")
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("CreateAllFolders", "next: " & sPart)
                End If
                If sPart.Length > 0 Then
                    If sCombined.Length = 0 Then
                        sCombined = sPart
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("CreateAllFolders", "root: " & sCombined)
                        End If
                    Else
                        sCombined = sCombined & "\" & sPart
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("CreateAllFolders", "combined: " & sCombined)
                        End If
                        If Not CreateFolderIfNecessary(sCombined, sFehler) Then
                            Helper.NewMsgTip(sFehler & vbCr & sCombined, "Anlegen Ordner fehlgeschlagen")
                            bOK = False
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            bOK = False
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEINTERNAL) Then
                oXPTrace.Monitor("CreateAllFolders", ex.Message)
            End If
            Helper.NewMsgTip(ex.Message, "CreateAllFolders")
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.EXITEVENT) Then
            oXPTrace.Monitor("CreateAllFolders", bOK.ToString())
        End If
        Return bOK
    End Function

    ''' <summary>
    ''' Silent mode suppresses every message. During OK (DialogResult OK) a hint is shown with
    ''' carriage returns replaced by spaces; otherwise a message box keeps the line breaks.
    ''' </summary>
    Private Sub GibProblembeschreibungAus(ByVal sMessage As String, ByVal bSilentMode As Boolean)
        If Not bSilentMode Then
            Dim sTitel As String = "Fehlerhafte Eingabe Ordner/Dateiname"
            If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Helper.NewHinweis(sMessage.Replace(vbCr, " "), sTitel, "")
            Else
                Helper.ZeigeRAMsgBox(sMessage, False, sTitel)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when txtSave holds a usable Word target, and writes the normalised path
    ''' back to the controls. bOverwrite is set True when the target file already exists.
    ''' </summary>
    Private Function IsNameUndPfadOK(ByVal bSilent As Boolean, ByRef bOverwrite As Boolean) As Boolean
        Dim bOK As Boolean = False
        Dim xName As String
        Dim sResult As String = txtSave.Text.Trim()
        Try
            If sResult.Length = 0 Then
                GibProblembeschreibungAus("Ordner/Dateiname für die Speicherung fehlt!", bSilent)
            Else
                sResult = sResult.Replace("/", "\")
                ' Forward slashes become backslashes first. A name with no backslash and no colon,
                ' such as "brief.docx", is combined with the text directory from
                ' GetTextverzeichnisRA.
                If (sResult.StartsWith("\") Or Not sResult.Contains("\")) AndAlso Not sResult.Contains(":") Then
                    sResult = Path.Combine(oDDSpWerteVerwaltung.GetTextverzeichnisRA(), sResult)
                End If

                If File.Exists(sResult) Then
                    bOverwrite = True
                ElseIf Not Directory.Exists(Path.GetDirectoryName(sResult)) Then
                    xName = Path.GetPathRoot(sResult)
                    If Directory.Exists(xName) Then
                        xName = Path.GetDirectoryName(sResult)
                        For Each cIllegal As Char In Path.GetInvalidPathChars()
                            If xName.Contains(cIllegal) Then
                                GibProblembeschreibungAus("Ungültiges Zeichen im Pfad: " + cIllegal.ToString() + " !", bSilent)
                                Return False
                            End If
                        Next
                        If bSilent OrElse Not Helper.NewMsgQuestion(xName & ":" & vbCr & "Verzeichnis oder ein Teil davon existiert nicht." & vbCr & "Anlegen?", "Eingabe Ordner/Dateiname", Nothing) OrElse Not CreateAllFolders(xName) Then
                            Return False
                        End If
                    Else
                        GibProblembeschreibungAus("Laufwerk " & xName & " ungültig!", bSilent)
                        Return False
                    End If
                End If

                ' The dot is removed before comparing, so ".DocX" matches "DOCX". No extension
                ' appends the default format from GetDruckdateiFormatGE. Any extension other than
                ' RTF, DOCX or DOC is replaced by that format and the user is told, so
                ' "C:\T\brief.pdf" becomes "C:\T\brief." plus the default.
                xName = Path.GetExtension(sResult).Replace(".", String.Empty)
                If xName.Length = 0 Then
                    sResult = sResult & "." & oDDSpWerteVerwaltung.GetDruckdateiFormatGE()
                Else
                    Select Case xName.ToUpper()
                        Case "RTF", "DOCX", "DOC"
                        Case Else
                            GibProblembeschreibungAus("Dateiendung ungültig!" & vbCr & "Wurde geändert.", bSilent)
                            sResult = Path.GetDirectoryName(sResult) & "\" & Path.GetFileNameWithoutExtension(sResult) & "." & oDDSpWerteVerwaltung.GetDruckdateiFormatGE()
                    End Select
                End If

                ' The normalised path is shown in both controls even when later checks reject it.
                txtSave.Text = sResult
                XpComfo1.Text = sResult

                xName = IO.Path.GetFileNameWithoutExtension(sResult)

                ' Example: ".docx" has an extension but an empty file name, so it is rejected
                ' here.
                If (xName.Length = 0) Then
                    GibProblembeschreibungAus("Dateiname fehlt!", bSilent)
                    Return False
                End If
                For Each cIllegal As Char In Path.GetInvalidFileNameChars()
                    If xName.Contains(cIllegal) Then
                        GibProblembeschreibungAus("Ungültiges Zeichen im Dateinamen: " + cIllegal.ToString() + " !", bSilent)
                        Return False
                    End If
                Next

                ' An existing file that is open read-only cannot be overwritten and is rejected;
                ' any other existing file is marked for overwrite.
                If File.Exists(sResult) Then
                    If oDDSpWerteVerwaltung.IsFileOpenAsReadOnly(sResult) Then
                        GibProblembeschreibungAus("Dokument ist schreibgeschützt geöffnet" + vbCr +
                                                  "und kann nicht überspeichert werden!", bSilent)
                        Return False
                    Else
                        bOverwrite = True
                    End If
                End If
                bOK = True
            End If
        Catch ex As Exception
            GibProblembeschreibungAus(ex.Message, bSilent)
        Finally
            ' Finally also runs after the early Return statements, so every failure, including a
            ' caught exception, moves focus to XpComfo1 or, failing that, to txtSave.
            If Not bOK Then
                If XpComfo1.CanFocus Then
                    XpComfo1.Focus()
                ElseIf txtSave.CanFocus Then
                    txtSave.Focus()
                End If
            End If
        End Try
        Return bOK
    End Function

    Private Sub cmbDruckschema_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckschema.TextChanged
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("cmbDruckschema", "TextChanged")
        End If
        ' Unless a new schema is being created, CboAutoVervollständigen is called again and again
        ' until it returns True.
        If Not bNeuesDruckschema Then
            Do
            Loop While Not Helper.CboAutoVervollständigen(cmbDruckschema, True)
        End If
    End Sub

End Class
