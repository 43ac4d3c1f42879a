' Code for a form that lets users pick and manage text modules shown in TreeView1. It saves each
' user's open folders to the "tblT01LastOpen" table and loads "GF" entries from a maskes0.msk file
' into the tree. It also resolves node tags to file names and handles the context-menu actions for
' edit, new, rename and delete. Editing runs ModusBearbeiten, then GibDateiInfo to resolve the
' path, then TesteDatei to probe the file, and only then Bearbeiten. Deletes change rows in
' clsBackendXML.Datenbank first and call SchreibeStruktur afterwards. The flags bRechtZumAendern,
' mbStrukturNichtAktuell and bMitDateinamen are read across the handlers and decide whether an
' action may run.
Imports galvolin.common
Imports galvolin.common.ramain

Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

#Region "Declarations"


    ' old: keine Kontrolle der Aktualität wegen 2 Zugriffen
    ' Ob GFs-Kategorie angehängt wird

#End Region

    ''' <summary>
    ''' Resets every open-folder row of the current user to 0 and persists that. It then walks the
    ''' top-level nodes of TreeView1 and marks each open node as 1, adding a row when none exists,
    ''' and writes the structure after each node. The selected node's name is stored as the user's
    ''' last position. Errors are swallowed and only traced.
    ''' </summary>
    Public Sub SaveLastTreeOutfit()
        ' aktuellen Baumzustand der Textauswahl persistieren
        Dim vNode As TreeNode
        Dim bChildSelected As Boolean
        Dim sNodeName As String
        Dim iUser As String
        Dim laternenRow As DataRow
        Dim foundRows() As DataRow
        Dim vTmpTable As DataTable
        Try
            ' The user number is turned into a string because it is spliced straight into the
            ' DataTable.Select filter expressions below.
            iUser = CStr(RARuntime.Instance.RABenutzer.lNummer)
            If clsBackendXML.Datenbank IsNot Nothing Then
                vTmpTable = New DataTable
                For Each col As DataColumn In clsBackendXML.Datenbank.Tables("tblT01LastOpen").Columns
                    vTmpTable.Columns.Add(col.ColumnName, col.DataType)
                Next
                foundRows = clsBackendXML.Datenbank.Tables("tblT01LastOpen").Select("iBenutzer = " & iUser)
                For Each laternenRow In foundRows
                    vTmpTable.ImportRow(laternenRow)
                Next
            Else
                ' Without a loaded data set there is nothing to update, so the method reports this
                ' and leaves before touching any table.
                clsDatenbank.MessageMissingData("SaveLastTreeOutfit")
                Exit Sub
            End If
            ' default: close all opened nodes
            foundRows = clsBackendXML.Datenbank.Tables("tblT01LastOpen").Select("iBenutzer = " & iUser & " AND iFolderzustand <> 0")
            For Each laternenRow In foundRows
                laternenRow("iFolderzustand") = 0
            Next
            ' Writes the reset state before the open nodes are added back.
            SchreibeStruktur()
            ' eigentliche Nodes
            For Each vNode In Me.TreeView1.Nodes
                If vNode.IsSelected Then
                    Call clsDatenbank.WriteLastPosBenutzer(vNode.Name, iUser, Nothing)
                End If
                If vNode.ImageKey = IMAGE_OPEN Then
                    ' Kontrolle ob Vater offen ist, nicht dokumentieren
                    bChildSelected = False
                    Dim vParent As TreeNode = vNode.Parent
                    ' Climbs towards the root while every ancestor also shows IMAGE_OPEN. The
                    ' first ancestor that is not open sets bChildSelected, and that node is then
                    ' skipped. A root node has no parent and is always recorded when open.
                    While Not vParent Is Nothing And Not bChildSelected
                        If vParent.ImageKey = IMAGE_OPEN Then
                            vParent = vParent.Parent
                        Else
                            bChildSelected = True
                        End If
                    End While
                    If Not bChildSelected Then
                        ' The last 8 characters of the node name are cut off to get the StructurID
                        ' used as the row key. The name must be at least 8 characters long, or
                        ' Left gets a negative length and the catch block takes over.
                        sNodeName = Microsoft.VisualBasic.Left(vNode.Name, Len(vNode.Name) - 8)
                        foundRows = clsBackendXML.Datenbank.Tables("tblT01LastOpen").Select("StructurID = " & sNodeName & " AND iBenutzernummer = " & iUser)
                        If foundRows.Length = 0 Then
                            laternenRow = clsBackendXML.Datenbank.Tables("tblT01LastOpen").NewRow
                            clsBackendXML.Datenbank.Tables("tblT01LastOpen").Rows.Add(laternenRow)
                        Else
                            laternenRow = foundRows(0)  'wieso kein NewRow ??
                        End If
                        laternenRow("iBenutzer") = iUser
                        laternenRow("StructurID") = sNodeName
                        ' The value 1 is what this table uses to mean "opened".
                        laternenRow("iFolderZustand") = 1    '04.11.09 1 als Opened für Textauswahl
                        SchreibeStruktur()
                    End If
                End If
            Next
        Catch ex As Exception
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPT_SYSTEM) Then
                oXPTrace.Monitor("SaveLastTreeOutfit", "Fehler", ex.Message)
            End If
        End Try
    End Sub
    ' TVP Text einfügen: Autorentexte anzeigen
    Protected Function ZeigeAutorentexte(ByVal vbLoescheLeereDB As Boolean) As Integer
        Return Nothing
    End Function

    ' TVP Einfügen GFs in Anzeige, vorher schauen ob maskes0.msk existiert
    Protected Sub ZeigeGFs()
        Dim nodGF As TreeNode
        Dim msk_path As String
        Dim msFiledata As String
        Dim iNumberGF As Integer = 0
        Dim arrStr() As String
        Try
            msk_path = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "mas\maskes0.msk"
            ' RAFileExist returning 0 means the file is absent. When both locations fail, msk_path
            ' becomes Nothing and only a trace message follows.
            If RARuntime.Instance.RAFileExist(msk_path) = 0 Then
                msk_path = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "mas\maskes0.msk"
                If RARuntime.Instance.RAFileExist(msk_path) = 0 Then
                    msk_path = Nothing
                End If
            End If
            If msk_path IsNot Nothing Then
                ' The file is read with code page 28591 (ISO-8859-1). The root node is only
                ' created when the content holds at least one tab.
                msFiledata = iGetStandardDateiString(msk_path, 28591)
                If Not String.IsNullOrEmpty(msFiledata) AndAlso msFiledata.Contains(vbTab) Then
                    nodGF = TreeView1.Nodes.Add("GF000", "Grußformeln", IMAGE_CLOSED, IMAGE_CLOSED)
                    nodGF.ToolTipText = String.Empty
                    arrStr = Split(msFiledata, vbCrLf)
                    Dim itab As Integer
                    Dim sFileName As String
                    Dim arrFileTitle As String
                    ' The loop stops one short of the last split element, so text after the final
                    ' CrLf (empty when the file ends with a line break) is never turned into an
                    ' entry. Lines without a tab are skipped and do not advance the counter.
                    For i As Integer = 0 To UBound(arrStr) - 1
                        itab = arrStr(i).IndexOf(vbTab)
                        If itab > -1 Then
                            iNumberGF += 1
                            arrFileTitle = "[" & arrStr(i).Substring(itab + 1).Trim & "] "
                            sFileName = arrStr(i).Substring(0, itab).Trim
                            If bMitDateinamen Then '05.08.2010
                                sFileName = arrFileTitle & sFileName
                            End If
                            ' Keys count only accepted lines: GF001, GF002 and so on. With
                            ' bMitDateinamen the bracketed Tag text is prefixed to the displayed
                            ' text.
                            nodGF.Nodes.Add("GF" & iNumberGF.ToString("000"), sFileName, IMAGE_LEAF, IMAGE_LEAF).Tag = arrFileTitle
                        End If
                    Next i
                    nodGF.Tag = iNumberGF
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("ZeigeGFs", "Show " & iNumberGF.ToString & " Grußformeln")
                    End If
                ElseIf oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPT_SYSTEM) Then
                    oXPTrace.Monitor("ZeigeGFs", "maskes0.msk empty")
                End If
            ElseIf oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPT_SYSTEM) Then
                oXPTrace.Monitor("ZeigeGFs", "maskes0.msk not found")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "Zeige Grußformeln")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a GF node's Tag into a file name. Example: a Tag of "[gf01.rtf] " has length 10, and
    ''' Substring(1, 7) strips the leading "[" and the trailing "] ", giving "gf01.rtf".
    ''' </summary>
    Protected Function GetFilenameFromTagGF(ByRef nodGF As TreeNode, ByVal bFullname As Boolean) As String
        Dim sFilename As String
        sFilename = nodGF.Tag.ToString
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPT_FUNCTION) Then
            oXPTrace.Monitor("GetFNameFrTagGF", sFilename)
        End If
        'Filename in eckigen Klammern?
        If sFilename.StartsWith("[") Then
            sFilename = sFilename.Substring(1, sFilename.Length - 3)
        End If
        If Not String.IsNullOrEmpty(sFilename) Then
            ' A backslash is taken to mean the Tag already holds a full path. It is reduced to the
            ' bare name without extension only when bFullname is False.
            If sFilename.Contains("\") Then     ' sFilename ist fullname
                If Not bFullname Then
                    sFilename = System.IO.Path.GetFileNameWithoutExtension(sFilename)
                End If
            Else
                If bFullname Then
                    ' A bare name is resolved to a full path through iGetStandardDateiWithoutMSG.
                    ' On success the full path is written back into the Tag in bracket form, so
                    ' later calls take the backslash branch.
                    Dim sDatei As String = iGetStandardDateiWithoutMSG(sFilename)
                    If Not String.IsNullOrEmpty(sDatei) Then
                        sFilename = sDatei
                        nodGF.Tag = "[" & sFilename & "] "  '05.08.2010 Vorbereitung, um in der Liste gleich den fullname anzuzeigen.
                    End If
                End If
            End If
        End If
        If oXPTrace.RADebugFlag((contracts.XPtraceSysDebug.XPT_INSIDE)) Then
            oXPTrace.Monitor("GetFNameFrTagGF", sFilename)
        End If

        Return sFilename
    End Function

    ' Ersatzpfade statt Dateiname
    Protected Sub ZeigeLiefertexteNeu()

    End Sub

#Region "Kontextmenüliste"

    Private Sub TextbausteinbearbeitenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextbausteinbearbeitenToolStripMenuItem.Click
        If bRechtZumAendern Then
            ModusBearbeiten(False, "")
        Else
            MsgBox("Sie besitzen kein Recht zum Ändern")
        End If
    End Sub
    ''' <summary>
    ''' With an empty vsDateiname the file comes from the selected tree node. If it cannot be
    ''' resolved to a standard file, the method ends silently. With a name given (the "new module"
    ''' path), that name is used directly. Either way TesteDatei must return an empty message before
    ''' Bearbeiten is called.
    ''' </summary>
    Private Sub ModusBearbeiten(ByVal bNeu As Boolean, ByVal vsDateiname As String)
        Dim vNode As TreeNode
        Dim sFilename As String = Nothing
        Dim sMsg As String
        Dim bIsGF As Boolean = False
        Try
            ' Test, ob Datei angelegt werden kann
            If Len(vsDateiname) = 0 Then
                vNode = Me.TreeView1.SelectedNode
                If vNode IsNot Nothing Then
                    If IsFileEntry(vNode, True) Then
                        If IsNodeGrussformel(vNode.Name, IMAGE_OPEN) Then
                            sFilename = GetFilenameFromTagGF(vNode, True) '05.08.2010
                            bIsGF = True
                        Else
                            sFilename = Trim(CStr(vNode.Tag))
                            If Len(sFilename) <> 0 Then
                                ' After Trim a Tag like "[x.rtf] " becomes "[x.rtf]". Mid from
                                ' position 2 with length Len-2 then drops both brackets, giving
                                ' "x.rtf".
                                sFilename = Mid(sFilename, 2, Len(sFilename) - 2)   ' "[" bis "]" und " " entfernen
                            Else
                                sFilename = clsDatenbank.GetTextFilename(vNode.Name)
                            End If
                        End If
                    End If
                    If Not bIsGF Then
                        ExtrahiereFilenameAusSternAundText(sFilename) '27.04.10
                        If Len(sFilename) Then
                            ' GibDateiInfo returns 1 only when a standard file path was found, and
                            ' it replaces sFilename with that path through ByRef. Any other result
                            ' clears the name so the method exits below.
                            If GibDateiInfo(sFilename) <> 1 Then
                                sFilename = ""
                            End If
                        End If
                    End If
                End If
                If Len(sFilename) = 0 Then
                    Exit Sub
                End If
            Else
                If Not bWord And Not bKTV And bDocx And Not bEXE Then
                    sMsg = "Der Baustein wird zum Bearbeiten in Word geöffnet."
                    sMsg &= vbCr & "Die Textbausteinverwaltung wird dazu geschlossen."
                    MsgBox(sMsg, vbInformation, mksTitel)
                End If
                sFilename = vsDateiname
            End If
            ' TesteDatei returns an empty string on success. Any text is the reason shown to the
            ' user, and Bearbeiten is then skipped.
            sMsg = TesteDatei(sFilename, bNeu)
            If Len(sMsg) Then
                MsgBox("Datei kann nicht bearbeitet werden." & vbCr & "Grund: " & sMsg, vbExclamation, mksTitel)
            Else
                If bNeu And Not bKTV Then
                    sMsg = "Der Baustein wird zum Bearbeiten in Word geöffnet." & vbCr & "Die Textbausteinverwaltung wird dazu geschlossen."
                    MsgBox(sMsg, vbInformation, mksTitel)
                End If
                Bearbeiten(sFilename, bNeu)
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag((contracts.XPtraceSysDebug.XPT_SYSTEM)) Then
                oXPTrace.Monitor("ModusBearbeiten", "NEU", ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Probes whether a file can be written. For a new file, CreateNew fails if the file already
    ''' exists; otherwise a minimal RTF skeleton is written using code page 1252. For an existing
    ''' file, opening it for write with FileShare.None fails while another process holds it.
    ''' Exceptions turn into the returned message, and the stream is closed in Finally.
    ''' </summary>
    Protected Function TesteDatei(ByVal vsFilename As String, ByVal bNeueDatei As Boolean) As String
        Dim fs As System.IO.FileStream = Nothing
        Dim sMsg As String = String.Empty
        Try
            If bNeueDatei Then  ' Neuanlage
                fs = New System.IO.FileStream(vsFilename, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)
                Using sw As New System.IO.StreamWriter(fs, System.Text.Encoding.GetEncoding(1252))
                    sw.Write("{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1031{\fonttbl{\f0\fnil\fcharset0 Arial;}}\pard\fs22 \f1\par}")
                    RARuntime.Instance.RABSleep(20)
                    sw.Close()
                End Using
            Else
                If RARuntime.Instance.RAFileExist(vsFilename) Then
                    fs = New System.IO.FileStream(vsFilename, System.IO.FileMode.Open, System.IO.FileAccess.Write, System.IO.FileShare.None)
                Else
                    sMsg = "Datei nicht vorhanden"
                End If
            End If
            RARuntime.Instance.RABSleep(20)
        Catch ex As Exception
            sMsg = ex.Message & " (" & Err.Number.ToString & ")"
        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try
        Return sMsg
    End Function

    ''' <summary>
    ''' Resolves a path and reports how. The result is 1 when a standard file was found and 2 when
    ''' it was not or an error occurred. It is 5 when the selected tree node's key ends with "NEU",
    ''' whatever was found. vsPfad is overwritten with the resolved path, the unresolved input, or
    ''' the exception message.
    ''' </summary>
    Protected Function GibDateiInfo(ByRef vsPfad As String) As Integer
        Dim iRet As Integer
        Dim vNode As TreeNode
        Dim str As String = Nothing
        Dim stringInputDatei As String = Nothing
        Dim bNew As Boolean
        Try
            If Len(vsPfad) = 0 Then ' es wurde nichts übergeben
                ' When the list box shows text, the file comes from marrListTBs at the selected
                ' index. In that case bNew stays False, so 5 is only possible through the tree
                ' branch.
                If Len(XpListBox1.Text) Then
                    stringInputDatei = marrListTBs(XpListBox1.SelectedIndex)
                    ' The lookup is attempted only when InStr finds no "A" in the name. A name
                    ' containing "A" falls through to result 2 with the name unchanged.
                    If InStr(stringInputDatei, "A") = 0 Then
                        str = iGetStandardDateiWithoutMSG(stringInputDatei)
                    End If
                Else
                    vNode = Me.TreeView1.SelectedNode
                    If IsFileEntry(vNode, True) Then
                        If vNode.Name.EndsWith("NEU") Then bNew = True
                        stringInputDatei = Trim(CStr(vNode.Tag))
                        If Len(stringInputDatei) = 0 Then
                            stringInputDatei = clsDatenbank.GetTextFilename(vNode.Name)
                        Else
                            stringInputDatei = Mid(stringInputDatei, 2, Len(stringInputDatei) - 2)
                        End If
                        If Len(stringInputDatei) Then
                            If InStr(stringInputDatei, "A") = 0 Then
                                str = iGetStandardDateiWithoutMSG(stringInputDatei)
                            End If
                        End If
                    End If
                End If
            Else ' vsPfad ist NichtLeer
                stringInputDatei = vsPfad
                If InStr(stringInputDatei, "A") = 0 Then
                    str = iGetStandardDateiWithoutMSG(stringInputDatei)
                End If
            End If
            If Len(str) Then 'dateiinfo vorhanden
                vsPfad = str
                If bNew Then
                    iRet = 5
                Else
                    iRet = 1 'standarddatei
                End If
            Else
                vsPfad = stringInputDatei
                If bNew Then
                    iRet = 5
                Else
                    iRet = 2
                End If
            End If
        Catch genErr As Exception
            vsPfad = genErr.Message
            iRet = 2
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Marks the structure as being updated while EinfuegenRichtig creates the new entry in
    ''' new-module insert mode. A non-empty returned path is opened through ModusBearbeiten with
    ''' bNeu set, so TesteDatei creates the file.
    ''' </summary>
    Private Sub TextbausteinNeuErstellenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextbausteinNeuErstellenToolStripMenuItem.Click, TextbausteinNeuErstellenToolStripMenuItem1.Click    ' 10.09.2009 For Infos bei Mehrfacheinträgen
        Dim sReturn As String
        If AenderungNichtMoeglich(Nothing) Then Exit Sub
        mbStrukturWirdAktualisiert = True
        glEinfuegeModus = InsertModus.IM_NeuerBaustein
        sReturn = EinfuegenRichtig(False)
        If Len(sReturn) Then
            ModusBearbeiten(True, sReturn)
        End If
        mbStrukturWirdAktualisiert = False
    End Sub


    Private Sub UmbenennenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UmbenennenToolStripMenuItem.Click, UmbenennenToolStripMenuItem2.Click ' 10.09.2009 Infos bei Mehrfacheinträgen

        Dim vNode As TreeNode = Me.TreeView1.SelectedNode
        If vNode Is Nothing Then Return
        If IsNodeGrussformel(vNode.Name, "rename") Then Return
        ' Entries for flags, and the node titled "Kennzeichen" when mbUseAktuelleKennzeichen is
        ' set, only show a hint. Numeric node names are the editable structure entries.
        If IsKennzeichen(vNode, False) OrElse (mbUseAktuelleKennzeichen AndAlso vNode.Text = "Kennzeichen") Then ' 23.10.09 use KennzName
            MsgBox(mskKennzeichenHinweis, MsgBoxStyle.Information, mksTitel)
        ElseIf IsNumeric(vNode.Name) Then
            If Not AenderungNichtMoeglich(vNode) Then
                ' Keeps the text from before the edit. When file names are shown,
                ' BlendeDateinameAus is called first so the inline edit does not include the file
                ' name.
                msLabelEdit = vNode.Text
                If bMitDateinamen Then '05.08.2010
                    BlendeDateinameAus(vNode)    ' kein Dateiname durch umbenennen 
                End If
                TreeView1.LabelEdit = True
                vNode.BeginEdit()
            End If
        Else
            If vNode.Name.EndsWith("NEU") Then
                MsgBox("Einträge im Lieferordner für Textbausteine" & vbCr & _
                       "können nicht umbenannt werden.", MsgBoxStyle.Information, mksTitel)
            ElseIf IsAutorentext(vNode, False) Then
                MsgBox("Einträge unterhalb des SELVOLIO E-Formularhandbuchs können nicht umbenannt werden.", MsgBoxStyle.Information, mksTitel)
            ElseIf IsStandardtexte(vNode, False) Then
                Helper.ZeigeRAMsgBox("Eintrag Standardtexte kann nicht umbenannt werden.", True, mksTitel)
            Else
                MsgBox("Unerwarteter Name der TreeNode:" & vbCr & vNode.Name, MsgBoxStyle.Exclamation, mksTitel)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Guards run in a fixed order: protected entries, "NEU" entries, flag entries, then GF
    ''' entries, and then the staleness check. Only after the user confirms are rows deleted from
    ''' "tblT01Structur". Afterwards the parent folder is refilled if it became empty, and
    ''' SchreibeStruktur runs only when something changed.
    ''' </summary>
    Private Sub LöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LöschenToolStripMenuItem.Click, LöschenToolStripMenuItem1.Click  ' 10.09.2009 Infos bei Mehrfacheinträgen

        Dim vNode As TreeNode
        Dim vParentNode As TreeNode
        Dim ssAdd As String
        Dim sItemText As String
        Dim sItemImageKey As String
        Dim iMutterID As Integer
        Dim bAenderung As Boolean = False
        Try
            vNode = Me.TreeView1.SelectedNode
            If vNode Is Nothing Then Return
            If IsAutorentext(vNode, False) Then
                MsgBox("SELVOLIO E-Formularhandbuchtexte können nicht gelöscht werden.", MsgBoxStyle.Information, mksTitel)
                Exit Sub
            End If
            If IsStandardtexte(vNode, False) Then
                Helper.ZeigeRAMsgBox("Eintrag Standardtexte kann nicht gelöscht werden.", True, mksTitel)
                Exit Sub
            End If
            If vNode.Name.EndsWith("NEU") Then
                MsgBox("Im Lieferordner für Textbausteine" & vbCr & _
                       "kann nicht gelöscht werden.", MsgBoxStyle.Information, mksTitel)
                Exit Sub
            End If
            If IsKennzeichen(vNode, True) Then Exit Sub
            If IsNodeGrussformel(vNode.Name, "delete") Then
                ' Only the GF root can be removed, and this just drops it from the tree and sets
                ' miMitGrussformeln to 0. Deleting a single GF leaf does nothing.
                If vNode.Name = "GF000" Then
                    If Helper.NewMsgQuestion("Grußformeln hier für aktiven Benutzer nicht mehr anzeigen?", "Auswahl Grußformel", Nothing) Then
                        TreeView1.Nodes.Remove(vNode)
                        miMitGrussformeln = 0
                    End If
                End If
                Exit Sub
            End If
            If AenderungNichtMoeglich(vNode) Then Exit Sub
            sItemText = vNode.Text
            sItemImageKey = vNode.ImageKey
            vParentNode = vNode.Parent
            If sItemImageKey <> IMAGE_LEAF And sItemImageKey <> IMAGE_INFO Then
                ssAdd = "und alle Untereinträge werden "
            Else

                If vNode.ImageKey = IMAGE_INFO Then
                    If Not vParentNode Is Nothing Then
                        ' An info entry that is the folder's only child must stay, so the folder
                        ' keeps at least one entry.
                        If vParentNode.Nodes.Count = 1 Then
                            MsgBox("Der Info-Eintrag eines Ordners kann nicht gelöscht werden," & vbCr & "solange keine weiteren Untereinträge vorhanden sind.", MsgBoxStyle.Information, mksTitel)
                            vParentNode = Nothing
                            vNode = Nothing
                            Exit Sub
                        End If
                    End If
                End If
                ssAdd = " wird "
            End If

            If MsgBox("Der Eintrag '" & sItemText & "' " & ssAdd & "gelöscht." & vbCrLf & _
                      "Sind Sie sicher, dass dieser Eintrag gelöscht werden soll? Dieser Vorgang ist nicht umkehrbar.", _
                      MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Textbausteinverwaltung - Achtung") = MsgBoxResult.Yes Then

                Me.Cursor = Cursors.WaitCursor
                ' From here the node name is used as the StructurID in filter expressions and for
                ' GetMutterID. This must happen before the node is removed from the tree.
                sItemText = vNode.Name                ' sItemText wird hier zu sItemName umbenannt!
                iMutterID = clsDatenbank.GetMutterID(sItemText)  ' Mutter-/Oberordner holen
                If sItemImageKey = IMAGE_INFO Then
                    Dim foundRows() As DataRow
                    foundRows = clsBackendXML.Datenbank.Tables("tblT01Structur").Select("StructurID = " & sItemText)
                    If foundRows.Length = 1 Then
                        foundRows(0).Delete()
                        bAenderung = True
                        TreeView1.Nodes.Remove(vNode)
                    Else
                        MsgBox("LöschenToolStripMenuItem_Click:" & vbCr & "Strukturfehler gefunden!")
                    End If
                Else
                    If sItemImageKey = IMAGE_LEAF Then  ' Dateiname löschen
                        If clsDatenbank.GetFileID(sItemText) <> Integer.MinValue Then
                            Dim foundRows() As DataRow
                            foundRows = clsBackendXML.Datenbank.Tables("tblT01Structur").Select("StructurID = " & sItemText)
                            If foundRows.Length = 1 Then
                                foundRows(0).Delete()
                                bAenderung = True
                            Else
                                MsgBox("LöschenToolStripMenuItem_Click:" & vbCr & "Strukturfehler gefunden!")
                            End If
                        Else
                            MsgBox("sFileID nicht bestimmbar", , "Löschen")
                        End If
                        ' The leaf leaves the tree even when GetFileID gives Integer.MinValue and
                        ' no row was deleted. In that case bAenderung stays False and nothing is
                        ' written.
                        TreeView1.Nodes.Remove(vNode)
                    Else   ' alle Unterordner löschen mit zugehörigen Objekten und sich selbst
                        Me.Cursor = Cursors.WaitCursor
                        ShowStatus("Lösche...")
                        ' Folder deletion only touches the data for numeric names. Its Boolean
                        ' result decides whether the structure is written, while the node is
                        ' removed from the tree in every case.
                        If IsNumeric(sItemText) Then bAenderung = clsDatenbank.DeleteFolderWithAllChildren(CInt(sItemText))
                        TreeView1.Nodes.Remove(vNode)
                        ShowStatus("")
                        Me.Cursor = Cursors.Default
                    End If
                End If
                ' The parent is refilled both in the data (by mother ID) and in the tree. A True
                ' result from the data side also forces a write.
                If clsDatenbank.GibOrdnerMindestensEinenEintrag(iMutterID.ToString, TreeView1) Then bAenderung = True
                ' TVP Kontrolle, ob jeweils mindestens ein Eintrag in vParentNode vorhanden ist.
                GibNodeMindestensEinenEintrag(vParentNode)
                If bAenderung Then
                    ShowStatus("Aktualisiere Datendatei...")
                    SchreibeStruktur()
                    ShowStatus("")
                End If
            End If
        Catch ex As Exception
            ShowStatus("")
            If oXPTrace.RADebugFlag((contracts.XPtraceSysDebug.XPT_SYSTEM)) Then
                oXPTrace.Monitor("Loeschen", "Toolstrip", ex.Message)
            End If
            MsgBox("Eintrag konnte nicht gelöscht werden:" & vbCr & ex.Message, , mksTitel)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub



    ''' <summary>
    ''' Adds an info child to a folder node that has no children left, keyed by the folder's numeric
    ''' Tag, and selects it. Nodes.Find(..., True)(0) takes the first node anywhere in the tree with
    ''' the same name. If none is found, the index fails and the error is only traced.
    ''' </summary>
    Private Sub GibNodeMindestensEinenEintrag(ByRef dNode As TreeNode)
        Dim newNode As TreeNode
        Try
            If dNode IsNot Nothing AndAlso dNode.Nodes.Count = 0 Then
                If IsNumeric(dNode.Tag) Then
                    newNode = TreeView1.Nodes.Find(dNode.Name, True)(0).Nodes.Add(CStr(dNode.Tag), mks_OrdnerInfoText, IMAGE_INFO, IMAGE_INFO)
                    TreeView1.SelectedNode = newNode
                End If
            End If
        Catch genErr As Exception
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPT_SYSTEM) Then
                oXPTrace.Monitor("GibNodeMind", "EinenEintrag", genErr.Message)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' The result depends only on mbStrukturNichtAktuell. When it is set, the user is told to
    ''' reload first and True tells the caller to abort.
    ''' </summary>
    Private Function AenderungNichtMoeglich(oNode As TreeNode) As Boolean
        Dim bAbbruch As Boolean = False

        If mbStrukturNichtAktuell Then
            MsgBox("Die Textbausteinverwaltung ist durch einen anderen" & vbCr & "Benutzer geändert worden, seit sie hier geladen wurde." & vbCr & _
                   "Um eigene Änderungen vornehmen zu können, muss" & vbCr & "vorher die Struktur neu eingelesen werden.", , "Textbausteinverwaltung Hinweis")
            bAbbruch = True
        End If
        Return bAbbruch
    End Function

    ' wirkt nur bei gleichlanger Dest wie Source
    Private Function BetterFileCopy(vsSource As String, vsDest As String) As Integer
        Dim iRet As Integer = 0
        Dim fsSource As System.IO.FileStream = Nothing
        Dim fsDest As System.IO.FileStream = Nothing     ' file_out
        Try
            ' open file with read access
            fsSource = New System.IO.FileStream(vsSource, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' The whole source is read into one buffer with a single Read call. CInt throws for
            ' files over Integer.MaxValue bytes, which lands in the catch block.
            Dim iLen As Integer = CInt(fsSource.Length)
            Dim btSource(iLen - 1) As Byte
            fsSource.Read(btSource, 0, iLen)
            ' FileMode.Create overwrites an existing target. The return value is 0 on success,
            ' otherwise the Err.Number of the failure.
            fsDest = New System.IO.FileStream(vsDest, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            fsDest.Write(btSource, 0, btSource.Length)
        Catch ex As Exception
            iRet = Err.Number
        Finally
            If fsSource IsNot Nothing Then
                fsSource.Close()
                fsSource.Dispose()
            End If
            If fsDest IsNot Nothing Then
                fsDest.Close()
                fsDest.Dispose()
            End If
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Builds the target path for a new module as data path + sVerz_stdDaten + "tbs\" + the bare
    ''' file name, all in lower case. Example: "C:\X\Brief.RTF" becomes
    ''' "&lt;dat&gt;\&lt;verz&gt;tbs\brief.rtf". sVerz_stdDaten is joined without a separator, so it
    ''' must end with a backslash; when it is Nothing, an empty string is returned.
    ''' </summary>
    Protected Function GetPfadNeuerBaustein(sFileName As String) As String
        Dim str As String
        If sVerz_stdDaten Is Nothing Then
            If oXPTrace.RADebugFlag((contracts.XPtraceSysDebug.XPT_SYSTEM)) Then
                oXPTrace.Monitor("GetPfadNeuBaust", "ERR", "sVerz_stdDaten nicht definiert")
            End If
            str = String.Empty
        Else
            With RARuntime.Instance
                str = LCase(.RAAddBackSlash(.RAPlatz.sDatPath) & sVerz_stdDaten & "tbs\" & System.IO.Path.GetFileName(sFileName))
            End With
        End If
        Return str
    End Function

    Private Sub BearbeitenToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextbausteinBearbeitenToolStripMenuItem1.Click
        If bRechtZumAendern Then
            ModusBearbeiten(False, String.Empty)
        Else
            MsgBox("Sie besitzen kein Recht zum Ändern")
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Opens the help PDF with its associated program through Process.Start, or shows a hint when
    ''' the file is missing. The parameter hides the form's field of the same name, so a Nothing
    ''' argument only affects the dialog title.
    ''' </summary>
    Private Sub ZeigeFormularbuch(ByVal mksTitel As String)
        Dim sPathForTVFormBook As String
        Try
            sPathForTVFormBook = Me.GetPathForTextformularBook()
            If Not String.IsNullOrEmpty(sPathForTVFormBook) Then
                System.Diagnostics.Process.Start(sPathForTVFormBook)
            Else
                If mksTitel Is Nothing Then mksTitel = String.Empty
                MsgBox("Das Textformularbuch für die Anwaltskanzlei" & vbCr & _
                       "ist nicht vorhanden.", MsgBoxStyle.Information, mksTitel & " - Hinweis")
            End If
        Catch expErr As Exception
            GenerateError("Zeige Buch")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the fixed PDF name under the help path, or Nothing when RAFileExist reports 0.
    ''' </summary>
    Private Function GetPathForTextformularBook() As String
        Dim vsPath As String = "Textformularbuch_fuer_die Anwaltskanzlei.pdf"
        vsPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & vsPath
        If RARuntime.Instance.RAFileExist(vsPath) = 0 Then vsPath = Nothing
        Return vsPath
    End Function
End Class
End Namespace
