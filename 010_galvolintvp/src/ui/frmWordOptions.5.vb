' Loads user settings into the options form, maps combo-box entries to file names or item data,
' checks the attachment-line position, locks controls by permission level and attaches tooltips
' that name each option's source. Several lookups share one convention: index 0 of a file combo is
' a placeholder entry, and an entry may hold a display part and a file name separated by a tab.
' GibDateiname splits off that file name before a case-insensitive comparison. Parameter_einlesen
' fills the global dictation sign that Lese_Einstellung shows when gbAusWord is set, so it has to
' run first for that value to be current. Each routine catches its own errors and traces them
' through oXPTrace, and some also call GenerateError.
Imports System.ComponentModel

Imports galvolin.common.contracts
Imports galvolin.business.fileio.files
Imports galvolin.common.fileio
Imports galvolin.common.ramain
Imports galvolin.tvp.ui

Namespace ui
Partial Friend Class frmWordOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Refreshes the runtime and re-reads the workstation's user ini. With vbDiktatzeichenLesen
    ''' True it also copies the user's dictation sign into gsBenutzerDiktatzeichen, the value
    ''' Lese_Einstellung puts into txtDiktatzeichen when gbAusWord is set.
    ''' </summary>
    Private Sub Parameter_einlesen(ByVal vbDiktatzeichenLesen As Boolean)
        RARuntime.Instance.RARefresh()

        RARuntime.Instance.RAReadPlatz_Benutzerini() 'Textverz.
        If vbDiktatzeichenLesen Then gsBenutzerDiktatzeichen = RARuntime.Instance.RABenutzer.sDiktatzeichen
    End Sub
    ''' <summary>
    ''' Liefert aus einer Liste, die Item-Data enhält zu einer Iteamdata den Listindex
    ''' </summary>
    Private Function GetListIndexFromItemData(ByVal oCtrl As galvolin.ui.XPComfo, ByVal iSuche As Integer) As Integer
        ' -1 is the result when the control is Nothing, when no item matches, or when an item cast
        ' throws before a match is found.
        Dim iRet As Integer = -1
        Try
            If (oCtrl Is Nothing = False) Then
                For i As Integer = 0 To oCtrl.Items.Count - 1 Step 1
                    ' Val reads the leading numeric part of ItemData and CInt rounds it, so
                    ' ItemData "3" or "3 x" both match iSuche 3. The first matching index wins. An
                    ' item that is not an XPComfoItem makes CType throw, which ends the search in
                    ' the Catch.
                    If CInt(Val(CType(oCtrl.Items(i), galvolin.ui.XPComfoItem).ItemData)) = iSuche Then
                        iRet = i : Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.Error)) Then oXPTrace.Monitor("GetLstIdxFrItemData", "Fehler", ex.Message)
        End Try
        Return iRet
    End Function
    ''' <summary>
    ''' Ersetzt in dem Diktatsatznamen "Druck" durch "Entwurfs" für Normaldatei 
    ''' </summary>
    ''' <param name="vsDruck">Diktatzeichen Druck</param>
    Private Function EntwurfStattDruck(ByVal vsDruck As String) As String
        ' Replace is case-sensitive and changes every occurrence, so "Druckdatei" becomes
        ' "Entwurfsdatei". A name without "Druck" comes back unchanged.
        Return (vsDruck.Replace("Druck", "Entwurfs"))
    End Function
    ''' <summary>
    ''' Finds the XPComboGFA entry whose file-name part equals vsText, ignoring case. Empty text
    ''' gives 0, the placeholder index, and a match gives its index. No match gives 0 once the loop
    ''' has run, but -1 if the list has fewer than two entries, because then the loop body never
    ''' runs.
    ''' </summary>
    Private Function GibIndexVonText(ByVal vsText As String) As Integer
        Dim iRet As Integer = -1
        Try
            ' Len of Nothing is also 0, so Nothing maps to the placeholder as well.
            If Len(vsText) = 0 Then iRet = 0 : GoTo line900
            vsText = UCase(vsText)
            ' The search starts at 1 because index 0 is the placeholder entry.
            For i As Integer = 1 To ListCount(XPComboGFA) - 1
                If vsText = UCase(GibDateiname((CboItem(XPComboGFA, i).Text))) Then
                    iRet = i : GoTo line900
                End If
                ' Reached only when this entry did not match. Resetting to 0 on each pass makes
                ' "no match" end as 0 rather than -1.
                iRet = 0
            Next
