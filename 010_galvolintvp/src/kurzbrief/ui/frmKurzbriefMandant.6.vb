' Builds the tab-separated letter records that the form leaves in sSystem for its caller, and in
' one mode also the per-row collection mColBriefe. In print mode, Compose replays the
' Chr(254)-separated records stored in the file ttKB_name, then adds an entry for the current form
' fields. Each entry is appended by einfüg, which ends it with "@". Helper routines map letterhead
' numbers to BKWord entries, load letterheads into a combo box, and mark grid rows that print with
' a cheque form. Event handlers fetch text-module file names from an external tool, and close the
' dialog with OK or Cancel.
#Region "Imports"
Imports System.IO
Imports Microsoft.Win32
Imports talrevik.central.user.interface.components
Imports talrevik.central.trace.utility
Imports talrevik.business.stammdaten.ui
Imports galvolin.business.windowsdatamanager
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.tvp.textauswahl
Imports galvolin.common
Imports galvolin.common.xptrace
Imports galvolin.stm.ui
Imports galvolin.ui
Imports galvolin.tvp.ui

#End Region


Namespace kurzbrief.ui

	Partial Public Class frmKurzbriefMandant
		Inherits System.Windows.Forms.Form


#Region "Member"

		'letzter Briefkopf

		' Wenn True, dann keine DB erzeugen

#End Region


