' Handlers and helpers for the short-letter dialog: the OK button saves letterhead number and
' print count to the ini file and then either finishes the current letter or composes an extra
' one. Other members check typed text-block names as focus leaves, clear all pending letters and
' their RTF notes, build the "*"-separated text-block string, and route keys and sub-form
' centring. The members share form state: StartProg picks the branch, bAbbruch tells the focus
' check whether to run, aktBrief is reset to -1 after a letter ends, and sSystem carries the
' outcome code.
Imports galvolin.common.classes
Imports galvolin.common.helper
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace kurzbrief.ui
Partial Public Class frmKurzbriefMandant
    Inherits System.Windows.Forms.Form

    ' Daten

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If oXPTrace.RADebugFlag(XPtraceSysDebug.RADBGALL) Then
            oXPTrace.Monitor("XpsAbschl1_OKClick", "OK gewählt")
        End If

        ' aktuelle Akte, Anzahl Ausdrucke und Textprobennummer in Ini-Datei sichern
        If StartProg = "Extern" Then
            MsgBox("ToDo")
            ' An "Extern" start closes the dialog with OK straight away, skipping the ini writes
            ' and all letter handling below.
            bAbbruch = False
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Everything below runs only while the OK button is enabled. Otherwise the dialog
        ' stays open and nothing is saved.
        If XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).Enabled = True Then  'Button-Enabled bezieht sich auf Qualitätstest (frmKurzbrief.vb)!!!!!!!!!!!!
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("XpsAbschl1_OKClick", "OK ausführen...")
            End If

            Try
                ' For AB, GT and WV the letterhead number is written here, before the branch; the
                ' Tag "1" path below writes it once more after nextBrief.
                If StartProg = "AB" Or StartProg = "GT" Or StartProg = "WV" Then
                    'im K2-Modul Aktennummer in Ini noch nicht eintragen, erst bei Abruf des Briefes!
                    '12.07.2007 Behebung Bug#1556 (BK-Nr. Ini-Entrag vor/nach Qualitätssicherung je nach Umfeld)
                    Helper.SetIniEntryFromFile("KB", "BK", (Me.TextTKName.BriefKopfNummer).ToString, TextIniPfad)
                End If

                If StartProg <> "WV" And StartProg <> "AB" And StartProg <> "GT" Then
                    ' Val turns empty or non-numeric text into 0, so "" or "abc" becomes "1"; "3x"
                    ' gives Val 3 and is stored as "3".
                    If CStr(Val(anz.Text)) = "0" Then anz.Text = "1"

                    Helper.SetIniEntryFromFile("Allgemein", "AnzAusdr", CStr(Val(anz.Text)), TextIniPfad)
                End If

                ' With Tag "1", nextBrief needs only a file number; otherwise it also needs
                ' address text in cmbAdr. Both paths reset aktBrief to -1.
                If optEnde.Checked Then 'kein ExtraBrief
                    'nextBrief ausführen, wenn Akte UND Adresse vorhanden sind
                    If CStr(optEnde.Tag) = "1" Then
                        If Len(AktenCtrl.Aktennummer) > 0 Then
                            Call nextBrief(4)
                        End If
                        Helper.SetIniEntryFromFile("KB", "BK", TextTKName.BriefKopfNummer.ToString, TextIniPfad)

                        aktBrief = -1
                    Else

                        If Len(AktenCtrl.Aktennummer) > 0 AndAlso Len(cmbAdr.Text) > 0 Then
                            Call nextBrief(4)
                        End If

                        aktBrief = -1

                        If StartProg = "WV" Then
                            sSystem = "-1"
                        End If
                    End If
                Else 'ExtraBrief
                    ' Extra letter: sSystem starts as "2", and for 2000 and 32TV it gets an E or N
                    ' prefix from EAkteGetChecked, e.g. "E2", before Compose(2) runs.
                    sSystem = "2"

                    If StartProg = "2000" Or StartProg = "32TV" Then
                        If EAkteGetChecked() Then
                            sSystem = "E" & sSystem
                        Else
                            sSystem = "N" & sSystem
                        End If
                    End If

                    Call Compose(2)

                End If
            Catch ex As Exception
                ' Exceptions are only traced, and only when the error flag is set; the cursor
                ' reset and the close with OK below still run.
                If oXPTrace.RADebugFlag(XPtraceSysDebug.RADBGERR) Then
                    oXPTrace.Monitor("XpsAbschl1_OKClick", "Fehler: " & ex.Message)
                End If
            End Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.RADBGTXBS) Then
                oXPTrace.Monitor("XpsAbschl1_OKClick", "sSystem=" & sSystem)
            End If
            ' Clearing bAbbruch stops xpTexte_LostFocus from checking files while focus leaves
            ' during the close.
            bAbbruch = False
            Me.Cursor = System.Windows.Forms.Cursors.Default
            DialogResult = System.Windows.Forms.DialogResult.OK

            Me.Close()
        End If
    End Sub

    Private Sub xpTexte_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles xpTexte.LostFocus
        ' Runs only while bAbbruch is True, so the check is skipped once OK has been accepted.
        If bAbbruch = False Then Exit Sub
        If Len(xpTexte.Text) > 0 Then
            Dim sText As String = xpTexte.Text
            Dim longText As String

            ' Splits the text on "*": "*a*b" strips the leading star, takes "a", leaves "*b", then
            ' takes "b". Empty pieces from "**" are skipped by the length check.
            While Len(sText) > 0
                If Microsoft.VisualBasic.Left(sText, 1) = "*" Then sText = Mid(sText, 2)
                If InStr(sText, "*") > 0 Then
                    longText = Microsoft.VisualBasic.Left(sText, InStr(sText, "*") - 1)
                    sText = Mid(sText, InStr(sText, "*"))
                Else
                    longText = sText
                    sText = String.Empty
                End If
                If Len(longText) > 0 Then
                    Dim lngResult As Int32
                    MakeRAPath(longText, lngResult)
                    ' A result of 0 is treated as file not found; the message names the first such
                    ' piece and the remaining pieces are not checked.
                    If lngResult = 0 Then
                        RARuntime.Instance.RAMsgBoxEx("Die Datei " & longText & " konnte nicht gefunden werden. Bitte prüfen Sie Ihre Eingabe.", MsgBoxStyle.Information, Me.Text, "", 0)
                        Exit Sub
                    End If
                End If
            End While
        End If
    End Sub

    Private Sub Löschen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Nothing happens when the grid has no rows; otherwise the user must confirm first.
        If briefe.RowCount = 0 Then Exit Sub

        If Helper.NewMsgQuestion("Sollen alle Kurzbriefe gelöscht werden?", "kblösch", Nothing) = True Then
            With RARuntime.Instance
                If .RAFileExist(ttKB_name) Then Kill(ttKB_name)
                AktenCtrl.Aktennummer = ""
                sKorrBstben = ""
                AdrNr = ""

                txtUser.Text = ""
                Akte.Text = ""

                Dim Notizen As String
                ' Restores the default letterhead kbBriefKopf, into TextTKName for these start
                ' programs and into BKWord for all others.
                Select Case StartProg
                    Case "32TV", "WV", "AB", "GT"
                        TextTKName.BriefKopfNummer = kbBriefKopf 'BKNr
                    Case Else
                        BKWord.Text = kbBriefKopf
                End Select
                If StartProg = "WV" Or StartProg = "AB" Or StartProg = "GT" Then
                    anz.Text = "1"
                Else
                    ' Other start programs reload the count from the ini key AnzAusdr (default 1),
                    ' and a stored 0 is shown as 1.
                    anz.Text = .RAGetProfileInteger("Allgemein", "AnzAusdr", 1, TextIniPfad)
                    If anz.Text = "0" Then anz.Text = "1"
                End If

                'RTF-File im Pool löschen!
                briefe.Rows.Clear()
                If .RADirExist(.RAPlatz.sPoolPath & "\tvnotiz") <> 0 Then
                    ' The pattern uses the user number padded to three digits, e.g. user 7 gives
                    ' RG007*.RTF; Dir() without arguments returns the next match until it returns
                    ' an empty string.
                    Notizen = Dir(.RAPlatz.sPoolPath & "\tvnotiz\RG" & Format(.RABenutzer.lNummer, "000") & "*.RTF", FileAttribute.Normal)
                    Do While Len(Notizen) > 0
                        If .RAFileExist(.RAPlatz.sPoolPath & "\tvnotiz\" & Notizen) <> 0 Then Kill(.RAPlatz.sPoolPath & "\tvnotiz\" & Notizen)
                        Notizen = Dir()
                    Loop
                End If

                ' With nothing left, load and delete are disabled and focus returns to the file
                ' control.
                XpsAbschluss1.Button(cmdLaden).Enabled = False
                Löschen.Enabled = False

                FokusSetzen(AktenCtrl)

                aktBrief = -1
            End With
        End If
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Help sends an F1 keystroke to the focused control instead of opening help directly.
        Call SendKeys.Send("{F1}")
    End Sub

    Public Function TextAuswahlUmsetzen(ByRef vcolTexte As Collection, ByRef sTextbausteine As String) As Boolean

        TextAuswahlUmsetzen = False
        Try
            ' A single entry ending in "~" replaces sTextbausteine with "*" plus the entry without
            ' the tilde, e.g. "X~" gives "*X".
            If vcolTexte.Count = 1 AndAlso Microsoft.VisualBasic.Right(vcolTexte.Item(1).ToString, 1) = "~" Then
                sTextbausteine = "*" & Microsoft.VisualBasic.Left(vcolTexte.Item(1).ToString, Len(vcolTexte.Item(1).ToString) - 1) 'Langtext
                Return True
            Else
                ' Otherwise each entry is appended as "*entry" to whatever sTextbausteine already
                ' holds, e.g. "" with {"A","B"} gives "*A*B". An empty collection leaves it
                ' unchanged and still returns True.
                For i As Int32 = 1 To vcolTexte.Count
                    sTextbausteine = sTextbausteine & "*" & vcolTexte.Item(i).ToString
                Next i
            End If

            ' The result is False only if an exception was thrown; that exception is traced when
            ' the error flag is set.
            TextAuswahlUmsetzen = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.RADBGERR) Then
                oXPTrace.Monitor("TextAuswahlUmsetzen", "Fehler", ex.Message)
            End If
        End Try
    End Function

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        'hier Hauptmenü starten
        If Helper.HauptmenueGestartet() Then
            ' Runs only after the main menu has been started, passing Ctrl+Alt+F1 with program id
            ' "32word" to RA_Keys.
            Dim oKeys As New RAclsRAKeys
            Dim vProgID As String = "32word"
            Call oKeys.RA_Keys(False, New KeyEventArgs(System.Windows.Forms.Keys.F1 Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt), vProgID)
        End If
    End Sub

    Private Sub BreiteAnpassenAkte()
        Try
            ' Widens the first grid column to fit all cells; failures are only traced.
            briefe.AutoResizeColumn(0, Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.RADBGERR) Then
                oXPTrace.Monitor("BreiteAnpassenAkte", "AutoResizeCol", ex.Message)
            End If
        End Try
    End Sub

    Private Function UseEAkte() As Boolean
        UseEAkte = Helper.GanzerPfad(RARuntime.Instance.RADat(264))
    End Function

    Public Delegate Sub CenterFormEventHandler(ByVal sender As Object, ByVal e As CenterFormEventArgs)

    Friend Sub CenterSubForm(ByVal e As Form)
        ' The handler of CenterForm gets the sub-form wrapped in CenterFormEventArgs and decides
        ' where to place it.
        RaiseEvent CenterForm(Me, New CenterFormEventArgs(e))
    End Sub

    Private Sub Combo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbAdr.KeyDown, BKWord.KeyDown, cmbOrg0.KeyDown, cmbOrg1.KeyDown
        ' Focus holen durch RAKeys

        If e.KeyCode = Keys.Enter Then
            ' Enter in these combos is passed to RA_Keys and marked handled, so the combo does not
            ' process it as well.
            Dim oKeys As New RAclsRAKeys
            Call oKeys.RA_Keys(True, e)
            e.Handled = True
        End If
    End Sub

    Private Sub LeereAdressComfo()
        ' Clearing the items alone would keep the typed or selected text, so the text is reset
        ' too.
        cmbAdr.Items.Clear()
        cmbAdr.ResetText()
    End Sub
End Class
End Namespace
