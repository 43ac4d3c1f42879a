' Handles the events of a print-and-save form: it keeps dependent checkboxes and combos in step
' with their parent controls, lets the user pick a save path, and reacts when a file number is
' chosen or checked. The Postkorb checkbox and its combo are governed by CheckPostkorbEnabled,
' which several handlers call after changing save options. The fields msAktennummer, mbInitPK,
' bInit and miAnzahlAbschriftOld carry state between handlers. mbInitPK and bInit stop handlers
' from re-entering while the code changes a control itself. When the path fields lose focus, a 500
' ms timer defers the text-file check until the focus change has finished.
Imports System.Drawing.Printing
Imports galvolin.general.documents.riDocumentManagment
Imports galvolin.general
Imports galvolin.common.contracts
Imports galvolin.tvp.printword
Imports galvolin.tvp.saveword
Imports galvolin.bu.dms.ui
Imports galvolin.ui
Imports System.ComponentModel
Imports galvolin.common.helper

Partial Public Class frmDrucken2017
	Inherits Form

#Region "Ereignisse des Designers"

	''' <summary>
	''' Sub-options follow the enabled state of their parent duplex box. They are unchecked before
	''' being disabled, so no checked value stays hidden behind a greyed-out control.
	''' </summary>
	Private Sub chkOriginalDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalDuplex.EnabledChanged
		Dim bEnabled As Boolean = chkOriginalDuplex.Enabled

		If bEnabled = False Then
			chkOriginalDuplexF.Checked = False
			chkOriginalDuplexS1.Checked = False
		End If

		chkOriginalDuplexS1.Enabled = bEnabled
		chkOriginalDuplexF.Enabled = bEnabled
	End Sub

	Private Sub chkAbschriftDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAbschriftDuplex.EnabledChanged
		Dim bEnabled As Boolean = chkAbschriftDuplex.Enabled

		If bEnabled = False Then
			chkAbschriftDuplexF.Checked = False
			chkAbschriftDuplexS1.Checked = False
		End If

		chkAbschriftDuplexS1.Enabled = bEnabled
		chkAbschriftDuplexF.Enabled = bEnabled
	End Sub

	Private Sub chkLAbschriftDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplex.EnabledChanged
		Dim bEnabled As Boolean = chkLAbschriftDuplex.Enabled

		If bEnabled = False Then
			chkLAbschriftDuplexF.Checked = False
			chkLAbschriftDuplexS1.Checked = False
		End If

		chkLAbschriftDuplexS1.Enabled = bEnabled
		chkLAbschriftDuplexF.Enabled = bEnabled
	End Sub

	''' <summary>
	''' When checked, the copy count is raised to at least MandantenAnzahl and the previous count is
	''' kept so unchecking can restore it. Example: text "1", MandantenAnzahl 3 gives "3" with old =
	''' 1; unchecking shows "1" again. Empty text gives Val 0, so unchecking clears the box. -1
	''' marks that no value is stored.
	''' </summary>
	Private Sub chkKBdruck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkKBdruck.CheckedChanged
		If chkKBdruck.Checked = True Then
			Dim miAnzahlAbschrift As Integer = CType(Val(txtAnzahlAbschrift.Text), Integer)
			If miAnzahlAbschrift < oZusatzschreiben.MandantenAnzahl Then
				txtAnzahlAbschrift.Text = oZusatzschreiben.MandantenAnzahl.ToString()
			End If
			miAnzahlAbschriftOld = miAnzahlAbschrift
		Else
			If miAnzahlAbschriftOld > 0 Then
				txtAnzahlAbschrift.Text = miAnzahlAbschriftOld.ToString
			Else
				txtAnzahlAbschrift.Clear()
			End If
			miAnzahlAbschriftOld = -1
		End If
		' Mehr-Mandantenkanzlei
		If ChangePossible("chkKBdruck_CheckChngd") AndAlso oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Mandant_Kurzbrief, chkKBdruck.Checked) Then
			If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkKBdruck_CheckChngd", "SetValue = True")
			' Prüfung auf Speichern gültig / Meldung
			AbleSchemaSpeichernButton()
		End If
	End Sub

	''' <summary>
	''' If the user deselects every entry, item 1 is forced back to selected and the count becomes
	''' 1. In that case txtAnzahlBeglaubigteAbschrift keeps its previous value, and only the caption
	''' is updated.
	''' </summary>
	Private Sub XPComboAZ_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPComboAZ.SelectedIndexChanged
		Dim iAnzahl As Integer = XPComboAZ.GetSelectedItems().Count
		If iAnzahl = 0 Then
			CType(XPComboAZ.Items(1), CboItem).ItemSelected = 1
			iAnzahl = 1
		Else
			txtAnzahlBeglaubigteAbschrift.Text = iAnzahl.ToString
		End If

		XPComboAZ.Text = "Auswahl: " & iAnzahl.ToString
	End Sub

	'Einstieg in Speicher-Editierung
	Private Sub XpComfo1_EditClick(ByVal sender As Object, ByVal e As galvolin.ui.EditClickEventArgs) Handles XpComfo1.EditClick
		' Editing in the combo opens the same save dialog as the button.
		cmdSaveOpen_Click(sender, e)
	End Sub

	Private Sub cmdSaveOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveOpen.Click

		Using MyDialog As New SaveFileDialog()

			' Wähle Ordner und Filenamen
			Dim sInputPath As String = YourChoice(MyDialog, txtSave.Text.Trim)
			' A cancelled dialog or an error returns an empty string, and then both path fields
			' keep their old text. Otherwise both receive the same path, which keeps them in sync.
			If Not String.IsNullOrEmpty(sInputPath) Then
				txtSave.Text = sInputPath
				XpComfo1.Text = sInputPath
			End If
		End Using

	End Sub


	''' <summary>
	''' Splits the initial path at the last backslash into a folder (with trailing backslash) and a
	''' file name, then reads the extension to choose a filter set. Returns the chosen file name in
	''' lower case, or an empty string when cancelled or when an exception occurs (the message is
	''' shown in a MsgBox).
	''' </summary>
	Private Function YourChoice(ByRef myDialog As SaveFileDialog, ByVal sInitialPath As String) As String

		Dim sRet As String = String.Empty

		Try
			Dim sTitle As String = "Speicherung des Dokuments unter einem Dateinamen"
			Dim sPath As String = Nothing
			Dim sFile As String
			' Example: "c:\texte\brief.docx" gives sPath "c:\texte\", sFile "brief.docx" and sExt
			' "DOCX", which selects filter set 3.
			Dim iPos As Integer = sInitialPath.LastIndexOf("\")
			If iPos > -1 Then
				sPath = sInitialPath.Substring(0, iPos + 1)
				sFile = sInitialPath.Substring(iPos + 1)
			Else
				sFile = sInitialPath
			End If

			Dim sExt As String = Nothing
			iPos = sFile.LastIndexOf(".")
			If iPos > -1 Then
				sExt = sFile.Substring(iPos + 1).ToUpper()
			End If

			With myDialog
				.RestoreDirectory = True
				.CheckPathExists = True
				.CheckFileExists = False
				.AutoUpgradeEnabled = True
				.AddExtension = True

				' With no folder part in the initial text, the dialog starts in the directory
				' returned by GetTextverzeichnisRA.
				If String.IsNullOrEmpty(sPath) Then
					.InitialDirectory = oDDSpWerteVerwaltung.GetTextverzeichnisRA
				Else
					.InitialDirectory = sPath
				End If
				.Title = sTitle

				Dim iFilterIndex As Integer
				Select Case sExt
					Case "DOC"
						iFilterIndex = 2
					Case "RTF"
						iFilterIndex = 1
					Case "DOCX"
						iFilterIndex = 3
					Case Else
						iFilterIndex = -1
				End Select

				' The extension decides which filter string GetFilterString builds, with -1 for
				' unknown or missing extensions. FilterIndex is always 1, so the first entry of
				' that string is preselected.
				.Filter = oDDSpWerteVerwaltung.GetFilterString(iFilterIndex)
				.FilterIndex = 1

				.FileName = sFile
				If .ShowDialog = DialogResult.OK Then
					sRet = LCase(.FileName)
				End If
			End With

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.OkOnly, "YourChoice")

		End Try
		Return sRet

	End Function

	Private Sub picSpeicherformat_Click(sender As Object, e As EventArgs) Handles picSpeicherformat.Click
		Dim sSF As String = Nothing
		' The tooltip receives whatever sSF holds after ImageClicked has run.
		picSpeicherformat.Image = oSpeicherformat.ImageClicked(sSF)
		ToolTip1.SetToolTip(picSpeicherformat, sSF)
		PruefeAufEndfassungGeaendert("picSpeicherformat_Click")
	End Sub
	''' <summary>
	''' Writes the Endfassung flag into the active print schema when a change is allowed. The save
	''' button is refreshed only if SetValue reports a change.
	''' </summary>
	Private Sub PruefeAufEndfassungGeaendert(Caller As String)
		If ChangePossible(Caller) AndAlso oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Endfassung, IstEndfassungGewaehlt()) Then
			If oXPTrace.RADebugFlag Then oXPTrace.Monitor(Caller, "SetValue", "Result True")
			' Prüfung auf Speichern gültig / Meldung
			AbleSchemaSpeichernButton()
		End If
	End Sub
	''' <summary>
	''' True only when both save-to-EAkte and save-to-DD2 are checked and the selected format is
	''' docpdfarch.
	''' </summary>
	Private Function IstEndfassungGewaehlt() As Boolean
		Dim blRet As Boolean = False
		If chkRASaveEAkte.Checked AndAlso chkRASaveDD2.Checked Then
			blRet = oSpeicherformat.GetSpeicherformat = clsSpeicherformat.SFormate.docpdfarch
		End If
		Return blRet
	End Function

#End Region


#Region "Aktennummer"


	''' <summary>
	''' Smartphone und Web-Anbindungen steuern
	''' </summary>
	''' <param name="bEnalbe">isAktenbezogen</param>
	''' <remarks></remarks>
	Private Sub EnableAktenbezogeneControls(bEnalbe As Boolean)
		' When enabling, each combo depends on its own active mode. If the Unterordner mode is
		' inactive, cboUnterordner keeps its current state. At the end, every label mirrors its
		' combo's final enabled state.
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("EnableAktenbezogeneControls", bEnalbe.ToString)
		If bEnalbe Then
			cboSchlagwort.Enabled = MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Schlagwort)
			cboRubrik.Enabled = MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Rubrik)
			If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Unterordner) Then
				' The subfolder combo is enabled only if it lists more than one entry. Any
				' exception while reading Count disables it.
				Try
					cboUnterordner.Enabled = cboUnterordner.Count > 1
				Catch ex As Exception
					cboUnterordner.Enabled = False
				End Try
			End If
			Dim bMailInhNichtfrei As Boolean = True

			cboBemerkung.Enabled = bMailInhNichtfrei
			cboAbsenderEmpfaenger.Enabled = bMailInhNichtfrei
		Else
			cboSchlagwort.Enabled = False
			cboRubrik.Enabled = False
			cboUnterordner.Enabled = False
			cboBemerkung.Enabled = False
			cboAbsenderEmpfaenger.Enabled = False
		End If
		lblSaveSW.Enabled = cboSchlagwort.Enabled
		lblSaveRubrik.Enabled = cboRubrik.Enabled
		lblSaveSubf.Enabled = cboUnterordner.Enabled
		lblSaveBemerk.Enabled = cboBemerkung.Enabled
		lblSaveBet.Enabled = cboAbsenderEmpfaenger.Enabled
	End Sub

	''' <summary>
	''' Runs validation at once with a fresh CancelEventArgs, so a list selection takes effect
	''' without waiting for the control to lose focus. The OK button is then re-evaluated.
	''' </summary>
	Private Sub AktenNr_AuswahlErfolgt() Handles AktenNr.AuswahlErfolgt
		If oXPTrace.RADebugFlag Then Call oXPTrace.Monitor("AktenNr_AuswahlErfolgt")
		AktenNr_Validating(AktenNr, New CancelEventArgs)
		EnableDisableOkButton()
	End Sub

	Private Sub AktenNr_AuswahlLeer() Handles AktenNr.AuswahlLeer
		If oXPTrace.RADebugFlag Then Call oXPTrace.Monitor("AktenNr_AuswahlLeer")
	End Sub

	Private Sub AktenNr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles AktenNr.Validated
		Dim bEnalbe As Boolean = False
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNr_Validated")
		' Non-empty text enables the file-related controls only if the file number is valid. Empty
		' text enables them only while save-to-EAkte is unchecked; otherwise they stay disabled.
		If AktenNr.Text.Length > 0 Then bEnalbe = AktenNr.IsOk Else If Not chkRASaveEAkte.Checked Then bEnalbe = True
		EnableAktenbezogeneControls(bEnalbe)
	End Sub

	Private Sub AktenNr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AktenNr.Validating
		Try
			If oXPTrace.RADebugFlag Then
				oXPTrace.Monitor("AktenNr_Validating")
			End If

			' msAktennummer holds the last file number already processed. When Akte is Nothing and
			' that cache is set, every file-dependent control and the cache are reset once. Later
			' passes then see an empty cache and do nothing.
			If AktenNr.Akte Is Nothing Then
				If String.IsNullOrEmpty(msAktennummer) Then
					If oXPTrace.RADebugFlag Then
						oXPTrace.Monitor("AktenNr_Validating", "weiterhin leer")
					End If
				Else
					msAktennummer = String.Empty
					lblAktenbezeichnung.Text = String.Empty
					EnableAktenbezogeneControls(False)
					chkRASaveWeb2.Enabled = False
					chkRASaveWeb2.Checked = False
					chkRASaveWeb2.Tag = Nothing 'so auf check prüfen kann
					LeseZustellanwaelteNeu(Nothing)
				End If
			Else
				' The comparison with the cached number makes repeated validations of the same
				' file a no-op.
				If msAktennummer Is Nothing OrElse msAktennummer <> AktenNr.Akte.sAktennummer Then
					' When parameter 20365 is active, a missing permission clears the input and
					' shows the error. It then re-enters selection handling, which validates again
					' with Akte now empty. msAktennummer is not updated on this path.
					If Helper.AufParameterAktiv(20365, 0) Then
						Dim oAk As New AktenLesenMitVertrauensstellung

						Dim fehlendeBerechtigung As Integer = oAk.FehlendeBerechtigungDokument(AktenNr.Akte.sAktennummer)
						If fehlendeBerechtigung > 0 Then
							If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNr_Validating", "Vertrauen fehlt")
							lblAktenbezeichnung.Text = String.Empty
							AktenNr.Text = ""
							Helper.ZeigeRAMsgBox(oAk.ErrorMessageText, True, "SELVOLIO Datenschnittstelle - Hinweis")
							' Prüfung auf Speichern gültig / Meldung
							AktenNr_AuswahlErfolgt()

							Exit Sub
						End If
					End If
					msAktennummer = AktenNr.Akte.sAktennummer
					' The short info is shown only when the typed text equals the resolved file
					' number.
					If msAktennummer = AktenNr.Text Then
						lblAktenbezeichnung.Text = AktenNr.Akte.sAktenkurzinfo
					Else
						lblAktenbezeichnung.Text = String.Empty
					End If

					' The recipient list is reloaded for the new file. The current combo text is
					' passed along so PutEmpfaengerAfterAkteHasChanged can use it.
					If Not cboAbsenderEmpfaenger.Akte = msAktennummer Then
						If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNr_Validating", "change Empfängerliste")
						Dim sErler As String = cboAbsenderEmpfaenger.Text
						cboAbsenderEmpfaenger.Akte = msAktennummer
						oDDSpWerteVerwaltung.PutEmpfaengerAfterAkteHasChanged(cboAbsenderEmpfaenger, sErler)
					End If
					If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Unterordner) Then 'Enabled kann bei leerer Liste auch False sein
						If Not cboUnterordner.Akte = msAktennummer Then
							If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNr_Validating", "refresh Unterordner")
							cboUnterordner.Akte = msAktennummer
						End If
					End If
					EnableAktenbezogeneControls(True)
					'PK
					If chkRASavePK2.Checked Then
						' A Postkorb choice made earlier is dropped when the new file is archived.
						If IstAktuelleAkteArchiviert(True) Then chkRASavePK2.Checked = False
					End If
					If chkRASaveEAkte.Checked Then
						chkRASaveWeb2.Enabled = WebAkteAblen()
						If Not chkRASaveWeb2.Enabled Then chkRASaveWeb2.Checked = False
					End If
					LeseZustellanwaelteNeu(AktenNr.Akte)
				Else
					If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AktenNr_Validating", "Akte unverändert")
				End If
			End If
		Catch ex As Exception
			' Exceptions are only traced, so validation never cancels the focus change.
			If oXPTrace.RADebugFlag(XPtraceSysDebug.kritisch) Then oXPTrace.Monitor("AktenNr_Validating", ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Reads AktenNr.Akte, so it must only be called while a file is resolved, as in the validation
	''' path.
	''' </summary>
	Private Function WebAkteAblen() As Boolean
		If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.WebAkteKlassisch) Then
			Return oDDSpWerteVerwaltung.WebAkteVorhanden(AktenNr.Akte.sAktennummer)
		Else
			Return False
		End If
	End Function

