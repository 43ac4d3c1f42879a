' Event handlers and helpers of the short-letter form link a file-number control, an address
' control, the address combo cmbAdr and the grid of saved letters. Selecting a grid row re-reads
' the letter file ttKB_name and finds that row's record by counting character-254 separators. It
' splits the record on tabs into file and address, letterhead number, copy count, two combo
' selections, text and user, then passes file and address to zeige_AktDaten. Delete cuts one
' record out of that file, removes the current grid row and resets the form. Validating either
' control writes a status text into Akte and calls Erlaubnis to set which buttons are enabled,
' while sAkteLast remembers the last checked file number.
Imports galvolin.text.global.constants
Imports System.Windows.Forms.DataGridView
Imports galvolin.common.contracts
Imports galvolin.stm.ui
Imports galvolin.common.ramain
Imports galvolin.tvp.ui
Imports galvolin.ui

Namespace kurzbrief.ui
Partial Public Class frmKurzbriefMandant
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds one line to cmbAdr for address lAdr: the number right-aligned in 7 characters, a tab,
    ''' the kind code with an optional counter, a tab, then name and first name from
    ''' AdressenClass.GetAdresse. When bKorrBstbe is set and StartProg is "2000", each call records
    ''' " lAdr sAdrKz " in sKorrBstben. The counter is how often that token now occurs, so a third
    ''' call for address 42 with kind "M" shows "M(3)", while a first call shows no counter.
    ''' </summary>
    Private Sub fill_cmbAdr(ByVal lAdr As Int32, ByVal sAdrKz As String, ByVal DummyS As String, ByVal sAdrNr As String, ByVal lIndex As Int32, ByVal bKorrBstbe As Boolean, ByVal sKorr As String)
        Dim oAdresse As stm.Adresse = New stm.Adresse()
        Dim sSchlüssel As String = Nothing
        Dim oAdressenClass As stm.AdressenClass = New stm.AdressenClass
        Dim iAnzahl As Integer
        Dim i As Integer = 1

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PMonitor) Then
            oXPTrace.Monitor("fill_CmbAdr")
        End If

        oAdressenClass.GetAdresse(lAdr, oAdresse, "", "", True, False)

        If bKorrBstbe And StartProg = "2000" Then
            sKorrBstben &= " " & lAdr & sAdrKz & " "
            ' InStr is 1-based and i moves one past each hit, so every occurrence is counted,
            ' including the token just appended; iAnzahl is therefore at least 1.
            Do While InStr(i, sKorrBstben, " " & lAdr & sAdrKz & " ") <> 0
                i = InStr(i, sKorrBstben, " " & lAdr & sAdrKz & " ") + 1
                iAnzahl += 1
            Loop

            If iAnzahl > 1 Then
                sSchlüssel = "(" & iAnzahl & ")"
            Else
                sSchlüssel = String.Empty
            End If

        End If

        Dim pIndex As Int32

        ' Right(Space(7) & lAdr, 7) pads the number, e.g. 42 becomes five spaces then "42"; a
        ' number longer than 7 digits loses its leading digits.
        pIndex = cmbAdr.Add(Microsoft.VisualBasic.Right(Space(7) & lAdr, 7) & Chr(9) & sAdrKz & sSchlüssel & _
        Chr(9) & " " & Trim(oAdresse.Nam) & ", " & Trim(oAdresse.Vor))

        If oXPTrace.RADebugFlag Then
            ' Tabs are written as underscores so the trace line stays readable.
            oXPTrace.Monitor("fill_cmbAdr", "Eintrag " & pIndex.ToString() & ": " & cmbAdr.Items(pIndex).ToString().Replace(vbTab, "_"))
        End If

        ' An entry matches when its kind equals DummyS, or is "M" while DummyS is empty. It also
        ' needs the same number as sAdrNr, or no number at all, and a counter equal to sKorr.
        If DummyS = sAdrKz OrElse (DummyS = String.Empty And sAdrKz = "M") Then
            If ((lAdr = Val(sAdrNr) Or Val(sAdrNr) = 0) And sSchlüssel = sKorr) Then
                If (Val(sAdrNr) = 0 And sSchlüssel = String.Empty) Then
                    lIndex = 0
                Else
                    lIndex = ListCount(cmbAdr)
                End If
            End If

        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PReturn) Then
            oXPTrace.Monitor("fill_cmbAdr")
        End If

    End Sub

    ''' <summary>
    ''' The status label is hidden while the address is edited; PruefeAdresseUndTrageEin makes it
    ''' visible again.
    ''' </summary>
    Private Sub AdrControl1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdrControl1.GotFocus
        Akte.Visible = False
    End Sub

    ''' <summary>
    ''' A pick from the control's list runs the same validation as leaving the field.
    ''' </summary>
    Private Sub AktenCtrl_AuswahlErfolgt() Handles AktenCtrl.AuswahlErfolgt
        AktenCtrl_Validating(AktenCtrl, New System.ComponentModel.CancelEventArgs)
    End Sub

    ''' <summary>
    ''' Clears the description so it is not shown for a number that has changed.
    ''' </summary>
    Private Sub AktenCtrl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AktenCtrl.TextChanged
        Akte.Text = String.Empty
    End Sub


    Private Sub AdrControl1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AdrControl1.Validating
        PruefeAdresseUndTrageEin()
    End Sub

    ''' <summary>
    ''' And binds tighter than Or, so the result is True when both the Next and Load button ids are
    ''' non-zero, or when the Save id is non-zero.
    ''' </summary>
    Private Function ButtonsBereit() As Boolean

        Dim res As Boolean = (cmdNext <> 0 And cmdLaden <> 0) Or cmdSave <> 0
        Return res

    End Function

    ''' <summary>
    ''' Returns True only when the address number resolves to an address or equals the number cached
    ''' in Akte.Tag. Nothing happens while AdressNummerOk is 2. Erlaubnis is called only when
    ''' ButtonsBereit holds: with level 2 on success, otherwise with 0.
    ''' </summary>
    Private Function PruefeAdresseUndTrageEin() As Boolean
        Dim TmpAdresse As stm.Adresse = Nothing
        Dim bEnable As Boolean
        Dim iAdressStufe As Int32

        PruefeAdresseUndTrageEin = False
        If AdrControl1.AdressNummerOk <> 2 Then
            bEnable = ButtonsBereit()

            If AdrControl1.AdressNummer <> 0 Then
                ' Val of an empty tag is 0 and the number here is non-zero, so an empty tag or
                ' empty text always forces a new lookup.
                If AdrControl1.AdressNummer <> Val(Akte.Tag) _
                    Or Len(Akte.Text) = 0 Then
                    ' es hat Adressänderung gegeben, Adressnamen anzeigen
                    Dim oAdrCls As stm.AdressenClass = New stm.AdressenClass
                    oAdrCls.GetAdresse(AdrControl1.AdressNummer.ToString(), TmpAdresse, "", "", True, False)

                    ' An empty Nr is treated as not found; on success Akte.Tag caches the number
                    ' so the next validation skips the lookup.
                    If Len(TmpAdresse.Nr) <> 0 Then
                        Akte.Text = TmpAdresse.Nach_Vorname
                        Akte.Tag = TmpAdresse.Nr
                        XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Enabled = True
                        iAdressStufe = 2
                        PruefeAdresseUndTrageEin = True
                    Else
                        Akte.Text = "nicht vorhanden"
                        Akte.Tag = String.Empty
                    End If
                Else
                    ' nur akte.tag ist gesetzt, letzte adresse nochmal angezeigt
                    iAdressStufe = 2
                    PruefeAdresseUndTrageEin = True
                End If
            Else
                Akte.Text = "Adressnummer fehlt"
                Akte.Tag = String.Empty
            End If
            If bEnable Then
                Call Erlaubnis(iAdressStufe)
            End If
            Akte.Visible = True
        End If

    End Function

    ''' <summary>
    ''' Rechecks the file number unless it equals sAkteLast and is non-empty. The skip is only
    ''' possible when both sAkteLast and AktenCtrl.Akte exist.
    ''' </summary>
    Private Sub AktenCtrl_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AktenCtrl.Validating
        Dim bAktenNummerSchonGeprueft As Boolean = False
        Dim oEx As Exception

        Try

            If Not sAkteLast Is Nothing AndAlso _
               Not AktenCtrl.Akte Is Nothing Then
                ' And binds tighter than OrElse here: the condition is (last empty And text
                ' present) OrElse (last present AndAlso text empty).
                If sAkteLast.Length = 0 And AktenCtrl.Text.Length > 0 OrElse _
                   sAkteLast.Length > 0 AndAlso AktenCtrl.Text.Length = 0 Then

                    ' wechsel von aktennamme oder zur aktennamme
                    ' muss immer durchlaufen werden

                Else
                    If AktenCtrl.Akte.sAktennummer = sAkteLast AndAlso _
                       sAkteLast.Length > 0 Then
                        ' akte vom letzten mal verwenden
                        bAktenNummerSchonGeprueft = True
                    End If
                End If

            End If

            If Not bAktenNummerSchonGeprueft Then


                If Not AktenCtrl.Akte Is Nothing Then
                    ' The Akte object is accepted only when its number equals the typed text;
                    ' otherwise the control's error text is shown and sAkteLast is cleared,
                    ' forcing a recheck next time.
                    If AktenCtrl.Akte.sAktennummer = AktenCtrl.Text Then
                        If AktenCtrl.Akte.sAktenkurzinfo.Length = 0 Then
                            Akte.Text = "Aktennummer fehlt"
                        Else
                            Akte.Text = AktenCtrl.Akte.sAktenkurzinfo
                        End If
                        sAkteLast = AktenCtrl.Akte.sAktennummer
                    Else
                        Akte.Text = AktenCtrl.AktenFehlerText
                        sAkteLast = String.Empty
                    End If
                Else
                    Akte.Text = "Aktennummer fehlt"
                    sAkteLast = String.Empty
                End If

                If AktenCtrl.IsOk Then
                    RARuntime.Instance.RALetzte_Aktennummer_schreiben(AktenCtrl.Aktennummer)

                    Call zeige_AktDaten(String.Empty, String.Empty, Nothing) ' keine Adressnummer, da alle vorhandenen zu akte gereicht werden müssen

                Else

                    LeereAdressComfo()

                End If
                ' Buttons fall back to level 0 after every check, whether or not the file number
                ' was valid.
                Call Erlaubnis(0)
                If cmbAdr.Enabled Then
                    cmbAdr.Focus()
                End If
            Else
                ' keine ak nummer neu aufbauen
            End If

        Catch ex As Exception
            ' Errors are only written to the trace, and only when the error flag is set; nothing
            ' else happens.
            oEx = ex
            If oXPTrace.RADebugFlag(XPtraceSysDebug.PError) Then
                oXPTrace.Monitor("AktenCtrl_Validating", "Fehler", oEx.Message,
                                 oEx.StackTrace.Replace(vbCrLf, Microsoft.VisualBasic.Space(1)))
            End If
        End Try

    End Sub

    Private Sub anz_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles anz.GotFocus

        SelAll(anz)

    End Sub

    ''' <summary>
    ''' Loads the selected saved letter back into the form by parsing its record in the letter file.
    ''' </summary>
    Private Sub briefe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles briefe.Click
        Dim i, ii As Integer
        Dim sDatei, sSstring As String
        Dim sAdrKor As String = Nothing
        Dim bFound As Boolean
        Dim sAktennummer As String
        Dim sAkte As String = Nothing
        Dim sOrg As String
        Dim str As System.IO.FileStream = Nothing
        Dim rder As System.IO.StreamReader = Nothing

        ' While iDrückenZahl is below 1 a call only increments it and returns, so the first click
        ' is ignored.
        If iDrückenZahl < 1 Then
            iDrückenZahl += 1
            Exit Sub
        End If

        If briefe.RowCount = 0 Then
            Exit Sub
        End If

        If briefe.CurrentRow Is Nothing Then
            Exit Sub
        End If

        If RARuntime.Instance.RAFileExist(ttKB_name) = 0 Then
            Exit Sub
        End If

        Try
            ' FileShare.ReadWrite lets other processes keep the file open. If reading fails,
            ' sDatei is empty, the check below fails and no field is parsed.
            str = New System.IO.FileStream(ttKB_name, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            rder = New System.IO.StreamReader(str, System.Text.Encoding.GetEncoding(28591))
            sDatei = rder.ReadToEnd
        Catch ex As Exception
            sDatei = String.Empty
        Finally
            If Not rder Is Nothing Then
                rder.Close()
                rder.Dispose()
            End If
            If Not str Is Nothing Then
                str.Close()
                str.Dispose()
            End If
        End Try

        ii = 0
        ' Row k's record starts after the k-th separator; row 0 starts at the beginning. With
        ' fewer separators than k, ii stays at the last one found.
        For i = 0 To briefe.CurrentRow.Index - 1
            If InStr(ii + 1, sDatei, Chr(254)) > 0 Then
                ii = InStr(ii + 1, sDatei, Chr(254))
            End If
        Next i

        If ii < Len(sDatei) Then
            sDatei = Mid(sDatei, ii + 1)
            ' Field 1 runs up to the first tab. If it contains "*A", the part before is the file
            ' number and the rest is the address, e.g. "123/24*A57" gives file "123/24" and
            ' address "57".
            sSstring = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, vbTab) - 1)
            If InStr(sSstring, "*A") > 0 Then
                LeereAdressComfo()
                sKorrBstben = String.Empty
                sAkte = Microsoft.VisualBasic.Left(sSstring, InStr(sSstring, "*A") - 1)
                sAktennummer = Helper.SepariereAktennummer(sAkte)
                AktenCtrl.Aktennummer = sAktennummer
                ' Clearing sAkteLast makes the next validation of AktenCtrl check the new number
                ' in full.
                sAkteLast = String.Empty
                RARuntime.Instance.RALetzte_Aktennummer_schreiben(sAktennummer)
                AdrNr = Mid(sSstring, InStr(sSstring, "*A") + 2)

                If InStr(AdrNr, vbTab) > 0 Then
                    AdrNr = Microsoft.VisualBasic.Left(AdrNr, InStr(AdrNr, vbTab) - 1)
                End If

                If InStr(AdrNr, "-") Then
                    sAdrKor = "(" & Mid(AdrNr, InStr(AdrNr, "-") - 1) & ")"
                    AdrNr = Microsoft.VisualBasic.Left(AdrNr, InStr(AdrNr, "-") - 1)
                End If

                ' The combo gets only the bare address number as its single item, which is
                ' selected at once.
                cmbAdr.Add(AdrNr)
                cmbAdr.SelectedIndex = 0
                cmbAdr.Enabled = True
            Else
                LeereAdressComfo()
                sKorrBstben = String.Empty
                AktenCtrl.Aktennummer = sSstring
                RARuntime.Instance.RALetzte_Aktennummer_schreiben(AktenCtrl.Aktennummer)
                AdrNr = String.Empty
            End If
            ' The status text comes from grid column 2, not from the file.
            Akte.Text = briefe.CurrentRow.Cells(2).Value.ToString()

            ' Field 2 is the letterhead number; the programs listed set it on TextTKName, all
            ' others through SetIndexBkWW.
            sDatei = Mid(sDatei, InStr(sDatei, vbTab) + 1)
            sSstring = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, vbTab) - 1)
            Select Case StartProg
                Case "32TV", "WV", "AB", "GT"
                    TextTKName.BriefKopfNummer = Val(sSstring)
                Case Else
                    Call SetIndexBkWW(Val(sSstring))
            End Select

            sDatei = Mid(sDatei, InStr(sDatei, vbTab) + 1)
            ' Field 3 is the number of copies.
            anz.Text = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, vbTab) - 1)

            sDatei = Mid(sDatei, InStr(sDatei, vbTab) + 1)
            ' Field 4 up to any "*" is matched against the text after the last tab of each cmbOrg0
            ' item.
            sSstring = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, vbTab) - 1)
            If InStr(sSstring, "*") > 0 Then sSstring = Microsoft.VisualBasic.Left(sSstring, InStr(sSstring, "*") - 1)
            bFound = False
            For i = 0 To cmbOrg0.Items.Count - 1
                sOrg = Mid(cmbOrg0.Items(i).ToString, InStrRev(cmbOrg0.Items(i).ToString, vbTab) + 1)
                If sSstring = sOrg Then
                    cmbOrg0.SelectedIndex = i
                    bFound = True
                    Exit For
                End If
            Next i

            ' Field 4 is read again in full. On a match xpTexte gets only the part from "*" on (or
            ' nothing); without a match it gets the whole field.
            sSstring = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, vbTab) - 1)

            If bFound Then
                If InStr(sSstring, "*") > 0 Then
                    sSstring = Mid(sSstring, InStr(sSstring, "*"))
                Else
                    sSstring = String.Empty
                End If
            End If

            xpTexte.Text = sSstring
            sDatei = Mid(sDatei, InStr(sDatei, vbTab) + 1)
            txtUser.Text = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, vbTab) - 1)

            sDatei = Mid(sDatei, InStr(sDatei, vbTab) + 1)
            ' For "32TV" the rest is cut at the next separator and a TRUE/FALSE field sets column
            ' 3. Only a trimmed field of exactly "TRUE" marks a cheque form, and only exactly
            ' "FALSE" clears it; other lengths invert this.
            If StartProg = "32TV" Then
                sDatei = Mid(sDatei, 1, InStr(sDatei, Chr(254)))
                If InStr(sDatei, "TRUE") <> 0 Then
                    sDatei = Mid(sDatei, InStr(sDatei, "TRUE"))
                    i = InStr(sDatei, vbTab)
                    sSstring = Trim(Mid(sDatei, 1, i - 1))
                    If Len(sSstring) = 4 Then
                        briefe.CurrentRow.Cells(3).Value = "Mit Scheckformular"
                    Else
                        briefe.CurrentRow.Cells(3).Value = String.Empty
                    End If
                    sDatei = Mid(sDatei, i + 1)

                ElseIf InStr(sDatei, "FALSE") <> 0 Then
                    sDatei = Mid(sDatei, InStr(sDatei, "FALSE"))
                    i = InStr(sDatei, vbTab)
                    sSstring = Trim(Mid(sDatei, 1, i - 1))
                    If Len(sSstring) = 5 Then
                        briefe.CurrentRow.Cells(3).Value = String.Empty
                    Else
                        briefe.CurrentRow.Cells(3).Value = "Mit Scheckformular"
                    End If
                    sDatei = Mid(sDatei, i + 1)

                End If
            Else
                ' Other programs skip one field, searching from position 2 for the next tab.
                i = InStr(2, sDatei, vbTab)
                If i > 0 Then
                    sDatei = Mid(sDatei, i + 1)
                End If
            End If

            ' The text up to the separator is matched against cmbOrg1. Without a separator,
            ' sSstring keeps its previous value for the comparison.
            If InStr(sDatei, Chr(254)) <> 0 Then
                sSstring = Microsoft.VisualBasic.Left(sDatei, InStr(sDatei, Chr(254)) - 1)
            End If

            For i = 0 To ListCount(cmbOrg1) - 1
                sOrg = Mid(cmbOrg1.Items(i).ToString, InStrRev(cmbOrg1.Items(i).ToString, vbTab) + 1)
                If sSstring = sOrg Then
                    cmbOrg1.SelectedIndex = i
                    Exit For
                End If
            Next i

            ' The file part is passed only for records in the "*A" form; otherwise zeige_AktDaten
            ' gets Nothing.
            If Len(sAkte) <> 0 Then
                zeige_AktDaten(AdrNr, sAdrKor, sAkte)
            Else
                zeige_AktDaten(AdrNr, sAdrKor, Nothing)
            End If

        End If

        If Not briefe.CurrentRow Is Nothing Then
            aktBrief = briefe.CurrentRow.Index
        End If

        ' Load is enabled even when no record could be parsed.
        XpsAbschluss1.Button(cmdLaden).Enabled = True

        If StartProg = "32TV" Then
            If aktBrief > -1 Then

                ' When this parameter is active the cheque box stays unchecked regardless of
                ' column 3.
                If Helper.AufParameterAktiv(283, 0) Then
                    ChkScheckFormular.Checked = False
                Else
                    ChkScheckFormular.Checked = (Len(briefe.CurrentRow.Cells(3).Value.ToString()) > 0)
                End If

            End If
        End If

        XpsAbschluss1.Button(XPSAbschluss.btnIds.cmdLÖschen).Enabled = True

    End Sub

    ''' <summary>
    ''' Handles Return and Delete only when no modifier key is held; Return behaves like a click on
    ''' the current row.
    ''' </summary>
    Private Sub briefe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles briefe.KeyDown
        Dim i, i1, i2 As Integer
        Dim sAkte As String
        Dim str As System.IO.FileStream = Nothing
        Dim rder As System.IO.StreamReader = Nothing
        Dim swriter As System.IO.StreamWriter = Nothing

        If e.Modifiers <> 0 Then Exit Sub

        If e.KeyCode = Keys.Return Then
            briefe_Click(sender, System.EventArgs.Empty)

        ElseIf e.KeyCode = Keys.Delete Then
            ' Delete is ignored when the Löschen control exists and is disabled.
            If Löschen IsNot Nothing Then
                If Not Löschen.Enabled Then
                    Exit Sub
                End If
            End If

            Try
                str = New System.IO.FileStream(ttKB_name, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                rder = New System.IO.StreamReader(str)
                sAkte = rder.ReadToEnd
            Catch ex As Exception
                sAkte = String.Empty
            Finally
                If Not rder Is Nothing Then
                    rder.Close()
                    rder.Dispose()
                End If
                If Not str Is Nothing Then
                    str.Close()
                    str.Dispose()
                End If
            End Try

            i1 = 0
            ' Skips RowCount separators to find where the record to cut begins.
            For i = 0 To briefe.RowCount - 1
                If InStr(i1 + 1, sAkte, Chr(254)) > 0 Then
                    i1 = InStr(i1 + 1, sAkte, Chr(254))
                End If
            Next i

            ' Removes the text after i1 up to and including the next separator; without a further
            ' separator the text stays unchanged.
            If i1 < Len(sAkte) Then
                i2 = InStr(i1 + 1, sAkte, Chr(254))
                If i2 > 0 Then
                    sAkte = Microsoft.VisualBasic.Left(sAkte, i1) & Mid(sAkte, i2 + 1)
                End If
            End If

            Try
                str = New System.IO.FileStream(ttKB_name, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.None)
                swriter = New System.IO.StreamWriter(str)
                swriter.Write(sAkte)
            Catch ex As Exception
            Finally
                If Not swriter Is Nothing Then
                    swriter.Close()
                    swriter.Dispose()
                End If
                If Not str Is Nothing Then
                    str.Close()
                    swriter.Close()
                End If
            End Try

            ' iGridLeer is set to 0 only when the grid is already empty; otherwise the current row
            ' leaves the grid.
            If briefe.RowCount = 0 Then
                iGridLeer = 0

            Else
                briefe.Rows.Remove(briefe.CurrentRow)

            End If

            If StartProg = "32TV" Then
                ChkScheckFormular.Checked = False
            End If
            aktBrief = -1
            AktenCtrl.Aktennummer = String.Empty
            LeereAdressComfo()
            sKorrBstben = String.Empty
            AdrNr = String.Empty
            txtUser.Text = String.Empty
            Akte.Text = String.Empty

            ' Resets the letterhead to the default kbBriefKopf, on the control that matches the
            ' program.
            Select Case StartProg
                Case "32TV", "WV", "AB", "GT"
                    TextTKName.BriefKopfNummer = kbBriefKopf
                Case Else
                    BKWord.Text = kbBriefKopf
            End Select

            ' The copy count resets to 1 for these programs; others read AnzAusdr from the profile
            ' with default 1, and 0 is raised to 1.
            If StartProg = "WV" Or StartProg = "AB" Or StartProg = "GT" Then
                anz.Text = "1"
            Else
                anz.Text = RARuntime.Instance.RAGetProfileInteger("Allgemein", "AnzAusdr", 1, TextIniPfad)
                If anz.Text = "0" Then
                    anz.Text = "1"
                End If
            End If

            ' Buttons and focus are reset only when iGridLeer is 0.
            If iGridLeer = 0 Then
                Call Erlaubnis(0)
                Call FokusSetzen(AktenCtrl)
            End If

        End If

    End Sub

    ''' <summary>
    ''' bMeldung is cleared after each loss of focus, so the message appears at most once per time
    ''' it is set.
    ''' </summary>
    Private Sub cmbAdr_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAdr.LostFocus
        If bMeldung Then
            RARuntime.Instance.RAMsgBoxEx("Es wurden keine Akte bzw. Adresse für den Kurzbrief ausgewählt!", vbInformation, Me.Text, "", 0)
        End If
        bMeldung = False

    End Sub

    ''' <summary>
    ''' Any text in the combo enables OK; nothing here disables it again.
    ''' </summary>
    Private Sub cmbAdr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAdr.TextChanged
        If Len(cmbAdr.Text) > 0 Then
            XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Enabled = True
        End If
    End Sub

End Class
End Namespace
