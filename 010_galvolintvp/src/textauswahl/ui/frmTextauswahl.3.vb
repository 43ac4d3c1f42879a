' Partial form code for a text-module picker that sets up its controls, loads the XML structure
' data and builds the folder tree, and handles the form's lifecycle events. frmTextauswahl_Load
' runs everything in order: it reads or creates the structure data through clsBackendXML, checks
' edit rights, starts a directory watcher, fills the tree and then opens a preselected node
' through ÖffneKnotenAltSetting or ÖffneKnotenStructurID. UpdateTreeView and BlendeDateinameAus
' add and strip a "[filename] " prefix on leaf node texts. Shared form flags such as bInit, bEXE,
' bRechtZumAendern and iTestProcID tie Load, Activated and the closing handlers together. bInit
' stays set until the very end of Load so that Activated does not move focus too early.
Imports talrevik.business.documentmanager.interfaces
Imports galvolin.central.global.definitions
Imports galvolin.ui
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain


Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits Form

    ''' <summary>
    ''' Applies fonts, colours, anchors and initial sizes to the designer controls; Load calls it
    ''' only when parameter 20373 is active. Exceptions are traced and swallowed, so a failing step
    ''' leaves the rest of the layout unapplied without stopping Load.
    ''' </summary>
    Private Sub InitControls()
        Const sPROC As String = "InitControls"
        Dim oFont As Font
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_AboveNormal) Then oXPTrace.Monitor(sPROC)

            ' ValueMember and DisplayMember bind items by their "ID" and "Text" properties, and
            ' MultiExtended allows Shift and Ctrl range selection.
            With XpListBox1
                .ValueMember = "ID"
                .DisplayMember = "Text"
                .SelectionMode = SelectionMode.MultiExtended
            End With
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(sPROC, "XpListBox1 formatted")

            Label3.Text = String.Empty
            ' The minimize box is only offered when parameter 256 is active and the form was
            ' opened by the "TextbausteinverwaltungEXE" caller instance.
            If Helper.AufParameterAktiv(256, 0) AndAlso Not String.IsNullOrEmpty(sAufrufInstanz) AndAlso sAufrufInstanz = "TextbausteinverwaltungEXE" Then
                Me.MinimizeBox = True
            End If

            ' One Font instance is shared by all six controls, so it must not be disposed while
            ' any of them is still alive.
            oFont = New Font("Segoe UI", 10)
            Label1.Font = oFont
            Label2.Font = oFont
            Label3.Font = oFont
            TextBox1.Font = oFont
            TreeView1.Font = oFont
            XpListBox1.Font = oFont

            ' Both labels are shifted up by 2 pixels after the font change, keeping them level
            ' with the neighbouring controls.
            Label2.Top -= 2
            Label3.Top -= 2

            XpToolBar1.BackColor = Color.White
            Me.BackColor = Color.White
            ToolStripButton5.BackColor = Color.White
            ToolStripButton8.BackColor = Color.White
            Me.Icon = My.Resources.TBS_6_21
            TextBox1.BackColor = Color.White
            TextBox1.BorderStyle = BorderStyle.None
            SplitContainer1.BackColor = Color.White

            ' Hides the toolbar's "new" button when Helper.IsRMMobilBox reports true.
            If Helper.IsRMMobilBox() Then
                XpToolBar1.Button(BtnIds.Neu).Visible = False
            End If

            Label1.Text = "Gewählte Texte:"

            ' Seeds the remembered window state with Normal before any resize handling reads it.
            mMerkwerte.AktWState = FormWindowState.Normal
            With SplitContainer2
                ' Panel1 of SplitContainer2 (tree) keeps its width on resize and Panel2 (preview)
                ' absorbs the change; in SplitContainer1 it is the other way round, with the lower
                ' Panel2 fixed.
                .FixedPanel = FixedPanel.Panel1
                .SplitterWidth = 1
            End With
            With SplitContainer1
                .FixedPanel = FixedPanel.Panel2
                .Panel1.BackColor = Color.White
                .Panel2.BackColor = Color.White
                .BackColor = Color.White
                .SplitterWidth = 1
            End With
            With XpListBox1
                .BorderStyle = BorderStyle.FixedSingle
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                ' Sizes the list to exactly three rows, e.g. ItemHeight 20 gives a height of 60.
                .Height = (.ItemHeight * 3)
            End With
            XpAktenNr.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            Label2.Anchor = XpAktenNr.Anchor
            Label3.Anchor = XpAktenNr.Anchor
            With SplitContainer2
                .Panel2.BackColor = Color.White
                ' TextBox1 starts at x = 5 and runs to the right edge of the preview panel;
                ' TextControl1 reuses the same left edge so that both line up.
                TextBox1.Left = 5
                TextBox1.Width = .Panel2.Width - TextBox1.Left
                TextControl1.Left = TextBox1.Left

                ' The tree fills the whole of Panel1, so these sizes must be read after the
                ' splitter settings above have been applied.
                TreeView1.Height = .Panel1.Height
                TreeView1.Left = 0
                TreeView1.Width = .Panel1.Width
                TreeView1.BorderStyle = BorderStyle.None
            End With
            ' The preview control ends where the tree ends, e.g. tree height 500 and
            ' TextControl1.Top 40 give a height of 460.
            TextControl1.Height = TreeView1.Height - TextControl1.Top

            ' Draws the 1-pixel separator lines before NEU_SetMinSizeUnten runs;
            ' TextControl1.Width is copied from TextBox1 afterwards.
            ZeichneStrichHorizontal(SplitContainer1.Panel2)
            ZeichneStrichVertikal(SplitContainer2.Panel2)
            NEU_SetMinSizeUnten()
            TextControl1.Width = TextBox1.Width

            If Helper.IsTouchWanted() Then
                XpsAbschluss1.ButtonMaximizeVisible = True
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ERROR) Then
                oXPTrace.Monitor(sPROC, "Fehler", ex.Message)
            End If
        Finally
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ENTER_LEAVE) Then oXPTrace.Monitor(sPROC)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the delay used to tell single from double clicks, lazily cached in miClickWaitTime,
    ''' where 0 means not computed yet.
    ''' </summary>
    Private Function GetClickWaitTime() As Integer
        If miClickWaitTime = 0 Then
            miClickWaitTime = SystemInformation.DoubleClickTime
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetClickWaitTime",
                                                       "DoubleClickTime = " & miClickWaitTime.ToString)
            ' Adds 50 percent to the system double-click time, e.g. 500 ms becomes 750 ms.
            miClickWaitTime = CInt(miClickWaitTime * 1.5)
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetClickWaitTime",
                                                       "miClickWaitTime = " & miClickWaitTime.ToString)
        End If
        Return miClickWaitTime
    End Function

    ''' <summary>
    ''' Adds a 1-pixel-high label across the top of the panel as a horizontal line; the
    ''' top/left/right anchor makes it stretch when the panel widens.
    ''' </summary>
    Private Sub ZeichneStrichHorizontal(SplPan As SplitterPanel)
        Dim oLabel As New Label
        oLabel.Parent = SplPan
        oLabel.Location = New Point(0, 0)
        oLabel.Text = String.Empty
        oLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        oLabel.AutoSize = False
        oLabel.BackColor = Helper.GetColorRAgrey()
        oLabel.BorderStyle = BorderStyle.None
        oLabel.Height = 1
        oLabel.Width = SplPan.Width
        oLabel.Visible = True
    End Sub

    ''' <summary>
    ''' Adds a 1-pixel-wide label at the left edge of the panel as a vertical line; the
    ''' top/bottom/left anchor keeps it at full height on resize.
    ''' </summary>
    Private Sub ZeichneStrichVertikal(SplPan As SplitterPanel)
        Dim oLabel As New Label
        oLabel.Parent = SplPan
        oLabel.Location = New Point(0, 0)
        oLabel.Text = String.Empty
        oLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        oLabel.AutoSize = False
        oLabel.BackColor = Color.DarkGray
        oLabel.BorderStyle = BorderStyle.None
        oLabel.Height = SplPan.Height
        oLabel.Width = 1
        oLabel.Visible = True
    End Sub

    ''' <summary>
    ''' Toggles the preview pane; the check state of the menu item is the source for
    ''' bZeigeVorauswahl, which Load also reads.
    ''' </summary>
    Private Sub ZeigeVorauswahl_Click(sender As Object, e As EventArgs) Handles MitVorschaufensterToolStripMenuItem.Click
        MitVorschaufensterToolStripMenuItem.Checked = Not MitVorschaufensterToolStripMenuItem.Checked
        bZeigeVorauswahl = MitVorschaufensterToolStripMenuItem.Checked
        SplitContainer2.Panel2Collapsed = Not bZeigeVorauswahl
        ' Repositioning happens only when the pane becomes visible, and it is told whether the
        ' window is maximized.
        If bZeigeVorauswahl Then VorschauPositionieren(Me.WindowState = FormWindowState.Maximized)
    End Sub

    Private Sub MitDateinamen_Click(sender As Object, e As EventArgs) Handles MitDateinamenToolStripMenuItem.Click
        ' Reacts only when the sender's exact type is ToolStripMenuItem; a subclass would fail the
        ' Is comparison.
        If sender.GetType Is GetType(ToolStripMenuItem) Then
            With DirectCast(sender, ToolStripMenuItem)
                .Checked = Not .Checked
                bMitDateinamen = .Checked
                ShowStatus("aktualisiere...")
                ' Rewrites every leaf text through UpdateTreeView under a wait cursor;
                ' UpdateTreeView catches its own errors, so the cursor and status text are always
                ' reset.
                Me.Cursor = Cursors.WaitCursor
                UpdateTreeView()
                Me.Cursor = Cursors.Default
                ShowStatus("")
                ' Forgets the last changed node, since node texts were just rewritten.
                oChangedNode = Nothing
            End With
        End If
    End Sub

    ''' <summary>
    ''' Walks the sibling chain that starts at myTreeNode (default: the first root) and recurses
    ''' into the first child of each node that has children. Only childless file entries are
    ''' changed: with bMitDateinamen they get their filename prefix, otherwise the prefix is
    ''' removed. Nodes with children keep their own text. With an empty tree, Nodes.Item(0) throws
    ''' and GenerateError is called.
    ''' </summary>
    Protected Overridable Sub UpdateTreeView(Optional ByVal myTreeNode As TreeNode = Nothing)
        Dim CurrentNode As TreeNode
        Dim sFilename As String
        Try
            If myTreeNode Is Nothing Then myTreeNode = Me.TreeView1.Nodes.Item(0)
            CurrentNode = myTreeNode
            TreeView1.SuspendLayout()
            TreeView1.BeginUpdate()
            Do
                If CurrentNode.Nodes.Count > 0 Then
                    Call UpdateTreeView(CurrentNode.Nodes.Item(0))
                Else
                    If IsFileEntry(CurrentNode, False) Then
                        If bMitDateinamen Then
                            ' Greeting-formula nodes build their prefix from GetFilenameFromTagGF
                            ' and wrap it in "[" and "] ".
                            If IsNodeGrussformel(CurrentNode.Name, "update") Then
                                CurrentNode.Text = "[" & GetFilenameFromTagGF(CurrentNode, False) & "] " & CurrentNode.Text
                            Else
                                ' Other file nodes carry the ready-made prefix in Tag, which must
                                ' start with "["; for any other Tag value the text stays unchanged
                                ' and only a trace entry is written.
                                sFilename = CurrentNode.Tag?.ToString
                                If sFilename Is Nothing OrElse Not sFilename.StartsWith("[") Then
                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ERROR) Then
                                        oXPTrace.Monitor("UpdateTreeView",
                                                         "Dateiname nicht gelesen")
                                    End If
                                    sFilename = Nothing
                                End If
                                ' The Tag string is placed directly in front of the text, so it
                                ' must already end with the separator that BlendeDateinameAus
                                ' expects after "]".
                                If sFilename IsNot Nothing Then _
                            CurrentNode.Text = sFilename & CurrentNode.Text
                            End If
                        Else
                            'Dateiname ausblenden
                            BlendeDateinameAus(CurrentNode)
                        End If
                    End If
                End If ' If CurrentNode.Nodes.Count > 0 
                ' Moving through NextNode covers all siblings at this level; the recursion above
                ' covers the levels below.
                CurrentNode = CurrentNode.NextNode
            Loop While Not CurrentNode Is Nothing
        Catch ex As Exception
            GenerateError("UpdateTreeView")
        End Try
        TreeView1.EndUpdate()
        TreeView1.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Removes a leading "[...] " prefix by cutting everything up to the first "]" plus one more
    ''' character. Example: "[abc.doc] Mahnung" has "]" at index 8, so Substring(10, 7) leaves
    ''' "Mahnung". Texts that do not start with "[" are left as they are.
    ''' </summary>
    Private Sub BlendeDateinameAus(ByRef oNode As TreeNode)
        Dim i As Integer

        If oNode.Text.StartsWith("[") Then
            i = oNode.Text.IndexOf("]")
            If i > 0 Then oNode.Text = oNode.Text.Substring(i + 2,
                                                            oNode.Text.Length - i - 2)

        End If
    End Sub

    Private Sub frmTextauswahl_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' A running Timer2 is stopped on activation, and its Interval is restored from Tag, where
        ' the previous interval must have been stored as a number.
        If Timer2.Enabled Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Activated", "stopp Timer2")
            Timer2.Stop()
            Timer2.Interval = CInt(Timer2.Tag)
            Timer2.Tag = Nothing
        End If

        ' Focus moves to the tree only after Load has cleared bInit.
        If Not bInit AndAlso TreeView1.Enabled Then TreeView1.Focus()

        ' In EXE mode ToolStripButton2 is disabled each time the form is activated, together with
        ' its automatic tooltip.
        If bEXE Then
            ToolStripButton2.Enabled = False
            ToolStripButton2.AutoToolTip = False
        End If

        ' iTestProcID is the process id of a message window; AppActivate brings it to the front,
        ' and if that process no longer exists the exception resets the id to 0.
        If iTestProcID <> 0 Then
            Try
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Activated", "Aktiviere Meldung")
                AppActivate(iTestProcID)
            Catch
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Activated", "Meldung geschlossen")
                iTestProcID = 0
            End Try
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Activated", "keine Meldung")
        End If
    End Sub

    Private Sub frmTextauswahl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Clears the preview and switches the directory watcher off before dropping the reference to
    ''' it.
    ''' </summary>
    Private Sub frmTextauswahl_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FormClosed", sAufrufInstanz)

        LoescheAlteVorschau(False)

        'Watcher stopp
        If myWatcher IsNot Nothing Then
            myWatcher.SwitchWatcher(False) 'Beobachter AUS
            myWatcher = Nothing
        End If
    End Sub

    Private Sub frmTextauswahl_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Ends the message process with id iTestProcID before closing. GetProcessById throws
            ' when the process no longer exists; the catch block only traces that, so closing goes
            ' on.
            If iTestProcID <> 0 Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FormClosing", "Beende Meldung")
                Dim Prozess As Process
                Prozess = Process.GetProcessById(iTestProcID)
                If Prozess IsNot Nothing Then
                    Prozess.Kill()
                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FormClosing", "keine Meldung")
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ERROR) Then
                oXPTrace.Monitor("FormClosing",
                                 "ERR",
                                 ex.Message)
            End If
        End Try

        ' Runs after the process handling, even when that failed; it is the counterpart of the
        ' BenutzerWerteVerwalten(True) call at the start of Load.
        BenutzerWerteVerwalten(False)
    End Sub

    ''' <summary>
    ''' Escape cancels any label edit in progress (EndEdit(True) discards the edit) and then closes
    ''' the form. Keys typed into child controls reach this handler only if the form's KeyPreview is
    ''' set.
    ''' </summary>
    Private Sub frmTextauswahl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Not TreeView1.SelectedNode Is Nothing Then
                TreeView1.SelectedNode.EndEdit(True)
            End If
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the file-number label, its input control and Label3. Hiding with Temporaer =
    ''' False marks Label2.Tag with "d", and after that every later show request is ignored. Hiding
    ''' with Temporaer = True leaves no mark, so the controls can be shown again later.
    ''' </summary>
    Private Sub AktennummerBlenden(Ein As Boolean, Optional Temporaer As Boolean = False)
        If Ein AndAlso ((Label2.Tag IsNot Nothing) AndAlso (Label2.Tag.ToString = "d")) Then Exit Sub
        Label2.Visible = Ein
        XpAktenNr.Visible = Ein
        Label3.Visible = Ein
        ' Exits before the mark is set both for show requests and for temporary hides.
        If Temporaer Or Ein Then Exit Sub
        Label2.Tag = "d"
    End Sub

    ''' <summary>
    ''' Writes the insert-position caption into lblPositionInsertFile if Load created it
    ''' (insert-file mode), or else into the caption of XPFraEingabe. AddText appends instead of
    ''' replacing.
    ''' </summary>
    Private Sub ChangeCaptionInsertFilePosition(NewText As String, Optional AddText As Boolean = False)
        If AddText Then
            If lblPositionInsertFile IsNot Nothing Then
                lblPositionInsertFile.Text &= NewText
            Else
                XPFraEingabe.Text &= NewText
            End If

            Exit Sub
        End If

        If lblPositionInsertFile IsNot Nothing Then
            lblPositionInsertFile.Text = NewText
        Else
            XPFraEingabe.Text = NewText
        End If
    End Sub

    ''' <summary>
    ''' Sequence: optional InitControls, then user settings and mode flags, then reading or creating
    ''' the XML structure data, then the rights check with import and watcher, then the tree build
    ''' and preselection, then insert-file mode and finally the preview layout. Every early Exit Sub
    ''' after a failed read clears bInit first and also skips everything after the Try block.
    ''' </summary>
    Private Sub frmTextauswahl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sPfad As String
        Dim bAlleAnzeigen As Boolean = True
        Dim bXMLskizziert As Boolean = False
        Dim sFDB As String
        Dim bTeilmenge As Boolean
        Dim sMsg As String, sMsg2 As String
        Dim bStrukturWargeaendert As Boolean = False
        If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_AboveNormal) Then oXPTrace.Monitor("Load")
        If Helper.AufParameterAktiv(20373, 0) Then InitControls()
        Try
            ' Hands this form and the tracer to clsBackendXML before any backend call below uses
            ' them.
            clsBackendXML.MainDialog = Me
            clsBackendXML.Tracer = oXPTrace
            BenutzerWerteVerwalten(True)
            MitDateinamenToolStripMenuItem.Checked = bMitDateinamen
            TextbausteinEditorToolStripMenuItem.Visible = False
            ToolStripMenuItem7.Visible = False

            ' KTV, KB and AV modes hide the file-number controls for good, using the "d" mark.
            If bKTV Or bKB Or bAV Then
                AktennummerBlenden(False, False)
                If bKTV AndAlso oXPTrace.RADebugFlag Then oXPTrace.Monitor("Load", "Modus = KTV")
            End If
            If bEXE Then
                ' In EXE mode without a file to insert, the lower panel is collapsed completely,
                ' with its minimum size set to 0 first.
                If String.IsNullOrEmpty(msDateiZumEinfuegen) Then
                    SplitContainer1.Panel2MinSize = 0
                    SplitContainer1.Panel2Collapsed = True
                End If

                AktennummerBlenden(False, False)
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Load", "Modus = EXE")
            Else
                XpsAbschluss1.Button(XPSAbschluss.btnIds.FensterWaehlen).Enabled = False
            End If

            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Load",
                                 "UseXMLData = True(immer!)")
            End If

            ' Resets the backup flag and both structure-state flags before the structure data is
            ' read.
            clsDatenbank.gbSicherungErstellen = True
            mbStrukturNichtAktuell = False
            mbStrukturWirdAktualisiert = False

            sPfad = String.Empty

            Call clsBackendXML.SetzeDatenbankZurueck()
            sMsg = "Fehler beim Einlesen der Verwaltungsinformationen aufgetreten"
            ' TestXMLFile is called with an empty path. If it fails, DoXMLSerializing tries to
            ' create the data: a changed structure is read back in full, otherwise it is only
            ' checked for changes. bXMLskizziert records that this creation path was taken, for
            ' the import further down.
            If clsBackendXML.TestXMLFile(sPfad) = False Then
                'XML-Datei wurde nicht gefunden,
                'evtl. auch keine Berechtigung zum Anlegen (Datei in Datenbank nicht sichtbar)
                'Versuche die WIDMAIL-Datei zu laden oder neu anzulegen
                If clsBackendXML.DoXMLSerializing(bStrukturWargeaendert) Then
                    If bStrukturWargeaendert Then
                        If clsBackendXML.ReadXMLDatenbank(dtStruktur, sMsg) = False Then
                            MsgBox(sMsg,
                                   vbOKOnly,
                                   "Textbausteinverwaltung - Hinweis")
                            bInit = False
                            Exit Sub
                        End If
                    Else
                        clsBackendXML.PruefeObGeaendertXML(dtStruktur)
                    End If
                    bXMLskizziert = True
                Else
                    MsgBox("Fehler beim Anlegen der Verwaltungsinformationen aufgetreten!",
                           vbOKOnly,
                           "Textbausteinverwaltung - Hinweis")
                    bInit = False
                    Exit Sub
                End If
            Else
                If clsBackendXML.ReadXMLDatenbank(dtStruktur, sMsg) = False Then
                    MsgBox(sMsg,
                           vbOKOnly,
                           "Textbausteinverwaltung - Hinweis")
                    bInit = False
                    Exit Sub
                End If
            End If

            ' A subset is assumed when the data path and pool path differ in length; only their
            ' lengths are compared.
            bTeilmenge = (RARuntime.Instance.RAPlatz.sDatPath.Length <> RARuntime.Instance.RAPlatz.sPoolPath.Length)

            sFDB = String.Empty
            ' A second TestXMLFile call returns the data file path in sFDB; it is used for the
            ' window title and, as sPfad, for the watcher.
            Call clsBackendXML.TestXMLFile(sFDB)
            sPfad = sFDB
            ' A subset only counts when the text selection is not kept in the pool, and
            ' WerteRechtAus evaluates the edit right from this.
            If bTeilmenge Then bTeilmenge = Not clsBackendXML.TextauswahlImPool
            bRechtZumAendern = WerteRechtAus(bTeilmenge)
            If bRechtZumAendern Then

                ' mbStrukturWirdAktualisiert is true only while ImportAutorentexteXML runs.
                mbStrukturWirdAktualisiert = True

                Dim bImportiert As Boolean = clsBackendXML.ImportAutorentexteXML(bXMLskizziert)
                mbStrukturWirdAktualisiert = False
                ' A successful import changes the XML file, so dtStruktur is read again and then
                ' written out through rm8writeFlexXMLfile.
                If bImportiert Then
                    'die xml-Datei wurde aktualisiert:
                    If clsBackendXML.ReadXMLDatenbank(dtStruktur, sMsg) = False Then
                        MsgBox(sMsg,
                               vbOKOnly,
                               "Textbausteinverwaltung - Hinweis")
                        bInit = False
                        Exit Sub
                    End If
                    clsDatenbank.rm8writeFlexXMLfile(False)
                End If

                If String.IsNullOrEmpty(sPfad) = False Then
                    ' Strips the file name so that the watcher observes the containing directory,
                    ' e.g. "X\Y\data.xml" becomes "X\Y".
                    sPfad = sPfad.Substring(0, sPfad.LastIndexOf("\")) 'Pfad ohne Dateinamen
                    myWatcher = New clsWatchXML(sPfad)
                    myWatcher.SwitchWatcher(True)
                End If
            End If 'If bRechtZumAendern 

            ' Drop support follows the edit right, and label editing stays off.
            TreeView1.AllowDrop = bRechtZumAendern
            'Drag+Drop-Ereignisse "wenn gewünscht" erst zulassen, wenn initialisierung der Verwaltungsdaten abgeschlossen ist !!!

            TreeView1.LabelEdit = False

            If bAlleAnzeigen Then
                If Helper.AufParameterAktiv(256, 0) Then
                    ' With parameter 256 the title is extended with the data file path and
                    ' dtStruktur in brackets.
                    Text = $"{Text} - [{sFDB} {dtStruktur.ToString}]"
                End If

                'dtStruktur myDB global befüllen und prüfen
                oStructurTable = clsDatenbank.GetStructureTable

                'Baum erstellen
                FillRootEntries(oStructurTable)

                ' Greeting formulas are only added to the tree when miMitGrussformeln is 1.
                If miMitGrussformeln = 1 Then ZeigeGFs()

                ' The standard-texts root node is added for every license except Essentials, which
                ' hides ToolStripButton5 instead.
                If Not Helper.LizenzIsRAEssentials() Then
                    TreeView1.Nodes.Add(STANDARDTEXTE_ID,
                                        STANDARDTEXTE_BEZ, IMAGE_STANDARD, IMAGE_STANDARD)
                    'nicht für essentials
                Else
                    ToolStripButton5.Visible = False
                End If
                ToolStripButton8.Visible = False

                ' Saves the current splitter distance in Tag, so the preview layout at the end of
                ' Load can restore it.
                SplitContainer2.Tag = SplitContainer2.SplitterDistance

                ' A non-negative iAltSetting opens the node from the alternative setting;
                ' otherwise the node with sSelStructurID is opened.
                If iAltSetting >= 0 Then
                    Call ÖffneKnotenAltSetting(oStructurTable)
                    'Wenn anderer Knoten als eigenes Setting vorhanden
                Else
                    ÖffneKnotenStructurID()
                End If
            Else
                FileDelete(sFDB, "Load")
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Load",
                                     sAufrufInstanz,
                                     "DB konnte nicht initialisiert werden!")
                End If
                MsgBox("Datenbank konnte nicht initialisiert werden!",
                       MsgBoxStyle.Critical, Nothing)
                Close()
            End If 'If bAlleAnzeigen Then


            'TAV wird benötigt, um beliebige Datei einfügen zu können (unbekannter Item-Typ)
            If String.IsNullOrEmpty(msDateiZumEinfuegen) = False Then
                If bRechtZumAendern Then
                    txtFilename.Text = msDateiZumEinfuegen
                    XPFraEingabe.Visible = True
                    XpsAbschluss1.Button(XPSAbschluss.btnIds.OK).Visible = True
                    XpsAbschluss1.Button(XPSAbschluss.btnIds.OK).Enabled = False
                    txtFilename.Enabled = False

                    'positionieren
                    XPFraEingabe.Parent = SplitContainer1.Panel2
                    XPFraEingabe.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    XPFraEingabe.Width = 600
                    ' The file number is hidden temporarily (no "d" mark), together with the
                    ' selection list and its label, to make room for the frame.
                    Call AktennummerBlenden(False, True)
                    Label1.Visible = False
                    XpListBox1.Visible = False
                    XPFraEingabe.Top = 10
                    XPFraEingabe.Left = 4

                    XPFraEingabe.Style = galvolin.ui.XPFameStyle.Abgerundet
                    ' Creates the bold caption label inside the frame at the left of Label5;
                    ' ChangeCaptionInsertFilePosition writes into it from then on.
                    lblPositionInsertFile = New Label
                    With lblPositionInsertFile
                        .Parent = XPFraEingabe
                        .Visible = True
                        .AutoSize = True
                        .Font = New Font(lblPositionInsertFile.Font, FontStyle.Bold)
                        .Location = New Point(Label5.Left, 6)
                    End With

                    SplitContainer1.IsSplitterFixed = True
                Else
                    sMsg2 = "Sie verfügen nicht über die erforderliche Berechtigung" & vbCr &
                                                    "zum Hinzufügen von Texten zur Textbausteinverwaltung." & vbCr &
                                                "(Recht 'Standardtexte'"
                    ' The message names the main pool only when the text selection is not kept in
                    ' the pool.
                    If Not clsBackendXML.TextauswahlImPool Then sMsg2 = sMsg2 & " im Hauptpool"
                    sMsg2 = sMsg2 & ")"
                    MsgBox(sMsg2,
                           vbOKOnly Or vbInformation,
                           "Textbausteinverwaltung - Hinweis")
                End If
            End If

            ' Drag and drop is only enabled when preselection left a node selected; otherwise
            ' bDragDropAllowed keeps its previous value.
            If Not TreeView1.SelectedNode Is Nothing Then _
                bDragDropAllowed = bRechtZumAendern

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ERROR) Then _
                oXPTrace.Monitor("Load",
                                 "Fehler",
                                 ex.Message,
                                 ex.StackTrace)
        End Try

        ' Runs after the Try block, so it is reached after a caught exception but not after an
        ' early Exit Sub.
        If TreeView1.SelectedNode IsNot Nothing Then _
            EnableMenüEinträge(TreeView1.SelectedNode)

        Call InitLieblingsEndung(bWord, bDocx)
        ' ToolStripButton7 is shown only when GetPathForTextformularBook returns a path.
        ToolStripButton7.Visible = Not String.IsNullOrEmpty(GetPathForTextformularBook())
        ToolStripButton6.Visible = False

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Load", "Ende (fast)")

        mbUseAktuelleKennzeichen = Helper.AufParameterAktiv(3865, 0)

        TextControl1.ResetContents()
        LoescheAlteVorschau(False)
        ' Only in EXE mode without a file to insert: showing the preview restores the splitter
        ' distance saved in Tag; hiding it first saves the current distance, then collapses the
        ' pane and pushes the splitter to the full width.
        If bEXE AndAlso String.IsNullOrEmpty(msDateiZumEinfuegen) Then
            'vorschau anpassen je nach einstellung
            If bZeigeVorauswahl Then
                SplitContainer2.Panel2Collapsed = False
                SplitContainer2.SplitterDistance = CInt(Val(SplitContainer2.Tag))
                SplitContainer2.Panel2MinSize = SplitContainer2.Panel1MinSize
            Else
                SplitContainer2.Tag = SplitContainer2.SplitterDistance
                SplitContainer2.Panel2Collapsed = True
                SplitContainer2.Panel2MinSize = 0
                SplitContainer2.SplitterDistance = SplitContainer2.Size.Width
            End If
        End If

        ' Cleared last, so Activated moves focus to the tree only after the form is fully built.
        bInit = False
        If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ENTER_LEAVE) Then oXPTrace.Monitor("Load", "Ende")
    End Sub

    ''' <summary>
    ''' Selects the node whose key is sSelStructurID. Folders are filled lazily, so if the key is
    ''' not found exactly once in the loaded tree, each root still showing IMAGE_CLOSED is filled
    ''' and searched until one match is found. A root without a match is collapsed again, and the
    ''' tree stays hidden during the search.
    ''' </summary>
    Private Sub ÖffneKnotenStructurID()
        Const sPROC As String = "OpenKnotStrID"
        Dim oNodes() As TreeNode
        Dim iCountRoot As Integer
        Dim oRoot() As TreeNode = Nothing
        Try
            If Not String.IsNullOrEmpty(sSelStructurID) Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_AboveNormal) Then oXPTrace.Monitor(sPROC, sSelStructurID)
                oNodes = TreeView1.Nodes.Find(sSelStructurID, True)
                If oNodes.Length <> 1 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor(sPROC, "einlesen")
                    TreeView1.Visible = False
                    ' ReDim gives Count + 1 slots because VB uses an upper bound; the last slot
                    ' stays Nothing.
                    ReDim oRoot(TreeView1.Nodes.Count)
                    For iCountRoot = 0 To TreeView1.Nodes.Count - 1
                        oRoot(iCountRoot) = TreeView1.Nodes(iCountRoot)
                        If oRoot(iCountRoot).ImageKey = IMAGE_CLOSED Then
                            TreeView1.SelectedNode = oRoot(iCountRoot)
                            FillFolder(oRoot(iCountRoot), False)
                            oNodes = oRoot(iCountRoot).Nodes.Find(sSelStructurID, True)
                            If oNodes.Length = 1 Then
                                oRoot(iCountRoot).Expand()
                                Exit For
                            Else
                                oRoot(iCountRoot).Collapse()
                            End If
                        End If
                    Next
                    TreeView1.Visible = True
                End If
                ' A folder found this way is filled and expanded; if the search fails, the first
                ' root becomes the selected node.
                If oNodes.Length = 1 Then
                    TreeView1.SelectedNode = oNodes(0)
                    oNodes(0).EnsureVisible()
                    If IsFolderEntry(oNodes(0)) Then
                        FillFolder(oNodes(0), False)
                        oNodes(0).Expand()
                    End If
                Else
                    TreeView1.SelectedNode = oRoot(0)
                End If
                If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ENTER_LEAVE) Then oXPTrace.Monitor(sPROC)
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor(sPROC, "no ID")
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ERROR) Then oXPTrace.Monitor(sPROC,
                                                          "Fehler",
                                                          ex.Message,
                                                          ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a structure row whose iAltDescription equals iAltSetting, then selects, fills and
    ''' expands the tree node with that row's StructurID.
    ''' </summary>
    Private Sub ÖffneKnotenAltSetting(ByRef oStruktureTable As DataTable)
        Try
            If oStruktureTable IsNot Nothing Then
                If oStruktureTable.Rows.Count > 0 Then
                    Dim oDRs() As DataRow
                    oDRs = oStruktureTable.Select("iAltDescription = " & iAltSetting.ToString)
                    If oDRs.Length > 0 Then
                        Dim oRoot As TreeNode

                        oRoot = clsDatenbank.FindTreeNode(Me, clsDatenbank.GibItemWertInt(oDRs(0).Item("StructurID")))
                        If oRoot IsNot Nothing Then
                            TreeView1.SelectedNode = oRoot
                            oRoot.EnsureVisible()
                            FillFolder(oRoot, False)
                            oRoot.Expand()
                        End If
                    Else
                        ' Fallback when no row matches: the "Notariat" entry in the text-selection
                        ' INI of the pool directory is read. If its numeric value equals
                        ' iAltSetting, the row with iAltDescription -2 is opened instead, e.g.
                        ' with iAltSetting 3 and an INI value of "3".
                        Dim sPfad As String
                        Dim sIniFeld As String

                        sPfad = clsDatenbank.GetPoolVerzeichnis(clsBackendXML.TextauswahlImPool)
                        sIniFeld = RARuntime.Instance.RAGetProfile(sPfad, "Notariat", "", clsDatenbank.GetTextauswahlINI)
                        If sIniFeld.Length > 0 Then
                            If Val(sIniFeld) = iAltSetting Then
                                oDRs = oStruktureTable.Select("iAltDescription = " & (-2).ToString)
                                If oDRs.Length > 0 Then
                                    Dim oRoot0 As TreeNode

                                    oRoot0 = clsDatenbank.FindTreeNode(Me, clsDatenbank.GibItemWertInt(oDRs(0).Item("StructurID")))
                                    If oRoot0 IsNot Nothing Then
                                        TreeView1.SelectedNode = oRoot0
                                        oRoot0.EnsureVisible()
                                        FillFolder(oRoot0, False)
                                        oRoot0.Expand()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.DMSG_ERROR) Then
                oXPTrace.Monitor("ÖffneKnotenAltSetting", _
                                 "Fehler", _
                                 ex.Message, _
                                 ex.StackTrace)
            End If
        End Try
    End Sub
End Class
End Namespace
