' Handles a text selection dialog. Double-clicking file nodes in TreeView1 adds entries to
' XpListBox1, or opens them for editing when bEXE is set. The list then controls the OK button,
' the preview and the context menus. On OK, each entry's path is rewritten and collected in
' myTexte. The layout uses two split containers whose positions are kept in mMerkwerte as separate
' normal and maximized values, and mMerkwerte.bResizing stops SplitterMoved handlers from
' recording positions while code is resizing. BenutzerWerteVerwalten reads and writes these values
' per user in an INI section named by the user number.
Imports System.IO
Imports Microsoft.Win32

Imports galvolin.common.contracts
Imports galvolin.common.ramain


Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' bBusy stays set and Timer3 stays stopped for the whole handler. File nodes get a path:
    ''' greeting-formula nodes through GetFilenameFromTagGF, all others through GibPfadUndZusatz,
    ''' which also supplies a prefix. Outside EXE mode the result is appended to the list. In EXE
    ''' mode it opens editing, but only when bRechtZumAendern is set. Double-clicking a
    ''' standard-texts node runs the same handler as ToolStripButton8.
    ''' </summary>
    Private Sub TreeView1_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Funktion) Then oXPTrace.Monitor("TV1_NodeMouseDblClk")

        Dim node As TreeNode
        Dim strPfad, strDatei As String
        Dim strZusatz As String = Nothing

        bBusy = True
        If Timer3.Enabled Then Timer3.Stop()

        node = e.Node
        If IsFileEntry(node, False) Then

            strDatei = GetNameFiltered(node.Name)

            If IsNodeGrussformel(strDatei, "mdblclck") Then
                'INFO: ist schon alles erledigt
                strPfad = GetFilenameFromTagGF(node, True)
            Else
                strPfad = GibPfadUndZusatz(node, strZusatz)
            End If

            ' An entry is made when either a path or a prefix exists, so a prefix with an empty
            ' path still creates a list item.
            If String.IsNullOrEmpty(strPfad) And String.IsNullOrEmpty(strZusatz) Then
                'mache Nichts
            Else

                If Not bEXE Then

                    XpListBox1.Items.Add(New ListBoxItem(node.Text, node.Name, strPfad, strZusatz))

                    ' The upper bound equals the new item count, so the array keeps one spare slot
                    ' at the end. For example, after the third item the indices run 0..3, and
                    ' index 2 receives the path, which matches the item's list position.
                    ReDim Preserve marrListTBs(XpListBox1.Items.Count)
                    marrListTBs(XpListBox1.Items.Count - 1) = strPfad
                    ' The OK button is updated first, then the list grows to show the new row.
                    PruefeObOKfreiSeinDarf()

                    NEU_ListBox_KorrigiereHoehe()
                ElseIf bRechtZumAendern Then
                    ModusBearbeiten(False, strPfad)
                Else
                    MsgBox("Sie haben kein Recht zur Durchführung von Änderungen")
                End If
            End If

        ElseIf IsStandardtexte(node, False) Then
            ToolStripButton8_Click(sender, Nothing)
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunktionEnde) Then oXPTrace.Monitor("TV1_NodeMouseDblClk")
        ' bBusy is reset here, the counterpart to setting it at the start of the handler.
        bBusy = False
    End Sub

    ''' <summary>
    ''' Takes the raw tag string from GetFilenameFromTag and splits it into two results. The ByRef
    ''' prefix comes from the tag after EntferneFuehrendenStern. When a "*" remains, the prefix is
    ''' everything up to and including the first "*". Otherwise the prefix is kept only if
    ''' IstEintragMopedKennzeichen accepts it, and is emptied if not. The returned path is
    ''' iGetStandardDateiForImport applied to the raw tag, not to the prefix. An empty tag yields an
    ''' empty path and a Nothing prefix.
    ''' </summary>
    Private Function GibPfadUndZusatz(ByRef oNode As TreeNode, ByRef sZusatz As String) As String
        Dim strPfad As String
        strPfad = GetFilenameFromTag(oNode)

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GibPfadUndZusatz", "Raw = " & strPfad)
        If strPfad.Length > 0 Then

            sZusatz = strPfad
            EntferneFuehrendenStern(sZusatz)
            If sZusatz.Contains("*") Then
                ' aktennr
                sZusatz = sZusatz.Substring(0, sZusatz.IndexOf("*") + 1)
            ElseIf Not IstEintragMopedKennzeichen(sZusatz) Then
                sZusatz = String.Empty
            End If

            ' Makes a lowercase leading "a" uppercase for "*" prefixes as well.
            ' IstEintragMopedKennzeichen already does this only for the six-character form.
            If Not String.IsNullOrEmpty((sZusatz)) AndAlso sZusatz.StartsWith("a") Then sZusatz = "A" & sZusatz.Substring(1)
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GibPfadUndZusatz", "Zusatz = " & sZusatz)

            strPfad = iGetStandardDateiForImport(strPfad, False)
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GibPfadUndZusatz", "File = " & strPfad)
        Else
            sZusatz = Nothing
        End If
        Return strPfad
    End Function
    ''' <summary>
    ''' iSplitDistV is measured from the bottom: the distance becomes container height minus value.
    ''' For example, height 600 and value 150 give SplitterDistance 450. Non-forced calls are
    ''' ignored while iSplitDistV_InsertMode is positive.
    ''' </summary>
    Private Sub NEU_SetDistanceV(ByVal iSplitDistV As Integer, Optional ForceChange As Boolean = False)
        If Not ForceChange And mMerkwerte.iSplitDistV_InsertMode > 0 Then
            'no change while insert mode
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("NEU_SetDistanceV", "Insert Mode: no change")
            Return
        End If

        Try
            TraceSplitter1V("NEU_SetDistanceV", "iSplitDistV: " & iSplitDistV.ToString, "Spl1_Height: " & SplitContainer1.Height.ToString)
            Dim iDistance As Integer = SplitContainer1.Height - iSplitDistV
            TraceSplitter1V("NEU_SetDistanceV", "before: " & iDistance.ToString)
            SplitContainer1.SplitterDistance = iDistance
            TraceSplitter1V("NEU_SetDistanceV", "after: " & SplitContainer1.SplitterDistance.ToString)
            ' A forced call with insert mode still at 0 records the resulting lower-panel height.
            ' That switches insert mode on, so later non-forced calls change nothing.
            If ForceChange AndAlso mMerkwerte.iSplitDistV_InsertMode = 0 Then mMerkwerte.iSplitDistV_InsertMode = NEU_GetSplitDistV()
        Catch ex As Exception
            ' Exceptions thrown by the SplitterDistance setter are only traced, and the splitter
            ' stays where it was.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("NEU_SetDistanceV", "Err", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The list grows only while the item count is within miMaxVisible, and it never shrinks. The
    ''' target height reserves one spare row: ItemHeight 16 with 3 items gives 64.
    ''' </summary>
    Private Sub NEU_ListBox_KorrigiereHoehe()
        If XpListBox1.Items.Count <= miMaxVisible Then

            Dim IstHoehe As Integer = XpListBox1.ItemHeight * (XpListBox1.Items.Count + 1)
            If XpListBox1.Height < IstHoehe Then
                XpListBox1.Height = IstHoehe

                ' The file-number control is recentred and the lower minimum size is raised
                ' because the list bottom has moved.
                NEU_ZentriereAktencontrol()
                NEU_SetMinSizeUnten()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Centres XpAktenNr in the space between the list bottom and the panel height, plus a 2 px
    ''' gap, and puts the labels 1 px lower. Worked example: list top 10 and height 64 put the
    ''' bottom at 74. With panel height 200 and control height 20, the position is (200-74)\2+74-10
    ''' = 127. So XpAktenNr.Top is 129, and Label2 and Label3 are at 130.
    ''' </summary>
    Private Sub NEU_ZentriereAktencontrol()
        Dim iGapZuAktenNummer As Integer = 2   ' ... eigentlich ok so

        Dim nTopAktennummer As Integer = (XpListBox1.Top + XpListBox1.Height)
        nTopAktennummer = (NEU_GetHoeheSplitCont1Panel2() - nTopAktennummer) \ 2 + nTopAktennummer - (XpAktenNr.Height \ 2)

        XpAktenNr.Top = nTopAktennummer + iGapZuAktenNummer
        Label2.Top = nTopAktennummer + 1 + iGapZuAktenNummer
        Label3.Top = Label2.Top
    End Sub

    Private Sub NEU_SetMinSizeUnten()
        ' The lower panel must hold the list, the file-number control and a 12 px margin.
        SplitContainer1.Panel2MinSize = XpListBox1.Top + XpListBox1.Height + XpAktenNr.Height + 12

        ' If the lower panel is now smaller than its minimum, the splitter moves up so the panel
        ' reaches exactly that minimum. If the container is too small for that, the case is only
        ' traced.
        If SplitContainer1.Height - SplitContainer1.SplitterDistance < SplitContainer1.Panel2MinSize Then

            Dim iDistance As Integer = SplitContainer1.Height - SplitContainer1.Panel2MinSize

            If iDistance <= 0 Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then
                    oXPTrace.Monitor("NEU_SetMinSizeUnten", _
                                     "der untere Bereich ist zu groß!")

                End If
            Else

                ' Panel1MinSize is lowered first so the new distance isn't below the upper panel's
                ' minimum when it is assigned.
                If iDistance < SplitContainer1.Panel1MinSize Then
                    SplitContainer1.Panel1MinSize = iDistance
                End If

                SplitContainer1.SplitterDistance = iDistance
            End If
        End If

    End Sub

    ''' <summary>
    ''' returns if we're in "NormalEXE" mode
    ''' </summary>
    Private Function NEU_SetMinSizeOben(ByVal bMaximized As Boolean) As Boolean
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("NEU_SetMinSizeOben", bMaximized.ToString)

        ' Only outside EXE mode is anything changed, and the return value reflects exactly that
        ' condition.
        Dim bRetVal As Boolean = Not bEXE

        If bRetVal Then
            ' More than six visible entries in a non-maximized window allow a 40 px upper panel;
            ' otherwise the upper panel is held to half the container height.
            If miMaxVisible > 6 And Not bMaximized Then
                SplitContainer1.Panel1MinSize = 40

            Else
                ' Changing Panel1MinSize can move the splitter, so the previous distance is
                ' captured and written back if it changed.
                Dim iCorrect As Integer = SplitContainer1.SplitterDistance
                SplitContainer1.Panel1MinSize = SplitContainer1.Height \ 2    ' something likely
                TraceSplitter1V("NEU_SetMinSizeOben", "Panel1MinSize: " & SplitContainer1.Panel1MinSize.ToString)
                If iCorrect <> SplitContainer1.SplitterDistance Then
                    SplitContainer1.SplitterDistance = iCorrect  ' restore
                    TraceSplitter1V("NEU_SetMinSizeOben", "Splitter1 Distance restored")
                End If


            End If
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Limits both panels of SplitContainer2 to one third of its width, then reapplies the previous
    ''' distance through the clamping setter. Example: width 900 gives minimums of 300, so a
    ''' distance of 250 becomes 300. Returns the minimum, or 0 on error.
    ''' </summary>
    Private Function NEU_SetMinSizeInnerhalbVonOben() As Integer
        Dim iMinSize As Integer = 0
        Dim boResizeStarted As Boolean = False
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Funktion) Then oXPTrace.Monitor("NEU_SetMinSizeIvOben")

            Dim iHorizontalDistance As Integer = SplitContainer2.SplitterDistance

            ' Only the call that set bResizing clears it in Finally, so a nested call doesn't end
            ' an outer resize early.
            If Not mMerkwerte.bResizing Then
                boResizeStarted = True
                mMerkwerte.bResizing = True
            End If

            SplitContainer2.Panel1MinSize = SplitContainer2.Width \ 3
            SplitContainer2.Panel2MinSize = SplitContainer2.Panel1MinSize

            NEU_SetSplitterDistance2(iHorizontalDistance)

            If oXPTrace.RADebugFlag(XPtraceSysDebug.FunktionEnde) Then oXPTrace.Monitor("NEU_SetMinSizeIvOben")
            iMinSize = SplitContainer2.Panel1MinSize

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("NEU_SetMinSizeIvOben", "Err", ex.Message)
            iMinSize = 0
        Finally
            If boResizeStarted Then mMerkwerte.bResizing = False
        End Try
        Return iMinSize
    End Function

    ''' <summary>
    ''' Trace helper that does nothing without oXPTrace or its debug flag. It uses the
    ''' three-argument Monitor only when a third text is given.
    ''' </summary>
    Private Sub TraceSplitter1V(ByVal sText1 As String, _
                                ByVal sText2 As String, _
                                Optional ByVal sText3 As String = Nothing)
        If Me.oXPTrace IsNot Nothing Then
            If oXPTrace.RADebugFlag Then
                If sText3 Is Nothing Then
                    oXPTrace.Monitor(sText1, sText2)
                Else
                    oXPTrace.Monitor(sText1, sText2, sText3)
                End If
            End If
        End If
    End Sub

    Private Sub TraceSplitter2H(ByVal sText1 As String, _
                                ByVal sText2 As String)
        If Me.oXPTrace IsNot Nothing Then _
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor(sText1, sText2)
    End Sub

    ''' <summary>
    ''' Clamps the distance into [Panel1MinSize, Width - Panel2MinSize] before assigning. Because
    ''' the parameter is ByRef, the caller's variable also receives the corrected value. Example:
    ''' width 900 with both minimums 300 turns 700 into 600.
    ''' </summary>
    Private Sub NEU_SetSplitterDistance2(ByRef iDist As Int32)
        If iDist < SplitContainer2.Panel1MinSize Then
            iDist = SplitContainer2.Panel1MinSize
            TraceSplitter2H("NEU_SetSplDist2", "iDist korr1:" & iDist.ToString)
        ElseIf iDist > SplitContainer2.Width - SplitContainer2.Panel2MinSize Then
            iDist = SplitContainer2.Width - SplitContainer2.Panel2MinSize
            TraceSplitter2H("NEU_SetSplDist2", "iDist korr2:" & iDist.ToString)
        Else
            TraceSplitter2H("NEU_SetSplDist2", "iDist orig:" & iDist.ToString)
        End If

        Try
            SplitContainer2.SplitterDistance = iDist
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("NEU_SetSplDist2", "Err", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every move recentres the file-number control. Outside insert mode it also starts
    ''' tmrNotariatImport with a 500 ms interval.
    ''' </summary>
    Private Sub NEU_SplitContainer1_SplitterMoved(ByVal sender As System.Object, _
                                                  ByVal e As SplitterEventArgs) _
                                                  Handles SplitContainer1.SplitterMoved
        NEU_ZentriereAktencontrol()

        If mMerkwerte.iSplitDistV_InsertMode = 0 Then
            tmrNotariatImport.Interval = 500
            tmrNotariatImport.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stores the current lower-panel height as the maximized or the normal value, according to the
    ''' actual WindowState. When maximized, it is stored only if the container height differs from
    ''' iReferenceHeightNorm; otherwise the move is treated as ill-timed and only traced. Nothing is
    ''' stored while bResizing is set.
    ''' </summary>
    Private Sub NEU_Handle_SplitContainer1_SplitterMoved()
        With mMerkwerte

            If Not .bResizing Then

                If WindowState = FormWindowState.Maximized Then
                    'geht überhaupt!
                    If .iReferenceHeightNorm <> SplitContainer1.Height Then
                        .iSplitDistV_Max = NEU_GetSplitDistV()
                        TraceSplitter1V("iSplitDistV_Max", "changed1: " & .iSplitDistV_Max.ToString)
                    Else
                        TraceSplitter1V("iSplitDistV_Max", "SplitterMoved at wrong time!")
                    End If
                Else
                    .iSplitDistV_Norm = NEU_GetSplitDistV()
                End If
            Else
                TraceSplitter1V("SplitCont1_SplitterMoved", "while resize!")
            End If
        End With
    End Sub

    Private Function NEU_GetSplitDistV() As Integer
        TraceSplitter1V("NEU_GetSplitDistV", "Dist: " & SplitContainer1.SplitterDistance.ToString, "Spl1_Height: " & SplitContainer1.Height.ToString)
        ' The inverse of NEU_SetDistanceV: the lower-panel height measured from the bottom, e.g.
        ' height 600 minus distance 450 gives 150.
        Return SplitContainer1.Height - SplitContainer1.SplitterDistance
    End Function

    Private Sub NEU_SplitContainer2_SplitterMoved(ByVal sender As System.Object, _
                                                  ByVal e As SplitterEventArgs) _
                                                  Handles SplitContainer2.SplitterMoved
        ' Unlike the vertical handler, this one chooses the normal or maximized slot by
        ' mMerkwerte.AktWState instead of the form's WindowState.
        With mMerkwerte

            If Not .bResizing Then

                'nur bei Resize wird Normal/Max aktualisiert
                If .AktWState = FormWindowState.Maximized Then
                    .iSplitDistH_Max = SplitContainer2.SplitterDistance
                    TraceSplitter2H("iSplitDistH_Max", "changed: " & .iSplitDistH_Max.ToString)
                Else
                    .iSplitDistH_Norm = SplitContainer2.SplitterDistance
                    TraceSplitter2H("iSplitDistH_Norm", "changed: " & .iSplitDistH_Norm.ToString)
                End If
            Else
                TraceSplitter2H("SplitCont2_SplitterMoved", "while resize!")
            End If
        End With
    End Sub

    ''' <summary>
    ''' True only for a six-character entry that starts with A or a, that IstEsDochEherEineDatei
    ''' doesn't classify as a file, and whose last five characters are numeric. On success a
    ''' lowercase "a" is uppercased in the caller's variable. Example: "a12345" returns True and
    ''' becomes "A12345"; "A1234x" returns False.
    ''' </summary>
    Private Function IstEintragMopedKennzeichen(ByRef sEintrag As String) As Boolean
        Dim IstKennzeichen As Boolean = False
        If Not String.IsNullOrEmpty(sEintrag) AndAlso sEintrag.Length = 6 Then
            If sEintrag.ToUpper.StartsWith("A") Then
                If Not IstEsDochEherEineDatei(sEintrag) Then
                    IstKennzeichen = IsNumeric(sEintrag.Substring(1, 5))
                    If IstKennzeichen And sEintrag.StartsWith("a") Then sEintrag = "A" & sEintrag.Substring(1)
                End If
            End If
        End If
        Return IstKennzeichen
    End Function

    Private Sub PruefeObOKfreiSeinDarf()
        If XpListBox1.Visible Then
            ' OK is enabled exactly when the list has entries; while the list is hidden the button
            ' is left as it is.
            XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).Enabled = XpListBox1.Items.Count > 0
        End If
    End Sub

    Private Sub XpListBox1_KeyDown(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.Forms.KeyEventArgs) _
                                    Handles XpListBox1.KeyDown

        If XpListBox1.SelectedItems.Count > 0 Then
            If e.KeyData = Keys.Delete Then

                ' Removes the items from the last selected to the first, because each removal
                ' shrinks SelectedItems and forward indexing would skip items.
                For i As Int32 = XpListBox1.SelectedItems.Count - 1 To 0 Step -1
                    Dim oItem As ListBoxItem = DirectCast(XpListBox1.SelectedItems(i), ListBoxItem)
                    XpListBox1.Items.Remove(oItem)
                Next

                PruefeObOKfreiSeinDarf()
                e.Handled = True
            End If
        End If
    End Sub


    Private Sub XpListBox1_SelectedValueChanged(ByVal sender As Object, _
                                                ByVal e As System.EventArgs) _
                                                Handles XpListBox1.SelectedValueChanged
        Dim iSelected As Int32
        Dim bActive As Boolean
        Try
            ' Without an active control the event is only traced and the menus keep their state.
            If Me.ActiveControl IsNot Nothing Then
                iSelected = XpListBox1.SelectedIndices.Count

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Lst_SelValChang", iSelected.ToString())
                ' With nothing selected, the last preview and file info stay visible. With several
                ' items selected, the preview doesn't change either.
                If iSelected = 0 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Lst_SelValChang", "nichts selektiert")
                    'den letzten Eintrag per x-pointer stehen lassen
                ElseIf iSelected = 1 Then

                    For Each oItem As ListBoxItem In XpListBox1.SelectedItems
                        MakePreview(oItem.Dateiname)
                        TextBox1.Text = GetFileInfoString(oItem.Dateiname)
                    Next
                End If

                ' File info and remove need a selection. Opening also requires non-EXE mode.
                bActive = iSelected > 0
                mnuDateiInfo.Enabled = bActive
                mnuÖffnen.Enabled = bActive And Not bEXE
                mnuEntfernen.Enabled = bActive
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Lst_SelValChang", "absolutely nothing active!")
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("Lst_SelValChang", "ERR", ex.Message)
        End Try
    End Sub

    Private Sub SplitContainer2_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer2.SplitterMoved
        ' Once initialisation is done and the preview is switched off, any other splitter position
        ' is pushed to the full width. The comparison with Width - 4 lets the event raised by that
        ' assignment stop repeating.
        If Not bInit And Not bZeigeVorauswahl AndAlso SplitContainer2.SplitterDistance <> SplitContainer2.Width - 4 Then
            SplitContainer2.SplitterDistance = SplitContainer2.Width
        End If
    End Sub

    ''' <summary>
    ''' Both OK and Cancel run this first. It remembers the root of the current tree selection, then
    ''' calls rm8writeFlexXMLfile(True).
    ''' </summary>
    Private Sub Abschlussarbeiten()
        GetStructurID()

        clsDatenbank.rm8writeFlexXMLfile(True)
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Call Abschlussarbeiten()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Converts each list entry into a result string for myTexte: relative path, pool path
    ''' prepended when it matches, and the entry's prefix in front.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Dim Temp1 As Integer

        Dim mogl, strLong As String

        Dim bStandard As Boolean = True

        Call Abschlussarbeiten()

        For Each oItem As ListBoxItem In XpListBox1.Items

            ' A file name with more than one dot clears bStandard. Since the flag is never set
            ' back inside the loop, that entry and every later one are converted with False.
            If oItem.Dateiname.Contains(".") AndAlso _
                oItem.Dateiname.IndexOf(".") <> oItem.Dateiname.LastIndexOf(".") Then

                bStandard = False
            End If

            strLong = Helper.GetRelativeRAPfad(oItem.Dateiname, bStandard).ToLower

            ' Recognises pool-style paths and makes them absolute. Example without a hyphen:
            ' "d12\d3456" has "\d" at index 3, so mogl is 9-3-2 = 4 "#", and the pattern
            ' "d##\d####" matches. Example with a hyphen: "d12\d345-67" gives 11-3-5 = 3 "#" plus
            ' "-##", and the pattern "d##\d###-##" matches. Paths that don't match stay relative.
            If strLong.StartsWith("d") Then
                Temp1 = strLong.IndexOf("\d")
                If Temp1 > 0 And Temp1 < 5 Then

                    If strLong.Contains("-") Then
                        mogl = StrDup(strLong.Length - Temp1 - 5, "#") & "-##"
                    Else
                        mogl = StrDup(strLong.Length - Temp1 - 2, "#") 'Long ist also kein richtiger Poolpfad
                    End If
                    If strLong Like "d" & StrDup(Temp1 - 1, "#") & "\d" & mogl Then
                        strLong = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & strLong
                    End If
                End If
            End If

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("OKClick", "Datei= " & strLong)

            ' The prefix goes directly in front of the path, e.g. "A12345" followed by the file
            ' path.
            If Not String.IsNullOrEmpty(oItem.Zusatz) Then strLong = oItem.Zusatz & strLong
            myTexte.Add(strLong)
        Next

        ' The file number is saved as the last one used only when at least one text was chosen and
        ' a number was entered.
        If (myTexte.Count > 0) AndAlso (Len(XpAktenNr.Aktennummer) > 0) Then
            Call RARuntime.Instance.RALetzte_Aktennummer_schreiben(XpAktenNr.Aktennummer)
        End If


        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

