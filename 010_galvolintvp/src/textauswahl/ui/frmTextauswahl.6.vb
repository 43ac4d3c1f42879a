' Handles this form's layout, its timers, the file-number field and the creation of new text-tree
' entries. Resize switches the vertical splitter between a maximized and a normal layout, keeping
' the previous window state in mMerkwerte. Shown starts a background thread. Timer1 finishes a
' deferred label edit or preview load, and Timer2 either closes the dialog or starts a drag.
' EinfuegenRichtig and EinfuegenTexteAusOrdnerOderMaske read the entry kind and file from global
' gbl fields, which frmInsert leaves behind or which the keyboard and mask paths set. They write
' the structure through clsDatenbank, mirror it in TreeView1 and reload oStructurTable, while
' mbStrukturWirdAktualisiert is set around each call.
Option Explicit On
Imports System.Threading
Imports Selvolio.Windows.Drawing
Imports talrevik.business.stammdaten.ui
Imports talrevik.business.stammdaten
Imports talrevik.business.documentmanager
Imports talrevik.central.global.definitions
Imports System.Web
Imports talrevik.business.windowsdatamanager
Imports Selvolio.Office.Druckdateien.clsDruckdateien
Imports galvolin.common.contracts
Imports Selvolio.Office.Druckdateien
Imports Selvolio.Central.Ui.Dialogs
Imports Selvolio.Central.Documents.Channels