line900:    'bei keinem Treffer oder
        Catch ex As Exception
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.Error)) Then oXPTrace.Monitor("GibIndexVonText", "Fehler", ex.Message)
            GenerateError("GibIndexVonText")
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Returns the text after the first tab, or the whole entry when there is no tab. For "Kopf"
    ''' &amp; vbTab &amp; "BK1.DOC", InStr gives 5 and Mid from 6 yields "BK1.DOC". A trailing tab
    ''' yields an empty string.
    ''' </summary>
    Private Function GibDateiname(ByVal vsEintrag As String) As String
        Dim lTest As Integer

        Dim sRet As String = Nothing
        Try
            lTest = InStr(vsEintrag, vbTab)
            ' A nonzero position converts to True, so only entries that contain a tab take this
            ' branch.
            If lTest Then
                sRet = Mid$(vsEintrag, lTest + 1)
            Else
                sRet = vsEintrag
            End If
        Catch ex As Exception
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.Error)) Then oXPTrace.Monitor("GibDateiname", "Fehler", ex.Message)
        End Try
        Return (sRet)
    End Function

    ''' <summary>
    ''' Returns True only when txtAnlStrich already holds a two-character number from 10 to 50,
    ''' which is then left as is. Any other input is rewritten and False is returned. For example,
    ''' "05" and "-3" become "12", "75" becomes "50", and "ab", "7" or an empty box become "12".
    ''' </summary>
    Private Function PruefeAnlagestrichPos(ByVal vlSetGgfFocus As Integer) As Boolean
        Dim bFehler As Boolean = 0
        Dim sText As String = txtAnlStrich.Text

        If Len(sText) = 2 Then
            If IsNumeric(sText) Then
                If Val(sText) < 10 Then
                    sText = "12"
                ElseIf Val(sText) > 50 Then
                    sText = "50"
                Else
                    ' An empty string marks the value as valid, so the block below does not
                    ' overwrite it.
                    sText = vbNullString
                End If
            Else
                sText = "12"
            End If
        Else
            sText = "12"
        End If

        ' vlSetGgfFocus 1 moves the focus to the box and 2 selects both characters. Any other
        ' value only replaces the text.
        If (Len(sText) <> 0) Then
            txtAnlStrich.Text = sText
            If vlSetGgfFocus = 1 Then
                txtAnlStrich.Focus()
            Else
                If vlSetGgfFocus = 2 Then
                    txtAnlStrich.SelectionStart = 0
                    txtAnlStrich.SelectionLength = 2
                End If
            End If
        Else
            ' The value was accepted unchanged, so the box keeps its text and focus.
            bFehler = True
        End If
        Return bFehler

    End Function

    ''' <summary>
    ''' Shows or hides the five Dollar-7 combos together; BeachteRechte disables the same five.
    ''' </summary>
    Private Sub Dollar7anzeige(ByVal vbVisible As Boolean)
        Dim oCtls() As galvolin.ui.XPComfo
        oCtls = {cmbDollar70, cmbDollar71, cmbDollar72, cmbDollar73, cmbDollar74}
        For i As Integer = 0 To oCtls.Length - 1
            oCtls(i).Visible = vbVisible
        Next
    End Sub
    ''' <summary>
    ''' Fills the information labels and the dictation-sign box from the runtime. The print-file
    ''' directory is the pool path plus "\d", with the user number appended when print files are per
    ''' user, all uppercased. For example, pool "c:\pool" and user 7 give "C:\POOL\D7".
    ''' </summary>
    Private Sub Lese_Einstellung()

        Try
            ' This label text is reused below as the per-user suffix of the print-file directory.
            lblBenutzerNummer.Text = RARuntime.Instance.RABenutzer.lNummer.ToString()
            lblPoolverzeichnis.Text = RARuntime.Instance.RAPlatz.sPoolPath()
            If (Helper.DruckdateienBenutzerbezogen() = False) Then
                lblDruckdateiverzeichnis.Text = UCase(lblPoolverzeichnis.Text & "\d")
            Else
                lblDruckdateiverzeichnis.Text = UCase(lblPoolverzeichnis.Text & "\d" + lblBenutzerNummer.Text)
            End If
            lblAuslagerungsverzeichnis.Text = RARuntime.Instance.RATempPath()
            ' When gbAusWord is False, the dictation sign comes from the runtime user record, and
            ' the box, its label and the e-postage test-login button are locked. Otherwise the
            ' value from gsBenutzerDiktatzeichen is shown and the enabled states are left
            ' unchanged.
            If gbAusWord = CType(0, Boolean) Then
                txtDiktatzeichen.Text = RARuntime.Instance.RABenutzer.sDiktatzeichen
                txtDiktatzeichen.Enabled = False
                lblBezDZ.Text = "Diktatzeichen:"
                lblBezDZ.Enabled = False
                btnEPortTestLogin.Enabled = False
            Else
                txtDiktatzeichen.Text = gsBenutzerDiktatzeichen
            End If
            ' 0 converts to False, which hides the change notice.
            lblDiktatAenderung.Visible = 0
        Catch ex As Exception
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.Error)) Then oXPTrace.Monitor("Lese_Einstellung", "Fehler", ex.Message)
            ' Any failure shows a single message box. Fields set before the failure keep their new
            ' values.
            MsgBox("Fehler beim Lesen der Einstellungen!" & vbCr _
                   & "(" & Err.Description & ")", MsgBoxStyle.Exclamation, mksUeberschrift)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the index of vsDatei in the combo and adds it when it is absent. Matching compares
    ''' case-insensitively against the file-name part of entries from index 1 onward. A new entry
    ''' always goes to index 1, pushing existing entries down. Empty vsDatei adds nothing and
    ''' returns 0.
    ''' </summary>
    Private Function FuegeTextHinzuOderGibIhnWennErSchonDaIst(ByRef XPCombo As galvolin.ui.XPComfo, ByVal vsDatei As String) As Integer
        Dim iRet As Integer = 0
        Try
            If ((Len(vsDatei) = 0) = False) Then
                Dim sSuch As String = UCase(vsDatei)

                For i As Integer = 1 To ListCount(XPCombo) - 1 Step 1 'der 1. Eintrag ist Platzhalter
                    ' On the first match, GoTo leaves the Try and skips the insertion.
                    If (sSuch = UCase(GibDateiname(CboItem(XPCombo, i).Text))) Then iRet = i : GoTo line900
                Next
                ' Keeps index 0 as the placeholder when the list starts empty, so the new file
                ' still lands at index 1.
                If (ListCount(XPCombo) = 0) Then XPCombo.Insert(0, String.Empty)
                XPCombo.Insert(1, vsDatei)
                iRet = 1
            End If
        Catch ex As Exception
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.Error)) Then oXPTrace.Monitor("FuegeTextHinzuOder", "Fehler", ex.Message)
            GenerateError("FugeHinzu")
        End Try
