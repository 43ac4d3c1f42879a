' Event handlers and helpers for the Word options dialog. They load the TKalk checkboxes and
' record a checksum of them, and keep dependent controls enabled or disabled as the controlling
' boxes and options change. They also turn letterhead combo entries into file paths shown in
' labels and tooltips, and let the user pick template files through one shared open-file dialog.
' Several handlers test mbInLoad so that changes made while the form loads neither enable controls
' nor move focus. Each path label's Tag remembers the last combo index it was filled for, so a
' repeated click on the same entry does no work.
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.ui

Namespace ui
Partial Friend Class frmWordOptions
	Inherits System.Windows.Forms.Form
#Region "Methoden --> Form_Load"
	'################################################################################
	'################################################################################

	Public Event OnCenterDialog As On_CenterDialog

	''' <summary>
	''' Fills the three TKalk checkboxes from runtime data and from the TKalk section of IniFile. It
	''' then stores in lPruefsummeTkalk the value PruefsummeTKalkEinstellungen yields for this
	''' loaded state.
	''' </summary>
	Private Sub LeseEinstellungenTKalk()
		' If slot 242 holds an "F", every "F" is removed from its string form and written back,
		' and the method runs again from the top. The recursion stops once the rewritten value
		' reads back without an "F".
		If RARuntime.Instance.RADat(242).Contains("F") Then
			Dim sTkalctmpDat As String = RARuntime.Instance.RADatDollar(242)
			sTkalctmpDat = Replace(sTkalctmpDat, "F", "")
			RARuntime.Instance.RAWriteDatDollar(242, sTkalctmpDat)
			LeseEinstellungenTKalk()
			Return
		End If

		chkLeerzeichenErsetzen.Checked = RARuntime.Instance.RADat(280).Contains("M")
		' FehlerHinweis defaults to "1", so a missing key leaves the box checked.
		' FehlerDetailliert defaults to an empty string, which Val turns into 0, so that box stays
		' unchecked.
		chkFehlerHinweis.Checked = Val(RARuntime.Instance.RAGetProfile("TKalk", "FehlerHinweis", "1", IniFile)) = 1 '#583#
		chkFehlerDetailliert.Checked = Val(RARuntime.Instance.RAGetProfile("TKalk", "FehlerDetailliert", "", IniFile)) = 1 '#583#

		lPruefsummeTkalk = PruefsummeTKalkEinstellungen()


	End Sub

	''' <summary>
	''' Any exception is traced only when the abort debug flag is set, and is then reported through
	''' GenerateError.
	''' </summary>
	Private Sub BeachteLizenz()
		Try
			If 0 <> 0 Then  '#653#
				'UNVOLLSTÄNDIG 
				chkRubrumVertreter.Enabled = False : chkRubrumVertreter.Checked = False
				chkBetreffAdrLangKurz.Enabled = False : chkBetreffAdrLangKurz.Checked = False
				chkVorlage.Enabled = False : chkVorlage.Checked = False
				chkBMandantenbetreff.Enabled = False : chkBMandantenbetreff.Checked = False
				chkInSachen1.Enabled = False : chkInSachen1.Checked = False
				chkInSachen0.Enabled = False : chkInSachen0.Checked = False
				chkLeereBetreffzeilen.Enabled = False : chkLeereBetreffzeilen.Checked = False
				chkZuHänden.Enabled = False : chkZuHänden.Checked = False
				XPchkAktVerschl.Enabled = False : XPchkAktVerschl.Checked = False
				XPchkAktK.Enabled = False : XPchkAktK.Checked = False
				chkDollarSieben.Enabled = False : chkLeereBetreffzeilen.Checked = False
				Label9.Enabled = False
				optRS0.Enabled = False
				optRS1.Enabled = False
				optRS2.Enabled = False
				lblStandardR.Enabled = False
				txtRechtsschutz.Enabled = False
				optRS0.Checked = True
				chkWVöffnen.Enabled = False : chkWVöffnen.Checked = False
				optWV.Enabled = False
				optTermin.Enabled = False
				lblD45.Enabled = False
				optZustell0.Enabled = False
				optZustell1.Enabled = False
				optZustell2.Enabled = False
				chkAnschreibAorO.Enabled = False
				cbBKNrKB.Enabled = False
				lblD41.Enabled = False
				XPComboKB.Enabled = False
				lblD42.Enabled = False
				XPComboGFA.Enabled = False
				lblD43.Enabled = False
				XPComboEMFBEK.Enabled = False
				lblD46.Enabled = False
				XPButOeff3.Enabled = False
				XPComboGFM.Enabled = False
				Label7.Enabled = False
				XPButOeffnen.Enabled = False
				XPComboZU.Enabled = False
				lblD44.Enabled = False
				XPButOeff2.Enabled = False
				lblBKPfadKB.Enabled = False
			End If
		Catch ex As Exception
			If oXPTrace.RADebugFlag(XPtraceSysDebug.Abbruch) Then oXPTrace.Monitor("BeachteLizenz", "Fehler", ex.Message)
			GenerateError("BeachteLizenz")
		End Try
	End Sub


	''' <summary>
	''' Builds a small number that differs for each combination of the three TKalk boxes. A checked
	''' Boolean converts to -1, so the first term is -1 or 0. With all three boxes checked the sum
	''' is -1 + 4 + 8 = 11, and with only FehlerHinweis checked it is 4. All eight combinations give
	''' distinct values.
	''' </summary>
	Private Function PruefsummeTKalkEinstellungen() As Integer

		Dim Summe As Integer = chkLeerzeichenErsetzen.Checked * 1
		If chkFehlerHinweis.Checked Then Summe += 4
		If chkFehlerDetailliert.Checked Then Summe += 8

		Return Summe
	End Function


	''' <summary>
	''' Shows the letterhead file that clsBKsWW resolves for the selected entry. ComboFeldEintrag
	''' values are ignored, and an index equal to the label's Tag is skipped as already shown.
	''' </summary>
	Private Sub cbBKNrKB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBKNrKB.Click
		Dim sPath As String
		Dim sTmp As String
		Dim iPos As Integer
		If Not cbBKNrKB.SelectedValue Is Nothing Then
			If cbBKNrKB.SelectedValue.GetType Is GetType(clsBKsWW.ComboFeldEintrag) Then Exit Sub
			Try
				If Val(lblBKPfadKB.Tag) = cbBKNrKB.SelectedIndex Then Exit Sub
				Dim bk As New clsBKsWW(Me.Name)
				sPath = bk.CBKNrToFileName(cbBKNrKB.SelectedValue)
				sTmp = sPath
				' iPos is still 0 here, so any non-empty path is shown whole and also set as the
				' tooltip. An empty path clears the tooltip.
				If Len(sPath) <> iPos Then
					lblBKPfadKB.Text = Mid(sPath, iPos + 1)
					ToolTip1.SetToolTip(lblBKPfadKB, sTmp)
				Else
					lblBKPfadKB.Text = sTmp
					ToolTip1.SetToolTip(lblBKPfadKB, Nothing)
				End If
				lblBKPfadKB.Tag = cbBKNrKB.SelectedIndex
			Catch ex As Exception
				If oXPTrace.RADebugFlag(XPtraceSysDebug.Abbruch) Then oXPTrace.Monitor("cbBKNrKB_Click", "Fehler", ex.Message)

				GenerateError("cbBKNrKB_Click")
			End Try
		End If
	End Sub

	''' <summary>
	''' If validation leaves no entry selected, the index kept in miSelIndexBK is selected again.
	''' </summary>
	Private Sub cbBriefkopfNummer_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBriefkopfNummer.Validated
		If cbBriefkopfNummer.SelectedIndex = -1 Then
			cbBriefkopfNummer.SelectedIndex = miSelIndexBK
		End If
	End Sub

	''' <summary>
	''' Resolves the selected letterhead entry into a path and a display text for lblBriefkopfPfad.
	''' The lblBKPfadBeschreibung caption then tells whether the label shows a name or a path.
	''' </summary>
	Private Sub cbBriefkopfNummer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBriefkopfNummer.Click
		Try
			Dim sPath, sTmp As String
			Dim iPos As Integer

			If Not cbBriefkopfNummer.SelectedValue Is Nothing Then
				If cbBriefkopfNummer.SelectedValue.GetType Is GetType(clsBKsWW.ComboFeldEintrag) Then Exit Sub
				If Val(lblBriefkopfPfad.Tag) = cbBriefkopfNummer.SelectedIndex Then Exit Sub
				sTmp = cbBriefkopfNummer.Text
				' Val reads the leading number of the entry text. Text without a leading number,
				' or with 0, gives less than 1 and is resolved through clsBKsWW instead of being
				' built from msStandardpfad.
				If Val(sTmp) < 1 Then
					Dim bk As New clsBKsWW(Me.Name)
					sPath = bk.CBKNrToFileName(cbBriefkopfNummer.SelectedValue)
					lblBriefkopfPfad.Text = "Pfad: " & sPath
					ToolTip1.SetToolTip(lblBriefkopfPfad, sPath)
				Else
					' With a tab, the number is taken as the text left of the tab minus one more
					' character. For example, "12 " & vbTab & "Kanzlei" has its tab at 4, so
					' Left(sTmp, 2) gives "12" and the path ends in \BK12.RTF.
					iPos = InStrRev(cbBriefkopfNummer.Text, vbTab)
					If iPos > 0 Then
						sPath = msStandardpfad & "\BK" & Microsoft.VisualBasic.Left(sTmp, iPos - 2) & ".RTF"
					Else
						' Without a tab, the first space marks where the name starts. "12 Kanzlei"
						' gives iPos 3, the path \BK12.RTF and the label text "Kanzlei".
						iPos = InStr(cbBriefkopfNummer.Text, " ")
						sPath = msStandardpfad & "\BK" & CStr(Val(sTmp)) & ".RTF"
					End If
					' When neither a tab nor a space was found, the built path itself is shown
					' under "Pfad:" and the tooltip is cleared.
					If iPos > 0 Then
						lblBKPfadBeschreibung.Text = "Briefkopfname:"
						lblBriefkopfPfad.Text = Mid(sTmp, iPos + 1).Trim
						ToolTip1.SetToolTip(lblBriefkopfPfad, sPath)
					Else
						lblBKPfadBeschreibung.Text = "Pfad:"
						lblBriefkopfPfad.Text = sPath
						ToolTip1.SetToolTip(lblBriefkopfPfad, Nothing)
					End If
					' Remembering the index lets the check at the top skip this entry on the next
					' click or tab change.
					lblBriefkopfPfad.Tag = cbBriefkopfNummer.SelectedIndex
				End If
			End If
		Catch ex As Exception
			GenerateError("cbBriefkopfNummer_Click")
			If oXPTrace.RADebugFlag(XPtraceSysDebug.Abbruch) Then oXPTrace.Monitor("cbBriefkopfNummer", "Click", ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Unchecking always disables the four options. Checking re-enables them only outside form
	''' loading, so a box checked during load leaves them as they were.
	''' </summary>
	Private Sub chkBeglAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBeglAuto.Click
		If chkBeglAuto.Checked Then
			If mbInLoad = False Then
				optBeglAutoLinks.Enabled = True
				optBeglAutoRechts.Enabled = True
				optBeglAutoWeiblich.Enabled = True
				optBeglAutoMann.Enabled = True
			End If
		Else
			optBeglAutoLinks.Enabled = False
			optBeglAutoRechts.Enabled = False
			optBeglAutoWeiblich.Enabled = False
			optBeglAutoMann.Enabled = False
		End If
	End Sub

	''' <summary>
	''' XPchkAktVerschl and chkDollarSieben exclude each other. Checking the first enables XPchkAktK
	''' and unchecks and disables chkDollarSieben. Unchecking it clears and disables XPchkAktK and
	''' enables chkDollarSieben again.
	''' </summary>
	Private Sub XPchkAktVerschl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPchkAktVerschl.Click
        If XPchkAktVerschl.Checked Then
            XPchkAktK.Enabled = True
            chkDollarSieben.Enabled = False
            If chkDollarSieben.Checked Then
                chkDollarSieben.Checked = False
            End If
        Else
            XPchkAktK.Enabled = False
            XPchkAktK.Checked = False
            chkDollarSieben.Enabled = True
        End If
	End Sub

	''' <summary>
	''' Also fires for the programmatic uncheck in XPchkAktVerschl_Click, so Dollar7anzeige sees
	''' every change.
	''' </summary>
	Private Sub chkDollarSieben_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDollarSieben.CheckedChanged
		Dollar7anzeige(chkDollarSieben.Checked)
	End Sub

	Private Sub chkInSachen0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInSachen0.Click
		chkInSachen1.Visible = chkInSachen0.Checked
	End Sub
	''' <summary>
	''' Outside loading, the restart note is appended once; the "(" test keeps it from being added
	''' again.
	''' </summary>
	Private Sub chkNoMenues_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNoMenues.Click
		If mbInLoad = False Then
			If chkNoMenues.Text.Contains("(") = False Then
				chkNoMenues.Text = chkNoMenues.Text & " (Änderung wird erst nach Winword-Neustart wirksam)"
			End If
			If chkNoMenues.Checked Then
				' The previous state is kept in the Tag as "1" or "0" before the box is forced on
				' and locked.
				chkLeaveMyKontextmenuInRuh.Tag = BoolToString(chkLeaveMyKontextmenuInRuh.Checked)
				chkLeaveMyKontextmenuInRuh.Checked = True
				chkLeaveMyKontextmenuInRuh.Enabled = False
			Else
				chkLeaveMyKontextmenuInRuh.Enabled = True
				' Restores the saved state. An empty Tag gives Val 0 and leaves the box unchecked.
				chkLeaveMyKontextmenuInRuh.Checked = Val(chkLeaveMyKontextmenuInRuh.Tag) = 1
				chkLeaveMyKontextmenuInRuh.Tag = String.Empty
			End If
		End If
	End Sub

	''' <summary>
	''' optTermin is re-enabled only while mbLizenzTermineFehlt is False; optWV follows the checkbox
	''' alone.
	''' </summary>
	Private Sub chkWVöffnen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWVöffnen.Click
		If chkWVöffnen.Checked = False Then
			optTermin.Enabled = False
			optWV.Enabled = False
		Else
			If mbLizenzTermineFehlt = False Then
				optTermin.Enabled = True
			End If
			optWV.Enabled = True
		End If
	End Sub

	''' <summary>
	''' Choosing doc or rtf clears optDDdocX only when it is checked but disabled, so a disabled
	''' docx choice does not stay selected.
	''' </summary>
	Private Sub optDDdoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDDdoc.Click
		If optDDdocX.Checked And Not optDDdocX.Enabled Then optDDdocX.Checked = False
	End Sub
	Private Sub optDDrtf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDDrtf.Click
		If optDDdocX.Checked And Not optDDdocX.Enabled Then optDDdocX.Checked = False
	End Sub

	''' <summary>
	''' Both fax handlers derive the combo state from optFaxT, so whichever of the pair fires keeps
	''' cmbPrinterFaxN1 in step. Focus moves to the combo only outside loading.
	''' </summary>
	Private Sub optFaxK_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFaxK.CheckedChanged
		cmbPrinterFaxN1.Enabled = optFaxT.Checked
	End Sub

	Private Sub optFaxT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFaxT.CheckedChanged
		cmbPrinterFaxN1.Enabled = optFaxT.Checked
		If cmbPrinterFaxN1.Enabled And Not mbInLoad Then cmbPrinterFaxN1.Focus()
	End Sub

	Private Sub optPDFwie0_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		AblePDFzusatz(False)
	End Sub

	Private Sub optPDFwie1_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		AblePDFzusatz(True)
	End Sub

	''' <summary>
	''' Panel3 is shown for the second PDF choice and hidden for the first.
	''' </summary>
	Private Sub AblePDFzusatz(ByVal bOptPDFwie1Click As Boolean)
		Panel3.Visible = bOptPDFwie1Click
	End Sub

	Private Sub txtDiktatzeichen_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtDiktatzeichen.KeyDown
		Dim e As System.Windows.Forms.KeyEventArgs = eventArgs
		If e.KeyCode = System.Windows.Forms.Keys.Return Or e.KeyCode = System.Windows.Forms.Keys.Return Then
			' Enhancedtomate-Tastatursteuerung ->1.Taste ausfiltern(verursacht sonst einen Piep)
			e.Handled = True
		End If
	End Sub

	Private Sub txtTextverzeichnis_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtTextverzeichnis.KeyDown
		Dim e As System.Windows.Forms.KeyEventArgs = eventArgs
		If e.KeyCode = System.Windows.Forms.Keys.Return Or e.KeyCode = System.Windows.Forms.Keys.Return Then
			' Enhancedtomate-Tastatursteuerung -> 1.Taste ausfiltern(verursacht sonst einen Piep)
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' With exactly two entries the dialog starts in the STANDARD folder under the data path;
	''' otherwise it starts at the path held as the third entry.
	''' </summary>
	Private Sub XPButOeff3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPButOeff3.Click
        Dim sAlt As String
        Dim sTmp As String

        If ListCount(XPComboEMFBEK) = 2 Then
            sTmp = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "STANDARD\")
        Else
            sTmp = CboItem(XPComboEMFBEK, 2).Text
        End If
        sAlt = YourChoice(sTmp)

        If Not Len(sAlt) = 0 Then

            ' The chosen path is compared in upper case. A match with entry 1 selects that entry.
            ' Otherwise an existing file replaces any third entry and ends up at index 2.
            sAlt = UCase(sAlt)
            If Helper.EQ(sAlt, CboItem(XPComboEMFBEK, 1).Text) Then
                XPComboEMFBEK.SelectedIndex = 1
            ElseIf RARuntime.Instance.RAFileExist(sAlt) Then
                If ListCount(XPComboEMFBEK) = 3 Then XPComboEMFBEK.Items.RemoveAt(2)
                XPComboEMFBEK.Add((sAlt))
                XPComboEMFBEK.SelectedIndex = 2
            End If
            XPComboEMFBEK.Focus()
        End If
    End Sub

	''' <summary>
	''' Shows a single-file dialog and returns the chosen path in lower case, or an empty string on
	''' cancel or on error. The dialog is disposed after the Try block, so it is disposed even when
	''' showing it failed.
	''' </summary>
	Private Function YourChoice(ByVal sOldPath As String) As String 'Methode stammt aus CodeBase
		Dim OpenFileDialog As New OpenFileDialog
		Dim sName As String = String.Empty
		Dim iPos As Integer
		Try
			' Set a variety of properties to customize the OpenFileDialog.
			With OpenFileDialog
				'  Auswählbare Dateien festlegen
				.Filter = "Rich Text Format (*.RTF)|*.rtf|Word Dokumente (*.DOC)|*.DOC;*.DOCX;*.DOCM|Alle Dateien (*.*)|*.*"

				If Len(sOldPath) <> 0 Then

					' A path with a backslash is split into a start folder and a file name. A path
					' ending in "\" gives an empty file name.
					iPos = InStrRev(sOldPath, "\")
					If Not iPos = 0 Then
						.InitialDirectory = Microsoft.VisualBasic.Left(sOldPath, iPos - 1)
						.FileName = Mid(sOldPath, iPos + 1)
					Else
						' Clearing sOldPath makes the Len test below pick the default folder.
						sOldPath = Nothing
					End If
				End If

				.Multiselect = False
				.RestoreDirectory = True

				' The default is the lower-cased text folder under the pool path, with a *.RTF
				' pattern as the file name.
				If Len(sOldPath) = 0 Then
					.InitialDirectory = (RARuntime.Instance.RAPlatz.sPoolPath & "\text").ToLower
					.FileName = "*.RTF"
				End If

				'  Datei an zuweisen, im Falle OK wurde geklickt
				If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
					sName = .FileName.ToLower
				End If
			End With
		Catch ex As Exception
			If oXPTrace.RADebugFlag(XPtraceSysDebug.Abbruch) Then oXPTrace.Monitor("YourChoice", "Fehler", ex.Message)

		End Try
		OpenFileDialog.Dispose()
		Return sName
	End Function

	Private Sub XPButOeffnen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPButOeffnen.Click
		XPButOeff_Click(XPComboKB)
	End Sub

	Private Sub XPButOeff2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPButOeff2.Click
		XPButOeff_Click(XPComboZU)
	End Sub

	''' <summary>
	''' Combo text that contains a tab is not passed on as a start path, so YourChoice falls back to
	''' its default folder. A chosen file gets the index returned by
	''' FuegeTextHinzuOderGibIhnWennErSchonDaIst selected.
	''' </summary>
	Private Sub XPButOeff_Click(ByRef oXPComfo As galvolin.ui.XPComfo)

		Dim sStartDir As String
		Dim sName As String

		sStartDir = oXPComfo.Text
		If InStr(sStartDir, vbTab) Then sStartDir = Nothing
		sName = YourChoice(sStartDir)
		If Not Len(sName) = 0 Then
			oXPComfo.SelectedIndex = FuegeTextHinzuOderGibIhnWennErSchonDaIst(oXPComfo, sName)
			oXPComfo.Focus()
		End If

	End Sub
	''' <summary>
	''' The new printer-settings form reaches OnCenterDialog subscribers inside
	''' CenterDialogEventArgs before it is shown modally. The cursor is reset after the Try block,
	''' so an error does not leave the wait cursor on.
	''' </summary>
	Private Sub XPcmdAnlage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPcmdAnlage.Click
		Dim oAnlage As MSWord.ui.frmZentraleDruckerEinstellungen
		Dim sHelpFile As String


		' Neuer Aufruf
		Me.Cursor = Cursors.WaitCursor
		Try


			sHelpFile = Helper.GetNewHelpFile()

			oAnlage = New MSWord.ui.frmZentraleDruckerEinstellungen(sHelpFile, Nothing)
            RaiseEvent OnCenterDialog(Me, New CenterDialogEventArgs(oAnlage))

			oAnlage.Icon = Me.Icon
            oAnlage.ShowDialog()


		Catch ex As Exception
			If oXPTrace.RADebugFlag(XPtraceSysDebug.Abbruch) Then oXPTrace.Monitor("XPcmdAnlage_Click", "Fehler", ex.Message)
			GenerateError("XPcmdAnlage_Click")
		End Try
		Me.Cursor = Cursors.Default
	End Sub
	''' <summary>
	''' Only the digits and backspace (&amp;H8) reach the text box; every other key press is marked
	''' handled and dropped.
	''' </summary>
	Private Sub txtAnlStrich_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnlStrich.KeyPress
		Select Case e.KeyChar
			Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", Chr(&H8)
			Case Else
				e.Handled = True
		End Select
	End Sub
	''' <summary>
	''' The entered position is checked through PruefeAnlagestrichPos each time focus leaves the
	''' box.
	''' </summary>
	Private Sub txtAnlStrich_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnlStrich.LostFocus
		PruefeAnlagestrichPos(1)
	End Sub
	Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
		' Simulates an F1 key press rather than opening help directly.
		Call SendKeys.Send("{F1}")
	End Sub
	Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
		' Only when RAlHwnd32ra is set are Ctrl+Alt+F1 passed to RA_Keys with the "32word"
		' context.
		If RARuntime.Instance.RAlHwnd32ra Then
			Dim oHelp As New galvolin.common.ramain.RAclsRAKeys
			oHelp.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.F1 Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt), "32word")
		End If

	End Sub

	''' <summary>
	''' Each tab sets its own help keyword. The StampIt tab sets none and keeps the previous one.
	''' The second tab also reruns cbBriefkopfNummer_Click, which stops early when the label Tag
	''' already holds the current index.
	''' </summary>
	Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
		Select Case TabControl1.SelectedIndex
			Case 0
				RaHelpProvider1.SetHelpKeyword(Me, "1400")
			Case 1
				RaHelpProvider1.SetHelpKeyword(Me, "1401")
				cbBriefkopfNummer_Click(sender, e)
			Case 2
				RaHelpProvider1.SetHelpKeyword(Me, "1404")
			Case 3
				RaHelpProvider1.SetHelpKeyword(Me, "1402")
			Case 4
				RaHelpProvider1.SetHelpKeyword(Me, "1403")
			Case 5
				RaHelpProvider1.SetHelpKeyword(Me, "1405")
			Case Else ' 6
				Select Case TabControl1.SelectedTab.Name
					Case "StampIt"
						' kontextbasiert Hilfetext holen
					Case "EPorto"
						RaHelpProvider1.SetHelpKeyword(Me, "4310")
					Case Else  'Makros
						RaHelpProvider1.SetHelpKeyword(Me, "1406")
				End Select
		End Select

		' When this parameter check passes and TabPage7 is shown with the PDF group visible, the
		' barcode group (only if IsPD8 is False) and the print-processor group are made visible
		' but disabled.
		If Helper.AufParameterAktiv(13119, 0) Then '#658#
			If TabControl1.SelectedTab Is TabPage7 Then
				If GrpPDFAusgabe.Visible AndAlso Not GrpBarcode.Visible Then
					If Helper.IsPD8() = False Then
						GrpBarcode.Visible = True
						GrpBarcode.Enabled = False
					End If
				End If
				If GrpPDFAusgabe.Visible AndAlso Not GrpPrintProcessor.Visible Then
					GrpPrintProcessor.Visible = True
					GrpPrintProcessor.Enabled = False
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' The fax printer saved in the Abschrift section of IniFile is kept only if FindString locates
	''' an entry starting with it; otherwise the text is cleared. The help keyword for the initial
	''' tab is then applied.
	''' </summary>
	Private Sub frmWordOptions_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		Me.Refresh()

		Dim sTmp As String = RARuntime.Instance.RAGetProfile(
						"Abschrift", "cmbPrinterFax", "", IniFile)
		If cmbPrinterFaxN1.FindString(sTmp) >= 0 Then
			cmbPrinterFaxN1.Text = sTmp
		Else
			cmbPrinterFaxN1.Text = String.Empty
		End If
		Me.TabControl_SelectedIndexChanged(sender, e)
	End Sub

	''' <summary>
	''' Takes the first three characters and removes tabs and spaces. For example, "12" &amp; vbTab
	''' &amp; "X" gives "12", and "123 Name" gives "123".
	''' </summary>
	Private Function GibBKNummer(vsEintrag As String) As String
		Return Microsoft.VisualBasic.Left(vsEintrag, 3).Replace(vbTab, String.Empty).Trim
	End Function

	''' <summary>
	''' Produces the "1"/"0" text that chkNoMenues_Click stores in a Tag and later reads back with
	''' Val.
	''' </summary>
	Private Function BoolToString(ByVal bValue As Boolean) As String
		Return CStr(IIf(bValue, "1", "0")).ToString
	End Function
#End Region
End Class
End Namespace