#Region "Splitter-IO"

    Private Sub SetSplitterDistance(ByVal sIni As String, ByVal sSektion As String, ByVal sEintrag As String)
        ' "NIXX" marks a missing entry so it can be told apart from any stored value. Non-numeric
        ' values are ignored as well.
        Dim sNotFound As String = "NIXX"
        Dim sVal As String
        Try
            sVal = RARuntime.Instance.RAGetProfile(sSektion, sEintrag, sNotFound, sIni)
            If sVal <> sNotFound AndAlso IsNumeric(sVal) Then
                Dim iVal As Int32 = CInt(sVal)
                ' Entries whose name contains "2" go straight to SplitContainer2. All others are
                ' taken as the lower-panel height, stored as the normal value and applied through
                ' NEU_SetDistanceV, which skips them in insert mode.
                If sEintrag.Contains("2") Then
                    SplitContainer2.SplitterDistance = iVal
                Else
                    mMerkwerte.iSplitDistV_Norm = iVal
                    NEU_SetDistanceV(iVal)
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("SetSplitDist", sEintrag, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' After insert mode, restores the saved lower-panel height only if the form height equals the
    ''' saved FormHeight or the window is maximized. The stored value is relative to the bottom, so
    ''' the form heights must agree for it to put the splitter back where it was. A non-numeric
    ''' FormHeight throws in CInt and is only traced.
    ''' </summary>
    Private Sub SetSplitterVafterInsert()
        If bEXE Then Exit Sub
        Dim sIni As String = clsDatenbank.GetTextauswahlINI
        Dim sSektion As String = RARuntime.Instance.RABenutzer.lNummer.ToString()

        Try
            Dim strValue As String = RARuntime.Instance.RAGetProfile(sSektion, "FormHeight", "0", sIni)
            If CInt(strValue) = Me.Height OrElse WindowState = FormWindowState.Maximized Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SetSplVaftInsert", "Höhe gleich oder max'd")

                SetSplitterDistance(sIni, sSektion, "SplitterVDistance")
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SetSplVaftInsert", "Höhe geändert")
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("SetSplVaftInsert", "Fehler", ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' bLesen True loads the user's settings and False saves them. Sizes are applied before
    ''' splitters on load, because the vertical splitter value is converted using the current
    ''' container height.
    ''' </summary>
    Private Sub BenutzerWerteVerwalten(ByVal bLesen As Boolean)

        Try

            Dim sIni As String = clsDatenbank.GetTextauswahlINI
            Dim sSektion As String = RARuntime.Instance.RABenutzer.lNummer.ToString()
            Dim iFormWidth, iFormHeight As Integer

            If bLesen Then

                ' Val yields 0 for unreadable text, which the lower bound turns into 3. Values
                ' above 10 are kept and only traced.
                miMaxVisible = CInt(Val(RARuntime.Instance.RAGetProfile(sSektion, "MaxEntries", "10", sIni)))
                If miMaxVisible < 3 Then
                    miMaxVisible = 3
                ElseIf miMaxVisible > 10 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("BenutzerWerteVerw", "MaxEntries CHANGED:" & miMaxVisible.ToString)
                End If

                bZeigeVorauswahl = RARuntime.Instance.RAGetProfileBoolean(sSektion, "mitVorschaufenster", True, sIni)
                bMitDateinamen = RARuntime.Instance.RAGetProfileBoolean(sSektion, "mitDateinamen", False, sIni)
                iFormWidth = CInt(RARuntime.Instance.RAGetProfile(sSektion, "FormWidth", "0", sIni))
                iFormHeight = CInt(RARuntime.Instance.RAGetProfile(sSektion, "FormHeight", "0", sIni))
                ' A stored size smaller than MinimumSize, including the default 0, leaves the
                ' form's size unchanged.
                If iFormWidth >= Me.MinimumSize.Width Then Me.Width = iFormWidth
                If iFormHeight >= Me.MinimumSize.Height Then Me.Height = iFormHeight

                SetSplitterDistance(sIni, sSektion, "Splitter2Distance")
                If Not bEXE Then
                    SetSplitterDistance(sIni, sSektion, "SplitterVDistance")
                    NEU_SetMinSizeOben(False)
                End If

                miWindowsState = CType(CInt(RARuntime.Instance.RAGetProfile(sSektion, "FormState", _
                                                                       CInt(FormWindowState.Maximized).ToString(), sIni)), System.Windows.Forms.FormWindowState)

                mMerkwerte.iSplitDistH_Max = CInt(Val(RARuntime.Instance.RAGetProfile(sSektion, "Splitter2DistMax", "0", sIni)))
                ' This traces the maximized vertical value held before the stored one is loaded on
                ' the next line.
                TraceSplitter1V("iSplitDistV_Max", "changed2: " & mMerkwerte.iSplitDistV_Max.ToString)
                mMerkwerte.iSplitDistV_Max = CInt(Val(RARuntime.Instance.RAGetProfile(sSektion, "SplitterVDistMax", "0", sIni)))

                If miWindowsState <> WindowState Then
                    WindowState = miWindowsState
                End If

                ' Immer auf true gesetzt ...
                ' kritisch bei windowsstate, der auf maximized steht, weil sich ansonsten der vorherige splitterwert überschreibt.
                MitVorschaufensterToolStripMenuItem.Checked = True
                ' With the preview switched off, ZeigeVorauswahl_Click is run so the setting takes
                ' effect through the same handler as the menu command.
                If Not bZeigeVorauswahl Then
                    ZeigeVorauswahl_Click(Nothing, New System.EventArgs())
                End If

                ' The greeting-formula setting is read only when this parameter check passes. It
                ' is written back only when miMitGrussformeln isn't -1.
                If Helper.AufParameterAktiv(20007, 0) Then
                    miMitGrussformeln = CInt(RARuntime.Instance.RAGetProfile(sSektion, "mitGrussformeln", "1", sIni))
                End If

            Else


                Helper.SetIniEntryFromFile(sSektion, "MaxEntries", miMaxVisible.ToString(), sIni)

                Helper.SetIniEntryFromFileB(sSektion, "mitVorschaufenster", bZeigeVorauswahl, sIni)
                Helper.SetIniEntryFromFileB(sSektion, "mitDateinamen", bMitDateinamen, sIni)


                ' Batch auf Helper umgestellt

                If Not WindowState = FormWindowState.Maximized Then
                    Helper.SetIniEntryFromFile(sSektion, "FormWidth", Me.Width.ToString, sIni)
                    Helper.SetIniEntryFromFile(sSektion, "FormHeight", Me.Height.ToString, sIni)
                    Helper.SetIniEntryFromFile(sSektion, "Splitter2Distance", SplitContainer2.SplitterDistance.ToString, sIni)
                    If Not bEXE Then Helper.SetIniEntryFromFile(sSektion, "SplitterVDistance", NEU_GetSplitDistV.ToString, sIni)

                    If mMerkwerte.iSplitDistH_Max > 0 Then Helper.SetIniEntryFromFile(sSektion, "Splitter2DistMax", mMerkwerte.iSplitDistH_Max.ToString, sIni)
                    If Not bEXE AndAlso mMerkwerte.iSplitDistV_Max > 0 Then _
                        Helper.SetIniEntryFromFile(sSektion, "SplitterVDistMax", mMerkwerte.iSplitDistV_Max.ToString, sIni)

                Else
                    'Window ist maximized
                    Helper.SetIniEntryFromFile(sSektion, "Splitter2DistMax", SplitContainer2.SplitterDistance.ToString, sIni)
                    With mMerkwerte
                        If Not bEXE Then Helper.SetIniEntryFromFile(sSektion, "SplitterVDistMax", NEU_GetSplitDistV.ToString, sIni)

                        If .iBreite > 0 Then Helper.SetIniEntryFromFile(sSektion, "FormWidth", .iBreite.ToString, sIni)
                        If .iHoehe > 0 Then Helper.SetIniEntryFromFile(sSektion, "FormHeight", .iHoehe.ToString, sIni)

                        If .iSplitDistH_Norm > 0 Then Helper.SetIniEntryFromFile(sSektion, "Splitter2Distance", .iSplitDistH_Norm.ToString, sIni)
                        If Not bEXE AndAlso .iSplitDistV_Norm > 0 Then _
                            Helper.SetIniEntryFromFile(sSektion, "SplitterVDistance", .iSplitDistV_Norm.ToString, sIni)
                    End With
                End If

                ' The window state is saved as its integer value and read back on load with
                ' Maximized as the default.
                Helper.SetIniEntryFromFile(sSektion, "FormState", CInt(Me.WindowState).ToString, sIni)

                If miMitGrussformeln <> -1 Then
                    Helper.SetIniEntryFromFile(sSektion, "mitGrussformeln", miMitGrussformeln.ToString, sIni)
                End If

            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Debugging) Then oXPTrace.Monitor("BenutzerWerteVerw", "Fehler", ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Climbs from the selected node to its tree root and keeps the root's Name. With no selection,
    ''' sSelStructurID keeps its previous value.
    ''' </summary>
    Private Sub GetStructurID()
        Dim node As TreeNode

        If TreeView1.SelectedNode IsNot Nothing Then
            node = TreeView1.SelectedNode
            While node.Parent IsNot Nothing
                node = node.Parent
            End While
            sSelStructurID = node.Name
        End If
    End Sub

    ''' <summary>
    ''' Works only when Helper.HauptmenueGestartet is set. It passes Ctrl+Alt+F1 to RA_Keys with
    ''' group "32word" when bWord is set, "Writer" when bLibre is set, and Nothing otherwise.
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        If Not Helper.HauptmenueGestartet Then Exit Sub

        Dim keyhandler As New RAclsRAKeys(), strGroupname As String = Nothing
        If bWord Then
            strGroupname = "32word"
        ElseIf bLibre Then
            strGroupname = "Writer"
        End If

        keyhandler.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), strGroupname)
    End Sub

    Private Sub mnuDateiInfo_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) _
                                   Handles mnuDateiInfo.Click
        Dim frmInf As frmDateiInfo

        If XpListBox1.SelectedItems IsNot Nothing Then

            ' Opens one non-modal info window per selected item. OnCenterForm is raised before
            ' Show so a listener can position each window.
            For Each oItem As ListBoxItem In XpListBox1.SelectedItems
                frmInf = New frmDateiInfo(Icon)
                RaiseEvent OnCenterForm(Me, New CenterFormEventArgs(frmInf))

                frmInf.DateiName = oItem.Dateiname
                frmInf.Show()
            Next
        End If
    End Sub

    Private Sub mnuEntfernen_Click(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) _
                                   Handles mnuEntfernen.Click
        ' Reuses the Delete-key handling, so removal, the OK-button update and the selection check
        ' behave the same as pressing Delete.
        XpListBox1_KeyDown(sender, _
                           New KeyEventArgs(Keys.Delete))
    End Sub
End Class
End Namespace
