' Dialog that collects a label and, for file entries, a file path for a new tree entry, then
' returns them through the globals gblBezeichnung, gblFilename and gblEintragsArt before closing.
' The global glEinfuegeModus decides in Form_Load which options and fields are active, and most
' later handlers branch on it again. A path is typed or picked through ChoiceNEU's file dialogs.
' Leaving the path box starts tmrCheckFile, whose tick runs PruefeBausteinPfad to resolve and
' check the path and set txtFilename.Tag to "OK". ChkOkButton and the tick enable OK only when the
' label is filled and, for file entries, that mark is set.
Imports galvolin.common

Namespace textauswahl.ui
Friend Class frmInsert
    ''' <summary>
    ''' Event arguments carry the form itself, so a handler can position it.
    ''' </summary>
    Public Delegate Sub CenterFormEventHandler(ByVal sender As Object, ByVal e As CenterFormEventArgs)
    Public Event OnCenterForm As CenterFormEventHandler
    ''' <summary>
    ''' Caller name used only for the trace output in the constructor; a missing caller becomes an
    ''' empty string.
    ''' </summary>
    Private sAufrufInstanz As String
    Private oXPTrace As common.xptrace.XPTrace
    ''' <summary>
    ''' Lower-cased, trimmed path text that PruefeBausteinPfad last checked. An identical text is
    ''' not checked again.
    ''' </summary>
    Private msAuswahl As String
    ''' <summary>
    ''' Index into sFilterARR in GetFilterString: 1 is RTF, 2 is DOC, 3 is DOCX. 0 means not yet
    ''' decided, which makes GetFilterString read the user's INI setting.
    ''' </summary>
    Private mlFormatBevorzugt As Int32
    ''' <summary>
    ''' bDocX and bDoc are the DOCX and DOC switches passed to the constructor. They control the
    ''' dialog filters, FilterIndex, the extension correction and which file types are accepted.
    ''' </summary>
    Private bDocX As Boolean = False
    Private bDoc As Boolean = False

    ''' <summary>
    ''' Set while ChoiceNEU's dialog is open and after cancel, so a pending tmrCheckFile tick exits
    ''' without checking or showing message boxes.
    ''' </summary>
    Private mbAbbruch As Boolean = False
    ''' <summary>
    ''' One-shot flag set at the end of Form_Load, so the first Activated sets the initial focus and
    ''' later activations do not.
    ''' </summary>
    Private mbActivateNachLoad As Boolean = False
    ''' <summary>
    ''' bRAOWriter is accepted but not read here. sHilfedatei, when not empty, becomes the help
    ''' provider's file for this form.
    ''' </summary>
    Sub New(ByVal bWithDOCX As Boolean, ByVal bWithDOC As Boolean, Optional ByVal sAufrufer As String = Nothing, Optional ByVal bRAOWriter As Boolean = False, Optional ByVal sHilfedatei As String = Nothing)
        ' Dieser Aufruf ist für Windows Form-Designer erforderlich.
        InitializeComponent()
        If sAufrufer IsNot Nothing Then
            sAufrufInstanz = sAufrufer
        Else
            sAufrufInstanz = String.Empty
        End If
        bDocX = bWithDOCX
        bDoc = bWithDOC

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        oXPTrace = New galvolin.common.xptrace.XPTrace(Me.Name, galvolin.common.contracts.XPtraceAssemblyDebug.XPtraceUI)
        If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPtracePlausCheck) Then
            oXPTrace.Monitor("New", sAufrufInstanz)
        End If

        If Not String.IsNullOrEmpty(sHilfedatei) Then
            RaHelpProvider1.HelpNamespace = sHilfedatei
            RaHelpProvider1.SetShowHelp(Me, True)
        End If

        ' Raised after the trace and help setup, with the new form as the argument.
        RaiseEvent OnCenterForm(Me, New CenterFormEventArgs(Me))
    End Sub
    ''' <summary>
    ''' Splits the trimmed txtFilename text into a folder and a file name, returned through the
    ''' ByRef parameters. A folder part is kept only when Dir finds something in it. Otherwise the
    ''' default is the upper-cased pool or data path plus "TEXT", depending on
    ''' clsBackendXML.TextauswahlImPool. Empty text gives an empty file name and the default folder.
    ''' </summary>
    Private Sub GibPfadUndDateiNEU(ByRef vsPfad As String, ByRef vsDatei As String, ByVal vbRTF As Boolean)

        Dim i As Integer
        Dim strPfad As String = Nothing
        Dim strdatei As String = Nothing
        strdatei = Trim(txtFilename.Text)
        If Len(strdatei) <> 0 Then
            ' InStrRev is 1-based and returns 0 when there is no backslash. For "c:\t\brief.doc",
            ' i is 5, so the folder is "c:\t" and the file is "brief.doc".
            i = InStrRev(strdatei, "\")
            If i <> 0 Then
                strPfad = Strings.Left(strdatei, i - 1)
                ' If Dir returns an empty string for the folder, the folder part is dropped and
                ' the default TEXT folder below is used instead.
                If Len(Dir(common.ramain.RARuntime.Instance.RAAddBackSlash(strPfad))) = 0 Then
                    strPfad = String.Empty
                End If
                strdatei = Mid(strdatei, i + 1)
            End If
            ' With vbRTF, any extension is replaced: "brief.doc" becomes "brief.RTF". Without it,
            ' ".rtf" is only appended when the name has no dot, so "brief" becomes "brief.rtf" and
            ' "brief.doc" stays unchanged.
            If vbRTF Then
                i = InStrRev(strdatei, ".")
                If i <> 0 Then
                    strdatei = Strings.Left(strdatei, i - 1)
                End If
                strdatei = strdatei + ".RTF"
            Else
                i = InStrRev(strdatei, ".")
                If i = 0 Then
                    strdatei = strdatei + ".rtf"
                End If
            End If
        End If
        If Len(strPfad) = 0 Then
            If clsBackendXML.TextauswahlImPool Then
                strPfad = common.ramain.RARuntime.Instance.RAAddBackSlash(UCase(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath)) + "TEXT"
            Else
                strPfad = common.ramain.RARuntime.Instance.RAAddBackSlash(UCase(common.ramain.RARuntime.Instance.RAPlatz.sDatPath)) + "TEXT"
            End If
        End If
        vsPfad = strPfad
        vsDatei = strdatei
    End Sub
    ''' <summary>
    ''' Builds the SaveFileDialog filter with the preferred format first, so FilterIndex 1 is that
    ''' format. DOCX entries are offered only when bDocX is set.
    ''' </summary>
    Private Function GetFilterString() As String
        Dim sFilter As String
        Dim sFilterX As String
        Dim sFilterO As String
        Dim sDateiformat As String
        Dim sDateiINI As String

        ' Index 0 is left empty so that the array slots match the values of mlFormatBevorzugt.
        Dim sFilterARR(3) As String
        '
        sFilterARR(1) = "Rich-Text Format                (*.RTF)|*.rtf"
        sFilterARR(2) = "Word 97-2003-Dokumente (*.DOC)|*.doc"
        sFilterARR(3) = "Word-Dokumente            (*.DOCX)|*.docx"

        ' Reads the user's preferred print format from RAWORD.INI in the user's folder under the
        ' pool path, defaulting to "RTF". "DOCX" without DOCX support falls back to DOC (2), and
        ' any unknown value becomes RTF (1).
        If mlFormatBevorzugt = 0 Then
            With common.ramain.RARuntime.Instance
                sDateiINI = .RAAddBackSlash(.RAPlatz.sPoolPath) & "Benutzer\" & CStr(.RABenutzer.lNummer) & "\RAWORD.INI"
                sDateiformat = .RAGetProfile("Allgemein", "Druckdateiformat", "RTF", sDateiINI)
            End With

            ' The comparison is exact, so a value such as "docx" in lower case falls to Case Else
            ' and yields RTF.
            Select Case sDateiformat
                Case "DOCX"
                    If bDocX Then
                        mlFormatBevorzugt = 3
                    Else
                        mlFormatBevorzugt = 2
                    End If
                Case "DOC"
                    mlFormatBevorzugt = 2
                Case Else
                    mlFormatBevorzugt = 1
            End Select
        End If
        '
        sFilter = sFilterARR(mlFormatBevorzugt)
        '
        Select Case mlFormatBevorzugt
            Case 3
                sFilterO = sFilterARR(2)
                sFilterX = sFilterARR(1)
                sFilter = sFilter & "|" & sFilterO & "|" & sFilterX
            Case 2
                sFilterX = sFilterARR(1)
                sFilter = sFilterARR(2)
                If bDocX Then
                    sFilterO = sFilterARR(3)
                    sFilter = sFilter & "|" & sFilterO
                End If
                sFilter = sFilter & "|" & sFilterX

            Case 1
                sFilterX = sFilterARR(2)
                sFilter = sFilterARR(1)
                If bDocX Then
                    sFilterO = sFilterARR(3)
                    sFilter = sFilter & "|" & sFilterO
                End If
                sFilter = sFilter & "|" & sFilterX
        End Select

        Return sFilter
    End Function
    ''' <summary>
    ''' Opens a save dialog for a new text or an open dialog otherwise. It pre-fills the folder and
    ''' name from the current path text and writes the chosen name back lower-cased. Cancelling
    ''' leaves the text unchanged.
    ''' </summary>
    Private Sub ChoiceNEU()
        Dim noffset As Int32
        Dim strdatei As String = Nothing
        Dim strPfad As String = Nothing
        Dim bRTF = False

        Try
            If glEinfuegeModus = InsertModus.IM_NeuerBaustein Then
                Dim sExtension As String
                Dim dlgInsert As New SaveFileDialog()

                dlgInsert.AddExtension = True
                dlgInsert.CheckFileExists = False
                dlgInsert.CheckPathExists = False
                dlgInsert.CreatePrompt = False
                dlgInsert.OverwritePrompt = False
                dlgInsert.Title = "Speichern unter"

                ' RTF is forced as the preferred format here, so GetFilterString skips the INI
                ' lookup and lists RTF first.
                If bDoc Or bDocX Then
                    mlFormatBevorzugt = 1
                    dlgInsert.Filter = GetFilterString()
                Else
                    dlgInsert.Filter = "Rich Text Format (*.RTF)|*.rtf"
                    bRTF = True
                End If

                ' Without DOC or DOCX support, bRTF makes GibPfadUndDateiNEU force a .RTF
                ' extension on the suggested name.
                GibPfadUndDateiNEU(strPfad, strdatei, bRTF)
                dlgInsert.InitialDirectory = strPfad
                dlgInsert.FileName = strdatei
                noffset = strdatei.LastIndexOf(".")
                If noffset > -1 Then
                    sExtension = strdatei.Substring(noffset + 1).ToLower
                    strdatei = strdatei.Substring(0, noffset)
                Else
                    sExtension = String.Empty
                End If
                ' FilterIndex is 1-based and has to match the filter order for preference 1, which
                ' is RTF, then DOCX if enabled, then DOC. With bDocX, "x.doc" selects 3. Without
                ' bDocX it selects 2. "x.docx" selects 2 only when bDocX is set.
                noffset = 1
                If Not bRTF Then
                    If sExtension = "docx" Then
                        If bDocX Then noffset = 2
                    ElseIf sExtension = "doc" Then
                        If bDoc Then
                            If bDocX Then
                                noffset = 3
                            Else
                                noffset = 2
                            End If
                        End If
                    End If
                    dlgInsert.FilterIndex = noffset
                End If

                If dlgInsert.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    strdatei = LCase(dlgInsert.FileName)
                Else
                    Exit Sub
                End If
            Else
                Dim dlgInsert As New OpenFileDialog
                With dlgInsert
                    .Multiselect = False
                    .RestoreDirectory = True
                    .ValidateNames = False

                    ' Mask mode looks in the MAS folder under the pool or data path, unless the
                    ' typed text passes Helper.GanzerPfad. In that case the folder is taken from
                    ' the text.
                    If glEinfuegeModus = InsertModus.IM_Maske Then
                        .AddExtension = True
                        .Filter = "Text Format (*.TXT,*.MSK)|*.txt;*.msk|Alle Dateien (*.*)|*.*"
                        strdatei = txtFilename.Text.Trim
                        If strdatei.Length > 0 AndAlso Helper.GanzerPfad(strdatei) Then
                            GibPfadUndDateiNEU(strPfad, strdatei, False)
                        Else
                            If clsBackendXML.TextauswahlImPool Then
                                strPfad = common.ramain.RARuntime.Instance.RAAddBackSlash(UCase(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath)) + "MAS"
                            Else
                                strPfad = common.ramain.RARuntime.Instance.RAAddBackSlash(UCase(common.ramain.RARuntime.Instance.RAPlatz.sDatPath)) + "MAS"
                            End If
                            ' The default MAS folder is used, so only the file-name part after the
                            ' last backslash is kept.
                            If strdatei.Contains("\") Then
                                strdatei = strdatei.Substring(strdatei.LastIndexOf("\") + 1)
                            End If
                        End If
                        .InitialDirectory = strPfad
                        .FileName = strdatei
                    Else
                        ' The open dialog has no preferred format. It offers one combined Word
                        ' filter when DOCX is supported, or RTF and DOC when only DOC is
                        ' supported.
                        If bDocX Then
                            .Filter = "Word-Dokumente (*.RTF,*.DOC,*.DOCX,*.DOCM)|*.RTF;*.DOC;*.DOCX;*.DOCM|Alle Dateien          (*.*)|*.*"
                        ElseIf bDoc Then
                            .Filter = "Rich Text Format (*.RTF)|*.rtf|Winword Format (*.DOC)|*.DOC|Alle Dateien (*.*)|*.*"
                        Else
                            .Filter = "Rich Text Format (*.RTF)|*.rtf|Alle Dateien (*.*)|*.*"
                        End If

                        GibPfadUndDateiNEU(strPfad, strdatei, False)
                        .InitialDirectory = strPfad
                        .FileName = strdatei
                        .CheckFileExists = True
                    End If

                    If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        strdatei = LCase(.FileName)
                    Else
                        Exit Sub
                    End If
                End With
            End If
            ' Changing the text fires txtFilename_Change, which disables OK until the path is
            ' checked again. The focus call sets up the next LostFocus, which starts that check.
            txtFilename.Text = strdatei
            txtFilename.Focus()
        Catch ex As Exception
            GenerateError("Choice")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False only for a .docx or .doc extension whose format is switched off. RTF,
    ''' supported Word types and other extensions return True, and the last of these shows an
    ''' information message. In mask mode it always returns True and only points out when the
    ''' extension is not txt or msk.
    ''' </summary>
    Private Function DateitypUnterstuetzt(ByVal sPfad As String) As Boolean
        DateitypUnterstuetzt = True

        Try
            Dim nOffset As Integer

            ' The extension is taken after the last dot of the lower-cased path. A path without a
            ' dot gives an empty extension, which ends in the message branch.
            Dim s As String = sPfad.ToLower
            nOffset = s.LastIndexOf(".")
            Dim strExt As String
            If nOffset > -1 Then
                strExt = s.Substring(nOffset + 1)
            Else
                strExt = String.Empty
            End If

            If glEinfuegeModus = InsertModus.IM_Maske Then
                If strExt <> "txt" AndAlso strExt <> "msk" Then
                    MsgBox("Maskentexte haben eigentlich die Dateiendung TXT oder MSK.", MsgBoxStyle.Information, Me.Text)
                End If
            Else
                If strExt = "rtf" Then
                    'OK
                ElseIf strExt = "docx" And bDocX = False Then
                    DateitypUnterstuetzt = False
                ElseIf strExt = "doc" And bDoc = False Then
                    DateitypUnterstuetzt = False
                ElseIf strExt = "docx" And bDocX = True Or strExt = "doc" And bDoc = True Then
                    DateitypUnterstuetzt = True
                Else
                    'OK aber Meldung
                    MsgBox("Dokumente im Textformat werden nur noch eingeschränkt unterstützt.", MsgBoxStyle.Information, Me.Text)
                End If
            End If
        Catch ex As Exception
            ' An exception is only traced. The function then returns its current value, which
            ' starts as True.
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPtraceExceptions) Then
                oXPTrace.Monitor("DateitypUnterstuetzt", ex.Message)
            End If
        End Try
        Return DateitypUnterstuetzt
    End Function

    ''' <summary>
    ''' Returns the path with an accepted extension. rtf, docx with bDocX and doc with bDoc are
    ''' kept, and anything else is replaced by rtf. Examples: "brief.txt" becomes "brief.rtf" with a
    ''' message, "brief" becomes "brief.rtf" silently, and "brief.docx" is kept when bDocX is set.
    ''' The comparison is case-sensitive, which is why the caller lower-cases first. On an exception
    ''' it returns the path as assigned so far.
    ''' </summary>
    Private Function KorrigiereGgfEndung(ByVal sPfad As String) As String
        Dim n As Integer
        Dim sEndung As String = Nothing
        KorrigiereGgfEndung = String.Empty
        Try
            KorrigiereGgfEndung = sPfad
            n = KorrigiereGgfEndung.LastIndexOf(".")
            If n > -1 Then
                sEndung = KorrigiereGgfEndung.Substring(n + 1)
                KorrigiereGgfEndung = KorrigiereGgfEndung.Substring(0, n)
            Else
                sEndung = String.Empty
            End If
            If sEndung <> "rtf" AndAlso Not (sEndung = "docx" And bDocX) AndAlso Not (sEndung = "doc" And bDoc) Then
                ' A message is shown only when an extension was actually replaced, not when it was
                ' missing.
                If sEndung.Length > 0 Then
                    '
                    ' sEndung = "rtf" ist Standard,
                    ' weil sehr viele ältere Texte auch in falscher Formatierung als rtf vorhanden sind,
                    ' speziell viele Dateien aus dem Standarddatendepot
                    '
                    common.ramain.RARuntime.Instance.RAMsgBoxEx("Endung in RTF geändert", "Dateityp ungültig", MessageBoxButtons.OK)
                End If
                sEndung = "rtf"
            End If
            KorrigiereGgfEndung = KorrigiereGgfEndung + "." + sEndung
        Catch ex As Exception
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPtraceExceptions) Then
                oXPTrace.Monitor("KorrigiereGgfEndung", ex.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Alt+Enter acts like the OK button, but only while OK is enabled, so it cannot skip the
    ''' enabling rules.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown

        If e.Alt AndAlso e.KeyCode = Keys.Enter Then
            If XpsAbschluss1.ButtonOKEnabled Then
                XPSAbschluss1_ButtonOKClick(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initial focus is set here rather than in Form_Load. Mask mode focuses the folder option and
    ''' every other mode focuses the label box.
    ''' </summary>
    Private Sub frmInsert_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If mbActivateNachLoad Then
            mbActivateNachLoad = False
            If glEinfuegeModus = InsertModus.IM_Maske Then
                OptFolder.Checked = True
                OptFolder.Focus()
            Else
                txtBezeichnung.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Styles the frames, places XpButton1 as a square button right next to txtFilename, and fills
    ''' the two neighbour labels from gblBetweenUp and gblBetweenDown. An empty gblBetweenDown is
    ''' shown as the end of the list. It then configures the options, caption, help topic and
    ''' disabled OK button per glEinfuegeModus.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            Try
                msAuswahl = String.Empty
                Me.mbAbbruch = False
                '
                XPFraSandwich.Style = galvolin.ui.XPFameStyle.XPFameFlat
                XPFraSandwich.BackColor = Color.White
                XpFraEingabe.Style = galvolin.ui.XPFameStyle.XPFameFlat
                XpFraEingabe.BackColor = Color.White
                XpFraIconName.Style = galvolin.ui.XPFameStyle.XPFameFlat
                XpFraIconName.BackColor = Color.White
                .BackColor = Color.White
                Dim f As New Font("Segoe UI", 10)
                XPFraSandwich.Font = f
                XpFraEingabe.Font = f
                XpFraIconName.Font = f
                With XpButton1
                    .BackColor = Color.White
                    .FlatStyle = Windows.Forms.FlatStyle.Flat
                    .Style = galvolin.ui.XPButton.BtnStyle.Standard
                    .ImageAlign = ContentAlignment.MiddleCenter
                    .Size = New Drawing.Size(txtFilename.Height, txtFilename.Height)
                    .Location = New Drawing.Point(txtFilename.Left + txtFilename.Width + 1, txtFilename.Top)
                End With
                With XpFraIconName
                    .Height = .Height + 4
                    optInfo.Top = optInfo.Top + 2
                    optLeaf.Top = optLeaf.Top + 4
                    Label1.Top = Label1.Top - 1
                    Label2.Top = Label2.Top - 1
                    lblBetweenUp.Text = gblBetweenUp
                    If gblBetweenDown = "" Then
                        lblBetweenDown.Text = "dem Ende der Liste"
                    Else
                        lblBetweenDown.Text = gblBetweenDown
                    End If
                    optInfo.Left = txtBezeichnung.Left
                    OptFolder.Left = txtBezeichnung.Left
                    optLeaf.Left = txtBezeichnung.Left
                End With
                Image1.Left = 20
                Select Case glEinfuegeModus
                    Case InsertModus.IM_Maske
                        XPFraSandwich.Text = "Die neue Maske wird eingefügt zwischen"
                        ' OK starts disabled in every mode. ChkOkButton or the path check enables
                        ' it later.
                        XpsAbschluss1.ButtonOKEnabled = False
                        OptFolder.Checked = True
                        OptFolder.Text = "Ordner"
                        optInfo.Enabled = False
                        optLeaf.Enabled = False
                        Me.Text = "Maske importieren"
                        SetNewHelpIndex(Me, RaHelpProvider1, 560)
                    Case InsertModus.IM_Ordner
                        XPFraSandwich.Text = "Der neue Ordner wird eingefügt zwischen"
                        XpsAbschluss1.ButtonOKEnabled = False
                        OptFolder.Checked = True
                        XpFraIconName.Visible = False
                        txtFilename.Visible = False
                        XpButton1.Visible = False
                        Label2.Text = "Ord&ner:"
                        Me.Text = "Ordner importieren"
                    Case InsertModus.IM_NeuerBaustein
                        Me.Text = "Textbaustein neu erstellen"
                        XpFraIconName.Enabled = False
                        frameDateiEnabled(False)
                        XpsAbschluss1.ButtonOKEnabled = False
                        optLeaf.Checked = True
                        optInfo.Enabled = False
                        OptFolder.Enabled = False
                        ' The ampersand is removed so that the disabled-looking leaf option loses
                        ' its access key.
                        optLeaf.Text = Replace(optLeaf.Text, "&", "")
                        SetNewHelpIndex(Me, RaHelpProvider1, 520)

                    Case InsertModus.IM_DateiEinfuegen
                        XpFraIconName.Enabled = False
                        frameDateiEnabled(False)
                        XpsAbschluss1.ButtonOKEnabled = False
                        optLeaf.Checked = True
                        optInfo.Enabled = False
                        OptFolder.Enabled = False
                        optLeaf.Text = Replace(optLeaf.Text, "&", "")
                        ' In this mode the path arrives through gblFilename and cannot be edited
                        ' or browsed.
                        txtFilename.Text = gblFilename
                        txtFilename.Enabled = False
                        Label2.Enabled = False
                        Label2.Text = Replace(Label2.Text, "&", "")
                        XpButton1.Enabled = False
                        SetNewHelpIndex(Me, RaHelpProvider1, 550)

                    Case Else
                        Me.Text = "Neuer Baumeintrag"
                        optLeaf.Text = "&Datei importieren"
                        frameDateiEnabled(False)
                        XpsAbschluss1.ButtonOKEnabled = False
                        SetNewHelpIndex(Me, RaHelpProvider1, 550)
                End Select
                ' Set last so that a failure above, which goes to the Catch, does not trigger the
                ' focus handling in Activated.
                mbActivateNachLoad = True
            Catch ex As Exception
                GenerateError("LOAD Insert")
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Links the form to a numeric help topic: the ID is set as the keyword with TopicId
    ''' navigation. Null arguments are ignored.
    ''' </summary>
    Private Sub SetNewHelpIndex(ByVal oForm As System.Windows.Forms.Form, ByVal oProvider As Selvolio.Central.Help.RAHelpProvider, ByVal iHelpContextID As Integer)
        Try
            If oForm IsNot Nothing AndAlso oProvider IsNot Nothing Then
                oProvider.SetHelpKeyword(oForm, iHelpContextID.ToString)
                oProvider.SetHelpNavigator(oForm, HelpNavigator.TopicId)
                oProvider.SetShowHelp(oForm, True)
            End If
        Catch ex As Exception
            GenerateError("SetNewHelpIndex")
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both checking and unchecking, so this also runs when the option is
    ''' cleared. ChkOkButton re-evaluates OK for the new state.
    ''' </summary>
    Private Sub optFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OptFolder.CheckedChanged
        Image1.Image = ImageList1.Images("clos2")
        frameDateiEnabled(False)
        Label1.Text = "Ordn&ername:"
        ChkOkButton()
    End Sub
    ''' <summary>
    ''' Bound to the form's GotFocus, not the option's. In mask mode it passes an Enter key to
    ''' RA_Keys.
    ''' </summary>
    Private Sub optFolder_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
        If glEinfuegeModus = InsertModus.IM_Maske Then
            Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
            gblRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
        End If
    End Sub
    Private Sub optFolder_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OptFolder.KeyPress
        ' Enter is marked handled so the option does not process it itself, and it is passed to
        ' RA_Keys instead. The other KeyPress handlers below work the same way.
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
            gblRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
        End If
    End Sub
    Private Sub optInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optInfo.CheckedChanged
        Image1.Image = My.Resources.Achtung
        frameDateiEnabled(False)
        Label1.Text = "T&ext:"
        ChkOkButton()
    End Sub
    Private Sub optLeaf_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles optLeaf.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
            gblRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
        End If
    End Sub
    Private Sub optInfo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles optInfo.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
            gblRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
        End If
    End Sub
    ''' <summary>
    ''' Only the leaf option enables the path field and browse button.
    ''' </summary>
    Private Sub optLeaf_Click(ByVal sender As Object, ByVal e As EventArgs) Handles optLeaf.CheckedChanged
        Image1.Image = ImageList1.Images("leaf2")
        frameDateiEnabled(True)
        ChkOkButton()
    End Sub
    ''' <summary>
    ''' Enables or disables the path label, text box and browse button, and greys the box by giving
    ''' it the form's background colour. Mask mode always enables the path field regardless of
    ''' State. Label1 changes only when the field is enabled.
    ''' </summary>
    Public Sub frameDateiEnabled(ByVal State As Boolean)
        If glEinfuegeModus = InsertModus.IM_Maske Then
            State = True
            Label1.Text = "Ordn&ername:"
        ElseIf State Then
            Label1.Text = "T&extname:"
        End If

        XpButton1.Enabled = State
        Label2.Enabled = State
        txtFilename.Enabled = State
        If State Then
            txtFilename.BackColor = txtBezeichnung.BackColor
        Else
            txtFilename.BackColor = Me.BackColor
        End If
    End Sub
    Private Sub txtBezeichnung_Change(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBezeichnung.TextChanged
        ChkOkButton()
    End Sub
    Private Sub txtBezeichnung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBezeichnung.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
            gblRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
        End If
    End Sub
    ''' <summary>
    ''' For a new text, an empty file name is pre-filled from the label when leaving the label box.
    ''' </summary>
    Private Sub txtBezeichnung_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBezeichnung.LostFocus
        If glEinfuegeModus = InsertModus.IM_NeuerBaustein Then
            If Len(txtFilename.Text) = 0 Then
                txtFilename.Text = txtBezeichnung.Text
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any edit invalidates the earlier check, so OK stays off until the tmrCheckFile tick has
    ''' validated the path again.
    ''' </summary>
    Private Sub txtFilename_Change(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilename.TextChanged
        XpsAbschluss1.ButtonOKEnabled = False
    End Sub
    ''' <summary>
    ''' Folder and info entries outside mask mode need only a non-blank label. Leaf entries and
    ''' masks also need a path and the "OK" mark that PruefeBausteinPfad puts into txtFilename.Tag.
    ''' </summary>
    Public Sub ChkOkButton()
        If optLeaf.Checked = False And (glEinfuegeModus <> InsertModus.IM_Maske) Then
            XpsAbschluss1.ButtonOKEnabled = Not String.IsNullOrWhiteSpace(txtBezeichnung.Text)
        Else
            If txtBezeichnung.Text.Trim.Length = 0 Then
                XpsAbschluss1.ButtonOKEnabled = False
            Else
                ' CStr on an empty Tag gives an empty string, so an unchecked path keeps OK
                ' disabled.
                XpsAbschluss1.ButtonOKEnabled = txtFilename.Text.Trim.Length > 0 AndAlso Not String.IsNullOrEmpty(CStr(txtFilename.Tag))
            End If
        End If
    End Sub
    Private Sub txtFilename_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilename.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
            gblRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
        End If
    End Sub
    ''' <summary>
    ''' mbAbbruch is set around the dialog because the click moves focus out of txtFilename and
    ''' starts tmrCheckFile. Without the flag, that tick would check the old text while the dialog
    ''' is open.
    ''' </summary>
    Private Sub XPButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpButton1.Click
        If glEinfuegeModus <> InsertModus.IM_Ordner Then
            mbAbbruch = True
            ChoiceNEU()
            mbAbbruch = False
        Else
            MsgBox("Noch nicht aktiv...")
        End If
    End Sub
    ''' <summary>
    ''' Clears the three result globals so the caller sees an empty result. mbAbbruch stops a tick
    ''' started by the focus change.
    ''' </summary>
    Private Sub XPSAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        mbAbbruch = True
        gblFilename = String.Empty
        gblBezeichnung = String.Empty
        gblEintragsArt = String.Empty
        Me.Close()
    End Sub
    Private Sub XPSAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ButtonOKClickNEU(sender, e)
    End Sub
    ''' <summary>
    ''' Writes the result globals and closes the form. A blank label or a missing leaf file keeps
    ''' the dialog open. Folder entries give "clos" with a file name only in mask mode, info entries
    ''' give "info", and everything else gives "leaf" with the trimmed path.
    ''' </summary>
    Private Sub ButtonOKClickNEU(ByVal sender As Object, ByVal e As EventArgs)
        gblBezeichnung = txtBezeichnung.Text
        If Trim(gblBezeichnung) = "" Then
            MsgBox("Geben Sie erst eine Bezeichnung ein.")
            txtBezeichnung.Focus()
            Exit Sub
        End If
        gblFilename = ""
        If OptFolder.Checked Then
            If glEinfuegeModus = InsertModus.IM_Maske Then
                gblFilename = txtFilename.Text.Trim
            ElseIf glEinfuegeModus = InsertModus.IM_Ordner Then
                gblFilename = ""
            Else
                gblFilename = ""
            End If
            gblEintragsArt = "clos"
        ElseIf optInfo.Checked Then
            gblEintragsArt = "info"
        Else
            If Trim(txtFilename.Text) = "" Then
                MsgBox("Wählen Sie erst eine Datei.")
                txtFilename.Focus()
                Exit Sub
            Else
                ' For a new text, an existing file is copied to the same name plus ".alt",
                ' replacing any earlier copy, and then deleted, so that a new file can be created
                ' under its name.
                If (glEinfuegeModus = InsertModus.IM_NeuerBaustein) Then
                    Dim sNeueDatei As String = Me.txtFilename.Text.Trim
                    If common.ramain.RARuntime.Instance.RAFileExist(sNeueDatei) <> 0 Then
                        Try
                            System.IO.File.Copy(sNeueDatei, sNeueDatei & ".alt", True)
                            System.IO.File.Delete(sNeueDatei)
                        Catch oex As Exception
                            MsgBox("Datei kann nicht überschrieben werden:" & vbCr & oex.Message, MsgBoxStyle.Exclamation, Me.Text)
                            XpsAbschluss1.ButtonOKEnabled = False
                            ' Clearing the mark keeps OK disabled through ChkOkButton until the
                            ' path has been checked again.
                            txtFilename.Tag = Nothing
                            Me.txtFilename.Focus()
                            Exit Sub
                        End Try
                    End If
                End If
            End If
            gblEintragsArt = "leaf"
            gblFilename = txtFilename.Text.Trim
        End If
        Me.Close()
    End Sub
    Private Sub XPToolBar1_HilfeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Sends F1 so the help provider shows the topic that SetNewHelpIndex assigned to the form.
        System.Windows.Forms.SendKeys.Send("{F1}")
    End Sub
    Private Sub XPToolBar1_InfoClick()
        Dim gblRAKeys As New galvolin.common.ramain.RAclsRAKeys
        gblRAKeys.RA_Keys(False, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1))
    End Sub
    Private Sub txtFilename_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilename.LostFocus

        ' The check is delayed through the timer rather than run inside LostFocus. This lets a
        ' button click that caused the focus change, such as browse or cancel, set mbAbbruch
        ' first.
        tmrCheckFile.Start()
    End Sub

    Private Sub tmrCheckFile_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCheckFile.Tick
        Dim bKeinePruefung As Boolean = False
        ' Stopped first, so each LostFocus gives at most one check.
        tmrCheckFile.Stop()
        If mbAbbruch Then Exit Sub
        XpsAbschluss1.StatusText = String.Empty
        XpsAbschluss1.StatusTextVisible = True
        ' PruefeBausteinPfad rewrites txtFilename.Text on success, which fires TextChanged and
        ' disables OK. OK is therefore enabled only here, after it returns, and only when a label
        ' exists.
        If PruefeBausteinPfad(bKeinePruefung) Then
            XpsAbschluss1.ButtonOKEnabled = txtBezeichnung.Text.Trim.Length > 0
        Else
            ' When the check was skipped because the text was unchanged, the current OK state is
            ' left as it is.
            If Not bKeinePruefung Then
                XpsAbschluss1.ButtonOKEnabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Resolves the typed path to a full lower-cased path, checks it for the current mode, and on
    ''' success writes it back to txtFilename. It then sets Tag to "OK" and returns True. Every
    ''' failure shows a message, focuses the box and returns False with Tag cleared. bNichtErfolgt
    ''' is set only when the same text was already checked.
    ''' </summary>
    Private Function PruefeBausteinPfad(ByRef bNichtErfolgt As Boolean) As Boolean
        PruefeBausteinPfad = False

        Dim bDateiImStandardDeopt As Boolean = False
        Dim sPfad As String
        Dim sFehtMsg As String
        Dim sPfadNeu As String = Nothing
        Dim sDateiNeu As String = Nothing
        Try
            sPfad = txtFilename.Text.Trim.ToLower
            '
            'Aktuelle Datei ist bereits geprüft
            '
            If msAuswahl = sPfad Then
                bNichtErfolgt = True
                Exit Function
            End If
            ' Stored before validation, so a text that failed is not checked or reported again
            ' until it changes.
            msAuswahl = sPfad
            txtFilename.Tag = Nothing
            If sPfad.Length = 0 Then Exit Function
            If sPfad.Contains("*") Then
                MsgBox(sPfad & ":" & vbCr & "ungültiger Dateiname, enthält *.", MsgBoxStyle.Exclamation, Me.Text)
                txtFilename.Focus()
                Exit Function
            End If

            ' A new text given without a full path is built from the default TEXT folder.
            ' GibPfadUndDateiNEU reads txtFilename itself and forces .RTF only when neither DOC
            ' nor DOCX is supported. In other modes the name is looked up instead.
            If Not Helper.GanzerPfad(sPfad) Then
                If glEinfuegeModus = InsertModus.IM_NeuerBaustein Then
                    GibPfadUndDateiNEU(sPfadNeu, sDateiNeu, (Not (bDoc Or bDocX)))
                    sPfad = sPfadNeu + "\" + sDateiNeu
                Else
                    'Bausteinname oder nur Dateiname -> Bausteinpfad besorgen
                    bDateiImStandardDeopt = True
                End If
            Else
                ' A full path without a dot counts as a name to look up when inserting a file. In
                ' mask mode any full path goes through the lookup, which also checks that the file
                ' exists.
                If glEinfuegeModus = InsertModus.IM_DateiEinfuegen Then
                    If Not sPfad.Contains(".") Then
                        bDateiImStandardDeopt = True
                    End If
                ElseIf glEinfuegeModus = InsertModus.IM_Maske Then
                    bDateiImStandardDeopt = True
                End If
            End If
            If bDateiImStandardDeopt Then
                'Textauswahl, wenn nicht neuer Text...holt vollen Pfad oder Nothing
                If glEinfuegeModus = InsertModus.IM_Maske Then
                    ' Both lookups can return Nothing or an empty string, and IsNullOrEmpty below
                    ' handles either as not found.
                    sPfad = GibVorhandenenMaskenpfad(sPfad)
                Else
                    sPfad = iGetStandardDateiWithoutMSG(sPfad)
                End If
                If String.IsNullOrEmpty(sPfad) Then
                    MsgBox("Datei >" & Me.txtFilename.Text & "< nicht gefunden!", MsgBoxStyle.Exclamation, Me.Text)
                    txtFilename.Focus()
                    Exit Function
                End If
                sPfad = sPfad.ToLower
            Else
                If glEinfuegeModus = InsertModus.IM_NeuerBaustein Then
                    sPfad = sPfad.ToLower
                    ' Only new texts get their extension corrected. Existing files keep theirs and
                    ' are checked by DateitypUnterstuetzt below.
                    sPfad = KorrigiereGgfEndung(sPfad)
                End If
            End If

            XpsAbschluss1.StatusText = sPfad
            '
            If Not sPfad.Contains(".") Then
                MsgBox("Bitte geben Sie den Pfad incl. Dateierweiterung an.", MsgBoxStyle.Exclamation, Me.Text)
                txtFilename.Focus()
                Exit Function
            End If
            '
            ' Prüfen, ob Datei existiert
            '
            If common.ramain.RARuntime.Instance.RAFileExist(sPfad) = 0 Then
                If glEinfuegeModus <> InsertModus.IM_NeuerBaustein Then
                    MsgBox("Datei >" & sPfad & "< nicht gefunden!", MsgBoxStyle.Exclamation, Me.Text)
                    txtFilename.Focus()
                    Exit Function
                End If
            Else
                If glEinfuegeModus = InsertModus.IM_NeuerBaustein Then
                    'Existierenden Pfad für NEUE Datei
                    If MsgBox("Datei >" & sPfad & "< bereits vorhanden." & vbCr & "Überschreiben?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.No Then
                        txtFilename.Focus()
                        Exit Function
                    End If
                Else
                    'Datei Existiert: Auswertung:
                    If Not DateitypUnterstuetzt(sPfad) Then
                        sFehtMsg = "(Zulässig: RTF"
                        If bDoc Then sFehtMsg = sFehtMsg & " oder DOC"
                        If bDocX Then sFehtMsg = sFehtMsg & " oder DOCX"
                        sFehtMsg = sFehtMsg & ")"
                        MsgBox("Datei >" & sPfad & "< hat kein unterstütztes Format!" & vbCr & sFehtMsg, MsgBoxStyle.Exclamation, Me.Text)
                        txtFilename.Focus()
                        Exit Function
                    End If
                End If
            End If

            txtFilename.Text = sPfad

            PruefeBausteinPfad = True
            txtFilename.Tag = "OK"
        Catch ex As Exception
            GenerateError("PruefeBausteinPfad")
        End Try
    End Function

    ''' <summary>
    ''' Returns the full path of an existing mask, or an empty string or Nothing when none is found.
    ''' A name without a dot gets ".TXT", so "brief" becomes "brief.TXT". A full path is returned
    ''' only if the file exists. A bare name is searched in this order: MAS and STANDARD through
    ''' GetPoolOrDatFileName, then the pool root, then the data root, and the last only when
    ''' Helper.DatenpoolAktiv is set.
    ''' </summary>
    Private Function GibVorhandenenMaskenpfad(ByVal vsMaske As String) As String

        GibVorhandenenMaskenpfad = String.Empty

        Try
            If InStr(vsMaske, ".", CompareMethod.Binary) = 0 Then
                vsMaske = vsMaske + ".TXT"
            End If

            ' Ableitung des vollqualifizierten Pfades
            If Helper.GanzerPfad(vsMaske) Then
                ' Existiert die Datei?
                If common.ramain.RARuntime.Instance.RAFileExist(vsMaske) <> 0 Then
                    GibVorhandenenMaskenpfad = vsMaske
                End If
            Else
                'Nur Dateiname
                '1. PoolOrDAT
                GibVorhandenenMaskenpfad = GetPoolOrDatFileName(vsMaske, "MAS", "")
                If Len(GibVorhandenenMaskenpfad) = 0 Then
                    GibVorhandenenMaskenpfad = GetPoolOrDatFileName(vsMaske, "STANDARD", "")
                End If
                If Len(GibVorhandenenMaskenpfad) = 0 Then
                    'Benutzerpfad suchen
                    GibVorhandenenMaskenpfad = common.ramain.RARuntime.Instance.RAAddBackSlash(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) & vsMaske
                    If common.ramain.RARuntime.Instance.RAFileExist(GibVorhandenenMaskenpfad) = 0 Then
                        '2. PoolOrDAT
                        If Helper.DatenpoolAktiv Then
                            GibVorhandenenMaskenpfad = common.ramain.RARuntime.Instance.RAAddBackSlash(common.ramain.RARuntime.Instance.RAPlatz.sDatPath) & vsMaske
                            If common.ramain.RARuntime.Instance.RAFileExist(GibVorhandenenMaskenpfad) = 0 Then
                                GibVorhandenenMaskenpfad = Nothing
                            End If
                        Else
                            GibVorhandenenMaskenpfad = Nothing
                        End If
                    End If
                End If
            End If
        Catch
            ' An exception reports through GenerateError and returns whatever value was assigned
            ' before it.
            GenerateError("Gib Maskenpfad")
        End Try
    End Function

End Class
End Namespace