Namespace textauswahl.ui
Partial Friend Class frmTextauswahl

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tells apart three cases: a change into maximized, a change back out of maximized, and an
    ''' ordinary resize in the normal state. mMerkwerte.AktWState holds the last seen state, so the
    ''' splitter layout is applied again only on a change of state and not on every resize event.
    ''' </summary>
    Private Sub Textauswahl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize


        With mMerkwerte

            If Me.WindowState = FormWindowState.Maximized Then
                'maximiert?
                If .AktWState <> FormWindowState.Maximized Then
                    'wurde grade maximiert 
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Textwahl_Resize", "change to Max")
                    End If
                    ' bResizing is True exactly while the splitter and the preview are being
                    ' repositioned, and it is cleared at the end of the branch.
                    .bResizing = True
                    .AktWState = FormWindowState.Maximized

                    ' A splitter distance is applied only when NEU_SetMinSizeOben returns True.
                    ' The stored maximized distance is preferred, then the normal distance. When
                    ' neither is positive, nothing is set and only a trace entry is written.
                    If NEU_SetMinSizeOben(True) Then
                        If .iSplitDistV_Max > 0 Then
                            TraceSplitter1V("Textwahl_Resize", "set iSplitDistV_Max", .iSplitDistV_Max.ToString)
                            Me.NEU_SetDistanceV(.iSplitDistV_Max, False)
                        ElseIf .iSplitDistV_Norm > 0 Then
                            TraceSplitter1V("Textwahl_Resize", "set iSplitDistV_Norm", Nothing)
                            Me.NEU_SetDistanceV(.iSplitDistV_Norm, False)
                        Else
                            TraceSplitter1V("Textwahl_Resize", "iSplitDistV_???", Nothing)
                        End If
                    End If
                    ' The preview is repositioned for the maximized layout even when no splitter
                    ' distance could be applied.
                    VorschauPositionieren(True)
                    .bResizing = False
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Textwahl_Resize", "changed to Max")
                    End If
                End If
            Else
                'da passiert ja wohl mehr als nur Divider verstellen?
                .iReferenceHeightNorm = Me.SplitContainer1.Height
                TraceSplitter1V("Textwahl_Resize", "RefHeight: " & .iReferenceHeightNorm.ToString, Nothing)


                ' On leaving maximized, a stored insert-mode distance takes precedence over the
                ' normal distance. The second argument to NEU_SetDistanceV is True only for the
                ' insert-mode distance.
                If .AktWState = FormWindowState.Maximized Then
                    'ab sofort normal
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Textwahl_Resize", "change to Normal")
                    End If
                    .bResizing = True
                    .AktWState = FormWindowState.Normal
                    If NEU_SetMinSizeOben(False) Then
                        If .iSplitDistV_InsertMode > 0 Then
                            Me.NEU_SetDistanceV(.iSplitDistV_InsertMode, True)
                        Else
                            Me.NEU_SetDistanceV(.iSplitDistV_Norm, False)
                        End If
                    End If
                    VorschauPositionieren(False)
                    .bResizing = False
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Textwahl_Resize", "changed to Normal")
                    End If
                Else

                    ' An ordinary resize in the normal state only records the form size. The
                    ' minimum panel size of SplitContainer2 is recomputed only while Panel2 is
                    ' visible; with Panel2 collapsed it is stored as 0.
                    .iHoehe = Me.Height
                    .iBreite = Me.Width
                    If SplitContainer2.Panel2Collapsed = False Then
                        .iSplitContainer2PanelMinSize = NEU_SetMinSizeInnerhalbVonOben()
                    Else
                        .iSplitContainer2PanelMinSize = 0
                    End If

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs PruefeAufNeueLiefertexteNEU on its own thread so the form stays responsive.
    ''' IsBackground = True lets the process end without waiting for that thread after the form
    ''' closes.
    ''' </summary>
    Private Sub Textauswahl_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("Shown", sAufrufInstanz)
        End If
        oTestThread = New Threading.Thread(New Threading.ThreadStart(AddressOf PruefeAufNeueLiefertexteNEU))
        With oTestThread
            .Name = "PrüfeAufNeueLiefertexte"
            .IsBackground = True
            .Start()
        End With
        If Me.TreeView1.SelectedNode IsNot Nothing Then
            ChangeCaptionInsertFilePosition("Neuer Eintrag hinter " & Me.TreeView1.SelectedNode.Text, False)
        End If

        If XPFraEingabe.Visible Then
            ' When the input frame is visible, the splitter is placed 8 pixels below it; for
            ' example, a frame 120 pixels high gives a distance of 128.
            NEU_SetDistanceV(XPFraEingabe.Height + 8, True)
        End If

        Me.BringToFront()
        Me.Activate()
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Timer1 has two jobs, told apart by its Tag. A string Tag is a deferred request to show the
    ''' preview of oChangedNode. Otherwise the tick completes a label edit of oChangedNode, and
    ''' msLabelEdit holds the label text to compare the edited text against.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim lPos, lStart As Integer
        Dim sOldNummer As String = Nothing

        ' Stopping the timer first makes every tick a one-shot; whoever needs another tick must
        ' start the timer again.
        Timer1.Stop()
        If Timer1.Tag IsNot Nothing AndAlso TypeOf (Timer1.Tag) Is String Then
            'hier soll vorschau angezeigt werden
            Timer1.Tag = Nothing
            ' The preview is loaded only if the node is still set and is a file entry, so a
            ' selection that changed in the meantime is ignored.
            If oChangedNode IsNot Nothing AndAlso Me.IsFileEntry(oChangedNode, True) Then
                Me.LadeTextDateiVorschau("Timer1_Tick")
            End If
            Exit Sub
        End If

        If oChangedNode IsNot Nothing Then
            If msLabelEdit Is Nothing Then
                msLabelEdit = String.Empty
            End If
            If bMitDateinamen Then
                If IsFileEntry(oChangedNode, False) Then
                    ' When file names are shown, file entries read "[file] text", as
                    ' EinfuegenRichtig builds them. For "[abc] Brief", IndexOf("]") is 4, so
                    ' sOldNummer is the first 6 characters, "[abc] ", and msLabelEdit becomes
                    ' "Brief". The +2 covers the bracket and the following blank.
                    If msLabelEdit.StartsWith("[") Then
                        '[abc]abc
                        '[123]456789
                        lPos = msLabelEdit.IndexOf("]")
                        If lPos > 0 Then
                            sOldNummer = msLabelEdit.Substring(0, lPos + 2)
                            msLabelEdit = msLabelEdit.Substring(lPos + 2, msLabelEdit.Length - lPos - 2)
                        End If
                    End If
                End If

            End If
            ' The tables are updated only when the text really changed. A new text that is blank
            ' after trimming is reverted to the old label instead of being saved. Otherwise the
            ' node's position among its siblings is looked up, and then the internal and the
            ' external data tables are updated in that order.
            If oChangedNode.Text <> msLabelEdit Then
                'allgemein namensänderung
                If oChangedNode.Text.Trim.Length = 0 Then
                    'geht eigtl nicht, wird am anfang abgeblockt
                    'wird wohl doch so sein???
                    oChangedNode.Text = msLabelEdit
                Else
                    lStart = GetPositionOfNode(oChangedNode.Parent, oChangedNode)
                    UpdateDataTableIntern(oChangedNode.Name, lStart, oChangedNode.Text, oChangedNode.Parent)
                    UpdateDataTableExtern()
                End If
            End If
            ' The stripped prefix is put back in front of the node text after the update, so the
            ' display keeps its "[file] " form.
            If String.IsNullOrEmpty(sOldNummer) = False Then
                oChangedNode.Text = sOldNummer & oChangedNode.Text
            End If
            ' Clearing oChangedNode and msLabelEdit and switching LabelEdit off ends the edit
            ' cycle; the next edit has to set all three again.
            oChangedNode = Nothing
        End If
        msLabelEdit = Nothing

        TreeView1.LabelEdit = False
    End Sub

    ''' <summary>
    ''' The Interval decides what the tick means. At 6000 ms the dialog is closed with Cancel. At
    ''' any other interval a drag is pending, and it is started only if the left mouse button is
    ''' still held when the timer fires.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Stop()

        If Timer2.Interval = 6000 Then
            'es handelt sich um 6 sek für pings geartete schnittstellenaufrufe

            Try
                If oXPTrace IsNot Nothing Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Timer2_Tick", "Cancel and Close")
                    End If
                End If
                ' DialogResult is set before Close so that a caller waiting on ShowDialog receives
                ' Cancel. An exception from closing is only traced.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            Catch ex As Exception
                If oXPTrace IsNot Nothing Then
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.xpDebugError) Then

                        oXPTrace.Monitor("Timer2_Tick", "Close", ex.Message)
                    End If
                End If
            End Try

        Else
            'es handelt sich um reguläres doppelklick

            If Windows.Forms.Control.MouseButtons = Windows.Forms.MouseButtons.Left Then
                ' The selected node itself is the drag payload, offered with the Move effect only.
                TreeView1.DoDragDrop(TreeView1.SelectedNode, DragDropEffects.Move)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the validation handler first, then acts only when a file is selected. If OK is enabled
    ''' and the field is valid, the OK handler is invoked directly. If OK is enabled but the field
    ''' is not valid, focus goes to OK. If OK is disabled, focus goes to the cancel button.
    ''' </summary>
    Private Sub XpAktenNr_AuswahlErfolgt() Handles XpAktenNr.AuswahlErfolgt
        XpAktenNr_Validating(XpAktenNr, New System.ComponentModel.CancelEventArgs())

        If XpAktenNr.Akte IsNot Nothing Then
            If XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK).Enabled Then
                If XpAktenNr.IsOk Then
                    XpsAbschluss1_ButtonOKClick(Nothing, Nothing)
                Else
                    XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK).Focus()
                End If
            Else
                XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idAbbruch).Focus()
            End If


        End If
    End Sub

    ''' <summary>
    ''' An empty selection only clears the short-info label.
    ''' </summary>
    Private Sub XpAktenNr_AuswahlLeer() Handles XpAktenNr.AuswahlLeer
        Label3.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Label3 shows the file's short info only for a valid file with a non-empty number; every
    ''' other path clears it. When the parameter check is active and FehlendeBerechtigungDokument
    ''' returns a value above 0, the field is cleared and a message is shown. Its title depends on
    ''' bWord, then bKTV, and falls back to mksTitel.
    ''' </summary>
    Private Sub XpAktenNr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles XpAktenNr.Validating
        If XpAktenNr.Akte IsNot Nothing Then
            If XpAktenNr.IsOk Then
                'prüfen auf Berechtigung "Aktenverfügug mit Vertrauensstellung",
                'wenn Parameter 20365 aktiv

                If Helper.AufParameterAktiv(20365, 0) Then
                    Dim oVertrauen As AktenLesenMitVertrauensstellung
                    Dim sTitel As String
                    oVertrauen = New AktenLesenMitVertrauensstellung
                    If oVertrauen.FehlendeBerechtigungDokument(XpAktenNr.Akte.sAktennummer) > 0 Then
                        '"Aktenverfügug mit Vertrauensstellung" ist nicht erlaubt 
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("AktenNr_Validating", "Vertrauen fehlt")
                        End If
                        Label3.Text = String.Empty
                        XpAktenNr.Text = ""
                        If bWord Then
                            sTitel = "SELVOLIO Datenschnittstelle - Hinweis"
                        ElseIf bKTV Then
                            sTitel = "Kanzlei-Textverarbeitung /32BIT"
                        Else
                            sTitel = mksTitel
                        End If
                        Helper.ZeigeRAMsgBox(oVertrauen.ErrorMessageText, True, sTitel)
                        ' Re-enters XpAktenNr_AuswahlErfolgt, which runs this validation again and
                        ' then sets focus or triggers OK according to the field's state after
                        ' clearing.
                        XpAktenNr_AuswahlErfolgt()
                        Exit Sub
                    End If
                End If
                If XpAktenNr.Aktennummer.Length = 0 Then
                    Label3.Text = String.Empty
                Else
                    Label3.Text = XpAktenNr.Akte.sAktenkurzinfo
                End If
            Else
                Label3.Text = String.Empty
            End If
        Else
            Label3.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' The text is traced only when non-empty. Refresh forces a repaint so the status shows between
    ''' the synchronous import steps that call this.
    ''' </summary>
    Public Sub ShowStatus(ByVal StatusText As String)
        If oXPTrace.RADebugFlag AndAlso Len(StatusText) > 0 Then
            oXPTrace.Monitor("Status:", StatusText)
        End If
        XpsAbschluss1.StatusText = StatusText
        XpsAbschluss1.Refresh()
    End Sub

    Private Sub Importieren_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MsgBox("Aufruf Importieren_Click nicht unterstützt", MsgBoxStyle.OkOnly)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Passes the request on through OnCenterForm. The same event is raised before each frmInsert
    ''' dialog is shown, so listeners can position it.
    ''' </summary>
    Friend Sub CenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)
        RaiseEvent OnCenterForm(sender, e)
    End Sub

    ''' <summary>
    ''' Serves both "new entry" menu items. mbStrukturWirdAktualisiert is True only while
    ''' EinfuegenRichtig runs, the insert mode is set to general first, and the returned file name
    ''' is ignored.
    ''' </summary>
    Private Sub NeuToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NeuToolStripMenuItem.Click, NeuerBaumeintragToolStripMenuItem.Click
        If AenderungNichtMoeglich(Nothing) Then Exit Sub
        mbStrukturWirdAktualisiert = True
        glEinfuegeModus = InsertModus.IM_NeuAllgemein
        EinfuegenRichtig(False)

        mbStrukturWirdAktualisiert = False

    End Sub

    ''' <summary>
    ''' Inserts a new entry directly below the selected node and returns the file name of the new
    ''' entry, or an empty string when it stops early. The steps are: refuse special nodes, note the
    ''' next sibling, get the kind from frmInsert or the keyboard path, compute the database
    ''' position, insert both the database row and the tree node, reload the structure table, and
    ''' finally remove a folder-info node that the insert replaced.
    ''' </summary>
    Private Function EinfuegenRichtig(Optional ByVal vbUseDateiZumEinfuegen As Boolean = False) As String
        Dim oNewNode, oParentNode As TreeNode
        Dim sID As String
        Dim sParentID, sNextID As String
        Dim lPos, lNewPosition As Integer
        Dim DateiZuNeuAnlegen As String = String.Empty
        Dim bOrdnerinfoBetroffen As Boolean
        Dim oOldNode As TreeNode
        Try

            Dim oTreeNode As TreeNode
            oTreeNode = TreeView1.SelectedNode
            If oTreeNode Is Nothing Then Return DateiZuNeuAnlegen

            sID = oTreeNode.Name
            ' Author texts, standard texts, ids containing "NEU", marker nodes and
            ' greeting-formula nodes all end without an insert; only the "NEU" case shows its
            ' message here.
            If IsAutorentext(oTreeNode, True) Then Return DateiZuNeuAnlegen
            If IsStandardtexte(oTreeNode, True) Then Return DateiZuNeuAnlegen
            If sID.Contains("NEU") Then
                MsgBox("Unter dem Lieferordner für Textbausteine" & vbCr &
                              "dürfen keine eigenen Einträge erstellt werden.", MsgBoxStyle.Information, mksTitel)
                Return DateiZuNeuAnlegen
            End If
            If IsKennzeichen(oTreeNode, True) Then Return DateiZuNeuAnlegen

            If IsNodeGrussformel(sID, "new") Then Return DateiZuNeuAnlegen
            ' A non-zero MutterID from WennOrdnerinhaltMutterID marks the selection as folder
            ' content. With zero, a non-numeric node name stops the insert, because the name is
            ' used as a database id below.
            Dim MutterID As Integer = WennOrdnerinhaltMutterID(sID)
            If MutterID = 0 Then
                'then it is real root's subroot
                If Not IsNumeric(sID) Then
                    'hier kann passieren, dass irgend ein blödsinn kommt
                    oTreeNode = Nothing
                    Return DateiZuNeuAnlegen
                End If
            End If

            sNextID = String.Empty
            gblBetweenDown = String.Empty
            ' Names longer than 8 characters lose their last 8 characters to give the sibling's
            ' id; for example, "123456789012" becomes "1234". The neighbours' texts are kept in
            ' gblBetweenDown and gblBetweenUp.
            If oTreeNode.NextNode IsNot Nothing Then
                lNewPosition = Len(oTreeNode.NextNode.Name)
                If lNewPosition > 8 Then
                    sNextID = Strings.Left(oTreeNode.NextNode.Name, Len(oTreeNode.NextNode.Name) - 8)
                Else
                    sNextID = oTreeNode.NextNode.Name
                End If
                gblBetweenDown = oTreeNode.NextNode.Text
            Else
                'komisch: wenn vor ordnerinfo was eingefügt wird
                'gilt anschließend Info als next und nicht als parent
                If oTreeNode.ImageKey = IMAGE_INFO AndAlso MutterID = 0 Then
                    Try
                        oParentNode = oTreeNode.Parent
                        If oParentNode IsNot Nothing AndAlso oParentNode.Nodes.Count = 1 Then
                            'alles klar
                            bOrdnerinfoBetroffen = IstEsOrdnerInfo(oTreeNode.Text, oParentNode.Text)
                        End If
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.xpDebugError) Then
                            oXPTrace.Monitor("EinfuegRichtig", "Info", ex.Message)
                        End If
                    End Try
                    oParentNode = Nothing
                End If
            End If
            gblBetweenUp = oTreeNode.Text

            ' Without a keyboard file, frmInsert is shown modally, and an empty gblEintragsArt
            ' afterwards means the user cancelled. The keyboard path instead fixes the kind to a
            ' leaf, takes the file from msDateiZumEinfuegen and takes the trimmed description from
            ' txtBezeichnung.
            If vbUseDateiZumEinfuegen = False Then
                Using oFrmSel As New frmInsert(bDocx, bWord, Me.Name, bLibre, Me.RaHelpProvider1.HelpNamespace)
                    RaiseEvent OnCenterForm(Me, New CenterFormEventArgs(oFrmSel))
                    oFrmSel.Icon = Me.Icon
                    oFrmSel.ShowDialog()
                End Using
                Helper.WriteHwndForm(Me.Handle, "HWnd")

                If gblEintragsArt = "" Then
                    Return DateiZuNeuAnlegen
                End If
            Else    'Menüpunkt "Mustertext über die Tastatur
                gblEintragsArt = IMAGE_LEAF
                gblFilename = msDateiZumEinfuegen
                gblBezeichnung = Trim(txtBezeichnung.Text)
            End If

            DateiZuNeuAnlegen = gblFilename

            ' With MutterID zero, the parent comes from the database. Without a next sibling, the
            ' position is the selected entry's position + 1, so 3 becomes 4. Otherwise the new
            ' entry takes the next sibling's position, and IncrementPosition shifts that sibling
            ' and its followers. Folder content always starts at position 1 and marks the folder
            ' info as affected.
            If MutterID = 0 Then   'Muster !!!!
                MutterID = clsDatenbank.GetMutterID(sID)
                If sNextID = "" Then
                    lNewPosition = clsDatenbank.GetPosInEbene(sID)
                    lNewPosition += 1
                Else
                    lNewPosition = clsDatenbank.GetPosInEbene(sNextID)
                    Call clsDatenbank.IncrementPosition(MutterID, lNewPosition)
                End If
            Else
                bOrdnerinfoBetroffen = True
                lNewPosition = 1
            End If

            ' There are three kinds: info, folder, and anything else as a file leaf. Each is first
            ' inserted in the database, the returned id becomes the node key, and the node is
            ' placed at Index + 1, directly below the selection, at root level when there is no
            ' parent.
            If gblEintragsArt = IMAGE_INFO Then
                sParentID = clsDatenbank.InsertNewStruct(MutterID, lNewPosition, gblBezeichnung, IMAGE_INFO, 0, False)
                oParentNode = oTreeNode.Parent
                lPos = oTreeNode.Index
                If oParentNode IsNot Nothing Then
                    oNewNode = oParentNode.Nodes.Insert(lPos + 1, sParentID.ToString, gblBezeichnung, IMAGE_INFO, IMAGE_INFO)
                Else
                    oNewNode = TreeView1.Nodes.Insert(lPos + 1, sParentID.ToString, gblBezeichnung, IMAGE_INFO, IMAGE_INFO)
                End If
            ElseIf gblEintragsArt = IMAGE_CLOSED Then
                sParentID = clsDatenbank.InsertNewStruct(MutterID, lNewPosition, gblBezeichnung, IMAGE_CLOSED, 0, False)
                oParentNode = oTreeNode.Parent
                lPos = oTreeNode.Index
                If oParentNode IsNot Nothing Then
                    oNewNode = oParentNode.Nodes.Insert(lPos + 1, sParentID.ToString, gblBezeichnung, IMAGE_CLOSED, IMAGE_CLOSED)
                Else
                    oNewNode = TreeView1.Nodes.Insert(lPos + 1, sParentID.ToString, gblBezeichnung, IMAGE_CLOSED, IMAGE_CLOSED)
                End If

                ' A new folder immediately gets a child info entry at position 1. Tag "1" is the
                ' child count, in the same form that is set below. oNewNode then points to that
                ' info child, so it is the node that gets selected.
                sNextID = clsDatenbank.InsertNewStruct(sParentID, 1, mks_OrdnerInfoText, IMAGE_INFO, 0, False)
                Dim oNode As TreeNode
                oNode = oNewNode.Nodes.Add(sNextID.ToString, mks_OrdnerInfoText, IMAGE_INFO, IMAGE_INFO)
                oNewNode.Tag = "1"
                oNewNode.Expand()
                oNewNode = oNode
            Else
                ' The path is cut off before the file is registered, and Math.Abs turns the
                ' returned id into a positive file id, so -42 becomes 42. Tag always carries
                ' "[file] ", while the display text carries it only when the file-name menu item
                ' is checked.
                gblFilename = SchneidePfadAb(gblFilename)
                Dim lFileID As Integer
                lFileID = Math.Abs(clsDatenbank.InsertFile(gblFilename, 0))
                sNextID = clsDatenbank.InsertNewStruct(MutterID, lNewPosition, gblBezeichnung, IMAGE_LEAF, lFileID, False)
                oParentNode = oTreeNode.Parent
                lPos = oTreeNode.Index
                Dim sBez As String
                sBez = gblBezeichnung
                If MitDateinamenToolStripMenuItem.Checked Then
                    sBez = "[" & gblFilename & "] " & sBez
                End If
                If oParentNode IsNot Nothing Then
                    oNewNode = oParentNode.Nodes.Insert(lPos + 1, sNextID.ToString, sBez, IMAGE_LEAF, IMAGE_LEAF)
                Else
                    oNewNode = TreeView1.Nodes.Insert(lPos + 1, sNextID.ToString, sBez, IMAGE_LEAF, IMAGE_LEAF)
                End If
                oNewNode.Tag = "[" & gblFilename & "] "
            End If

            ' The cached structure table is reloaded after every insert so that later position
            ' lookups see the new row.
            oStructurTable.Rows.Clear()
            oStructurTable = clsDatenbank.GetStructureTable()

            If oNewNode IsNot Nothing Then
                oNewNode.TreeView.SelectedNode = oNewNode
            End If
            oNewNode = Nothing

            ' The replaced info node is removed and the parent's Tag is set to its remaining child
            ' count. For example, a folder that held only its info node holds two children after
            ' the insert and gets Tag "1" after the removal.
            If bOrdnerinfoBetroffen AndAlso oTreeNode IsNot Nothing Then

                If oTreeNode.Parent IsNot Nothing Then
                    oOldNode = oTreeNode.Parent
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("EinfuegRichtig", "TagVorher:" & oOldNode.Tag.ToString)
                    End If

                    TreeView1.Nodes.Remove(oTreeNode)
                    oOldNode.Tag = oOldNode.Nodes.Count.ToString
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("EinfuegRichtig", "TagNachher:" & oOldNode.Tag.ToString)
                    End If
                End If
                oTreeNode = Nothing
            End If

        Catch ex As Exception
            ' On an error, DateiZuNeuAnlegen may already hold gblFilename, and it is still
            ' returned after GenerateError.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpDebugError) Then
                oXPTrace.Monitor("EinfuegRichtig", "Fehler", ex.Message, ex.StackTrace)
            End If
            GenerateError("EinfügenR")
        End Try
        Return DateiZuNeuAnlegen

    End Function

    ''' <summary>
    ''' A node counts as folder info when its text equals mks_OrdnerInfoText or its parent's text.
    ''' If the parent's name contains no blank, a case-insensitive match after removing blanks from
    ''' the entry also counts: parent "Vertraege" matches "Ver traege", while parent "Neue Texte"
    ''' needs an exact match. A root node matches only the constant.
    ''' </summary>
    Protected Function IstEsOrdnerInfo(ByRef oNode As TreeNode) As Boolean
        Dim bIsinfo As Boolean = False
        Dim sOhneLeer, sBez, sOrdnerName As String

        sBez = oNode.Text
        If sBez = mks_OrdnerInfoText Then
            bIsinfo = True
        Else
            If oNode.Parent IsNot Nothing Then
                sOrdnerName = oNode.Parent.Text
                If sBez = sOrdnerName Then
                    bIsinfo = True

                Else
                    If InStr(sOrdnerName, " ") = 0 Then
                        'der name enthaelt kein leerzeichen, dann pruefe moeglichkeit mit leerzeichen
                        sOhneLeer = LCase(Replace(sBez, " ", ""))
                        If LCase(sOrdnerName) = sOhneLeer Then
                            bIsinfo = True
                        End If

                    End If
                End If

            End If
        End If
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("IstEsOrdnerInfo", sBez)
        End If

        Return bIsinfo


    End Function
    ''' <summary>
    ''' Applies the same three rules to plain strings, for callers that have no node whose parent
    ''' could be read.
    ''' </summary>
    Protected Function IstEsOrdnerInfo(sEintrag As String, sOrdnerName As String) As Boolean
        Dim bIsinfo As Boolean = False
        Dim sOhneLeer As String


        If sEintrag = mks_OrdnerInfoText Then
            bIsinfo = True
        ElseIf sEintrag = sOrdnerName Then
            bIsinfo = True
        Else

            If InStr(sOrdnerName, " ") = 0 Then
                'der name enthaelt kein leerzeichen, dann pruefe moeglichkeit mit leerzeichen
                sOhneLeer = LCase(Replace(sEintrag, " ", ""))
                If LCase(sOrdnerName) = sOhneLeer Then
                    bIsinfo = True
                End If
            End If


        End If
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("IstEsOrdnerInfo", sOrdnerName, sEintrag)
        End If
        Return bIsinfo

    End Function

    ''' <summary>
    ''' Refuses when nothing is selected, for greeting-formula nodes, and when
    ''' AenderungNichtMoeglich blocks changes. The import runs in mask mode with
    ''' mbStrukturWirdAktualisiert set around it.
    ''' </summary>
    Private Sub MaskeImportierenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MaskeImportierenToolStripMenuItem.Click
        Dim oTreeNode As TreeNode

        oTreeNode = TreeView1.SelectedNode
        If oTreeNode Is Nothing Then Exit Sub
        If IsNodeGrussformel(oTreeNode.Name, "import") Then Exit Sub
        If AenderungNichtMoeglich(Nothing) Then Exit Sub

        mbStrukturWirdAktualisiert = True
        EinfuegenTexteAusOrdnerOderMaske(False, String.Empty)
        mbStrukturWirdAktualisiert = False
    End Sub

    ''' <summary>
    ''' Imports a whole folder or mask as a new folder structure. Without vsNotariatsmaske, the
    ''' position comes from the selected node and the source from frmInsert. With it, a folder named
    ''' "Notariat" is created at the top level, with sVorIDs -2. The tree is cleared, filled through
    ''' FillNextNext, written back, reread and rebuilt.
    ''' </summary>
    Private Sub EinfuegenTexteAusOrdnerOderMaske(ByVal vbOrdner As Boolean, ByVal vsNotariatsmaske As String)
        Dim oTreeNode As TreeNode

        Dim sCommand, sDummy, sDateiname, sVerzeichnis As String
        Dim bFlag As Integer
        Dim sSelectedIDs As String
        Dim sBezeichnung As String = Nothing
        Dim sVorIDs As String = Nothing
        Dim sNeueOrdnerIDs As String = Nothing
        Dim lNextID As Integer
        Dim lParent As Integer
        Dim sQuellverzeichnis As String
        Dim lTyp As Integer
        Dim nDateien As Integer
        Dim sDeleteID As String = Nothing
        Dim seqID As Integer
        Dim neueMutterID As Integer

        Try

            If Len(vsNotariatsmaske) = 0 Then
                oTreeNode = TreeView1.SelectedNode
                If oTreeNode Is Nothing Then Exit Sub
                sDeleteID = oTreeNode.Name
                gblBetweenDown = String.Empty
                gblBetweenUp = oTreeNode.Text


                sSelectedIDs = oTreeNode.Name
                sBezeichnung = String.Empty

                If oTreeNode.NextNode IsNot Nothing Then
                    'it is not last element
                    sBezeichnung = oTreeNode.NextNode.Name
                    lTyp = Len(sBezeichnung)
                    If lTyp > 8 Then
                        sBezeichnung = Strings.Left(sBezeichnung, lTyp - 8)
                    End If
                    gblBetweenDown = oTreeNode.NextNode.Text
                End If

                ' Builds a chain of the node's name followed by each ancestor's name, separated by
                ' "|", for example "17|5|1".
                oTreeNode = TreeView1.Nodes(sDeleteID)
                While oTreeNode IsNot Nothing
                    oTreeNode = oTreeNode.Parent
                    If oTreeNode IsNot Nothing Then
                        sDeleteID = sDeleteID & "|" & oTreeNode.Name
                    End If
                End While
                oTreeNode = Nothing
                If vbOrdner Then
                    glEinfuegeModus = InsertModus.IM_Ordner
                Else
                    glEinfuegeModus = InsertModus.IM_Maske

                End If

                Using oFrmSel As New frmInsert(bDocx, bWord, Me.Name, bLibre, Me.RaHelpProvider1.HelpNamespace)
                    RaiseEvent OnCenterForm(Me, New CenterFormEventArgs(oFrmSel))
                    oFrmSel.Icon = Me.Icon
                    oFrmSel.ShowDialog()
                End Using
            Else    'Menüpunkt "Notariatsmaske nutzen"
                gblEintragsArt = IMAGE_CLOSED
                gblFilename = vsNotariatsmaske
                sSelectedIDs = "0"  'bedeutet "Oberster Ordner"
                lParent = 0
                gblBezeichnung = "Notariat"
                sVorIDs = CStr(-2)
            End If


            glEinfuegeModus = InsertModus.IM_NeuAllgemein

            ' A dialog that left the kind or the file empty ends the import without a message.
            If Len(gblEintragsArt) = 0 OrElse Len(gblFilename) = 0 Then
                'Fehlentwicklung, wenn gblEintragsArt oder gblFilename unter Win98 aus sfrmInsert1.frm
                'bzw. frmInsert2.frm nicht gefüllt wird, da die entspr. Prozeduren ausgeblendet sind.

                Exit Sub

            End If

            ' Folder mode lists the files through Dir and skips names starting with "zu ", in any
            ' letter case. A leading "+" on the path is dropped first.
            If vbOrdner Then

                'falls sich nachteile ergeben rechtzeitig auch ordner mit leerzeichen anfügen 
                sQuellverzeichnis = gblFilename & "\*"
                If sQuellverzeichnis.StartsWith("+") Then
                    sQuellverzeichnis = Mid(sQuellverzeichnis, 2)
                End If

                sDateiname = Dir(sQuellverzeichnis)

                If Len(sDateiname) = 0 Then
                    MsgBox("Der ausgewählte Ordner enthält keine Dateien." & vbCrLf & "Der Vorgang wird abgebrochen.", MsgBoxStyle.Information, mksTitel)
                    Exit Sub
                End If
                While Len(sDateiname) > 0

                    sDummy = sDateiname
                    ' Each file adds "display name, tab, path, CRLF" to sCommand. The extension is
                    ' cut off. When "- " occurs, the text after it is the display name, and the
                    ' part before it, without blanks and with "Muster" replaced by "ramds",
                    ' becomes the copy target. "Muster 12 - Kaufvertrag.rtf" gives "Kaufvertrag"
                    ' and "ramds12.rtf". A non-zero copy result falls back to the source path.
                    If Not LCase(Strings.Left(sDummy, 3)) = "zu " Then
                        bFlag = InStrRev(sDummy, ".", -1)
                        If bFlag <> 0 Then
                            sDummy = Strings.Left(sDummy, bFlag - 1)
                        End If
                        bFlag = InStr(sDummy, "- ")
                        If bFlag <> 0 Then
                            sVerzeichnis = Strings.Left(sDateiname, bFlag - 1)
                            sDummy = Mid(sDummy, bFlag + 2)
                            sVerzeichnis = Replace(sVerzeichnis, " ", "")
                            sVerzeichnis = Replace(sVerzeichnis, "Muster", "ramds")
                            sVerzeichnis = "D:\RA\TEXT\Mustertexte\" & sVerzeichnis & ".rtf"
                            If BetterFileCopy(gblFilename & "\" & sDateiname, sVerzeichnis) <> 0 Then
                                'this is NEW XP language
                                sVerzeichnis = gblFilename & "\" & sDateiname
                            End If

                        Else
                            sVerzeichnis = gblFilename & "\" & sDateiname
                        End If

                        sCommand = sCommand & sDummy & Chr(9) & sVerzeichnis & vbCrLf

                    End If
                    sDateiname = Dir()
                End While
                MsgBox(sCommand)
            End If

            ' A non-zero selection id places the new folder after the selection, or at the next
            ' sibling's position while shifting the followers. Id zero asks GetLastOberOrdner
            ' instead.
            If Val(sSelectedIDs) <> 0 Then
                lParent = clsDatenbank.GetMutterID(sSelectedIDs)
                If Len(sBezeichnung) = 0 Then
                    lNextID = clsDatenbank.GetPosInEbene(sSelectedIDs)
                    lNextID = lNextID + 1
                Else
                    lNextID = clsDatenbank.GetPosInEbene(sBezeichnung)
                    clsDatenbank.IncrementPosition(lParent, lNextID)
                End If
            Else
                Dim sPos As String
                sPos = lNextID.ToString
                sSelectedIDs = clsDatenbank.GetLastOberOrdner(sPos)
            End If


            sQuellverzeichnis = gblFilename

            ' The form is disabled for the import, but briefly enabled so the cleared tree
            ' repaints. The tree layout is saved before the tree is rebuilt, and DoEvents lets the
            ' status text and the placeholder node appear.
            Me.Enabled = False
            TreeView1.Nodes.Clear()
            Me.Enabled = True
            Me.Refresh()
            Me.Enabled = False
            ShowStatus("Merke Einstellungen...")
            SaveLastTreeOutfit()
            ShowStatus("Import...")
            Application.DoEvents()

            ' The id of the new folder is both the parent passed to FillNextNext and the value
            ' kept in gsLetzterStand at the end.
            seqID = clsDatenbank.InsertNewStructEx(lParent, lNextID, gblBezeichnung, IMAGE_CLOSED, 0, sVorIDs)
            neueMutterID = seqID
            TreeView1.Nodes.Add("@1@", "Dieser Vorgang kann einige Minuten dauern...", IMAGE_INFO)
            Application.DoEvents()
            If Not (bWord And bDocx) Then
                ' Optimierung job 365724, Performance
                ' Die Lieblingsendung muss nur im Fall rtf sichergestellt werden.
                ' Im Word docx Fall wird damit dann die definierte Endung überschriben.
                InitLieblingsEndung(True, True)
            End If
            '[Zu 2284] Import rtf-Datei bei Importordner

            If vbOrdner Then
                ' Folder mode passes the tab-separated list built above, while mask mode passes
                ' the source path itself.
                clsDatenbank.FillNextNext(sCommand, neueMutterID, Nothing, True, "", Nothing, nDateien, sNeueOrdnerIDs)
            Else
                clsDatenbank.FillNextNext(sQuellverzeichnis, neueMutterID, Nothing, True, "", Nothing, nDateien, sNeueOrdnerIDs)
            End If
            If Not (bWord And bDocx) Then
                ' Optimierung job 365724, Performance
                InitLieblingsEndung(bWord, bDocx)
            End If
            'La2449 Ebene einer Datei wird nicht richtig angezeigt job 277507
            'Daher auch zu diesen Zeipunkt bewusst die Struktur sortieren
            SchreibeStruktur()

            TreeView1.Nodes.Clear()
            Application.DoEvents()
            Me.Enabled = True
            ShowStatus("Lese Daten...")
            sDummy = String.Empty
            ' After the rewrite, the data is reread from XML starting at Date.MinValue. The
            ' structure table is then reloaded, and the tree is rebuilt from it through
            ' FillRootEntries and ÖffneKnotenAltSetting.
            clsBackendXML.ReadXMLDatenbank(Date.MinValue, sDummy)

            oStructurTable = clsDatenbank.GetStructureTable()

            FillRootEntries(oStructurTable)
            ÖffneKnotenAltSetting(oStructurTable)

            gsLetzterStand = seqID.ToString

            ShowStatus("")
            Me.Refresh()


            'Ende Für Dokumentvorlagen
            glEinfuegeModus = InsertModus.IM_NeuAllgemein

        Catch ex As Exception
            ' The error path resets the insert mode and enables the form again, so the window does
            ' not stay disabled after a failed import.
            glEinfuegeModus = InsertModus.IM_NeuAllgemein
            Me.Enabled = True
            GenerateError("Importieren")
        End Try
    End Sub

    Private Sub MerkeOffeneLiefertextOrdner()
    End Sub

End Class
End Namespace