line900:
        Return iRet
    End Function

    ''' <summary>
    ''' Disables the controls the user may not change, in two tiers. Unless both mbVerwalter and
    ''' mbGrund are True, the letter, copy, salutation, print and attachment options are disabled.
    ''' When mbGrund is False, the file-format, text-module, directory, fax, e-postage and PDF
    ''' options are disabled as well. Controls are only ever disabled here, never re-enabled.
    ''' </summary>
    Private Sub BeachteRechte(ByVal vbStampIt As Boolean)

        Dim i As Integer
        Dim oCtrrl() As galvolin.ui.XPComfo = New galvolin.ui.XPComfo() _
        {cmbDollar70, cmbDollar71, cmbDollar72, cmbDollar73, cmbDollar74}

        Try
            ' This is a Boolean And, so mbVerwalter True with mbGrund False gives False and this
            ' block runs. In that case the mbGrund block below runs too.
            If (mbVerwalter And mbGrund) = False Then
                '1. Anschreiben [lblAnsch]  =1   '//[chkBetreffAdrLangKurz]
                chkBetreffAdrLangKurz.Enabled = False '[chkBetreffAdrLangKurz] = 194
                chkVorlage.Enabled = False '[chkVorlage] = 698
                XPchkERV.Enabled = False
                chkBMandantenbetreff.Enabled = False '[chkBMandantenbetreff] = 186
                chkInSachen0.Enabled = False '[chkInSachen0] = 189
                chkInSachen1.Enabled = False '[chkInSachen1] = 18
                chkLeerePlatzhalter.Enabled = False '[chkLeerePlatzhalter] = 280+K
                chkLeereBetreffzeilen.Enabled = False '[chkLeereBetreffzeilen] = 280+L
                chkJURAemailMitAkte.Enabled = False '[chkJURAemailMitAkte] = 32WWDRCK [BetreffMitAkte] 
                chkZuHänden.Enabled = False '[chkZuHänden] = 32DRUCK.INI ZuHänden 
                chkGerichtsanrede.Enabled = False '[chkGerichtsanrede] = 606+Q
                XPchkAktVerschl.Enabled = False
                XPchkAktK.Enabled = False
                '2. Abschrift  [lblD47]=         //chkDollarSieben
                chkDollarSieben.Enabled = False
                '// Dollar7 Liste
                For i = 0 To oCtrrl.Length - 1
                    oCtrrl(i).Enabled = False
                Next
                '3. Anrede/Rubrum  [lblD38]=1
                Label9.Enabled = False '                 //optRS0, optRs1,optRs2,lblStandardR,txtStandardR()
                optRS0.Enabled = False '[optRS0] = 39+*
                optRS1.Enabled = False
                optRS2.Enabled = False
                lblStandardR.Enabled = False '[lblStandardR] = 39
                txtRechtsschutz.Enabled = False '[txtRechtsschutz] = 39+?

                '4. Druck/Textb. [lblAnfDD]=1 ab hier unterschiedlich
                lblDollar10.Enabled = False  '                // optDollar100,optDollar101,optDollar102
                optDollar100.Enabled = False  '[optDollar100] = 134
                optDollar101.Enabled = False  '[optDollar101] = 134+k
                optDollar102.Enabled = False  '[optDollar102] = 134+K
                chkAnlStrichDuplex.Enabled = False '            //chkAnlStrichDuplex = 601+I 

                chkDDNonlyLast.Enabled = False '= 147+D
                chkBeglRahm.Enabled = False '[chkBeglRahm] = 280+P 17.2.2009
                chkBeglGrau.Enabled = False '[chkBeglGrau] = 280+p
                chkBeglAuto.Enabled = False '[chkBeglAuto] = 280+Q
                optBeglAutoLinks.Enabled = False '[optBeglAutoLinks] = 601+K
                optBeglAutoRechts.Enabled = False '[optBeglAutoRechts] = 601-K
                chkDruckdialogEx.Enabled = False '                //chkDruckdialogEx
                lblD45.Enabled = False

                optZustell0.Enabled = False '                //optZustell1,optZustell2 = 432+erst/zwei/nix
                optZustell1.Enabled = False '[optZustell1] = 432+1
                optZustell2.Enabled = False '[optZustell2] = 432+2
                optPDF0.Enabled = False '                //optPDF0, optPDF1 
                optPDF1.Enabled = False

                chkAnschreibAorO.Enabled = False '            //chkAnschreibAorO = 601+P
                XPcmdAnlage.Enabled = False '                //Anlage

                chkLeerzeichenErsetzen.Enabled = False  '                //chkLeerzeichenErsetzen
            End If
            ' Runs only when mbGrund is False, independently of mbVerwalter.
            If (mbGrund = CType(0, Boolean)) Then
                optDDrtf.Enabled = False
                optDDdoc.Enabled = False
                optDDdocX.Enabled = False
                chkStoppstelleAutomatisch.Enabled = False
                optTextInsert0.Enabled = False
                optTextInsert1.Enabled = False
                optTextInsert2.Enabled = False
                chkRubrumVertreter.Enabled = False
                chkDictanet2000.Enabled = False '[chkDictanet2000] = 246

                chkAltGr.Enabled = False
                txtAnlStrich.Enabled = False
                lblAnlagepos.Enabled = False
                Label6a.Enabled = False

                chkTxtBaustein.Enabled = False

                chkBKAustausch.Enabled = False '[chkBKAustausch] = Raword.INI Briefkofaustausch 

                txtDiktatzeichen.Enabled = False
                ' The caption is reset to its plain text at the same time the box is locked, as
                ' Lese_Einstellung also does.
                lblBezDZ.Text = "Diktatzeichen:"
                lblBezDZ.Enabled = False
                txtTextverzeichnis.Enabled = False
                ' The text-directory caption is reset the same way as the dictation-sign caption
                ' above.
                lblBezTxt.Text = "Textverzeichnis:"
                lblBezTxt.Enabled = False

                chkMeldung.Enabled = False
                chkLeaveMyKontextmenuInRuh.Enabled = False

                chkNoMenues.Enabled = False
                chkWVöffnen.Enabled = False
                optWV.Enabled = False
                optTermin.Enabled = False
                chkKopienAlt.Enabled = False

                XpChkPDFSeitenbereich.Enabled = False

                optBeglAutoWeiblich.Enabled = False
                optBeglAutoMann.Enabled = False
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
                optFaxK.Enabled = False
                optFaxT.Enabled = False
                cmbPrinterFaxN1.Enabled = False
                chkFaxClipbrd.Enabled = False
                chkAutoSpeich.Enabled = False
                chkFehlerHinweis.Enabled = False
                chkFehlerDetailliert.Enabled = False
                Label8.Enabled = False
                XPcmbEPostAuslagen.Enabled = False
                chkEPortoAuslagen.Enabled = False
                Label13.Enabled = False
                Label23.Enabled = False
                XpTxtEBenutzer.Enabled = False
                XpTxtEKennwort.Enabled = False
                XpChkEPortoAktiv.Enabled = False
                XpCmbEPortoStd.Enabled = False

                chkDruckerCache.Enabled = False
                chkTextspeicherLöschen.Enabled = False
                chkDNAutor.Enabled = False
                XpOptWordPrint.Enabled = False
                XpOptRAPrint.Enabled = False

                chkAlwaysAskPR.Enabled = False
            End If

        Catch ex As Exception
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.Error)) Then oXPTrace.Monitor("BeachteRechte", "Fehler", ex.Message)
            GenerateError("BeachteRechte")
        End Try
    End Sub

    ''' <summary>
    ''' Gives each option control a tooltip naming the ini key, parameter code or registry value
    ''' behind it, but only when Helper.BinIchDennInhouse returns True; otherwise no tooltip is set
    ''' here. On Error Resume Next lets a failing SetToolTip fall through to the next assignment
    ''' instead of aborting the rest.
    ''' </summary>
    Private Sub tipTools(ByVal vbStampIt As Boolean)
        On Error Resume Next
        If Helper.BinIchDennInhouse() = True Then
            ToolTip1.SetToolTip(chkBetreffAdrLangKurz, "Parameter 194 <> a")
            ToolTip1.SetToolTip(chkBMandantenbetreff, "Parameter 186 = C")
            ToolTip1.SetToolTip(chkInSachen0, "Parameter 189 <> D")
            ToolTip1.SetToolTip(chkInSachen1, "Parameter 18 <> g")
            ToolTip1.SetToolTip(chkLeerePlatzhalter, "Parameter 280 <> K")
            ToolTip1.SetToolTip(chkLeereBetreffzeilen, "Parameter 280 <> L")
            ToolTip1.SetToolTip(chkJURAemailMitAkte, "32WWDRCK.INI [Jura] BetreffMitAkte = 1/0")
            ToolTip1.SetToolTip(chkZuHänden, "32DRUCK.INI [Allgemein] ZuHänden = 1/0")
            ToolTip1.SetToolTip(chkGerichtsanrede, "Parameter 606 = Q")
            ToolTip1.SetToolTip(XPchkAktVerschl, "Parameter 146 = AL")
            ToolTip1.SetToolTip(XPchkAktK, "Parameter 100 = i")
            ToolTip1.SetToolTip(chkDollarSieben, "Global.INI [WINWORD2000] Dollar7benu = 1/0 (+ FormatDollar7 = xxxxx)")

            ToolTip1.SetToolTip(Label30, Nothing)

            ' The three optRS options share parameter 39: "*" alone, anything else, or "*"
            ' followed by custom text from txtRechtsschutz.
            ToolTip1.SetToolTip(optRS0, "Parameter 39 = *")
            ToolTip1.SetToolTip(optRS1, "Parameter 39 <> *")
            ToolTip1.SetToolTip(optRS2, "Parameter 39 = *Eigener Text")
            ToolTip1.SetToolTip(lblStandardR, "Parameter 39 <> *")
            ToolTip1.SetToolTip(txtRechtsschutz, "Parameter 39 = *Eigener Text")

            ' The three optDollar10 options map to parameter 134: neither "k" nor "K", lowercase
            ' "k", or uppercase "K".
            ToolTip1.SetToolTip(optDollar100, "Parameter 134 <> k und Parameter 134 <> K")
            ToolTip1.SetToolTip(optDollar101, "Parameter 134 = k (klein)")
            ToolTip1.SetToolTip(optDollar102, "Parameter 134 = K (gross)")
            ToolTip1.SetToolTip(chkDNAutor, "Raword.INI [Briefkopf] DNAutor = 1/0")

            ToolTip1.SetToolTip(chkAnlStrichDuplex, "Parameter 601 <> I")
            ToolTip1.SetToolTip(chkDDNonlyLast, "Parameter 147 = D")
            ToolTip1.SetToolTip(chkBeglRahm, "Parameter 280 <> P (groß)")
            ToolTip1.SetToolTip(chkBeglGrau, "Parameter 280 = p")
            ToolTip1.SetToolTip(chkBeglAuto, "Parameter 280 = Q")
            ToolTip1.SetToolTip(lblD45, "32WWDRCK.INI [Anschreiben] DEF = 0/1/2")
            ToolTip1.SetToolTip(chkAnschreibAorO, "Parameter 601 = P")
            ToolTip1.SetToolTip(chkLeerzeichenErsetzen, "Parameter 280 = M")

            ToolTip1.SetToolTip(optDDrtf, "Raword.INI [Allgemein] Druckdateiformat = RTF")
            ToolTip1.SetToolTip(optDDdoc, "Raword.INI [Allgemein] Druckdateiformat = DOC (<> RTF / DOCX)")
            ToolTip1.SetToolTip(optDDdocX, "Raword.INI [Allgemein] Druckdateiformat = DOCX")
            ToolTip1.SetToolTip(chkStoppstelleAutomatisch, "Raword.INI [Allgemein] StoppstelleAutomatisch = 1/0")
            ToolTip1.SetToolTip(optTextInsert0, "Raword.INI [Allgemein] Textbausteinformat = 0")
            ToolTip1.SetToolTip(optTextInsert1, "Raword.INI [Allgemein] Textbausteinformat = 1")
            ToolTip1.SetToolTip(optTextInsert2, "Raword.INI [Allgemein] Textbausteinformat = 2")

            ToolTip1.SetToolTip(chkVorlage, "Parameter 698 = H")
            ToolTip1.SetToolTip(chkRubrumVertreter, "32TEXT.INI [Allgemein] VertRubRum = 1/0")
            ToolTip1.SetToolTip(chkDictanet2000, "Parameter 246 = H")
            ToolTip1.SetToolTip(chkAltGr, "Raword.INI [Keyboard] AltGr = ON/OFF")
            ToolTip1.SetToolTip(XPchkERV, "Parameter 642 = L")
            ToolTip1.SetToolTip(lblAnlagepos, "Raword.INI [Anlage] Pos = [10-50]")

            ToolTip1.SetToolTip(chkTxtBaustein, "Raword.INI [Allgemein] UndUndSternLoescheZeile = 1")


            ToolTip1.SetToolTip(Label30, "Raword.INI [Briefkopf] Briefkopfnummer = BKNr.")
            ToolTip1.SetToolTip(chkBKAustausch, "Raword.INI [Allgemein] Briefkofaustausch = 1/0")
            ToolTip1.SetToolTip(txtDiktatzeichen, "Parameter 116")
            ToolTip1.SetToolTip(lblBezDZ, "Parameter 116")
            ToolTip1.SetToolTip(txtTextverzeichnis, "Parameter 236")
            ToolTip1.SetToolTip(lblBezTxt, "Parameter 236")
            ToolTip1.SetToolTip(chkLeaveMyKontextmenuInRuh, "Raword.INI [Allgemein] NoKontext = 1/0")

            ToolTip1.SetToolTip(chkNoMenues, "Registry HKEY_CURRENT_USER\SOFTWARE\SELVOLIO\SELVOLIO\WWSchnittstelle\NoMenus = 1/0")
            ToolTip1.SetToolTip(chkWVöffnen, "Raword.INI [Allgemein] Wiedervorlage = 1/0")
            ToolTip1.SetToolTip(optWV, "Raword.INI [Allgemein] TerminOderWV = 0")
            ToolTip1.SetToolTip(optTermin, "Raword.INI [Allgemein] TerminOderWV = 1")
            ToolTip1.SetToolTip(chkKopienAlt, "Raword.INI [Allgemein] Komplett = 2/1!")
            ToolTip1.SetToolTip(optBeglAutoWeiblich, "Raword.INI [Abschrift] AutoBglWbl = 1")
            ToolTip1.SetToolTip(optBeglAutoMann, "Raword.INI [Abschrift] AutoBglWbl = 0")
            ToolTip1.SetToolTip(optBeglAutoLinks, "Parameter 601 = K")
            ToolTip1.SetToolTip(optBeglAutoRechts, "Parameter 601 <> K")

            ToolTip1.SetToolTip(optBeglAutoRechts, "Parameter 601 <> K")
            ToolTip1.SetToolTip(lblD41, "Raword.INI [Anschreiben] BK = BKNr.")
            ToolTip1.SetToolTip(lblD42, "Raword.INI [Anschreiben] KB")
            ToolTip1.SetToolTip(lblD43, "Raword.INI [Anschreiben] GFA")

            ToolTip1.SetToolTip(Label7, "Raword.INI [Anschreiben] GFM")
            ToolTip1.SetToolTip(lblD44, "Raword.INI [Anschreiben] ZUST")
            ToolTip1.SetToolTip(optFaxK, "Parameter 256 <> FAX und Raword.INI [Abschrift] cmbPrinterFax leer/nicht vorhanden")
            ToolTip1.SetToolTip(optFaxT, "Parameter 256 <> FAX und Raword.INI [Abschrift] cmbPrinterFax = Ausgew.Treiber")
            ToolTip1.SetToolTip(chkFaxClipbrd, "Raword.INI [Fax] NrInClpbrd = 1/0")
            ToolTip1.SetToolTip(chkAutoSpeich, "Raword.INI [Allgemein] DDSpeichern = 1/0")
            ToolTip1.SetToolTip(XpChkPDFSeitenbereich, "Raword.INI [Druck] PDFSeiteMaximal = 1/0")
            ToolTip1.SetToolTip(XpOptRAPrint, "Raword.INI [Druck] PDFDruck = 1")
            ToolTip1.SetToolTip(XpOptWordPrint, "Raword.INI [Druck] PDFDruck = 0")
            ToolTip1.SetToolTip(Label4, "Raword.INI [EPorto] ProdID = {ProduktID}")

            ToolTip1.SetToolTip(chkEPortoAuslagen, "Raword.INI [EPORTO] Postauslagen = 1/0")
            ToolTip1.SetToolTip(Label8, "Raword.INI [EPORTO] Kostenart = {ListIndex}")
            ToolTip1.SetToolTip(XpChkEPortoAktiv, "Raword.INI [EPORTO] Aktiv = 1/0")
            ToolTip1.SetToolTip(XpTxtEBenutzer, "Raword.INI [EPORTO] Benutzer = {e-mail verschlüsselt}")
            ToolTip1.SetToolTip(XpTxtEKennwort, "Raword.INI [EPORTO] Kennwort = {Passwort verschlüsselt}")
            ToolTip1.SetToolTip(optPDF0, "32Druck.INI [PDF_Word] Komprimieren = 1")
            ToolTip1.SetToolTip(optPDF1, "32Druck.INI [PDF_Word] Komprimieren = 0")
            ToolTip1.SetToolTip(chkFehlerHinweis, "Raword.INI [TKalk] FehlerHinweis = 1/0")
            ToolTip1.SetToolTip(chkFehlerDetailliert, "Raword.INI [TKalk] FehlerDetailliert = 1/0")
            ToolTip1.SetToolTip(chkTextspeicherLöschen, "Raword.INI [Keyboard] Raute = 0/1")
            ToolTip1.SetToolTip(chkDruckerCache, "Raword.INI [WWDotNET] DruckerCache = 1/0")
            ' The three PDF radio buttons depend on a combination of two Global.INI keys,
            ' PDFExtended and UseXPDF, and only the combination selects one of them.
            ToolTip1.SetToolTip(radPDFExchange, "Global.INI [WWDotNET] PDFExtended = 0")
            ToolTip1.SetToolTip(radXPDF, "Global.INI [WWDotNET] PDFExtended = 1 und UseXPDF = 1")
            ToolTip1.SetToolTip(radGhostlib, "Global.INI [WWDotNET] PDFExtended = 1 und UseXPDF = 0")
            ToolTip1.SetToolTip(xpCode128, "Raword.INI [Barcode] Codec = Code128 oder leer")
            ToolTip1.SetToolTip(xpCode39, "Raword.INI [Barcode] Codec = Code39")
            ToolTip1.SetToolTip(chkAlwaysAskPR, "32TEXT.INI [Spezial] AlwaysAskForGender = 1/0")
        End If
    End Sub

End Class
End Namespace
