' Builds a tree view of text entries from the rows of a structure table, previews the selected
' entry's file in a text control, and lets entries be moved by drag and drop. AddNode stores each
' entry's kind in the node key as a prefix or suffix marker, and keeps a leaf's file path in
' brackets in Tag. The Is… checks, GetNameFiltered and GetFilenameFromTag later read those markers
' and tags back. When a node is selected, LadeTextDateiVorschau finds the file and calls
' MakePreview and then LoadVorschau, while LoescheAlteVorschau deletes the temporary copy that was
' shown before. The form fields bInit, bDragDropAllowed, myCutEntry, mZeitspanne and oChangedNode,
' together with the timers, pass state between the event handlers.
Imports System.IO
Imports TXTextControl
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form


#Region "TreeView"

#Region "Bäume"
    ''' <summary>
    ''' Loads the top-level rows (parent id 0) and adds each one as a root node; if no rows come
    ''' back, the form closes. In WITHOUT_ROOT mode the first root node is then removed, and the
    ''' first remaining node is selected, which raises AfterSelect. Exceptions are only traced.
    ''' </summary>
    Private Sub FillRootEntries(ByRef oStruktureTable As DataTable)
        Try
            Dim RootDataRows() As DataRow
            RootDataRows = clsDatenbank.GetEntries(0, oStruktureTable)
            If RootDataRows Is Nothing Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                    oXPTrace.Monitor(NameOf(FillRootEntries), "Abbruch", "no data")
                End If
                Close()
            Else
                Dim row As DataRow
                For Each row In RootDataRows
                    Dim RootNode As TreeNode = Nothing
                    ' RootNode is Nothing, so AddNode adds the row at top level; there the row
                    ' count is passed but not used.
                    AddNode(RootNode, row, RootDataRows.Count)
                Next
                If iRemoveRootNode = NODE_MODE.WITHOUT_ROOT Then
                    ' Only the first root node is removed, together with its whole subtree.
                    TreeView1.Nodes(0).Remove()
                End If
                ' Den 1.Eintrag selektieren, 
                If TreeView1.Nodes.Count > 0 Then
                    TreeView1.SelectedNode = TreeView1.Nodes(0)
                    TreeView1.SelectedNode.EnsureVisible()
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor(NameOf(FillRootEntries), "Fehler", ex.Message, ex.StackTrace)
            End If
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns the number after the EMPTY_ID prefix. For example, EMPTY_ID &amp; "17" gives 17,
    ''' while a key without the prefix, or with a non-numeric tail, gives 0. DragDrop therefore only
    ''' blocks a move when the result is greater than 0.
    ''' </summary>
    Private Function WennOrdnerinhaltMutterID(sKey As String) As Integer
        'wenn die ID des Contentknotens auftaucht, ist es der Mutterknoten - 0 ist möglich!
        Dim ID As Integer = 0

        If sKey.StartsWith(EMPTY_ID) Then
            Dim sID As String = sKey.Substring(EMPTY_ID.Length)
            If IsNumeric(sID) Then ID = CInt(sID)
        End If

        Return ID

    End Function

    ''' <summary>
    ''' Matches KENNZEICHEN_ID anywhere in the key. AddNode prefixes the keys of all children of
    ''' such a node, so the marker carries down through every level added in normal mode.
    ''' </summary>
    Private Function IsKennzeichen(ByRef oNode As TreeNode, Optional bMitMeldung As Boolean = False) As Boolean
        Dim bIs As Boolean
        bIs = oNode.Name.Contains(KENNZEICHEN_ID)
        If bIs And bMitMeldung Then
            MsgBox(mskKennzeichenHinweis, MsgBoxStyle.Information, mksTitel)
        End If
        Return bIs
    End Function

    ''' <summary>
    ''' Exact key match, unlike the contains and suffix tests of the other two checks.
    ''' </summary>
    Private Function IsStandardtexte(ByRef oNode As TreeNode, Optional bMitMeldung As Boolean = False) As Boolean
        Dim bIs As Boolean
        bIs = (oNode.Name = STANDARDTEXTE_ID)
        If bIs And bMitMeldung Then
            Helper.ZeigeRAMsgBox(
        "Der Eintrag für den Aufruf der Standardtexte ist nicht veränderbar." _
 , True, mksTitel)
        End If
        Return bIs
    End Function

    ''' <summary>
    ''' Suffix test, matching the EFORMULAR_ID that AddNode appends to keys.
    ''' </summary>
    Private Function IsAutorentext(ByRef oNode As TreeNode, Optional bMitMeldung As Boolean = False) As Boolean
        Dim bIs As Boolean
        bIs = oNode.Name.EndsWith(EFORMULAR_ID)
        If bIs And bMitMeldung Then
            MsgBox(
        "Die Struktur des SELVOLIO E-Formularhandbuchs ist nicht veränderbar." _
 , MsgBoxStyle.Information, mksTitel)
        End If
        Return bIs
    End Function

    ''' <summary>
    ''' Adds a node for a structure row, under oRootNode or at top level when it is Nothing. The key
    ''' is StructurID as text; outside quick mode it also gets a marker taken from the parent or
    ''' from the label. For example, StructurID 42 under a Kennzeichen node gives KENNZEICHEN_ID
    ''' &amp; "42". The function returns the new node only in quick mode, and only for folder nodes;
    ''' in all other cases, including a skipped row or an exception, it returns Nothing.
    ''' </summary>
    Private Function AddNode(ByRef oRootNode As TreeNode, ByRef myRow As DataRow, AnzahlRows As Integer, Optional bQuick As Boolean = False) As TreeNode
        Dim NewNode As TreeNode
        Dim oMerkmalsNode As TreeNode = Nothing

        Try
            Dim sIcon As String = clsDatenbank.GibItemWertStr(myRow("sIconName"), False).ToLower
            Dim sBez As String = clsDatenbank.GibItemWertStr(myRow("sBezeichnung"), False)
            Dim iEntryIndex As Integer
            Dim suniqueIndex As String
            Dim sFilePath As String

            iEntryIndex = clsDatenbank.GibItemWertInt(myRow("StructurID"))
            suniqueIndex = iEntryIndex.ToString

            If oRootNode Is Nothing Then
                ' At top level only the label mksRegKey adds the suffix; there is no parent to
                ' inherit a marker from.
                If Not bQuick AndAlso sBez = mksRegKey Then suniqueIndex &= EFORMULAR_ID
                NewNode = TreeView1.Nodes.Add(suniqueIndex, sBez, sIcon, sIcon)

            Else
                If Not bQuick Then
                    ' The Kennzeichen test comes first, so a key gets either the prefix or the
                    ' suffix here, never both.
                    If IsKennzeichen(oRootNode) OrElse sBez = "Kennzeichen" Then
                        suniqueIndex = KENNZEICHEN_ID & suniqueIndex
                    ElseIf IsAutorentext(oRootNode) OrElse sBez = mksRegKey Then
                        suniqueIndex &= EFORMULAR_ID
                    End If
                End If

                If sIcon = IMAGE_LEAF Then
                    ' sBez is passed by reference before the node is created, so any change the
                    ' call makes shows up in the label.
                    modMain.WandleFalscheSonderzeichen(sBez)
                End If

                '[Ordnerinfo] entfernen bei Ordnern komplett 
                If sIcon = IMAGE_INFO AndAlso AnzahlRows > 1 AndAlso
                      IstEsOrdnerInfo(sBez, oRootNode.Text) AndAlso
                          clsDatenbank.GibItemWertInt(myRow("iPosInEbene")) = 1 Then
                    ' The row is skipped only if it is an info icon, its level has more than one
                    ' row, iPosInEbene is 1, and IstEsOrdnerInfo accepts it against the parent's
                    ' text; returning Nothing adds no node.
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(NameOf(AddNode), "skip:Ordnerinfo")
                    Return Nothing
                End If

                NewNode = oRootNode.Nodes.Add(suniqueIndex, sBez, sIcon, sIcon)
            End If
            If sIcon = IMAGE_LEAF Then
                sFilePath = clsDatenbank.GibItemWertStr(myRow("sFilePathName"), False)
                ' The tooltip is built only outside quick mode, from the file returned by
                ' iGetStandardDateiForImport.
                If Not bQuick Then NewNode.ToolTipText = GetFileInfos(modMain.iGetStandardDateiForImport(sFilePath, False))

                ' Tag takes the form "[path] ", for example "[a\b.rtf] ", which GetFilenameFromTag
                ' parses back. With bMitDateinamen the same prefix is also put in front of the
                ' label.
                sFilePath = "[" & sFilePath & "] "
                NewNode.Tag = sFilePath
                If bMitDateinamen Then
                    NewNode.Text = sFilePath & NewNode.Text
                End If
            Else
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(NameOf(AddNode), sIcon, sBez)
                'Untermerkmale automatisch einhängen ...
                If sIcon <> IMAGE_INFO AndAlso sBez.ToLower <> "frei" Then
                    ' In normal mode a LEEREINTRAG child makes the tree show an expand sign before
                    ' any real children exist, and Tag is set to -1; quick mode marks the node
                    ' with Tag 0 instead and hands it back to the caller.
                    If Not bQuick Then
                        NewNode.Nodes.Add(LEEREINTRAG)
                        NewNode.Tag = -1
                    Else
                        NewNode.Tag = 0
                        oMerkmalsNode = NewNode
                    End If

                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor(NameOf(AddNode), "Fehler", ex.Message, ex.StackTrace)
            End If
        End Try
        Return oMerkmalsNode
    End Function

    ''' <summary>
    ''' Swaps the image only for folders that show the open image, so other icons stay as they are;
    ''' KeyDown reads the same two image keys.
    ''' </summary>
    Private Sub TreeView1_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterCollapse
        ' AutoSchließen Ordner bei Eigenschliessen 
        If e.Node.ImageKey = IMAGE_OPEN Then
            e.Node.ImageKey = IMAGE_CLOSED
            e.Node.SelectedImageKey = IMAGE_CLOSED
        End If
    End Sub

    ''' <summary>
    ''' Reverse of AfterCollapse: a closed folder image becomes the open one when the node is
    ''' expanded.
    ''' </summary>
    Private Sub TreeView1_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterExpand
        ' AutoÖffnen Ordner -> Bildänderung bei Eigenöffnen 
        If e.Node.ImageKey = IMAGE_CLOSED Then
            e.Node.ImageKey = IMAGE_OPEN
            e.Node.SelectedImageKey = IMAGE_OPEN
        End If
    End Sub

    ''' <summary>
    ''' Leaves the follow-up work to the Timer1 tick. oChangedNode holds the node, and Tag stays
    ''' Nothing, unlike the "PREVIEW" that AfterSelect sets.
    ''' </summary>
    Private Sub TreeView1_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles TreeView1.AfterLabelEdit
        oChangedNode = e.Node
        Timer1.Tag = Nothing
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Normal selection either previews a file entry or shows the label and clears the preview,
    ''' then updates the caption and the menus. While bInit is set (during loading, or during the
    ''' move in DragDrop) nothing is loaded directly. A file entry is instead queued for Timer1, but
    ''' only when the timer is not already running, so a pending job is not overwritten.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim myNode As TreeNode
        myNode = e.Node
        If myNode Is Nothing Then Exit Sub

        If bInit = False Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("TV1_AfterSelect", myNode.Text)

            ' RichTextbox leeren, Entry wird geladen
            If IsFileEntry(myNode, True) Then
                LadeTextDateiVorschau(NameOf(TreeView1_AfterSelect))

            Else
                TextBox1.Text = myNode.Text
                LoescheAlteVorschau(True)
            End If

            ChangeCaptionInsertFilePosition("Neuer Eintrag hinter " & myNode.Text, False)
            EnableMenüEinträge(myNode)

        Else
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("TV1_AfterSelect", "Abbruch: in loading")

            If Not Timer1.Enabled AndAlso IsFileEntry(myNode, False) Then
                oChangedNode = myNode
                Timer1.Tag = "PREVIEW"
                Timer1.Start()
            End If

        End If
    End Sub

    ''' <summary>
    ''' RTF is read into a string and loaded from that string. InternalFormat loads the path
    ''' directly. Word files are first copied to a temporary file with the matching extension and
    ''' loaded from the copy. sPfad is ByRef: after a successful copy it becomes the temporary path,
    ''' which MakePreview records for later deletion; after a failed copy it becomes empty and the
    ''' original file is loaded. The result is True whenever Load does not throw.
    ''' </summary>
    Private Function LoadVorschau(ByRef sPfad As String, oType As StreamType) As Boolean

        Dim sTemp As String
        Dim sFile As String = Nothing

        Try
            If oType = StreamType.RichTextFormat Then
                sFile = ReadDataFromFile(sPfad)
                sTemp = sPfad
            ElseIf oType = StreamType.InternalFormat Then
                sTemp = sPfad
            Else
                If oType = StreamType.MSWord Then
                    sTemp = Helper.GetTempFile(".doc")
                Else
                    sTemp = Helper.GetTempFile(".docx")
                End If

                If Helper.BetterFileCopy(sPfad, sTemp) <> 0 Then
                    sTemp = sPfad
                    sPfad = String.Empty
                Else
                    sPfad = sTemp '-> Verarbeitet
                End If
            End If
            ' If ReadDataFromFile failed and returned Nothing, the RTF file is loaded from its
            ' path instead.
            If String.IsNullOrEmpty(sFile) Then
                TextControl1.Load(sTemp, oType)
            Else
                TextControl1.Load(sFile, StringStreamType.RichTextFormat)
            End If

            Return True

        Catch ex As Exception
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor(NameOf(LoadVorschau), "ERR")
                Dim sAnzeigen As String
                sAnzeigen = "Datei:" & sPfad
                ' Long trace texts are split after 30 characters into two monitor arguments.
                If sAnzeigen.Length > 30 Then
                    oXPTrace.Monitor(sAnzeigen.Substring(0, 30), sAnzeigen.Substring(30))
                Else
                    oXPTrace.Monitor(sAnzeigen)
                End If
                sAnzeigen = ex.Message
                If sAnzeigen.Length > 30 Then
                    oXPTrace.Monitor(sAnzeigen.Substring(0, 30), sAnzeigen.Substring(30))
                Else
                    oXPTrace.Monitor(sAnzeigen)
                End If
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Optionally clears both viewers. It then deletes msAngezeigteDatei only if the field is set,
    ''' the existence check returns a nonzero value, and the lowercased path contains "\tmp".
    ''' </summary>
    Private Sub LoescheAlteVorschau(Optional bClearAll As Boolean = False)

        Try
            If bClearAll Then
                RichTextBox1.Clear()
                TextControl1.Clear()

                TextControl1.ResetContents()
            End If
            If Not String.IsNullOrEmpty(msAngezeigteDatei) AndAlso
                            RARuntime.Instance.RAFileExist(msAngezeigteDatei) <> 0 Then

                If msAngezeigteDatei.ToLower.Contains("\tmp") Then
                    'Papierkorb ist ab windows 8,1 zu langsam

                    FileDelete(msAngezeigteDatei, "LöschAltVorsch")
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor(NameOf(LoescheAlteVorschau), "Delete", ex.Message)
            End If
        End Try

        ' The field is reset even after a failed delete, so the same file is not tried again.
        msAngezeigteDatei = String.Empty

    End Sub

    Private Sub EnableMenüEinträge(oNode As TreeNode)
        ' Cut, copy, rename and new need both a node and the edit right. Import, new tree entry
        ' and new text block need only the right. Editing a text block also needs a leaf node.
        ' Paste depends only on whether myCutEntry holds a node.
        Dim bRecht As Boolean = Not IsNothing(oNode) And bRechtZumAendern

        AusschneidenToolStripMenuItem.Enabled = bRecht
        AusschneidenToolStripMenuItem1.Enabled = bRecht
        KopierenToolStripMenuItem.Enabled = bRecht
        KopierenToolStripMenuItem1.Enabled = bRecht
        UmbenennenToolStripMenuItem.Enabled = bRecht
        UmbenennenToolStripMenuItem2.Enabled = bRecht
        NeuToolStripMenuItem.Enabled = bRecht
        MaskeImportierenToolStripMenuItem.Enabled = bRechtZumAendern
        NeuerBaumeintragToolStripMenuItem.Enabled = bRechtZumAendern
        TextbausteinbearbeitenToolStripMenuItem.Enabled =
            bRechtZumAendern AndAlso oNode.ImageKey = IMAGE_LEAF
        TextbausteinBearbeitenToolStripMenuItem1.Enabled = TextbausteinbearbeitenToolStripMenuItem.Enabled

        TextbausteinNeuErstellenToolStripMenuItem.Enabled = bRechtZumAendern
        TextbausteinNeuErstellenToolStripMenuItem1.Enabled = bRechtZumAendern

        EinfügenToolStripMenuItem.Enabled = Not IsNothing(myCutEntry)
        EinfügenToolStripMenuItem1.Enabled = Not IsNothing(myCutEntry)

    End Sub

    ''' <summary>
    ''' Extracts the text between "[" and the first "] ", so "[C:\x\a.rtf] " gives "C:\x\a.rtf". A
    ''' tag without that pattern is returned whole (a folder's -1 gives "-1"), and a missing tag
    ''' gives an empty string.
    ''' </summary>
    Private Function GetFilenameFromTag(ByRef oNode As TreeNode) As String
        Dim Bracket As Integer
        Dim sTagFile, sFile As String
        Dim Bracket2 As Integer

        ' Pfad und Dateiname aus Tag lesen
        If Not oNode.Tag Is Nothing Then
            sTagFile = oNode.Tag.ToString
        Else
            Return String.Empty
        End If
        Bracket = sTagFile.IndexOf("[")
        If Bracket > -1 Then
            Bracket2 = sTagFile.IndexOf("] ")
            If Bracket2 > Bracket Then
                sFile = sTagFile.Substring(Bracket + 1, Bracket2 - Bracket - 1)
            Else
                sFile = sTagFile
            End If
        Else
            sFile = sTagFile
        End If

        Return sFile
    End Function

    ''' <summary>
    ''' Chooses the loader by the lowercased extension without its dot; for example, "b.docx" gives
    ''' "docx" and WordprocessingML. Any other extension jumps straight to the fallback with the
    ''' result False. On the Word path the old preview is deleted before msAngezeigteDatei is set;
    ''' in the reverse order the new temporary copy would be deleted.
    ''' </summary>
    Private Function MakePreview(sDateiname As String) As Boolean
        MakePreview = False

        Dim sExt As String
        Dim sNewDateiname As String


        Try
            sExt = Path.GetExtension(sDateiname).ToLower.Replace(".", "")
            If sExt = "rtf" Then
                MakePreview = LoadVorschau(sDateiname, StreamType.RichTextFormat)
                ' For RTF no temporary copy is made, so only the earlier file is cleaned up and
                ' the field stays empty.
                LoescheAlteVorschau()
            ElseIf sExt = "doc" OrElse sExt = "docx" Then
                GoTo Vorschau_16
            End If

            GoTo Vorschau_3
Vorschau_16:
            'word
            sNewDateiname = sDateiname
            If sExt = "docx" Then
                MakePreview = LoadVorschau(sNewDateiname, StreamType.WordprocessingML)
            Else
                MakePreview = LoadVorschau(sNewDateiname, StreamType.MSWord)
            End If

            LoescheAlteVorschau()
            ' LoadVorschau has replaced sNewDateiname with the temporary copy, or with an empty
            ' string if the copy failed.
            msAngezeigteDatei = sNewDateiname 'erst ab doc bei konvertierung
Vorschau_3:
            ' The fallback text appears when the load failed or the extension is not handled; the
            ' clean-up then also removes a copy that was just stored.
            If Not MakePreview Then
                TextControl1.ResetContents()
                TextControl1.Text = "Keine Vorschau möglich"
                LoescheAlteVorschau()
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor(NameOf(MakePreview), "Fehler", ex.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works on the node currently selected; sAufrufer is only traced. Grussformel nodes resolve
    ''' their file through GetFilenameFromTagGF, and all other nodes through the tag and then
    ''' iGetStandardDateiWithoutMSG. For those, the Kennzeichen check runs both before and after the
    ''' file is resolved, and a hit shows only the label. A missing file turns the icon to "vani"
    ''' and marks the label.
    ''' </summary>
    Private Sub LadeTextDateiVorschau(sAufrufer As String)
        Dim sDateiname As String
        Dim myNode As TreeNode

        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Anfang) Then oXPTrace.Monitor("LadeTextVorschau", sAufrufer)
            ' File anzeigen
            myNode = TreeView1.SelectedNode
            If Not IsNothing(myNode) Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("LadeTextVorschau", myNode.Text)
                End If

                If IsFileEntry(myNode, True) Then

                    Dim myname As String = GetNameFiltered(myNode.Name)


                    If IsNodeGrussformel(myname, "preview") Then
                        sDateiname = GetFilenameFromTagGF(myNode, True)
                        If Not File.Exists(sDateiname) Then
                            myNode.ImageKey = "vani"
                            myNode.SelectedImageKey = "vani"
                            ' The suffix is added once: a label longer than the suffix gets it
                            ' only if it does not already end with it, and a shorter label cannot
                            ' end with it. For example, "Brief" becomes "Brief (nicht gefunden)".
                            If myNode.Text.Length > " (nicht gefunden)".Length Then
                                If Not myNode.Text.EndsWith(" (nicht gefunden)") Then myNode.Text &= " (nicht gefunden)"
                            Else
                                myNode.Text &= " (nicht gefunden)"
                            End If
                            LoescheAlteVorschau(True)
                        Else
                            MakePreview(sDateiname)
                        End If
                    Else
                        sDateiname = GetFilenameFromTag(myNode)
                        If IstEintragMopedKennzeichen(sDateiname) Then
                            LoescheAlteVorschau(True)
                            TextBox1.Text = myNode.Text
                            Exit Sub
                        End If

                        sDateiname = modMain.iGetStandardDateiWithoutMSG(sDateiname)
                        If IstEintragMopedKennzeichen(sDateiname) Then
                            LoescheAlteVorschau(True)
                            TextBox1.Text = myNode.Text
                            Exit Sub
                        End If
                        ' Prüfen, ob Datei existiert, sonst Icon ändern
                        If Not File.Exists(sDateiname) Then
                            myNode.ImageKey = "vani"
                            myNode.SelectedImageKey = "vani"
                            If myNode.Text.Length > " (nicht gefunden)".Length Then
                                If Not myNode.Text.EndsWith(" (nicht gefunden)") Then myNode.Text &= " (nicht gefunden)"
                            Else
                                myNode.Text &= " (nicht gefunden)"

                            End If
                            LoescheAlteVorschau(True)
                        Else
                            MakePreview(sDateiname)
                        End If
                    End If

                    ' Reached after the preview attempt; for a missing file the info string is
                    ' empty.
                    TextBox1.Text = GetFileInfoString(sDateiname)
                End If

            Else
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("LadeTextVorschau", "Selection = NOTHING")
                End If

            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("LadeTextVorschau", "Fehler", ex.Message, ex.StackTrace)
            End If
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Ende) Then oXPTrace.Monitor("LadeTextVorschau")

    End Sub

    ''' <summary>
    ''' FileShare.ReadWrite lets the file be read while another process has it open. The whole file
    ''' goes into a byte array sized to its length and is decoded with the given code page. On an
    ''' error a message is shown and Nothing is returned.
    ''' </summary>
    Private Function ReadDataFromFile(sDateiname As String) As String
        Dim lDataStream As System.IO.FileStream = Nothing
        Dim sWert As String = Nothing

        Try
            lDataStream = New System.IO.FileStream(sDateiname, System.IO.FileMode.Open, System.IO.FileAccess.Read,
                                                    System.IO.FileShare.ReadWrite)
            Dim byteData(CInt(lDataStream.Length) - 1) As Byte
            lDataStream.Read(byteData, 0, CInt(lDataStream.Length))
            lDataStream.Close()
            sWert = System.Text.Encoding.GetEncoding(28591).GetString(byteData)
        Catch ex As Exception
            MsgBox("Die Textbausteindatei" & vbCr & sDateiname & vbCr & "kann nicht gelesen werden!")
        Finally
            If Not lDataStream Is Nothing Then lDataStream.Dispose()
        End Try
        Return sWert
    End Function

    ''' <summary>
    ''' The result is the path, a line break, the last write time, two spaces and the size, for
    ''' example "C:\t\a.rtf" + CRLF + time + "  1234 Bytes". It is empty if the file does not exist
    ''' or an error occurs.
    ''' </summary>
    Private Function GetFileInfoString(sDateiname As String) As String
        GetFileInfoString = String.Empty
        Try
            If File.Exists(sDateiname) Then
                GetFileInfoString = sDateiname & vbCrLf & File.GetLastWriteTime(sDateiname).ToString() & Space(2)
                Dim lFileInfo = New System.IO.FileInfo(sDateiname)
                GetFileInfoString = GetFileInfoString & lFileInfo.Length.ToString() & " Bytes"
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("GetFileInfoStr", "Fehler", ex.Message)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Does nothing, so no label edit is cancelled here.
    ''' </summary>
    Private Sub TreeView1_BeforeLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles TreeView1.BeforeLabelEdit
    End Sub

    ''' <summary>
    ''' Removes KENNZEICHEN_ID wherever it appears; otherwise, for a key ending in EFORMULAR_ID, it
    ''' cuts the last two characters. The Kennzeichen branch takes precedence.
    ''' </summary>
    Private Function GetNameFiltered(sName As String) As String

        If sName.Contains(KENNZEICHEN_ID) Then
            sName = sName.Replace(KENNZEICHEN_ID, String.Empty)
        ElseIf sName.EndsWith(EFORMULAR_ID) Then
            sName = sName.Substring(0, sName.Length - 2)
        End If
        Return sName 'Kennzeichen und idAutoren vor den Namen filtern
    End Function

#Region "Drag_Drop"

    ''' <summary>
    ''' First ignores drops that come within 100 ms of DragEnter. It then reads the dragged node and
    ''' the node under the mouse, and checks in this order: Grussformel, Autorentext, Standardtexte,
    ''' folder info, Kennzeichen, and dropping a node on itself. Only a confirmed move reaches the
    ''' paste handler.
    ''' </summary>
    Private Sub TreeView1_DragDrop(sender As Object, e As DragEventArgs) Handles TreeView1.DragDrop
        'selected Node is node_under_mouse, MoveNode parameter 
        'is the nummerically selected node 
        Dim movingNode As TreeNode = Nothing
        Dim movingNodeObj As Object
        Dim oSelNode As TreeNode = Nothing

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Anfang) Then oXPTrace.Monitor("TV1_DragDrop")

        Dim iMouseTimeleft As TimeSpan = mZeitspanne
        ' Nothing for a TimeSpan means zero, so this runs only once DragEnter has stored a time.
        ' For example, DragEnter at 10:00:00.000 and a drop at 10:00:00.050 give 50 ms, so the
        ' drop is ignored.
        If iMouseTimeleft <> Nothing Then 'Dateien kommen von außen (in rabaum vorhanden))
            iMouseTimeleft = Now.TimeOfDay
            iMouseTimeleft = iMouseTimeleft.Subtract(mZeitspanne)
            If iMouseTimeleft.TotalMilliseconds < 100 Then
                bDragDropAllowed = True
                myCutEntry = Nothing
                mZeitspanne = Nothing
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Ende) Then oXPTrace.Monitor("TV1_DragDrop", "only mouse-left longhold")
                Exit Sub
            End If
            mZeitspanne = Nothing
        End If
        TreeView1.HotTracking = False

        movingNodeObj = e.Data.GetData("System.Windows.Forms.TreeNode", True)
        If Not movingNodeObj Is Nothing Then
            movingNode = CType(movingNodeObj, TreeNode)
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("TV1_DragDrop", "DropNode = " & movingNode.Name)

            Dim pt As Point = TreeView1.PointToClient(Control.MousePosition)
            oSelNode = TreeView1.HitTest(pt).Node
            If oXPTrace.RADebugFlag() AndAlso Not oSelNode Is Nothing Then
                oXPTrace.Monitor("TV1_DragDrop", "SelNode = " & oSelNode.Name)
            End If
        End If

        If Not movingNode Is Nothing AndAlso Not oSelNode Is Nothing Then
            'Grussformel

            If IsNodeGrussformel(oSelNode.Name, "drop") OrElse
                    IsNodeGrussformel(movingNode.Name, "drag") Then
                myCutEntry = Nothing
            ElseIf IsAutorentext(oSelNode, True) OrElse
                    IsAutorentext(movingNode, True) Then
                myCutEntry = Nothing
            ElseIf IsStandardtexte(oSelNode, True) OrElse
                   IsStandardtexte(movingNode, True) Then
                myCutEntry = Nothing
            ElseIf WennOrdnerinhaltMutterID(movingNode.Name) > 0 OrElse IstEsOrdnerInfo(movingNode) Then
                ' This branch shows a message but leaves myCutEntry unchanged.
                MsgBox("Der Info-Eintrag eines Ordners kann nicht verschoben werden.", MsgBoxStyle.Information, mksTitel)
            ElseIf IsKennzeichen(oSelNode) OrElse IsKennzeichen(movingNode) Then
                MsgBox(mskKennzeichenHinweis, MsgBoxStyle.Information, mksTitel)
                myCutEntry = Nothing
            ElseIf oSelNode.Name = movingNode.Name Then
                bDragDropAllowed = True
                myCutEntry = Nothing
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Ende) Then oXPTrace.Monitor("TV1_DragDrop", "selfdropp")
                Exit Sub
            ElseIf MsgBox("Der Eintrag" + vbCr + ">" + movingNode.Text + "<" + vbCr + vbCr +
                   "wird verschoben und hinter" + vbCr +
                   ">" + oSelNode.Text + "<" + vbCr + vbCr +
                   "eingefügt." + vbCr + "Soll dieser Vorgang ausgeführt werden?",
                   vbQuestion + vbYesNo, mksTitel) = vbYes Then
                ' With bInit set, the AfterSelect events raised here only queue previews. The
                ' paste handler is called with the target selected and the dragged node in
                ' myCutEntry, and afterwards the dragged node is selected again.
                bInit = True
                TreeView1.SelectedNode = oSelNode
                myCutEntry = movingNode

                EinfügenToolStripMenuItem_Click(sender, New EventArgs)
                TreeView1.SelectedNode = movingNode
                bInit = False
            Else 'cancel
                myCutEntry = Nothing
            End If
            ' Every handled drop re-arms dragging, which MouseDown had disabled.
            bDragDropAllowed = True
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Ende) Then oXPTrace.Monitor("TV1_DragDrop")

    End Sub

    Private Sub TreeView1_DragEnter(sender As Object, e As DragEventArgs) Handles TreeView1.DragEnter
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Anfang) Then oXPTrace.Monitor("TV1_DragEnter", e.Effect.ToString)

        ' Sets the effect only when the allowed effect is exactly Move; combined effects leave
        ' Effect unchanged.
        If e.AllowedEffect = DragDropEffects.Move Then
            e.Effect = DragDropEffects.Move
        End If
        ' DragDrop uses this time for its 100 ms check.
        mZeitspanne = Now.TimeOfDay
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Ende) Then oXPTrace.Monitor("TV1_DragEnter", e.Effect.ToString)
    End Sub
