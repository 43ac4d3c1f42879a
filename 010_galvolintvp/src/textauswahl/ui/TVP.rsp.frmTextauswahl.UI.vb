' Handles the text-module selection form: it opens files picked in the list, and it cuts, copies
' and pastes nodes of the folder tree together with the structure rows behind them. Cut and copy
' only check the selected node and park it in the shared field myCutEntry, which turns on both
' paste menu items. Paste reads that field and either rewrites the node's parent and position in
' tblT01Structur (move) or inserts new structure rows (copy). It then saves with SchreibeStruktur,
' reloads oStructurTable and places the node in TreeView1. Each edit action first asks
' IsNodeGrussformel, which blocks greeting-formula nodes. Other helpers copy folder subtrees
' recursively, sync structure rows between the two tables, count sibling positions and keep the
' splitter layout steady while resizing.
Imports System.IO

Imports galvolin.common.contracts

Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

#Region "Kopieren/Auschneiden/Einfügen"


#End Region

    ''' <summary>
    ''' Adds one lowercase entry ending in "~" to myTexte for each selected list item, then hands
    ''' control to the cancel-button handler of the closing control.
    ''' </summary>
    Private Sub mnuOeffnen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuÖffnen.Click

        Dim mbGanzerName As Boolean
        Dim sName As String

        If XpListBox1.SelectedItems IsNot Nothing Then
            For Each oMyItem As ListBoxItem In XpListBox1.SelectedItems
                sName = oMyItem.Dateiname
                ' A name with at most one dot counts as name plus extension, so the extension is
                ' cut off. With two or more dots the whole name is kept, so "Brief.txt" gives
                ' "brief~" but "a.b.txt" gives "a.b.txt~".
                mbGanzerName = True
                If sName.Contains(".") Then
                    If sName.IndexOf(".") <> sName.LastIndexOf(".") Then
                        mbGanzerName = False
                    End If
                End If

                If mbGanzerName Then
                    myTexte.Add(Path.GetFileNameWithoutExtension(sName).ToLower & "~")
                Else
                    myTexte.Add(sName.ToLower & "~")
                End If
            Next
            XpsAbschluss1_ButtonAbbruchClick(sender, e)
        End If
    End Sub

