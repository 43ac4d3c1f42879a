' Opens text files from a tree of text modules, starts or signals an external text editor program,
' exports the tree as a level-coded text file, and searches node captions across the whole tree.
' TreeView1 and its selected node are the shared state: search, export and the timer all read the
' selection, and search and export load folder contents as they go. Export runs in order:
' TreeToWord2 deletes the old handoff file, ExpandPart loads the folders, GibUnterordner builds
' the lines and SchmierEsAufDiePlatte writes them. Search runs SuchMalEbenWas, then SuchWeiter for
' each node, then SuchePruefe, and uses GetNextNode to move on; msSuchbegriff keeps the term for
' F3 and mlSTATUS marks a running or aborted search. Timer3's Interval tells its tick which of two
' jobs to do, and myTexte collects results for whoever shows the form.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.tvp.ui
Imports galvolin.ui
Imports Selvolio.Central.Ui.Dialogs

Namespace textauswahl.ui
Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

#Region "Constants"

#End Region

#Region "Fields"
#End Region

#Region "Moduleinheitliche Variabeln"

#End Region

#Region "Controls"
#End Region

    ''' <summary>
    ''' Starts or notifies the external editor program in one of three call modes and returns True
    ''' only when a nonzero process ID came back. tbed_Update passes " Textauswahl", tbed_Pruefung
    ''' passes " GiebtsWasNeues?", and any other mode, such as tbed_Standard, passes no argument.
    ''' SendTheMessageToRA always returns 0, so a call that only sends a message yields False.
    ''' </summary>
    Private Function ProgrammHandler63(ePruefen As TBEditor_Aufrufart) As Boolean

        Dim hProg As Integer = 0
        Dim sCmd As String
        Dim Prog As String

        Select Case ePruefen
            Case TBEditor_Aufrufart.tbed_Update
                sCmd = " Textauswahl"

            Case TBEditor_Aufrufart.tbed_Pruefung
                sCmd = " GiebtsWasNeues?"

            Case Else
                sCmd = String.Empty
        End Select

        ' The program file name is appended to the workstation's exe path after RAAddBackSlash;
        ' the existence check below uses this full path.
        Prog = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sExePath) & "32sttext.exe"

        ' With automatic execution active the program file is never started directly. Check-mode
        ' calls then do nothing at all, and every other mode sends a message instead.
        If IsAutoVollzugActive() Then
            If ePruefen <> TBEditor_Aufrufart.tbed_Pruefung Then
                hProg = SendTheMessageToRA(sCmd)
            End If
        Else
            If File.Exists(Prog) Then
                Try
                    ' Shell with Wait set to False returns the new process ID immediately, without
                    ' waiting for the program to end; a failed start leaves hProg at 0.
                    hProg = Shell(Prog & Space(1) & sCmd, AppWinStyle.NormalFocus, False)
                Catch ex As ThreadAbortException
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ProgrammHandler63", "Thread abgebrochen")
                    End If

                Catch ex As Exception
                    GenerateError("ProgrammHandler63")
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) = True Then
                        oXPTrace.Monitor("ProgrammHandler63", "Fehler", ex.Message, ex.StackTrace)
                    End If
                End Try

                ' The process ID is kept in iTestProcID only for a check-mode start that returned
                ' a nonzero ID; update and standard starts do not store theirs.
                If ePruefen = TBEditor_Aufrufart.tbed_Pruefung Then
                    If hProg <> 0 Then
                        iTestProcID = hProg
                    End If
                End If
            Else
                ' When the program file is missing, non-check modes fall back to the same message
                ' that auto-execution mode sends.
                If ePruefen <> TBEditor_Aufrufart.tbed_Pruefung Then
                    hProg = SendTheMessageToRA(sCmd)
                End If
            End If
        End If

        Return hProg <> 0
    End Function

    Private Function SendTheMessageToRA(ByVal sParameter As String) As Integer
        ' Builds the command "/M:E33" and adds "/Y:" plus the trimmed parameter only when that
        ' parameter is not blank. For example, " Textauswahl" gives "/M:E33/Y:Textauswahl", and an
        ' empty parameter gives just "/M:E33". The constant 0 returned afterwards makes
        ' ProgrammHandler63 report False.
        RARuntime.Instance.RASendTo32RA("", "/M:E33" & IIf(sParameter.Trim.Length > 0, "/Y:", "").ToString & sParameter.Trim, "")
        Return 0
    End Function


    ''' <summary>
    ''' Feststellen, ob das automatische Vollziehen aktiviert ist.
    ''' </summary>
    Friend Function IsAutoVollzugActive() As Boolean
        ' Starts as False, so an exception while reading the registry leaves automatic execution
        ' off.
        Dim bAutoVollzug As Boolean = False
        Dim lValue As Integer = 0

        Try
            Dim oRegistry As New galvolin.common.ramain.RAclsRegistry With {
                .Company = "SELVOLIO",
                .ProductName = "SELVOLIO"
            }

            ' Reads the long value "Vollzug" in section "WWSchnittstelle" from the user part of
            ' the registry settings. Only a value above 0 counts as active, so 0 and negative
            ' values both mean off.
            oRegistry.QueryUserInformationLong("WWSchnittstelle", "Vollzug", lValue)

            bAutoVollzug = (lValue > 0)

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) = True Then
                oXPTrace.Monitor("IsAutoVollzugActive", "Fehler", ex.Message, ex.StackTrace)
            End If

        End Try

        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("IsAutoVollzugActive", "aktiv = " & bAutoVollzug.ToString)
        End If

        Return bAutoVollzug
    End Function

    ''' <summary>
    ''' Runs the editor program in check mode only when TextbausteinaktualisierungPruefen allows
    ''' update checks.
    ''' </summary>
    Protected Sub PruefeAufNeueLiefertexteNEU()

        If TextbausteinaktualisierungPruefen() Then
            Call ProgrammHandler63(TBEditor_Aufrufart.tbed_Pruefung)
        End If

    End Sub

    ''' <summary>
    ''' Returns False under the Essentials licence without reading anything. Otherwise it reads
    ''' "UpdateMeldungNicht" in section "Speichern" from the per-user RAWORD.INI and returns True
    ''' only when Val of that value is 0. For user number 7 the file is &lt;pool
    ''' path&gt;\BENUTZER\7\RAWORD.INI. An empty or non-numeric entry gives Val 0, so checks are
    ''' enabled, while "1" disables them.
    ''' </summary>
    Protected Function TextbausteinaktualisierungPruefen() As Boolean
        Dim bResult As Boolean
        If LizenzIsRAEssentials() Then
            bResult = False
        Else
            Dim oRuntime As RARuntime
            oRuntime = RARuntime.Instance
            Dim sServerIni As String = oRuntime.RAAddBackSlash(oRuntime.RAPlatz.sPoolPath) _
                         & "BENUTZER\" & oRuntime.RABenutzer.lNummer & "\RAWORD.INI"
            Dim lWert As Double
            lWert = Val(oRuntime.RAGetProfile("Speichern", "UpdateMeldungNicht", "",
                                             sServerIni))
            bResult = (lWert = 0)
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Opens a text file either in an external text processor or in the internal editing window.
    ''' With bWord set, the file name is only queued in myTexte and the form closes; otherwise the
    ''' processor is started from here. bNeu suppresses the success and failure messages for newly
    ''' created documents.
    ''' </summary>
    Protected Sub Bearbeiten(ByVal vsTextfileName As String, ByVal bNeu As Boolean)
        Dim bNormalFenster As Boolean
        Try
            Dim bWordDocEditieren As Boolean

            ' An RTF file goes to the processor only if RADat(173) contains "B". Without "B" the
            ' flag stays False here, and the second test below also needs "B", so such files
            ' always open in the internal window. For any other file, bWord or bDocx decides
            ' first.
            If vsTextfileName.EndsWith(".RTF", StringComparison.OrdinalIgnoreCase) AndAlso
                Not RARuntime.Instance.RADat(173).Contains("B") Then
                bWordDocEditieren = False
            Else
                bWordDocEditieren = bWord Or bDocx
            End If

            If Not bWordDocEditieren Then
                ' Second chance for the processor: it is used when bKTV is False, RADat(173)
                ' contains "B" and a processor path is configured.
                bWordDocEditieren = bKTV = False AndAlso
                    RARuntime.Instance.RADat(173).Contains("B") AndAlso
                    Not String.IsNullOrEmpty(RARuntime.Instance.RAPlatz.sWPath)
            End If

            If bWordDocEditieren Then
                MacheFilenamenKleinWennNoetig(vsTextfileName)
                If bWord Then
                    ' The "~" suffix is appended to the name before it is queued; Entladen below
                    ' then closes the form with OK so the queued name can be read from myTexte.
                    myTexte.Add(vsTextfileName & "~")
                Else
                    Dim sParameter As String
                    Dim oStarteRaTextverarbeitung As clsStartRaTextverarbeitung

                    ' The processor gets the file name framed as "*name~"; for example,
                    ' "Brief.rtf" becomes "*Brief.rtf~".
                    sParameter = "*" & vsTextfileName & "~"

                    oStarteRaTextverarbeitung = New clsStartRaTextverarbeitung With {
                        .sParameterAllgemein = sParameter
                    }
                    oStarteRaTextverarbeitung.StarteEineTextverarbeitung(clsStartRaTextverarbeitung.raTextverarbeitung.raTV_bevorzugt, AppWinStyle.NormalFocus)

                    ' Both a normal successful start and a start that only established the
                    ' connection count as success for the message shown.
                    If oStarteRaTextverarbeitung.wdReturn = clsStartRaTextverarbeitung.wdResultwert.wdResult_Ok_Word OrElse
                                                                       oStarteRaTextverarbeitung.wdReturn =
                                                                       clsStartRaTextverarbeitung.wdResultwert.ufNurVerbindungAufgebaut Then
                        If bNeu = False Then
                            Call ZeigeRAMsgBox("Dokument wird in Word geladen.", False, "Dokument öffnen")
                        End If
                    Else
                        If bNeu = False Then
                            Call ZeigeRAMsgBox("Dokument kann nicht nach Word geladen werden.", False, "Dokument öffnen")
                        End If
                    End If

                    oStarteRaTextverarbeitung = Nothing

                End If

                If bWord Then
                    Call Entladen()
                End If
            Else
                ' The form stays disabled while ZeigeBearbeitenFenster runs and is re-enabled
                ' after it returns. A maximized form is minimized during editing and maximized
                ' again afterwards; otherwise its bounds are passed so the edit window can be
                ' placed over it.
                Me.Enabled = False
                Dim objDokumentBrowser As clsRATextBearbeiten = New clsRATextBearbeiten(RaHelpProvider1.HelpNamespace, Me.Name)
                AddHandler objDokumentBrowser.CenterFormular, AddressOf CenterForm

                objDokumentBrowser.AufruferKTV = Not bWord
                If Not (WindowState = FormWindowState.Maximized) Then
                    objDokumentBrowser.SetPosition(Me.Left, Me.Top, Me.Width, Me.Height)
                Else
                    WindowState = FormWindowState.Minimized
                    bNormalFenster = True
                End If
                objDokumentBrowser.ZeigeBearbeitenFenster(vsTextfileName)
                ' The handler is removed once ZeigeBearbeitenFenster has returned, so this
                ' instance no longer calls CenterForm.
                RemoveHandler objDokumentBrowser.CenterFormular, AddressOf CenterForm
                objDokumentBrowser = Nothing
                If bNormalFenster Then
                    WindowState = FormWindowState.Maximized
                End If

                Me.Enabled = True
                Me.Refresh()
                ' The preview is reloaded after the edit window closes so that saved changes show
                ' up.
                Call LadeTextDateiVorschau("Bearbeiten")
                Me.Focus()

            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) Then
                oXPTrace.Monitor("Bearbeiten", "NEU", ex.Message)
            End If
        End Try
    End Sub

    Protected Sub Entladen()
        ' DialogResult is set before Close so that the code showing this form reads OK.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub txtBezeichnung_TextChanged(sender As Object, e As EventArgs) Handles txtBezeichnung.TextChanged
        ' Both the apply button and the OK button are enabled only while the designation holds at
        ' least one non-whitespace character.
        Dim bEnabled As Boolean = Not String.IsNullOrWhiteSpace(txtBezeichnung.Text)
        XpsAbschluss1.Button(XPSAbschluss.btnIds.idUEbernehmen).Enabled = bEnabled
        XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Enabled = bEnabled
    End Sub

    Private Sub XpsAbschluss1_ButtonÜbernehmenClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonÜbernehmenClick
        '-----> Die Struktur wird aktualisiert, also auf True setzen
        mbStrukturWirdAktualisiert = True
        Try
            ' EinfuegenRichtig returns a string, and a non-empty result counts as saved. On
            ' success the apply button and the designation field are locked, and Timer3 is armed
            ' with 3000 ms. That interval is also the marker Timer3_Tick uses to pick its
            ' post-save branch, so the layout switch happens three seconds later.
            If Len(EinfuegenRichtig(True)) Then

                Call ShowStatus("Gespeichert")

                XpsAbschluss1.Button(XPSAbschluss.btnIds.idUEbernehmen).Visible = False
                txtBezeichnung.Enabled = False

                Call ShowStatus("Gespeichert, bitte warten...")

                Timer3.Interval = 3000
                XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Focus()
                Timer3.Start()

            Else

                Call ShowStatus("Nicht gespeichert")

            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) = True Then
                oXPTrace.Monitor("BtnÜbernehmen", "click", ex.Message)
            End If
        End Try

        '-----> Die Struktur wird aktualisiert, also auf False setzen
        mbStrukturWirdAktualisiert = False
    End Sub

    ''' <summary>
    ''' A one-shot handler that stops the timer first, so each start gives exactly one tick. An
    ''' interval of 3000 means "after saving": it hides the input frame and restores the normal
    ''' layout. Any other interval means it expands the selected folder if that folder is still
    ''' unread.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Dim oNode As TreeNode

        Timer3.Stop()

        If (Timer3.Interval = 3000) Then

            XPFraEingabe.Visible = False

            If Not bEXE Then

                Call AktennummerBlenden(True, True)

                Label1.Visible = True
                XpListBox1.Visible = True
            Else

                SplitContainer1.Panel2MinSize = 0

                SplitContainer1.Panel2Collapsed = True
            End If

            SplitContainer1.IsSplitterFixed = False

            ' The stored insert-mode splitter distance is reset to 0 before
            ' SetSplitterVafterInsert recomputes the splitter.
            mMerkwerte.iSplitDistV_InsertMode = 0
            Call SetSplitterVafterInsert()

            ShowStatus("")

        Else
            oNode = TreeView1.SelectedNode

            If Not oNode Is Nothing Then

                ' Only a node with the closed-folder icon and folder status -1 is loaded with
                ' FillFolder and then expanded; folders that are already read stay as they are.
                If oNode.ImageKey = IMAGE_CLOSED Then
                    If GetFolderStatus(oNode) = -1 Then
                        FillFolder(oNode, False)
                        oNode.Expand()
                    End If
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns a CR-separated summary of name, size, creation time, last write time and read-only
    ''' state. It returns an empty string when the name is empty or the file does not exist, and the
    ''' exception text if reading fails. A name without an extension gets RTF appended, so "Brief"
    ''' and "Brief." both become "Brief.RTF". The size uses the current culture's group separator,
    ''' and a length of 0 shows as "0".
    ''' </summary>
    Private Function GetFileInfos(sDateiName As String) As String
        Dim sInfos As String = String.Empty

        Dim oFileInfo As FileInfo
        Try
            If Not String.IsNullOrEmpty(sDateiName) Then
                If Not Path.HasExtension(sDateiName) Then
                    'wenn kein Punkt o. Extension dann 
                    'RTF anhängen
                    If sDateiName.EndsWith(".") Then
                        sDateiName = sDateiName & "RTF"
                    Else

                        sDateiName = sDateiName & ".RTF"
                    End If

                End If


                If RARuntime.Instance.RAFileExist(sDateiName) Then
                    oFileInfo = New FileInfo(sDateiName)
                    sInfos &= "Name: " & Path.GetFileName(sDateiName) & Chr(13) _
                        & "Größe: " & oFileInfo.Length.ToString("###,###,###,##0") & " Bytes" & Chr(13) _
                        & "erstellt: " & oFileInfo.CreationTime.ToString() & Chr(13) _
                        & "letzte Änderung: " & oFileInfo.LastWriteTime.ToString() & Chr(13) _
                        & "Schreibschutz: " & IIf(oFileInfo.IsReadOnly, "Ja", "Nein").ToString()
                    oFileInfo = Nothing
                End If
            End If
        Catch ex As Exception
            sInfos = ex.Message
        End Try

        Return sInfos
    End Function


    ''' <summary>
    ''' Maps an icon key to the one-character type code used in exported lines: leaf "0", info "2",
    ''' and every other key, such as folder icons, "1".
    ''' </summary>
    Private Function GibIndexZumIcon(vsIcon As String) As String
        Select Case vsIcon
            Case IMAGE_LEAF
                GibIndexZumIcon = "0"
            Case IMAGE_INFO
                GibIndexZumIcon = "2"
            Case Else
                GibIndexZumIcon = "1"
        End Select
    End Function

    ''' <summary>
    ''' Returns True unless File.Delete throws, so a file that does not exist also gives True.
    ''' Failures are traced under the caller name passed in.
    ''' </summary>
    Private Function FileDelete(sFileName As String, sAufrufer As String) As Boolean
        Try
            File.Delete(sFileName)
            Return True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) = True Then
                oXPTrace.Monitor(sAufrufer, "FileDelete", ex.Message)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the tree as lines of two-digit level, type code and caption to TxtWahl.txu in the
    ''' user's pool folder. With bAlles set it starts at the first root and covers all roots;
    ''' otherwise it starts at the selected node and covers that node and the siblings after it. For
    ''' example, root folder "Briefe" gives "001Briefe", and its leaf child "Mahnung" gives
    ''' "010Mahnung".
    ''' </summary>
    Private Function TreeToWord2(bAlles As Boolean) As Boolean
        Dim sAusgabeDatei As String
        Dim bCanWork As Boolean
        Dim oTreeIter As TreeNode

        With RARuntime.Instance
            sAusgabeDatei = .RAAddBackSlash(.RAPlatz.sPoolPath) & "BENUTZER\" & .RABenutzer.lNummer & "\TxtWahl.txu"

            '-----> alte Übergabedatei löschen ------------------------------
            If .RAFileExist(sAusgabeDatei) Then
                ' The old file must be gone first because SchmierEsAufDiePlatte creates the file
                ' with FileMode.CreateNew, which fails on an existing file.
                bCanWork = FileDelete(sAusgabeDatei, "TreeToWord2")
            Else
                bCanWork = True
            End If
        End With

        If bCanWork Then
            '-----> Ab kann's losgehen ----------------------------------------
            If bAlles Then
                oTreeIter = TreeView1.Nodes(0)
            Else
                oTreeIter = TreeView1.SelectedNode
            End If

            If oTreeIter IsNot Nothing Then
                ' The question is asked only while bMitDateinamen is False. After a "Yes" the flag
                ' stays set and the tree is rebuilt through UpdateTreeView before export; after a
                ' "No" the question comes back on the next export.
                If Not bMitDateinamen Then
                    If QuestionDialog.Show("Dateinamen mit anzeigen?", "SELVOLIO Word-Schnittstelle") =
                        DialogButtons.Yes Then

                        bMitDateinamen = True
                        Call UpdateTreeView(Nothing)
                    Else

                        bMitDateinamen = False
                    End If
                End If


                ' Tree redraw is suspended and the preview hidden while the folders load, and
                ' DoEvents lets the wait cursor appear before the long step.
                TreeView1.BeginUpdate()
                TextControl1.Visible = False

                Cursor = Cursors.WaitCursor
                Application.DoEvents()

                ShowStatus("lies Ordnerstruktur...")

                bCanWork = ExpandPart(oTreeIter, bAlles)

                If bCanWork Then
                    Dim sAusgabe As String
                    Dim lAnzahl As Integer

                    ShowStatus("gelesen, auswerten...")
                    Cursor = Cursors.Default
                    TreeView1.EndUpdate()

                    sAusgabe = "Übersicht Textbausteinverwaltung (Stand: " & Format(Date.Today, "dd.MM.yyyy") & ")" & vbNewLine

                    Do
                        ' A top-level node whose selected icon key ends in "NEU" ends the walk, so
                        ' neither it nor any sibling after it is exported.
                        If oTreeIter.SelectedImageKey.EndsWith("NEU") Then
                            oTreeIter = Nothing
                        Else
                            sAusgabe &= "00" & GibIndexZumIcon(oTreeIter.SelectedImageKey) & _
                                                oTreeIter.Text & vbNewLine

                            lAnzahl = oTreeIter.Nodes.Count

                            ' A childless node that still shows the closed-folder icon was not
                            ' loaded by ExpandPart. It is only traced and is exported without
                            ' children.
                            If lAnzahl = 0 Then
                                If oTreeIter.SelectedImageKey = IMAGE_CLOSED Then
                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) Then
                                        oXPTrace.Monitor("TreeToWord2", "Ordner nicht eingelesen!")
                                    End If
                                End If
                            End If

                            If oTreeIter.Nodes.Count > 0 Then
                                ' Children start at level 1. The count flag passed on is True only
                                ' when this node has children and the whole tree is being
                                ' exported.
                                sAusgabe &= GibUnterordner(oTreeIter.Nodes(0), 1,
                                                           lAnzahl > 0 And bAlles)
                            End If

                            oTreeIter = oTreeIter.NextNode
                        End If
                    Loop While oTreeIter IsNot Nothing

                    ShowStatus("wegschreiben...")

                    '.FT File erzeugen -----------------------------------
                    Call SchmierEsAufDiePlatte(sAusgabeDatei, sAusgabe)

                    ShowStatus("fertig")

                    Call ShowOpeningMessage()
                Else
                    ShowStatus("")
                End If
            End If
        Else
            MsgBox("Alte Übergabedatei konnte nicht gelöscht werden!")
        End If

        Return bCanWork
    End Function

    ''' <summary>
    ''' Sets the shared dialog size to 580 by 270 right before showing an HTML hint. The hint tells
    ''' the user that the management closes and the overview opens as a new, editable document.
    ''' </summary>
    Private Sub ShowOpeningMessage()
        SharedProperties.Height = 270
        SharedProperties.Width = 580

        HintDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" _
                                & "<body style=" + """" _
                                & "font-family:Verdana;font-size:13pt;" _
                                & """>" _
                                & "<p>" & "Die Textbausteinverwaltung wird geschlossen" & "<br />" _
                                & " und die Übersicht in einem neuen Dokument" & "<br />" _
                                & " geöffnet, welches beliebig nachbearbeitet," & "<br />" _
                                & " gespeichert und gedruckt werden kann." & "</p>" _
                                & "</body><head></html>",
                     "SELVOLIO Datenschnittstelle - Hinweis", "")
    End Sub


    ''' <summary>
    ''' Writes the text in code page 1252 and returns False on any exception. Because of CreateNew,
    ''' an existing file also leads to False.
    ''' </summary>
    Private Function SchmierEsAufDiePlatte(FileName As String, sAusgabe As String) As Boolean
        Try
            Using FileStream = New FileStream(FileName, FileMode.CreateNew, FileAccess.Write)
                Using StreamWriter = New StreamWriter(FileStream, Encoding.GetEncoding(1252))
                    StreamWriter.Write(sAusgabe)
                    StreamWriter.Close()
                End Using
                FileStream.Close()
            End Using

            Return True

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) Then
                oXPTrace.Monitor("WriteStream", "Fehler", ex.Message)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recursively emits vxNode and every sibling after it, each as one line, with that node's
    ''' children inserted directly below it. The result is a depth-first listing in which a child's
    ''' level is one higher than its parent's. Format(vlEbene, "00") pads the level, so level 3
    ''' gives "03". An exception discards the whole text built at this level and returns an empty
    ''' string after GenerateError.
    ''' </summary>
    Private Function GibUnterordner(vxNode As TreeNode, _
                                    vlEbene As Integer, vbCount As Boolean) As String
        Dim RV As String = String.Empty

        Dim sMerkerEbene As String
        Dim lAnzahl As Integer
        Dim lAnzahlDateien As Integer
        Try
            sMerkerEbene = Format(vlEbene, "00")

            Do
                RV &= sMerkerEbene & GibIndexZumIcon(vxNode.SelectedImageKey) & _
                    vxNode.Text & vbNewLine

                lAnzahl = vxNode.Nodes.Count

                If lAnzahl = 0 Then
                    If vxNode.SelectedImageKey = IMAGE_CLOSED Then
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) Then
                            oXPTrace.Monitor("GibUnterordner", "Ordner nicht eingelesen!")
                        End If
                    End If
                End If

                If vxNode.Nodes.Count > 0 Then
                    RV &= GibUnterordner(vxNode.Nodes(0), vlEbene + 1, _
                                          lAnzahl > 0 And vbCount)
                End If

                If vbCount Then
                    lAnzahlDateien += 1
                End If

                vxNode = vxNode.NextNode
            Loop While vxNode IsNot Nothing

        Catch ex As Exception
            GenerateError("GibUnterordner")
            RV = String.Empty
        End Try

        Return RV
    End Function

    ''' <summary>
    ''' Exports the whole tree. On success it adds the marker string to myTexte and sets
    ''' DialogResult to OK, which closes the form when it is shown modally.
    ''' </summary>
    Private Sub GesamteStrukturDruckenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GesamteStrukturDruckenToolStripMenuItem.Click
        If TreeToWord2(True) Then
            myTexte.Add("druckdietextauswahlodereinenteil")
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Same as the full export, but it starts at the selected node and its following siblings.
    ''' </summary>
    Private Sub StrukturAbMarkierungDruckenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StrukturAbMarkierungDruckenToolStripMenuItem.Click
        If TreeToWord2(False) Then
            myTexte.Add("druckdietextauswahlodereinenteil")
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Passing False for the next-hit flag makes the search always open the input dialog.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        SuchMalEbenWas(False, False)
    End Sub

    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click
        ZeigeFormularbuch(mksTitel)
    End Sub

    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        ProgrammHandler63(TBEditor_Aufrufart.tbed_Update)
    End Sub

    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles TextbausteinEditorToolStripMenuItem.Click, ToolStripButton8.Click
        ' tbed_Standard falls into Case Else in ProgrammHandler63, so the program starts without
        ' an argument.
        ProgrammHandler63(TBEditor_Aufrufart.tbed_Standard)
    End Sub

    ''' <summary>
    ''' Returns the next node after oNode without descending into its children: the next sibling if
    ''' there is one, otherwise the next sibling of the nearest ancestor that has one. It returns
    ''' Nothing after the last node of the last root. Children are not visited here because
    ''' SuchWeiter already searches inside folders.
    ''' </summary>
    Private Function GetNextNode(oNode As TreeNode) As TreeNode
        Dim oNextNode As TreeNode = Nothing

        Try
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("GetNextNode", "aktuell: " & oNode.Text)
            End If

            oNextNode = oNode.NextNode

            If oNextNode Is Nothing Then
                'kann nach unten nicht aufgelöst werden

                Dim oParentNode As TreeNode
                oParentNode = oNode.Parent

                ' The loop ends either at the root, where Parent is Nothing, or by setting
                ' oParentNode to Nothing once a following node has been found.
                Do While oParentNode IsNot Nothing
                    oNextNode = oParentNode.NextNode

                    If oNextNode Is Nothing Then
                        oParentNode = oParentNode.Parent
                    Else

                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("GetNextNode", "next2: " & oNextNode.Text)
                        End If
                        oParentNode = Nothing
                    End If
                Loop

                If oNextNode Is Nothing Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("GetNextNode", "next NOTHING")
                    End If
                End If
            Else

                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("GetNextNode", "next1: " & oNextNode.Text)
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) = True Then
                oXPTrace.Monitor("GetNextNode", "Fehler", ex.Message)
            End If
        End Try

        Return oNextNode
    End Function

    ''' <summary>
    ''' Calls FillFolder with True for every folder entry among oNode and the siblings after it,
    ''' while the progress bar tracks the walk. In full mode the range is 0 to the root count and
    ''' the value rises by one per node. Otherwise the range runs from oNode's index to its sibling
    ''' count, and the value is each node's index plus one; starting at index 2 of 5 siblings gives
    ''' the values 3, 4 and 5. The bar is hidden at the end even after an error.
    ''' </summary>
    Private Function ExpandPart(ByRef oNode As TreeNode, bStart As Boolean) As Boolean
        Dim bRV As Boolean
        Try
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Expand", oNode.Text)
            End If

            Dim oTreeIter As TreeNode
            Dim oPB As XPProgressBar = XpsAbschluss1.ProgBar

            '-----> Progressbar setzen/initialisieren -----------------------
            If bStart Then
                oPB.Minimum = 0
                oPB.Maximum = TreeView1.Nodes.Count

            Else
                oPB.Minimum = oNode.Index

                If oNode.Parent Is Nothing Then
                    oPB.Maximum = TreeView1.Nodes.Count
                Else
                    oPB.Maximum = oNode.Parent.Nodes.Count

                End If
            End If

            oPB.Value = 0
            oPB.ShowValue = False

            oPB.Show()
            ShowStatus("")

            oPB.Visible = True
            oPB = Nothing

            oTreeIter = oNode
            Do While oTreeIter IsNot Nothing
                If IsFolderEntry(oTreeIter) Then
                    FillFolder(oTreeIter, True)
                End If


                If bStart Then
                    XpsAbschluss1.ProgBar.Value += 1
                Else
                    XpsAbschluss1.ProgBar.Value = oTreeIter.Index + 1
                End If

                oTreeIter = oTreeIter.NextNode
            Loop

            bRV = True

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) Then
                oXPTrace.Monitor("ExpandPart", "Fehler", ex.Message)
            End If

            bRV = False
        End Try

        XpsAbschluss1.ProgBar.Visible = False
        Return bRV
    End Function