#End Region


#Region "Postkorb"

	Private Sub cboPostkorb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPostkorb.SelectedIndexChanged
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Postkorb_SelIndexChanged", chkRASavePK2.Checked.ToString)
		' mbInitPK is set while CheckPostkorbEnabled changes the index itself, which skips the
		' user check during that change.
		If Not mbInitPK AndAlso chkRASavePK2.Checked Then
			If TesteBenutzer() Then
				EnableDisableOkButton()
			End If
		End If
	End Sub

	''' <summary>
	''' Returns True when no rights object exists or the typed user can be addressed. Otherwise it
	''' shows the rights message, disables OK and returns False.
	''' </summary>
	Private Function TesteBenutzer() As Boolean
		If Not mPostkorbRecht Is Nothing AndAlso Not mPostkorbRecht.IstBenutzerAddressierbar(cboPostkorb.Text) Then
			If oXPTrace.RADebugFlag Then oXPTrace.Monitor("TesteBenutzer", "zeige Meldung")
			mPostkorbRecht.ZeigeMeldung()
			XpsAbschluss1.ButtonOKEnabled = False
			Return False
		End If
		Return True
	End Function

	Private Sub cboPostkorb_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboPostkorb.DrawItem
		' An owner-draw combo can be asked to draw index -1 when it has no item. Users who cannot
		' be addressed are drawn in gray.
		If e.Index < 0 Then Exit Sub
		Dim oCbo As ComboBox = CType(sender, ComboBox)
		Dim sText As String = oCbo.Items(e.Index).ToString
		If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cboPK_DrawItem", sText)

		e.DrawBackground()
		Dim OneBrush As Brush
		If Not mPostkorbRecht Is Nothing AndAlso Not mPostkorbRecht.IstBenutzerAddressierbar(sText) Then
			OneBrush = System.Drawing.Brushes.Gray
		Else
			OneBrush = System.Drawing.Brushes.Black
		End If
		e.Graphics.DrawString(sText, oCbo.Font, OneBrush, New System.Drawing.RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
		e.DrawFocusRectangle()
	End Sub

	'Hilfswerk(e) Autovervollständigung
	'simulierte combo.SelectedIndexChanged

	'eigener eventhandler TextChanged für alle Boxen die dazu kommen
	Private Sub ComboBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPostkorb.TextChanged

		' bInit blocks re-entry, because autocompletion changes the text and would raise
		' TextChanged again. The loop repeats until the helper returns True.
		If bInit = False Then
			Dim oCbo As ComboBox = TryCast(sender, ComboBox)

			If oCbo IsNot Nothing Then
				bInit = True
				While Helper.CboAutoVervollständigen(oCbo, True) = False
				End While
				bInit = False
			End If
		End If
	End Sub

	'für Dkontrolle oder Entwurf

	Private Sub DdNummerAuswahl1_DDNummer_SelectedIndexChanged(ByVal bChoiceNewFile As Boolean) Handles DdNummerAuswahl1.DDNummer_SelectedIndexChanged
		' Choosing the placeholder for a new number fetches a new or reserved number. The control
		' is disabled during the fetch so it cannot be changed meanwhile. Choosing an existing
		' number shows an overwrite notice instead.
		If bChoiceNewFile Then
			XpsAbschluss1.StatusText = String.Empty
			If DdNummerAuswahl1.Druckdateinummer = DdNummerAuswahl1.PHneueDDNummer Then
				DdNummerAuswahl1.Enabled = False
				If oXPTrace.RADebugFlag Then oXPTrace.Monitor("DDNr_SelIndexChanged", "get next DDNummer")
				Dim sDDNummer As String = oDDSpWerteVerwaltung.GibNeueOderReservierteDDNummer
				If oXPTrace.RADebugFlag Then oXPTrace.Monitor("DDNr_SelIndexChanged", sDDNummer)
				DdNummerAuswahl1.SetNewDruckdateiNummer(sDDNummer)
				DdNummerAuswahl1.Enabled = True
			End If
		Else
			XpsAbschluss1.StatusText = DdNummerAuswahl1.Druckdateinummer & " wird überschrieben"
		End If
		CheckPostkorbEnabled(bChoiceNewFile)
		EnableDisableOkButton()
	End Sub

	''' <summary>
	''' Update Postkorb
	''' </summary>
	''' <remarks>DruckSchemenUpdate couldn't Disable whith no event</remarks>
	Private Sub CheckPostkorbEnabled()

		Dim bNeueDD As Boolean
		' Without the Druckdatei option there is nothing to overwrite, so the state is treated as
		' a new print file.
		If MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Druckdatei) Then
			bNeueDD = Me.DdNummerAuswahl1.AuswahlNeueDD
		Else
			bNeueDD = True
		End If
		CheckPostkorbEnabled(bNeueDD)

	End Sub

	''' <summary>
	''' Returns True when the current file is archived. Parameter 20996 extends the check to files
	''' that are not yet filed. The message appears only when bMitMeldung is True.
	''' </summary>
	Private Function IstAktuelleAkteArchiviert(Optional bMitMeldung As Boolean = True) As Boolean
		Dim blRet As Boolean = False
		Dim sAktennr As String = Nothing
		If AktenNr.Akte IsNot Nothing Then sAktennr = AktenNr.Aktennummer

		If Not String.IsNullOrEmpty(sAktennr) Then
			Dim blAuchNichtArchiviert As Boolean = Helper.AufParameterAktiv(20996, 0)
			' Or is not short-circuiting, so both operands are evaluated.
			If AktenNr.Akte.bAkteIstAbgelegt Or blAuchNichtArchiviert Then
				If oDDSpWerteVerwaltung.AkteArchiviert(sAktennr, blAuchNichtArchiviert) Then
					blRet = True
					If bMitMeldung Then Helper.ZeigeRAMsgBox("Die Akte " & sAktennr & " ist abgelegt und archiviert. Eine Speicherung in den " & oDDSpWerteVerwaltung.Var_msBezPostkorbLang & " ist ausschließlich nach Reaktivierung der Akte möglich.", True, "Schnittstelle MS Word")
				End If
			End If
		End If
		Return blRet
	End Function

	Private Sub CheckPostkorbEnabled(ByVal bNeueDD As Boolean)
		Dim PKVerfuegbar As WerteVW_DDSpeichern.PostkorbVerfuegbarkeit

		Dim blPkLeer As Boolean = False

		If oXPTrace.RADebugFlag(XPtraceSysDebug.Schritt) Then oXPTrace.Monitor("CheckPostkorbEnabled")

		' With neither save target chosen, an enabled Postkorb box is unchecked and disabled. If
		' it is already disabled, nothing changes.
		If Not chkRASaveEAkte.Checked AndAlso Not chkRASaveDD2.Checked Then
			If oXPTrace.RADebugFlag(XPtraceSysDebug.manuelleAktion) Then oXPTrace.Monitor("CheckPostkorbEnabled", "fehlende Auswahl Speichern")
			If chkRASavePK2.Enabled Then
				chkRASavePK2.Checked = False
				chkRASavePK2.Enabled = False
				Exit Sub
			End If
		Else
			Dim Postkorbaktiv As Boolean = MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Postkorb)
			PKVerfuegbar = oDDSpWerteVerwaltung.GetPostkorbTag(Postkorbaktiv)
			Select Case PKVerfuegbar
				Case WerteVW_DDSpeichern.PostkorbVerfuegbarkeit.enabled,
					 WerteVW_DDSpeichern.PostkorbVerfuegbarkeit.disabled_mobil
					If chkRASavePK2.Checked Then 'schon gecheckt ==> prüfen
						If IstAktuelleAkteArchiviert(True) Then '--> uncheck & Meldung
							If oXPTrace.RADebugFlag(XPtraceSysDebug.manuelleAktion) Then oXPTrace.Monitor("CheckPostkorbEnabled", "Akte archiviert")
							chkRASavePK2.Checked = False
							Exit Sub
						End If
					End If
					' Or is not short-circuiting, so both operands are evaluated.
					If Not bNeueDD Or (Not chkRASaveDD2.Checked AndAlso oDDSpWerteVerwaltung.UeberspeichernMoeglich) Then 'bei Überschreiben Dd und (SK oder Entwurf) Einschränkung nicht wirksam, weil dort ohnehin Nachricht kommt 'erst bei Disable der Dd wirksam
						If mPostkorbRecht.IstInGesperrtemPostkorb Then
							' mbInitPK suppresses the CheckedChanged and SelectedIndexChanged
							' handlers while the box and index are set here.
							mbInitPK = True
							If oDDSpWerteVerwaltung.SetIndexPostkorbFix(cboPostkorb) AndAlso chkRASavePK2.Checked Then mPostkorbRecht.ZeigeAndereMeldung()
							chkRASavePK2.Checked = True
							mbInitPK = False
							cboPostkorb.Enabled = False
							chkRASavePK2.Enabled = False
							blPkLeer = True
						ElseIf oDDSpWerteVerwaltung.Var_StatusDDundPK = WerteVW_DDSpeichern.PkStatus.DD_POSTKORB_VERFUEGUNG_UNERLEDIGT Then
							If oDDSpWerteVerwaltung.SetIndexPostkorbFix(cboPostkorb) AndAlso chkRASavePK2.Checked Then Helper.ZeigeRAMsgBox("Zum Dokument sind unerledigte Verfügungen gespeichert. Änderung des Benutzers daher nicht möglich.", True, oDDSpWerteVerwaltung.Var_msBezPostkorbLang)
							chkRASavePK2.Checked = True
							cboPostkorb.Enabled = False
							chkRASavePK2.Enabled = False
							blPkLeer = True
						End If
					End If
					' blPkLeer is set only when the Postkorb was fixed above. Otherwise
					' disabled_mobil leaves the box disabled, and the combo still follows the
					' checked state.
					If Not blPkLeer Then
						chkRASavePK2.Enabled = Not (PKVerfuegbar = WerteVW_DDSpeichern.PostkorbVerfuegbarkeit.disabled_mobil)
						cboPostkorb.Enabled = chkRASavePK2.Checked
					End If
				' Any other availability disables and unchecks the Postkorb.
				Case Else
					chkRASavePK2.Enabled = False
					chkRASavePK2.Checked = False
			End Select
			If oXPTrace.RADebugFlag(XPtraceSysDebug.manuelleAktion) Then oXPTrace.Monitor("CheckPostkorbEnabled")
		End If
	End Sub

	''' <summary>
	''' Sofortnachricht
	''' </summary>
	''' <remarks>wird erst NACH SelectedItem gezeigt</remarks>
	Private Sub chkRASavePK_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRASavePK2.CheckedChanged
		If Not mbInitPK Then
			If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkPostkorb_CheckedChanged", chkRASavePK2.Checked.ToString)
			If chkRASavePK2.Checked Then
				If cboPostkorb.DataSource Is Nothing Then
					If oXPTrace.RADebugFlag(XPtraceSysDebug.kritisch) Then oXPTrace.Monitor("chkPK_CheckedChanged", "DataSource Is Nothing")
				End If
				' Or is not short-circuiting. The combo stays usable on mobile setups with a
				' Postkorb even when the checkbox itself is disabled.
				cboPostkorb.Enabled = chkRASavePK2.Enabled Or oDDSpWerteVerwaltung.IsMobilWithPostkorb
				If Not mbInitPK Then TesteBenutzer()
			Else
				cboPostkorb.Enabled = False
				If Not mbInitPK Then BlauMarkierungEntfernen(cboPostkorb)
			End If
			CheckPostkorbEnabled()
			EnableDisableOkButton()

			' Sofortnachricht is available only while the Postkorb is checked, and it is cleared
			' when the Postkorb is unchecked.
			If chkRASavePK2.Checked Then
				chkSofortnachricht.Enabled = True
			Else
				chkSofortnachricht.Enabled = False
				chkSofortnachricht.Checked = False
			End If
		End If
	End Sub

	' Nur um überflüssige Parameter zu entfernen
	Private Sub chkRASavePK_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRASavePK2.EnabledChanged
		' The combo is enabled only when the box is checked and is either enabled or on a mobile
		' setup with a Postkorb.
		cboPostkorb.Enabled = (chkRASavePK2.Enabled Or oDDSpWerteVerwaltung.IsMobilWithPostkorb) AndAlso chkRASavePK2.Checked
	End Sub