#End Region

    ''' <summary>
    ''' F3 is matched on KeyCode and therefore works with modifier keys; the other keys are matched
    ''' on KeyData and work only without modifiers. Left and Right act only on folders whose image
    ''' matches and mark the key handled; Enter toggles the node.
    ''' </summary>
    Private Sub TreeView1_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeView1.KeyDown
        Dim myNode As TreeNode

        Select Case e.KeyCode
            Case Keys.F3
                SuchMalEbenWas(True, False)
                Exit Sub
        End Select
        myNode = TreeView1.SelectedNode
        If Not myNode Is Nothing Then
            Select Case e.KeyData
                Case Keys.Left
                    If myNode.ImageKey = IMAGE_OPEN Then
                        If myNode.IsExpanded Then myNode.Collapse()
                        e.Handled = True
                    End If
                Case Keys.Right
                    If myNode.ImageKey = IMAGE_CLOSED Then
                        If Not myNode.IsExpanded Then myNode.Expand()
                        e.Handled = True
                    End If
                Case Keys.Enter
                    If myNode.IsExpanded Then
                        myNode.Collapse()
                    Else
                        myNode.Expand()
                    End If
            End Select
        End If
    End Sub

    Private Sub TreeView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TreeView1.KeyPress
        Dim myNode As TreeNode
        Dim keyChar As Char
        Dim mySwitch As String

        myNode = TreeView1.SelectedNode
        If myNode Is Nothing Then Exit Sub

        keyChar = e.KeyChar
        ' Leaf entries reach the double-click handler only when bEXE is False; IMAGE_STANDARD
        ' entries always reach it, and every other image is ignored.
        If keyChar = Convert.ToChar(Keys.Enter) OrElse keyChar = Convert.ToChar(Keys.Return) Then
            mySwitch = myNode.ImageKey
            ' Textbaustein laden usw.
            Select Case mySwitch
                Case IMAGE_LEAF
                    'Textdaten
                    GoTo TV1KeyPressEvent_6
                Case IMAGE_STANDARD
                    'RA-EXE start
                    GoTo TV1KeyPressEvent_7
                Case Else
                    Exit Sub
            End Select
TV1KeyPressEvent_6:
            If bEXE Then
                Exit Sub
            End If
TV1KeyPressEvent_7:
            'Klick auf EXE-Programmstart, wenn EXE-Aufruf möglich
            TreeView1_NodeMouseDoubleClick(sender, New TreeNodeMouseClickEventArgs(myNode, MouseButtons.None, 0, 0, 0))
        End If
    End Sub

    Private Sub TreeView1_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeView1.MouseDown
        Dim sourceNode As TreeNode

        ' When dragging is armed, a left press selects the node under the mouse and starts Timer2.
        ' Every press then disarms dragging again; MouseUp re-arms it for users with the edit
        ' right, and so does DragDrop.
        If bDragDropAllowed AndAlso e.Button = MouseButtons.Left Then

            ' Get the node underneath the mouse.
            sourceNode = TreeView1.GetNodeAt(e.Location)

            TreeView1.SelectedNode = sourceNode

            If Not TreeView1.SelectedNode Is Nothing Then
                Timer2.Start()

                bDragDropAllowed = False
            End If

        End If
        bDragDropAllowed = False
    End Sub

    Private Sub TreeView1_MouseUp(sender As Object, e As MouseEventArgs) Handles TreeView1.MouseUp
        If e.Button = MouseButtons.Left Then bDragDropAllowed = bRechtZumAendern
    End Sub


    Private Sub TreeView1_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Anfang) Then oXPTrace.Monitor("TV1_NodeMouseClk")

        ' A right click selects the node first, so the context menu acts on the node that was
        ' clicked.
        If e.Button = MouseButtons.Right Then
            If Not e.Node Is Nothing Then
                TreeView1.SelectedNode = e.Node
            End If
        End If

        'Mousetimer als Tablethilfe, Nutzer brauchen Zeit für den Doppelklick

        Timer3.Interval = GetClickWaitTime()
        ' Every click, with either button, restarts Timer3 with the interval from
        ' GetClickWaitTime.
        Timer3.Start()

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Ende) Then oXPTrace.Monitor("TV1_NodeMouseClk")
    End Sub

#End Region

End Class

End Namespace