#Region "Sub Compose"

		''' <summary>
		''' knopfl = 2 is print mode; any other value only composes the current entry. The numbered
		''' labels below exist so that Erl() in the error handler can report how far the method got.
		''' </summary>
		Private Sub Compose(ByVal knopfl As Integer)
			Dim cutpos As Integer
			Dim i As Integer
			Dim ausAnz As Integer
			Dim recip As Boolean
			Dim bWithtxt As Boolean
			Dim FoundT As Integer
			Dim Found As Integer
			Dim BKAkte As String = String.Empty
			Dim KBKurzTx As String = String.Empty
			Dim KbZusTxt As String = String.Empty
			Dim KBOrg As String = String.Empty
			Dim sRest As String = String.Empty
			Dim txtStr As String
			Dim optsDeluxe = New ErweiterteDruckOptionen()
			Dim fName As String = String.Empty

			' Fehler- und Spurbehandlung
			Dim stream As FileStream = Nothing
			Dim strRdr As StreamReader = Nothing

			If oXPTrace.RADebugFlag(XPtraceSysDebug.Prozeduraufruf) Then
				oXPTrace.Monitor("Compose", "KnopfID=" & knopfl.ToString())
			End If

			Try
				If knopfl = 2 Then	 '3. Button
					If oXPTrace.RADebugFlag() Then
						oXPTrace.Monitor("Compose", "Modus KB drucken", "StartProg=" & StartProg)
					End If
					If StartProg = "AB" Or StartProg = "GT" Or StartProg = "WV" Then
						Dim lsTmp2 As String = cmbOrg1.Text
						' Takes the text after the first tab of cmbOrg1, or all of it when there
						' is no tab, because InStr then yields 0 and Mid starts at 1. The
						' non-print path below uses the last tab instead.
						KBOrg = Mid(lsTmp2, InStr(lsTmp2, vbTab) + 1)
						DirektDruck(Trim(cmbAdr.Text), AktenCtrl.Text, TextTKName.BriefKopfNummer, GetKBText(), xpTexte.Text, Trim(txtUser.Text), KBOrg, optsDeluxe, Me)
						' Leaves the Try, so in this mode no entry is built from the form; only
						' the closing trace runs.
						Exit Try

					Else
						'Anzahl Achtung!!!
						If RARuntime.Instance.RAFileExist(ttKB_name) Then
							Try
								If oXPTrace.RADebugFlag() Then
									oXPTrace.Monitor("Compose", "Lese Datei: " & ttKB_name)
								End If

								' Datei immer mit FileShare lesen, da kann nichts passieren
								stream = New FileStream(ttKB_name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
								strRdr = New StreamReader(stream)

								sRest = strRdr.ReadToEnd
							Catch ex As Exception
								' When reading fails, an empty remainder makes the replay loop
								' below do nothing.
								sRest = ""

								If oXPTrace.RADebugFlag(XPtraceSysDebug.Nur_Fehler) Then
									oXPTrace.Monitor("Compose", "Fehler", ex.Message)
								End If
							Finally
								If Not strRdr Is Nothing Then
									strRdr.Close()
									strRdr.Dispose()
								End If
								If Not stream Is Nothing Then
									stream.Close()
									stream.Dispose()
								End If
							End Try

							i = 0
							' Each record ends with Chr(254), and its fields are separated by
							' tabs: file, letterhead number, count, short text, additional text, a
							' TRUE/FALSE flag and the organisation. For example,
							' "12/20⇥5⇥2⇥ABC⇥Zus⇥TRUE⇥Org" gives BKAkte "*A12/20#5", ausAnz 2,
							' KBKurzTx "ABC", KbZusTxt "Zus" and KBOrg "Org". Text after the last
							' Chr(254) is ignored.
							While Len(sRest) > 0
								Try
									If oXPTrace.RADebugFlag() Then
										oXPTrace.Monitor("Compose", "Verarbeite Dateiinhalt...")
									End If

									cutpos = InStr(sRest, Chr(254))
									If cutpos = 0 Then Exit While

									txtStr = Strings.Left(sRest, cutpos - 1)
									sRest = Mid(sRest, cutpos + 1)
									cutpos = InStr(txtStr, vbTab)
									If cutpos > 0 Then
										BKAkte = "*A" & Strings.Left(txtStr, cutpos - 1)
										txtStr = Mid(txtStr, cutpos + 1)
										cutpos = InStr(txtStr, vbTab)
										If cutpos > 1 Then
											BKAkte = BKAkte & "#" & Strings.Left(txtStr, cutpos - 1)
										End If
									End If		' Akte und BKNr

									' Reuses the tab position from the letterhead step. If the
									' letterhead field is empty (position 1), only that tab is
									' skipped; if the record has no tab at all (position 0), the
									' string is kept whole.
									txtStr = Mid(txtStr, cutpos + 1)
									cutpos = InStr(txtStr, vbTab)
									ausAnz = 1
									' With parameter 283 active and printing unchecked, the count
									' is forced to -1, and the stored count field is skipped
									' without being read.
									If AufParameterAktiv(283, 0) Then
										'TFS846 Original im WLR -> keine Kopie
										If Not XpsAbschluss1.CheckBoxDruckenChecked Then ausAnz = -1
									End If
									If cutpos > 0 Then
										If ausAnz <> -1 Then
											ausAnz = Val(Strings.Left(txtStr, cutpos - 1))
										End If
										txtStr = Mid(txtStr, cutpos + 1)
									End If

									cutpos = InStr(txtStr, vbTab)
									If cutpos > 0 Then
										KBKurzTx = Strings.Left(txtStr, cutpos - 1)
										txtStr = Mid(txtStr, cutpos + 1)
									End If

									' Zusatztext
									cutpos = InStr(txtStr, vbTab)
									If cutpos > 0 Then
										KbZusTxt = Strings.Left(txtStr, cutpos - 1)
										txtStr = Mid(txtStr, cutpos + 1)
									End If

									' Cuts from the first occurrence of TRUE, or else FALSE, and
									' drops everything up to and including the next tab. TRUE is
									' tested first.
									If (InStr(txtStr, "TRUE") <> 0) Then
										txtStr = Mid(txtStr, InStr(txtStr, "TRUE"))	'letztes True nach rechts schieben
										FoundT = InStr(txtStr, vbTab)
										txtStr = Mid(txtStr, FoundT + 1)
									ElseIf InStr(txtStr, "FALSE") <> 0 Then
										txtStr = Mid(txtStr, InStr(txtStr, "FALSE"))	'letztes False nach rechts schieben
										FoundT = InStr(txtStr, vbTab)
										txtStr = Mid(txtStr, FoundT + 1)
									End If

									cutpos = InStr(txtStr, vbTab)
									' With no tab left, the whole remainder becomes KBOrg, so the
									' assignment below always runs.
									If cutpos = 0 Then cutpos = Len(txtStr) + 1
									If cutpos > 0 Then KBOrg = Strings.Left(txtStr, cutpos - 1)

									' The record at row aktBrief is not replayed; bWithtxt makes
									' the current entry take the current grid row instead.
									' Replayed records pass recip False, so the xpTexte blocks are
									' not added to them.
									If aktBrief <> i Then
										'Der Macro gilt gleichzeitig als Check
										recip = False
										einfüg(fName, KBKurzTx, recip, KbZusTxt, KBOrg, ausAnz, BKAkte)

										FillCollection(i)
									Else
										bWithtxt = True
									End If

									i = i + 1
								Catch ex As Exception
									' A failing record is only logged. The remainder was already
									' cut past it, so the loop continues with the next record.
									If oXPTrace.RADebugFlag(XPtraceSysDebug.Nur_Fehler) Then
										oXPTrace.Monitor("Compose", "Fehler", ex.Message)
									End If
								End Try
							End While

						End If			 'HTA

					End If

				End If			'knopfl = 2    'modus druck

100:			If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("Compose", "Briefkopf erzeugen")
				End If
				' Without a file number or text, or without an address, no entry is added for the
				' form. sSystem then keeps only the replayed records.
				If (Len(AktenCtrl.Aktennummer) = 0 AndAlso Len(AktenCtrl.Text) = 0) OrElse Len(Trim(cmbAdr.Text)) = 0 Then
					If oXPTrace.RADebugFlag() Then
						oXPTrace.Monitor("Compose", "Funktionsabbruch", "AktenCtrl.Aktennummer: " & AktenCtrl.Aktennummer & ", " & AktenCtrl.Text)
					End If
					Exit Try
				End If

110:			AdrNr = Trim(cmbAdr.Text)
				Dim AdrRest As String = String.Empty
				AdrNr = Replace(AdrNr, vbTab, " ")
				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("Compose", "AdrNr=" & AdrNr)
				End If
				' Tabs were turned into spaces, so the address number is the part before the first
				' space. For example, "4711⇥Meier(2) x" gives AdrNr "4711" and the remainder
				' "Meier(2) x".
				Found = InStr(AdrNr, " ")
				If Found > 0 Then
					AdrRest = Mid(AdrNr, Found + 1)
					AdrNr = Strings.Left(AdrNr, Found - 1)
				End If

120:			cutpos = InStr(AdrRest, " ")
				If cutpos > 0 Then
					AdrRest = Strings.Left(AdrRest, cutpos - 1)
					cutpos = InStr(AdrRest, "(")
					If cutpos > 0 Then
						AdrNr = AdrNr & "-" & Val(Mid(AdrRest, cutpos + 1))
						AdrRest = Strings.Left(AdrRest, cutpos - 1)
					End If
				ElseIf Len(AdrRest) > 1 Then
					AdrRest = ""
				End If

				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("Compose", "AdrRest=" & AdrRest)
				End If
130:			If Len(AdrRest) > 0 Then
					' The suffix is dropped when the file text already ends with it, so it is not
					' written twice.
					If Strings.Right(AktenCtrl.Text, Len(AdrRest)) = AdrRest Then AdrRest = ""
				End If
				' With file "12/20", suffix "B" and address "4711", the result is
				' "*A12/20B*A4711".
				BKAkte = "*A" & AktenCtrl.Text & AdrRest & "*A" & Trim(AdrNr)
				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("Compose", "KBAkte=" & BKAkte)
				End If

140:			If StartProg = "32TV" Then
					If Not TextTKName.BriefKopfNummer = 0 Then
						BKAkte = BKAkte & "#" & TextTKName.BriefKopfNummer
					End If
				Else
					' When nothing is selected, the entry whose text matches the typed text is
					' selected before its ItemData is read.
					If BKWord.SelectedIndex = -1 Then
						Dim k As Integer = BKWord.FindString(BKWord.Text)
						BKWord.SelectedIndex = k
					End If
					If Val(CType(BKWord.Items(BKWord.SelectedIndex), XPComfoItem).ItemData) > 0 Then
						BKAkte = BKAkte & "#" & CType(BKWord.Items(BKWord.SelectedIndex), XPComfoItem).ItemData.ToString()
					End If
				End If

				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("Compose", "2. KBAkte=" & BKAkte)
				End If

150:			KBKurzTx = GetKBText()
				KbZusTxt = Trim(txtUser.Text)
				Dim lsTmp As String = cmbOrg1.Text
				' Unlike print mode, the organisation is the text after the last tab of cmbOrg1.
				KBOrg = Mid(lsTmp, InStrRev(lsTmp, vbTab) + 1)

				' Abfrage des Modus
160:			If StartProg = "32TV" Then
					If briefe.RowCount < 1 Then
						i = -1
					ElseIf mColBriefe.Count = 0 Then
						i = briefe.CurrentRow.Index
					End If
					If bWithtxt Then i = briefe.CurrentRow.Index
				End If


				' Achtung, Veraenderungen von recip und i gehen verloren
170:			If Val(anz.Text) = 0 Then
					anz.Text = "1"
				End If


				ausAnz = Val(anz.Text)
				'TFS846 Original im WLR -> keine Kopie
				If AufParameterAktiv(283, 0) Then If Not XpsAbschluss1.CheckBoxDruckenChecked Then ausAnz = -1

				' recip True makes einfüg append the xpTexte blocks to this entry.
				recip = True
180:			einfüg(fName, KBKurzTx, recip, KbZusTxt, KBOrg, ausAnz, BKAkte)

190:			If i < briefe.RowCount Then FillCollection(i)
			Catch ex As Exception
				' Erl() reports the last numbered label passed. einfüg is still called afterwards,
				' so an entry is appended from whatever values had been gathered.
				MsgBox("Fehler " & Err.Number.ToString() & " " & ex.Message & " in Zeile " & Erl().ToString(), CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), "Kurzbrief laden")


				If oXPTrace.RADebugFlag(XPtraceSysDebug.Nur_Fehler) Then
					oXPTrace.Monitor("Compose", "Fehler: " & ex.Message)
				End If

				einfüg(fName, KBKurzTx, recip, KbZusTxt, KBOrg, ausAnz, BKAkte)
			End Try