#End Region


	Private Sub XpComfo1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSave.Leave, XpComfo1.Leave
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_txtSave_Leave", DialogResult.ToString)
		' Only while the form is still open (DialogResult None). The timer is created on first
		' use. If it is already running, it is not restarted, so repeated focus changes lead to a
		' single check.
		If DialogResult = Windows.Forms.DialogResult.None Then
			If oTimer Is Nothing Then
				oTimer = New Timer
			ElseIf oTimer.Enabled Then
				Exit Sub
			End If
			oTimer.Interval = 500 '500 = 0083333 Minuten
			oTimer.Start()
		End If
	End Sub

	Private Sub XpComfo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpComfo1.Validated
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpComfo1_Validated")
	End Sub


	Private Sub oTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles oTimer.Tick
		' Stopped first so each start produces exactly one check. The check runs only when text
		' saving is checked and the form is still open.
		oTimer.Stop()
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("oTimer_Tick")
		If chkRASaveText2.Checked And DialogResult = Windows.Forms.DialogResult.None Then XpsAbschluss1.StatusText = TextFileProofing(False)
	End Sub


	Private Sub oTimerValidate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles oTimerValidate.Tick
		oTimerValidate.Stop()
		If oXPTrace.RADebugFlag Then oXPTrace.Monitor("oTimerValidate_Tick")
	End Sub


	''' <summary>
	''' Returns "Datei wird überschrieben" only when name and path pass IsNameUndPfadOK and the file
	''' would be overwritten. In every other case it returns an empty string.
	''' </summary>
	Private Function TextFileProofing(ByVal bSilent As Boolean) As String

		Dim sRet As String = String.Empty
		Dim bUeberschreiben As Boolean = False

		If oXPTrace.RADebugFlag(XPtraceSysDebug.Schritt) Then oXPTrace.Monitor("TextFileProofing", "before check")
		If IsNameUndPfadOK(bSilent, bUeberschreiben) Then
			If bUeberschreiben Then sRet = "Datei wird überschrieben"
		Else
			sRet = String.Empty
		End If
		If oXPTrace.RADebugFlag(XPtraceSysDebug.manuelleAktion) Then oXPTrace.Monitor("TextFileProofing", "after check")
		Return sRet
	End Function

	Private Sub XpComfo1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpComfo1.TextChanged
		'sehr hinderlich

	End Sub

	''' <summary>
	''' Tag records the button state: "d" disabled, "0" enabled, "1" highlighted. Disabling leaves
	''' BackColor unchanged.
	''' </summary>
	Private Sub PictureButtonDisable(ByRef btnPicture As Button)
		'alle info drin
		btnPicture.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
		btnPicture.FlatAppearance.BorderSize = 1
		btnPicture.Enabled = False
		btnPicture.Tag = "d"

	End Sub

	Private Sub PictureButtonEnable(ByRef btnPicture As Button)
		btnPicture.FlatAppearance.BorderColor = System.Drawing.Color.Gray
		btnPicture.FlatAppearance.BorderSize = 1
		btnPicture.Enabled = True
		btnPicture.BackColor = System.Drawing.Color.White
		btnPicture.Tag = "0"

	End Sub
	''' <summary>
	''' The highlight uses a thicker border and a matching back colour. Enable later restores a
	''' white background.
	''' </summary>
	Private Sub PictureButtonHighlight(ByRef btnPicture As Button)
		btnPicture.FlatAppearance.BorderColor = System.Drawing.Color.LightSkyBlue
		btnPicture.FlatAppearance.BorderSize = 2
		btnPicture.Enabled = True
		btnPicture.BackColor = System.Drawing.Color.LightSkyBlue
		btnPicture.Tag = "1"
	End Sub

End Class