#Region "Kopieren/Auschneiden/Einfügen"
    ''' <summary>
    ''' Cut keeps a reference to the tree node itself in myCutEntry without any Tag marker. Paste
    ''' therefore sees it as a move and takes the structure ID from the node name.
    ''' </summary>
    Private Sub AusschneidenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AusschneidenToolStripMenuItem1.Click, AusschneidenToolStripMenuItem.Click
        Dim myNode As TreeNode = TreeView1.SelectedNode
        Dim sName As String
        If myNode IsNot Nothing Then
            ' Checks run in a fixed order: locked node, greeting formula, Kennzeichen node,
            ' delivery folder ending in "NEU", then folder info entry. Each refusal either shows a
            ' message or, for the first two, leaves it to the called check.
            If Not AenderungNichtMoeglich(myNode) Then
                sName = myNode.Name
                If Not IsNodeGrussformel(sName, "cut") Then
                    If IsKennzeichen(myNode, False) OrElse (mbUseAktuelleKennzeichen AndAlso myNode.Text = "Kennzeichen") Then
                        MsgBox(mskKennzeichenHinweis, vbInformation, mksTitel)
                    Else
                        'Nicht Änderung an System-Ordner erlauben
                        If sName.EndsWith("NEU") Then
                            MsgBox("Der Lieferordner für Textbausteine" & vbCr & _
                                   "ist nicht veränderbar.", _
                                     vbInformation, mksTitel)
                            Exit Sub
                        End If
                        ' Author texts and standard texts are skipped with no message at all, so
                        ' cut simply does nothing on them.
                        If Not IsAutorentext(myNode, True) AndAlso Not IsStandardtexte(myNode, True) Then
                            ' Folder info entries belong to their folder and must stay at position
                            ' 0, so they may never be moved.
                            If WennOrdnerinhaltMutterID(sName) > 0 OrElse IstEsOrdnerInfo(myNode) Then
                                MsgBox("Der Info-Eintrag eines Ordners kann nicht verschoben werden.", vbInformation, mksTitel)
                                Exit Sub
                            End If
                            ' An empty node name cannot be turned into a structure ID at paste
                            ' time, so it is refused here.
                            If sName.Length > 0 Then
                                myCutEntry = myNode
                                EinfügenToolStripMenuItem.Enabled = True
                                EinfügenToolStripMenuItem1.Enabled = True
                                ShowStatus("Verschieben gestartet...")
                            Else
                                MsgBox("Treenode hat keinen Namen.", MsgBoxStyle.Exclamation, mksTitel)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copy runs the same checks as cut, but it parks a clone instead of the node itself and marks
    ''' it through the Tag.
    ''' </summary>
    Private Sub KopierenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopierenToolStripMenuItem.Click, KopierenToolStripMenuItem1.Click
        Dim myNode As TreeNode = TreeView1.SelectedNode
        Dim sName As String
        If myNode IsNot Nothing Then
            If AenderungNichtMoeglich(myNode) Then
                Exit Sub
            Else
                sName = myNode.Name
                If Not IsNodeGrussformel(sName, "copy") Then
                    If IsKennzeichen(myNode, False) OrElse (mbUseAktuelleKennzeichen AndAlso myNode.Text = "Kennzeichen") Then
                        MsgBox(mskKennzeichenHinweis, vbInformation, mksTitel)
                    Else
                        'Nicht Änderung an System-Ordner erlauben
                        If sName.EndsWith("NEU") Then
                            MsgBox("Der Lieferordner für Textbausteine" & vbCr & _
                                   "ist nicht veränderbar.", _
                                     vbInformation, mksTitel)
                            Exit Sub
                        End If
                        If Not IsAutorentext(myNode, True) AndAlso Not IsStandardtexte(myNode, True) Then
                            If WennOrdnerinhaltMutterID(sName) > 0 OrElse IstEsOrdnerInfo(myNode) Then
                                MsgBox("Der Info-Eintrag eines Ordners kann nicht kopiert werden.", vbInformation, mksTitel)
                                Exit Sub
                            End If
                            If sName.Length > 0 Then
                                ' The clone is what later gets inserted, so the original node
                                ' stays where it is in the tree.
                                myCutEntry = CType(myNode.Clone(), TreeNode)
                                EinfügenToolStripMenuItem.Enabled = True
                                EinfügenToolStripMenuItem1.Enabled = True
                                ' The Tag holds COPYINDICATOR followed by the original node name.
                                ' Paste uses the prefix to tell copy from move and reads the
                                ' source structure ID from the rest.
                                myCutEntry.Tag = COPYINDICATOR & myNode.Name
                                ShowStatus("Kopieren gestartet...")
                            Else
                                MsgBox("Unerwarteter Name der TreeNode!", MsgBoxStyle.Exclamation, mksTitel)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when greeting formulas are on (miMitGrussformeln = 1) and the node name
    ''' starts with "GF". Callers treat True as "stop this action". The result is True for every
    ''' action on such a node; sAufruf only decides which message, if any, the user sees.
    ''' </summary>
    Private Function IsNodeGrussformel(ByVal sNodeName As String, ByVal sAufruf As String) As Boolean
        Dim bRC As Boolean = False
        If miMitGrussformeln = 1 Then
            If sNodeName.StartsWith("GF") Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("NodeIsGrussformel", sAufruf)
                End If
                bRC = True

                Select Case sAufruf
                    Case "delete"
                        ' Deleting the root node "GF000" is blocked without a message; deleting
                        ' any other "GF" node shows a tip.
                        If sNodeName = "GF000" Then

                        Else
                            Helper.NewMsgTip("Einzelne Grußformeln können hier nicht gelöscht werden.", "Auswahl Grußformel")
                        End If
                    Case "copy", "drop", "cut", "insert", "new", "rename", "drag", "import"
                        Helper.NewMsgTip("Die Liste der Grußformeln kann hier nicht verändert werden.", "Auswahl Grußformel")
                    ' Actions that only read or display the node pass silently but still return
                    ' True.
                    Case "update", "dblclck", "selected", "preview", "dblclcknew", "timer", "expand", "mdblclck", _
                    IMAGE_OPEN

                    Case Else
                        ' An action name not listed above shows a message naming it, so every new
                        ' caller must add its name to one of these cases.
                        Helper.ZeigeRAMsgBox("Behandlung fehlt für " & sAufruf, True, "Auswahl Grußformel")
                End Select
            End If
        End If
        Return bRC
    End Function

    ''' <summary>
    ''' Pastes myCutEntry as the next sibling after the selected target node. Both the data tables
    ''' and the tree are updated, and afterwards the parked entry is cleared so a second paste needs
    ''' a new cut or copy.
    ''' </summary>
    Private Sub EinfügenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EinfügenToolStripMenuItem1.Click, EinfügenToolStripMenuItem.Click
        Dim myParent As TreeNode = Nothing
        Dim myTargetNode As TreeNode
        Dim myMomSourceNode As TreeNode = Nothing
        Dim iIndex, iPosition As Integer
        Dim iFileID, iNewID As Integer
        Dim bIsCopy As Boolean = False
        Dim sNodeName As String
        Dim drSel() As DataRow = Nothing
        Dim iOldID As Integer

        If myCutEntry IsNot Nothing Then
            myTargetNode = TreeView1.SelectedNode
            If myTargetNode Is Nothing OrElse AenderungNichtMoeglich(myTargetNode) Then Exit Sub
            If IsNodeGrussformel(myTargetNode.Name, "insert") Then Exit Sub
            ' Pasting onto author texts, standard texts or Kennzeichen nodes is silently ignored.
            If Not IsAutorentext(myTargetNode, True) AndAlso Not IsStandardtexte(myTargetNode, True) AndAlso Not IsKennzeichen(myTargetNode, True) Then

                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("Einfuegen", "erstmal möglich")
                    End If

                    If myCutEntry.Tag IsNot Nothing Then
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("Einfuegen", "Tag = " & myCutEntry.Tag.ToString())
                        End If
                        ' A node without a Tag, as left by cut, counts as a move.
                        bIsCopy = myCutEntry.Tag.ToString().StartsWith(COPYINDICATOR)
                    Else
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("Einfuegen", "Tag leer")
                        End If
                    End If
                    Dim iSearchKey As Integer
                    If bIsCopy Then
                        ' For a copy the ID comes after the prefix, so a Tag of COPYINDICATOR &
                        ' "17" gives 17. For a move it comes from the node name through Val.
                        iSearchKey = CInt(myCutEntry.Tag.ToString().Substring(COPYINDICATOR.Length))
                    Else
                        iSearchKey = CInt(Val(myCutEntry.Name))
                    End If
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("Einfuegen", "ID = " & iSearchKey.ToString())
                    End If
                    ' Moving a node onto itself just cancels the pending cut and turns the paste
                    ' items off again.
                    If Not bIsCopy AndAlso Val(GetNameFiltered(myTargetNode.Name)) = iSearchKey Then
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("Einfuegen", "selfdropp")
                        End If
                        myCutEntry = Nothing
                        EinfügenToolStripMenuItem.Enabled = False
                        EinfügenToolStripMenuItem1.Enabled = False
                        ShowStatus("")
                    Else
                        myParent = myTargetNode.Parent
                        ' Walks up from the target to the root. If any ancestor has the source ID,
                        ' the target lies inside the source folder, and the paste is refused for
                        ' copy and move alike.
                        While Not myParent Is Nothing
                            If Val(GetNameFiltered(myParent.Name)) = iSearchKey Then
                                If oXPTrace.RADebugFlag() Then
                                    oXPTrace.Monitor("Einfuegen", "impossible")
                                End If
                                Helper.ZeigeRAMsgBox(IIf(bIsCopy, "Kopier", "Verschieb").ToString() & "en eines Ordners in seine Unterstruktur nicht möglich.", True, mksTitel)
                                Exit Sub
                            End If
                            myParent = myParent.Parent
                        End While

                        ShowStatus("wird eingefügt...")
                        ' The target's parent becomes the parent of the pasted entry, because it
                        ' is inserted as the target's sibling. iOldID therefore holds the new
                        ' parent ID, and 0 stands for the root level.
                        myMomSourceNode = myTargetNode.Parent
                        iIndex = myTargetNode.Index
                        sNodeName = myTargetNode.Name
                        If myMomSourceNode IsNot Nothing Then
                            If IsNumeric(myMomSourceNode.Name) Then
                                iOldID = CInt(myMomSourceNode.Name)
                            Else
                                ' A parent with a non-numeric name gets its ID through the
                                ' database lookup on the target's name.
                                iOldID = clsDatenbank.GetMutterID(sNodeName)
                            End If
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("Einfuegen", "MutterID: " & iOldID.ToString() & " = " & myMomSourceNode.Name)
                            End If
                        Else
                            iOldID = 0
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("Einfuegen", "MutterID = 0")
                            End If
                        End If
                        If Not bIsCopy Then
                            Try
                                ' For a move, the existing structure row gets the new parent.
                                ' Exactly one row must match; otherwise the user only sees a
                                ' message, and an exception is traced, not shown.
                                drSel = clsBackendXML.Datenbank.Tables("tblT01Structur").Select("StructurID = " & myCutEntry.Name)
                                If drSel.Length = 1 Then
                                    drSel(0)("MutterID") = iOldID
                                    clsBackendXML.Datenbank.Tables("tblT01Structur").AcceptChanges()
                                Else
                                    MsgBox("Einfügen: Strukturfehler gefunden!", MsgBoxStyle.OkOnly)
                                End If
                            Catch ex As Exception
                                If oXPTrace.RADebugFlag(XPtraceSysDebug.xptStatusLines) Then
                                    oXPTrace.Monitor("Einfuegen", "update", ex.Message)
                                End If
                            End Try
                        End If
                        'NEU: Ursprungsordner
                        If Not bIsCopy Then
                            ' For a move, myParent now holds the source folder, which is checked
                            ' at the end for being empty. For a copy it stays Nothing, as the
                            ' ancestor walk left it.
                            myParent = myCutEntry.Parent
                        End If

                        myCutEntry.Remove()

                        ' The new position is worked out from the target's siblings. If the target
                        ' is last, the position is its own plus 1, so position 3 gives 4. Behind a
                        ' folder info entry the position is 1.
                        If myTargetNode.NextNode Is Nothing Then
                        If WennOrdnerinhaltMutterID(sNodeName) > 0 Then
                            'Gibt es nur bei Info = Pos 0
                            iPosition = 1
                        Else
                            iPosition = clsDatenbank.GetPosInEbene(sNodeName)
                            iPosition += 1
                        End If
                        Else
                            ' When a sibling follows the target, the new entry takes that
                            ' sibling's position, for example 4. IncrementPosition is called with
                            ' the new parent ID and that position before the insert.
                            iPosition = clsDatenbank.GetPosInEbene(myTargetNode.NextNode.Name)
                            clsDatenbank.IncrementPosition(iOldID, iPosition)
                        End If

                        If bIsCopy Then
                            ' A copied file entry must still resolve to a file ID. If the lookup
                            ' returns Integer.MinValue, the paste stops here and no new row is
                            ' inserted.
                            If IsFileEntry(myCutEntry) Then
                                If bMitDateinamen Then
                                    BlendeDateinameAus(myCutEntry)
                                End If
                                iFileID = clsDatenbank.GetFileID(myCutEntry.Name)
                                If iFileID = Integer.MinValue Then
                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.xptStatusLines) Then
                                        oXPTrace.Monitor("Einfuegen", "iFileID = NULL")
                                    End If
                                    Exit Sub
                                End If
                            Else
                                ' Copied folders are always stored closed, and folders carry
                                ' FileID 0.
                                If myCutEntry.ImageKey = IMAGE_OPEN Then
                                    myCutEntry.ImageKey = IMAGE_CLOSED
                                End If
                                iFileID = 0
                            End If
                            ' InsertNewStruct returns the new StructurID. A folder's children are
                            ' then copied under that ID, and the node is renamed to it so later
                            ' lookups by name find the new row.
                            iNewID = clsDatenbank.InsertNewStruct(iOldID, iPosition, myCutEntry.Text, myCutEntry.ImageKey, iFileID, True)
                            If IsFolderEntry(myCutEntry) Then
                                KopiereStruktur(iNewID, myCutEntry.Name)
                            End If
                            myCutEntry.Name = iNewID.ToString

                            ' A copied leaf gets "[filename] " in its Tag, and that prefix is also
                            ' put in front of the text when file names are shown.
                            If iFileID <> Integer.MinValue AndAlso IsFileEntry(myCutEntry, True) Then
                                myCutEntry.Tag = "[" & clsDatenbank.GetTextFilenameByID2(iFileID) & "] "
                                If bMitDateinamen Then
                                    myCutEntry.Text = myCutEntry.Tag.ToString() & myCutEntry.Text
                                End If
                            ElseIf IsFolderEntry(myCutEntry) Then
                                ' A copied folder drops its cloned children and keeps only the
                                ' LEEREINTRAG node, with Tag -1, instead of the real subtree.
                                With myCutEntry
                                    .ImageKey = IMAGE_CLOSED
                                    .SelectedImageKey = IMAGE_CLOSED
                                    .Nodes.Clear()
                                    .Nodes.Add(LEEREINTRAG)
                                    .Tag = -1
                                End With
                            Else
                                myCutEntry.Tag = ""
                            End If
                        ElseIf Not drSel Is Nothing AndAlso drSel.Length = 1 Then
                            ' For a move, the computed position is written into the same row whose
                            ' parent was changed above.
                            drSel(0)("iPosInEbene") = iPosition
                            clsBackendXML.Datenbank.Tables("tblT01Structur").AcceptChanges()
                        End If
                    ' Saves the structure first, then rebuilds oStructurTable from the database so
                    ' it matches what was just written.
                    SchreibeStruktur()
                    'NEU: Update parallele DataTable, wenn sie besteht und in Ordnung ist
                    oStructurTable.Rows.Clear()
                    oStructurTable = clsDatenbank.GetStructureTable()

                        'Unterordner...
                        If myMomSourceNode IsNot Nothing Then
                            ' iIndex was read before anything was removed, so the entry goes in
                            ' directly after the target's old index.
                            myMomSourceNode.Nodes.Insert(iIndex + 1, myCutEntry)
                        Else
                            TreeView1.Nodes.Insert(iIndex + 1, myCutEntry)
                        End If
                        TreeView1.SelectedNode = myCutEntry
                        If myMomSourceNode IsNot Nothing Then
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("Einfuegen", "myParent Anzahl: " & myMomSourceNode.Nodes.Count.ToString())
                            End If
                        ' When the new parent now has exactly two children and the first is a
                        ' folder info entry, that entry is removed. It is only kept while the
                        ' folder has no other content.
                        If myMomSourceNode.Nodes.Count = 2 Then
                            myTargetNode = myMomSourceNode.Nodes(0)
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("Einfuegen", "myParent Node=" & myTargetNode.Text)
                            End If
                                If myTargetNode.ImageKey = IMAGE_INFO Then
                                If WennOrdnerinhaltMutterID(myTargetNode.Name) > 0 OrElse IstEsOrdnerInfo(myTargetNode) Then
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("Einfuegen", "Ordnerinfo kann weg")
                                    End If
                                    myTargetNode.Remove()
                                End If
                            End If
                        End If
                    End If
                        'NEU: Kontrolle ob Quellordner eingetragen oder leer ist?
                        If Not bIsCopy Then
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("Einfuegen", "Quellordner prüfen...")
                            End If
                            If myParent IsNot Nothing Then
                                ' A source folder left with no child nodes is filled again through
                                ' ReadAndFill, which brings back its info entry.
                                If myParent.Nodes.Count = 0 Then
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("Einfuegen", "Ordnerinfo ergänzen!")
                                    End If
                                    ReadAndFill(myParent, False)
                                Else
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("Einfuegen", "Quellordner nicht leer")
                                    End If
                                End If
                            Else
                                If oXPTrace.RADebugFlag() Then
                                    oXPTrace.Monitor("Einfuegen", "Quellordner nicht gefunden?!")
                                End If
                            End If
                        End If
                        myCutEntry = Nothing
                        EinfügenToolStripMenuItem.Enabled = False
                        EinfügenToolStripMenuItem1.Enabled = False
                        ShowStatus("")
                    End If
                End If
        Else
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("Einfuegen", "nichts einzufuegen")
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' A node counts as a folder purely by its image key, open or closed.
    ''' </summary>
    Private Function IsFolderEntry(ByRef oNode As TreeNode) As Boolean
        Return oNode.ImageKey = IMAGE_CLOSED OrElse oNode.ImageKey = IMAGE_OPEN
    End Function

    ''' <summary>
    ''' IMAGE_LEAF nodes always count as files. The "vani" image counts too, but only when bOnlyLEAF
    ''' is False.
    ''' </summary>
    Private Function IsFileEntry(ByRef oNode As TreeNode, Optional bOnlyLEAF As Boolean = False) As Boolean
        If oNode.ImageKey = IMAGE_LEAF Then
            IsFileEntry = True
        ElseIf bOnlyLEAF Then
            IsFileEntry = False
        Else
            IsFileEntry = (oNode.ImageKey = "vani")
        End If
    End Function

    ''' <summary>
    ''' Copies every structure row found under sOldMomID in oStructurTable to a new row under
    ''' iNewMotherID, keeping each row's position, text and file ID. It recurses depth-first into
    ''' each folder using the newly created ID as the next parent. Any exception ends the copy with
    ''' a message, and rows already inserted stay in place.
    ''' </summary>
    Private Sub KopiereStruktur(ByVal iNewMotherID As Integer, ByVal sOldMomID As String)
        Dim cItemName As String = ""
        Dim cIconName As String = ""
        Dim iPos As Integer
        Try
            Dim drRow As DataRow
            Dim drFilter() As DataRow
            Dim iFileID As Integer
            Dim iNewID As Integer
            Dim sOldMotherID As String

            drFilter = clsDatenbank.GetEntries(CInt(sOldMomID), oStructurTable)
            If drFilter.Length > 0 Then
                For Each drRow In drFilter
                    iPos = clsDatenbank.GibItemWertInt(drRow("iPosInEbene"))
                    cItemName = clsDatenbank.GibItemWertStr(drRow("sBezeichnung"), True)
                    cIconName = clsDatenbank.GibItemWertStr(drRow("sIconName"), True)
                    ' Open folders are stored as closed. This also makes the IMAGE_CLOSED test
                    ' below catch both folder states.
                    If cIconName = IMAGE_OPEN Then
                        cIconName = IMAGE_CLOSED
                    End If
                    iFileID = clsDatenbank.GibItemWertInt(drRow("FileID"))
                    iNewID = clsDatenbank.InsertNewStruct(iNewMotherID, iPos, cItemName, cIconName, iFileID, True)
                    If cIconName = IMAGE_CLOSED Then
                        sOldMotherID = clsDatenbank.GibItemWertInt(drRow("StructurID")).ToString()
                        KopiereStruktur(iNewID, sOldMotherID)
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Fehler: " & ex.Message, MsgBoxStyle.OkOnly, "Textbausteinverwaltung - KopiereStruktur")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes the values of every row in oStructurTable into the matching tblT01Structur row, then
    ''' saves. oStructurTable is loaded from the database first if it does not exist yet.
    ''' </summary>
    Private Sub UpdateDataTableExtern()
        'Wenn es eine Datatable (oStructurTable) gibt und sie sinnvoll gefüllt ist, 
        'übertragen wir die aktuellen Werte durch Direktmaniplulation.
        If oStructurTable Is Nothing Then
            oStructurTable = clsDatenbank.GetStructureTable()
        End If

        Dim drFilter() As DataRow
        Dim drRow As DataRow
        Dim iStructurID As Integer

        If oStructurTable IsNot Nothing Then
            For Each drRow In oStructurTable.Rows
                iStructurID = clsDatenbank.GibItemWertInt(drRow("StructurID"))
                ' Rows whose StructurID reads as Integer.MinValue are skipped.
                If iStructurID <> Integer.MinValue Then
                    drFilter = clsBackendXML.Datenbank.Tables("tblT01Structur").Select("StructurID = " & iStructurID.ToString())
                    ' A row is only copied when exactly one backend row matches its ID; otherwise
                    ' it is skipped.
                    If drFilter.Length = 1 Then
                        With drFilter(0)
                            .Item("MutterID") = drRow("MutterID")
                            .Item("iPosInEbene") = drRow("iPosInEbene")
                            .Item("sBezeichnung") = drRow("sBezeichnung")
                            .Item("sIconName") = drRow("sIconName")
                            .Item("FileID") = drRow("FileID")
                            .Item("iALTDescription") = drRow("iALTDescription")
                        End With
                    End If
                End If
            Next
            SchreibeStruktur()
        Else
            clsDatenbank.MessageMissingData("UpdateDataTableExtern")
        End If
    End Sub

    ''' <summary>
    ''' Updates the oStructurTable row of one node with a new position, parent and label, using the
    ''' first match for the filtered key.
    ''' </summary>
    Private Sub UpdateDataTableIntern(ByVal sKey As String, ByVal iPosition As Integer, _
                                      ByVal sBezeichnung As String, ByVal myParentNode As TreeNode)
        Dim drFilter() As DataRow
        Dim drRow As DataRow
        Dim iParent As Integer = 0

        sKey = GetNameFiltered(sKey)
        drFilter = oStructurTable.Select("StructurID = " & sKey)
        If drFilter.Length > 0 Then
            drRow = drFilter(0)
            If myParentNode IsNot Nothing Then
                ' The parent ID is the numeric value of the parent's name; with no parent node it
                ' stays 0, the root level.
                iParent = CInt(Val(myParentNode.Name))
            End If
            ' Each column is written only if its value differs, which keeps untouched cells
            ' unchanged in the DataTable.
            If clsDatenbank.GibItemWertInt(drRow("iPosInEbene")) <> iPosition Then
                drRow("iPosInEbene") = iPosition
            End If
            If clsDatenbank.GibItemWertInt(drRow("MutterID")) <> iParent Then
                drRow("MutterID") = iParent
            End If
            If clsDatenbank.GibItemWertStr(drRow("sBezeichnung"), True) <> sBezeichnung Then
                drRow("sBezeichnung") = sBezeichnung
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of mySelectedNode by walking siblings from a starting node and
    ''' counting. For example, the third child of its parent gives 3.
    ''' </summary>
    Private Function GetPositionOfNode(ByVal myParent As TreeNode, ByVal mySelectedNode As TreeNode) As Integer
        Dim ipos As Integer = 1

        Dim mNode As TreeNode

        If myParent IsNot Nothing Then
            mNode = myParent.Nodes(0)
        Else
            ' With no parent, the walk starts at the selected node's first child if it has one,
            ' otherwise at the first root node.
            If mySelectedNode.FirstNode IsNot Nothing Then
                mNode = mySelectedNode.FirstNode
            Else
                mNode = TreeView1.Nodes(0)
            End If
        End If
        ' If the selected node is never reached, the loop ends when the siblings run out, and the
        ' count is one more than the number of siblings walked.
        While mNode IsNot Nothing AndAlso mNode IsNot mySelectedNode
            mNode = mNode.NextNode
            ipos += 1
        End While
        Return ipos
    End Function

    ''' <summary>
    ''' Runs only when miMaxVisible is above 6 and the window is not maximized, so layout work is
    ''' done once after each manual resize.
    ''' </summary>
    Private Sub Textauswahl_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If miMaxVisible > 6 Then
            If mMerkwerte.AktWState <> FormWindowState.Maximized Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.xptResizeEnd) Then
                    oXPTrace.Monitor("frmTextauswahl_Resize", "END")
                End If
                If bZeigeVorauswahl Then
                    Dim iDiffHoehe As Integer
                    iDiffHoehe = SplitContainer2.SplitterDistance
                    ' Moves the splitter by one pixel in a direction that stays valid against
                    ' Panel1MinSize, then sets it back to the saved distance. The value is
                    ' restored exactly while the splitter still gets updated.
                    If iDiffHoehe > SplitContainer2.Panel1MinSize Then
                        SplitContainer2.SplitterDistance -= 1
                    Else
                        SplitContainer2.SplitterDistance += 1
                    End If
                    SplitContainer2.SplitterDistance = iDiffHoehe
                End If
                NEU_SetMinSizeUnten()
                NEU_ZentriereAktencontrol()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Only traces the start of a resize, and only when miMaxVisible is above 6.
    ''' </summary>
    Private Sub Textauswahl_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        If miMaxVisible > 6 Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xptResizeBegin) Then
                oXPTrace.Monitor("frmTextauswahl_Resize", "BEGIN")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the preview splitter for the maximized or normal window state, but only while the lower
    ''' panel is shown.
    ''' </summary>
    Private Sub VorschauPositionieren(ByVal bMaximiert As Boolean)
        Dim bBestGoesBeforeClient As Boolean = False

        If Not SplitContainer2.Panel2Collapsed Then
            With mMerkwerte

                If bMaximiert Then

                    NEU_SetMinSizeInnerhalbVonOben()
                    ' When maximized, the stored maximized distance is preferred, then the normal
                    ' one. With neither stored, only a trace entry is written.
                    If .iSplitDistH_Max > 0 Then
                        NEU_SetSplitterDistance2(.iSplitDistH_Max)
                    ElseIf .iSplitDistH_Norm > 0 Then
                        NEU_SetSplitterDistance2(.iSplitDistH_Norm)
                    Else
                        TraceSplitter1V("VorschauPosit", "iSplitDistH_???", Nothing)
                    End If

                Else

                    ' The bResizing flag is set only if it was not set already, and reset only by
                    ' the call that set it. A caller that already holds the flag keeps it.
                    If Not mMerkwerte.bResizing Then
                        bBestGoesBeforeClient = True
                        mMerkwerte.bResizing = True
                    End If
                    If .iSplitContainer2PanelMinSize > 0 Then
                        SplitContainer2.Panel1MinSize = .iSplitContainer2PanelMinSize
                    Else
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("VorschauPosit", "iSplitCont2PanelMinSize = 0!")
                        End If
                        ' Without a stored minimum, a third of the container width is used, so 900
                        ' pixels give 300. Panel 2 gets the same minimum.
                        SplitContainer2.Panel1MinSize = SplitContainer2.Width \ 3
                    End If
                    SplitContainer2.Panel2MinSize = SplitContainer2.Panel1MinSize

                    NEU_SetSplitterDistance2(.iSplitDistH_Norm)

                    If bBestGoesBeforeClient Then
                        mMerkwerte.bResizing = False
                    End If

                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Height of SplitContainer1's lower panel in pixels, splitter included: a height of 600 with
    ''' the splitter at 400 gives 200.
    ''' </summary>
    Private Function NEU_GetHoeheSplitCont1Panel2() As Integer
        Return SplitContainer1.Height - SplitContainer1.SplitterDistance
    End Function

End Class

End Namespace