200:		If oXPTrace.RADebugFlag(XPtraceSysDebug.Traceausgabe) Then
				oXPTrace.Monitor("Compose")
			End If

		End Sub

#End Region

#Region "Sub einfüg"

		''' <summary>
		''' Appends one record: file key, tab, combo index, tab, short text and optionally the text
		''' blocks each prefixed with "*", tab, additional text, tab, "*"+organisation, tab, copy
		''' count, then "@". sKurzB returns the short text up to its first "*". For example,
		''' "*A12/20*A4711", index 3, "ABC", "Zus", "Org", count 2 gives
		''' "*A12/20*A4711⇥3⇥*ABC⇥Zus⇥*Org⇥2@".
		''' </summary>
		Private Sub einfüg(ByRef sKurzB As String, ByRef KbKurzText As String, ByRef bMitTextfeld As Boolean, ByRef KbZusText As String, ByRef KbSchlText As String, ByVal ausAnz As Integer, ByVal KBAkte As String)
			Dim cPosi As Integer
			Dim SCount As Integer

			If oXPTrace.RADebugFlag(XPtraceSysDebug.Prozeduraufruf) Then
				oXPTrace.Monitor("einfüg")
			End If

			Try
				sKurzB = KbKurzText

				cPosi = InStr(sKurzB, "*")
				If cPosi <> 0 Then
					sKurzB = Strings.Left(sKurzB, cPosi - 1)
				End If

				' Selects the cmbOrg0 entry whose text after the last tab equals the short key.
				' Without a match, SCount ends at Items.Count, and that number is written into the
				' record.
				For SCount = 0 To cmbOrg0.Items.Count - 1
					If sKurzB = Mid(cmbOrg0.Items.Item(SCount).ToString, InStrRev(cmbOrg0.Items.Item(SCount).ToString, vbTab) + 1) Then
						cmbOrg0.SelectedIndex = SCount
						Exit For
					End If
				Next SCount

				' The six-character prefix "*A0/00" is removed from the file key.
				If Strings.Left(KBAkte, 6) = "*A0/00" Then
					KBAkte = Mid(KBAkte, 7)
				End If

				sSystem = sSystem & CType(KBAkte, String) & vbTab & SCount & vbTab

				If Len(KbKurzText) > 0 Then sSystem = sSystem & "*" & KbKurzText
				If bMitTextfeld Then
					If Len(xpTexte.Text) > 0 Then
						If Strings.Left(xpTexte.Text, 1) = "*" Then
							sSystem = sSystem & xpTexte.Text
						Else
							sSystem = sSystem & "*" & xpTexte.Text
						End If
					End If
				End If
				sSystem = sSystem & vbTab
				If Len(KbZusText) > 0 Then sSystem = sSystem & KbZusText
				sSystem = sSystem & vbTab
				If Len(KbSchlText) > 0 Then sSystem = sSystem & "*" & KbSchlText

				sSystem = sSystem & vbTab
				sSystem = sSystem & CType(ausAnz, String)

				sSystem = sSystem & "@"
			Catch ex As Exception
				' Bei Fehler: Eintrag vorerst löschen....
				sSystem = String.Empty
				' On error the whole of sSystem is cleared, including records appended earlier.
				If oXPTrace.RADebugFlag(XPtraceSysDebug.Nur_Fehler) Then
					oXPTrace.Monitor("einfüg", "Fehler", ex.Message)
				End If
			End Try

			If oXPTrace.RADebugFlag(XPtraceSysDebug.Traceausgabe) Then
				oXPTrace.Monitor("einfüg", "sSystem: " & sSystem)
			End If

		End Sub

#End Region


#Region "Private Function Methoden"

		''' <summary>
		''' Returns the number before the first tab, or the whole entry when there is no tab; Val
		''' yields 0 for non-numeric text. For example, "12⇥Kopf" gives 12.
		''' </summary>
		Private Function GibBkNrWW(ByVal vsEintrag As String) As Integer
			'
			'=== beinhaltet den BriefkopfIndex aus dem Txt
			'=== zurückgegeben wird aber nun die Nummer
			'
			Dim vlPos As Integer
			Dim vlRet As Integer
			vlPos = InStr(vsEintrag, vbTab)
			If vlPos Then
				vlRet = Val(Strings.Left(vsEintrag, vlPos - 1))
			Else
				vlRet = Val(vsEintrag)
			End If
			Return vlRet
		End Function

		Private Sub SetIndexBkWW(ByVal vlBKNr As Integer)
			'
			' BriefkopfIndex aus der BKwordNr
			Dim i As Integer
			' Selects the first entry whose ItemData equals the number. Without a match, the
			' selection is left unchanged.
			For i = 0 To ListCount(BKWord) - 1
				If CInt(CType(BKWord.Items.Item(i), XPComfoItem).ItemData) = vlBKNr Then
					BKWord.SelectedIndex = i
					Exit Sub
				End If
			Next
		End Sub


		''' <summary>
		''' Returns 0 on success, 1 when no letterheads are read, or the error number. Entries are
		''' appended to Box without clearing it.
		''' </summary>
		Private Function LoadBriefKopfNr(ByVal Box As XPComfo) As Integer

			Dim i As Integer
			Dim idx As Integer
			Dim ik As Integer
			Dim strKey As String
			Dim BKNr As Integer
			Dim objBKsWW As clsBKsWW

			LoadBriefKopfNr = 0
			Try
				objBKsWW = New clsBKsWW("frmKbMandant")
				i = objBKsWW.LeseEin(True)
				If i Then
					For idx = 1 To i
						strKey = objBKsWW.colBKsWW(objBKsWW.colBKsWW.Keys(idx - 1))
						' The first three characters of each entry give the letterhead number
						' stored as ItemData; double tabs are collapsed to single ones for
						' display.
						BKNr = Val(Strings.Left(strKey, 3))
						strKey = Replace(strKey, vbTab & vbTab, vbTab)
						ik = Box.Add(strKey)
						CType(Box.Items.Item(ik), XPComfoItem).ItemData = BKNr
					Next
				Else
					LoadBriefKopfNr = 1
				End If
			Catch ex As Exception
				If oXPTrace.RADebugFlag(XPtraceSysDebug.Nur_Fehler) Then
					oXPTrace.Monitor("LoadBriefkopfNr", "Fehler", ex.Message)
				End If
				RARuntime.Instance.RAMsgBoxEx("Fehler beim Laden der Briefköpfe!", "Fehler", MessageBoxIcon.Error, MessageBoxButtons.OK)
				LoadBriefKopfNr = Err.Number
			End Try
			objBKsWW = Nothing
		End Function

#End Region 'VL

#Region "PrivateSub Methoden"

		' ===   add "Line" to the Actives Collection
		Private Sub FillCollection(ByVal lPosition As Integer)
			' Only used for 32TV. Rows before the current one record whether their cheque column
			' (index 3) has text; any other position records the cheque-form checkbox. Each call
			' stores the whole sSystem built so far.
			Try
				If StartProg <> "32TV" Then Exit Sub
				If lPosition >= 0 AndAlso lPosition < briefe.CurrentRow.Index Then
					briefe.Rows(lPosition).Selected = True
					mColBriefe.Add(Len(briefe.CurrentRow.Cells(3).Value.ToString()) > 0, sSystem, Nothing)
				Else
					mColBriefe.Add(ChkScheckFormular.Checked, sSystem, Nothing)
				End If
			Catch ex As Exception
				If oXPTrace.RADebugFlag(XPtraceSysDebug.Nur_Fehler) Then
					oXPTrace.Monitor("FillCollection", "Fehler", ex.Message)
				End If
			End Try

		End Sub

		' ===   Briefe mit scheckformular anzeigen
		Private Sub BriefMitscheckDruckFuellen(ByVal sKBriefe As String)
			Dim vKBriefe() As String
			Dim i As Integer
			Dim vBriefTeile() As String
			' The piece after the last Chr(254) is skipped by the loop bound. Only records with
			' more than seven fields are used; field 6 converts to a Boolean, and the grid grows
			' by one row when the index reaches its row count.
			vKBriefe = Split(sKBriefe, Chr(254))
			If UBound(vKBriefe) < 0 Then Exit Sub 'keine Briefe

			For i = 0 To UBound(vKBriefe) - 1
				vBriefTeile = Split(vKBriefe(i), vbTab)
				If UBound(vBriefTeile) > 6 Then
					' 27 = anzahl(1) + Akte(0) +...+ Abbuchung(6)
					If i = briefe.RowCount Then briefe.RowCount = i + 1
					briefe.Rows(i).Selected = True
					If CType(vBriefTeile(6), Boolean) Then
						briefe.CurrentRow.Cells(3).Value = "Mit Scheckformular"
					Else
						briefe.CurrentRow.Cells(3).Value = String.Empty
					End If
				End If
			Next
		End Sub

		Private Sub xpBtnRechnung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles xpBtnRechnung.Click

		End Sub


#End Region

#Region "Textbausteine anzeigen..."

		' ===  Textbausteine anzeigen..
		Private Sub xpBtnTexte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles xpBtnTexte.Click
			Dim sFileResultTB As String
			Dim objList As List(Of String) = Nothing
			Dim startInfo As ProcessStartInfo = New ProcessStartInfo()
			Dim process As Process = New Process

			startInfo.Arguments = "/TBVW"
			' Runs the text-module tool and blocks until it exits; the result is expected in a
			' per-user file in the temp path.
			startInfo.FileName = System.AppDomain.CurrentDomain.BaseDirectory & "\7.Textbausteinverwaltung.exe"
			process.StartInfo = startInfo
			process.Start()
			process.WaitForExit()

			With RARuntime.Instance
				sFileResultTB = .RAAddBackSlash(.RATempPath) & "RATBResult_" & .RABenutzer.lNummer.ToString() & ".txt"
			End With

			If RARuntime.Instance.RAFileExist(sFileResultTB) Then
				Using objSR As StreamReader = New StreamReader(sFileResultTB)
					Dim sLine As String = objSR.ReadLine()
					objList = New List(Of String)
					Do While sLine IsNot Nothing
						' Each "Datei=" line adds one file name. They are appended to xpTexte with
						' "*" separators, matching the "*" prefix that einfüg checks for.
						If (sLine.IndexOf("Datei=") >= 0) Then
							objList.Add(sLine.Replace("Datei=", ""))
						End If
						sLine = objSR.ReadLine()
					Loop
					If objList.Count > 0 Then
						xpTexte.Text &= "*" & String.Join("*", objList.ToArray())
					End If
				End Using
			End If
		End Sub

#End Region

#Region "Events abfangen"

		Private Sub OnCenterForm(sender As Object, e As clsTextauswahl.OnCenterDialogEventArgs)
			' Forwards the centering request of a text-selection dialog as this form's CenterForm
			' event.
			RaiseEvent CenterForm(sender, New CenterFormEventArgs(e.Dialog))
		End Sub

		Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
			If oXPTrace.RADebugFlag() Then
				oXPTrace.Monitor("XpsAbschl1_AbbruchClick", "Abbruch gewählt")
			End If
			' Clearing sSystem means the caller receives no records on Cancel.
			sSystem = String.Empty
			bAbbruch = False
			DialogResult = DialogResult.Cancel
			Me.Close()
		End Sub

		Private Sub StartWV()

			If HauptmenueGestartet() Then
				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("Starte WV")
				End If
				Dim o As New RAclsRAKeys
				' Sends Ctrl+Alt+V to the key handler, but only when the main menu is running;
				' otherwise a message is shown.
				o.RA_Keys(False, New KeyEventArgs(Keys.Control Or Keys.V Or Keys.Alt), "32word")
			Else
				ZeigeMeldungHauptmenue("Starte Wiedervorlagen")
			End If

		End Sub

		Private Sub cmdWVButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


			StartWV()
		End Sub

		Private Sub cmdNextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


			nextBrief(0)

			' -1 matches no record index, so the next print-mode Compose replays every stored
			' record.
			aktBrief = -1

		End Sub

		Private Sub cmdLadenButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			If oXPTrace.RADebugFlag() Then
				oXPTrace.Monitor("cmdLadenButton_Click", "Kurzbrief in Word laden")
			End If


			If StartProg = "Extern" Then
				MsgBox("ToDo")
				bAbbruch = False
				DialogResult = DialogResult.Abort
				Me.Close()
				Exit Sub
			End If

			Cursor = Cursors.WaitCursor
			If CStr(Val(anz.Text)) = "0" Then anz.Text = "1"
			' The count is saved to the INI file before composing, after a zero count is reset to
			' 1.
			SetIniEntryFromFile("Allgemein", "AnzAusdr", Val(anz.Text), TextIniPfad)
			' Records are appended after the leading "1"; Compose(1) skips the file replay and
			' adds only the form's entry.
			sSystem = "1"
			If oXPTrace.RADebugFlag() Then
				oXPTrace.Monitor("cmdLadenButton_Click", "Kurzbrief erstellen")
			End If
			Compose(1)

			bAbbruch = False


			Cursor = Cursors.Default
			DialogResult = DialogResult.OK
			Me.Close()


		End Sub

		Private Sub XpsAbschluss1_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
			' gibt Enter frei
			Try
				' Any exception from the check is swallowed without a trace.
				CType(sender, XPButton).Text.Replace("&", String.Empty)
				' Pruefen auf VollAngaben()
				PruefeAufOK()
			Catch _ex As Exception
			End Try
		End Sub

#End Region

	End Class
End Namespace