#Region "Suchen"

    Private Function SuchMalEbenWas(vbNaechstes As Boolean,
                                    vbVolltext As Boolean) As Integer
        Try
            Dim sSuchstring As String
            Dim sMerker As String
            Dim sMeldung As String
            Dim bLoop As Boolean
            Dim iLoopBlock As Integer
            Dim oNode As TreeNode
            Dim sStartPos As String
            Dim bFound As Boolean
            Dim bVolltext As Boolean

            sSuchstring = msSuchbegriff
            iLoopBlock = -1
            If vbNaechstes Then
                'Buttonbedingung: kommt hier her mit sSuchstring und vbNaechstes= True

                bLoop = (Len(sSuchstring) = 0)
            Else
                'vbNaechstes ist immer False und wird auch nie auf True gesetzt,
                'aber bLoop ist immer True und damit wird immer Suchdialog aufgerufen.
                bLoop = True
            End If
            If bLoop Then
                ' Trims the term from the dialog; Cancel gives an empty term, which ends the
                ' function before any search. Only a non-empty term replaces msSuchbegriff, which
                ' is then reused for F3.
                Using dlg = New frmInputBox(Name, RaHelpProvider1.HelpNamespace, oXPTrace, 500)
                    Dim e As CenterFormEventArgs = New CenterFormEventArgs(dlg)
                    RaiseEvent OnCenterForm(Me, e)
                    With dlg
                        .Text = "Suchen"
                        .Icon = Me.Icon
                        .Eingabe = sSuchstring
                        .Meldungszeile = "Suchen nach: (Weitersuchen mit F3)"
                        If .ShowDialog() = DialogResult.OK Then
                            sSuchstring = .Eingabe.Trim
                        Else
                            sSuchstring = ""
                        End If
                        .Close()
                    End With
                End Using

                If Len(sSuchstring) Then
                    msSuchbegriff = sSuchstring
                End If
            End If

            'Neuentscheidung: Volltext(Gesamtstruktur),
            '                 sonst nur geöffnete Ebene

            If Len(sSuchstring) = 0 Then Exit Function


            ' mlSTATUS 1 marks a running search. It is reset to 0 both at the normal end and in
            ' the Catch, and -1 during the walk means abort.
            mlSTATUS = 1

            oNode = TreeView1.SelectedNode

            If oNode Is Nothing Then
                oNode = TreeView1.Nodes(0)
                TreeView1.SelectedNode = oNode
            Else
                If bVolltext Then
                    oNode = TreeView1.Nodes(0)
                Else
                    '-----> aktuelle Ebene suchen -----------------------------
                End If
            End If

            sStartPos = String.Empty
            ' The start node's name serves two purposes: it decides whether wrapping to the top is
            ' offered, and it becomes the stop marker sStartPos on the wrapped pass.
            sMerker = oNode.Name

            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Suchen", "Anfang = " & sMerker)
            End If

            Do

                Cursor = Cursors.WaitCursor
                TreeView1.SuspendLayout()

                Do While oNode IsNot Nothing

                    ' On the first pass sStartPos is empty. On the wrapped pass, reaching the node
                    ' where the first pass began stops the walk, so no part of the tree is
                    ' searched twice.
                    If oNode.Name <> sStartPos Then
                        'wir sind noch nicht am Anfang angekommen

                        ShowStatus("Suche...")
                        TreeView1.BeginUpdate()
                        ' With vbNaechstes True, the current node itself is skipped but its
                        ' contents are still searched, so F3 moves past the last hit. The flag is
                        ' cleared after the first node so every later node is checked.
                        bFound = SuchWeiter(oNode, vbNaechstes)

                        TreeView1.EndUpdate()

                        If bFound Then
                            'Suchstring gefunden
                            '(nur eine Ebene?)
                            oNode = Nothing
                        Else
                            vbNaechstes = False
                            oNode = GetNextNode(oNode)
                        End If
                        ' Pending UI events run after each node, and mlSTATUS is checked right
                        ' afterwards so an abort ends the walk.
                        Application.DoEvents()
                    Else
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("Suchen", "Abbruch (Kreis?)")
                        End If

                        oNode = Nothing
                        iLoopBlock = 0
                    End If

                    If mlSTATUS = -1 Then oNode = Nothing
                Loop

                '----- Such-Behandlung ---------------------------------
                TreeView1.ResumeLayout()
                Me.Cursor = Cursors.Default
                If mlSTATUS = -1 Then
                    ShowStatus("Abbruch")
                    iLoopBlock = 0
                ElseIf bFound Then
                    ' SuchePruefe has already selected the hit. The AfterSelect handler is then
                    ' called directly so the form updates as it does after a click.
                    TreeView1.SelectedNode.EnsureVisible()
                    ShowStatus("Gefunden (Weitersuchen mit F3)")
                    iLoopBlock = -1
                    TreeView1.Focus()
                    Call TreeView1_AfterSelect(sender:=Me,
                                                e:=New System.Windows.Forms.TreeViewEventArgs(TreeView1.SelectedNode))
                Else
                    ShowStatus("Nicht gefunden")

                    ' Wrapping is offered only on the first pass and only when the search did not
                    ' already start at the first root. "Yes" sets iLoopBlock to 0 so the outer
                    ' loop runs again from the first root. "No", and any failure on the wrapped
                    ' pass, set or leave -1, which ends the loop.
                    If (iLoopBlock = -1) AndAlso
                        sMerker <> TreeView1.Nodes(0).Name Then
                        sMeldung = "Der eingegebene Suchbegriff '" & sSuchstring & "'" & Chr(13) _
                                & "wurde ab aktueller Position nicht gefunden." & vbCr & vbCr _
                                & "Soll die Suche vom Anfang der Übersicht an fortgesetzt werden?"
                        If MsgBoxResult.Yes = MsgBox(sMeldung, _
                                    MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Suchen") Then

                            sStartPos = sMerker
                            iLoopBlock = 0
                            oNode = TreeView1.Nodes(0)
                        End If
                    Else

                        Call ZeigeRAMsgBox("Nicht gefunden", True, _
                                           "Textbausteinverwaltung - Suchen")
                        iLoopBlock = -1
                    End If
                End If

            Loop While iLoopBlock <> -1

            mlSTATUS = 0
            Exit Function

        Catch ex As Exception
            mlSTATUS = 0

            Me.Cursor = Cursors.Default
            GenerateError("Suchen")

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Matches when msSuchbegriff occurs anywhere in the caption, ignoring case, because InStr
    ''' returns its 1-based position and any nonzero value counts as True. For example, "mahn"
    ''' matches "Mahnung". A match also makes the node the selected node.
    ''' </summary>
    Private Function SuchePruefe(vxNode As TreeNode) As Boolean
        Dim bRV As Boolean
        If InStr(1, vxNode.Text, msSuchbegriff, CompareMethod.Text) Then
            TreeView1.SelectedNode = vxNode
            bRV = True
        End If

        Return bRV
    End Function

    ''' <summary>
    ''' Checks the node itself unless told to skip it, then searches a folder's children depth-first
    ''' and stops at the first hit. Folders with status -1 or 0 are read through ReadAndFill first;
    ''' for -1 the existing child nodes are cleared so the read result does not sit next to them.
    ''' </summary>
    Private Function SuchWeiter(ByRef vxNode As TreeNode, bNodeNichtPruefen As Boolean) As Boolean

        Dim bRV As Boolean = False
        Try

            If Not bNodeNichtPruefen Then
                bRV = SuchePruefe(vxNode)
            End If

            If IsFolderEntry(vxNode) Then
                Call ShowStatus("Suche in " & vxNode.Text & "...")
                '----- Behandlung von Ordnern ---------------------------
                Dim lStatus As Integer
                Dim oNode As TreeNode

                '-----> Status bestimmen
                lStatus = GetFolderStatus(vxNode)

                '-----> Nur im Falle von -1 oder 0 (also nicht eingelesen)
                If lStatus = -1 OrElse lStatus = 0 Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("SuchWeiter", "lies Ordner")
                    End If

                    If lStatus = -1 Then vxNode.Nodes.Clear()

                    '-----> lese Daten aus der Datenbank ----------------------
                    lStatus = ReadAndFill(vxNode, False)
                End If

                ' Children are searched only when the folder itself did not match. If a folder
                ' still has no children after reading, Nodes(0) throws and the Catch returns False
                ' after tracing.
                If Not bRV Then
                    oNode = vxNode.Nodes(0)
                    Do While Not bRV AndAlso oNode IsNot Nothing
                        bRV = SuchWeiter(oNode, False)
                        If Not bRV Then
                            oNode = oNode.NextNode
                        End If
                    Loop
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceERRORS) Then
                oXPTrace.Monitor("SuchWeiter", "Fehler", ex.Message)
            End If
        End Try

        Return bRV
    End Function

#End Region

    ''' <summary>
    ''' Only shows a message box; the menu entry triggers nothing else.
    ''' </summary>
    Private Sub EBuchStandardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EBuchStandardToolStripMenuItem.Click
        '---------------------------------------------------------------
        'für alle Code-Bestandteile, die zum E-Buch gehören würden, jetzt schon eine Meldung machen.
        '----------------------------------------------------------------

        MsgBox("Nicht mehr verfügbar!", , "SELVOLIO Standardtexte-K.lit")
    End Sub
End Class
End Namespace
