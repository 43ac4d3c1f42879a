' Edits one text file in a topmost dialog. The path set through Dateiname is loaded into the
' rich-text control when the form is shown, and OK writes the control's content back to the path
' read from the status text. A flag passed to the constructor picks the help file, help keyword
' and job name used by the help and info buttons. Leaf entries of the placeholder menu share one
' click handler that inserts their leading token at the caret. During its modal run, the
' data-merge dialog calls back through two events that share miSelStartStoppStelle: the mask
' lookup sets it, and the insertion reads and clears it.
Imports galvolin.tvp.ui
Imports galvolin.tvp.textauswahl.common
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace textauswahl.ui
Partial Friend Class frmBearbeiten
    Inherits System.Windows.Forms.Form

#Region "Eigenschaften"

    ''' <summary>
    ''' Path that the Shown handler loads; the setter turns Nothing into an empty string.
    ''' </summary>
    Private msDateiname As String = String.Empty
    ''' <summary>
    ''' Caller instance name, used here only in the constructor trace.
    ''' </summary>
    Private sAufrufer As String = String.Empty
    ''' <summary>
    ''' True when opened from the Word caller; it selects the help file, the help keyword and the
    ''' job name for the info button.
    ''' </summary>
    Private bAufruferWord As Boolean = False

#End Region

    ''' <summary>
    ''' Tells TreatMenuHandler whether to attach or detach the placeholder click handler.
    ''' </summary>
    Private Enum EventHandlerArt
        Add = 0
        Remove = 1
    End Enum

#Region "Eigenschaften"

    Public Property Dateiname As String
        Get
            Return msDateiname
        End Get
        Set(ByVal value As String)
            ' IIf evaluates both branches, and the result is converted with ToString, so assigning
            ' Nothing stores String.Empty.
            msDateiname = IIf(value Is Nothing, String.Empty, value).ToString
        End Set
    End Property

    'CenterForm-Event
    Public Delegate Sub CenterFormEventArgs(ByVal sender As Object, ByVal e As galvolin.tvp.CenterFormEventArgs)
#End Region

#Region "Fenster"

    Public Sub New(bAufrufAusWord As Boolean, Optional sAufrufInstanz As String = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz 'Instanz Writer oder 32word des rsca
        End If

        ' The trace is created before TreatMenuHandler runs, because that method writes to
        ' oXPTrace when attaching a handler fails.
        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.TextverarbeitungUiFehler)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.ConstructorMonitor) Then oXPTrace.Monitor("New", sAufrufer)

        Me.TopMost = True
        ' This must come after InitializeComponent, since the placeholder menu items exist only
        ' then. Each Add call attaches another handler, so it runs once, here.
        TreatMenuHandler(EventHandlerArt.Add)
        bAufruferWord = bAufrufAusWord
    End Sub

    ''' <summary>Tastatur abfangen: Alt+Enter entspricht OK.</summary>
    Private Sub frmBearbeiten_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Alt AndAlso e.KeyCode = Keys.Enter Then
            ' Alt+Enter runs the same save-and-close path as the OK button.
            XpsAbschluss1_ButtonOKClick(sender, New EventArgs)
        End If
    End Sub

    Private Sub frmBearbeiten_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.TBS_6_21
        Me.Text = mksTitel
        'Online-Hilfe-Namespace setzen
        If Not bAufruferWord Then
            RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-k.chm"
        Else
            RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"
        End If
        'Topic und Mapping-Nummer einstellen
        With RaHelpProvider1
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            ' The help keyword is the topic id for the caller type, converted to text.
            .SetHelpKeyword(Me, IIf(bAufruferWord, 510, 362).ToString)
            .SetShowHelp(Me, True)
        End With

        CrtlRTFext1.Text = String.Empty

        WDMToolStripMenuItem.Text = Helper.GetCurrentNameForWDM(Helper.WDM_Art.eWDM_kurz)

    End Sub

    Private Sub frmBearbeiten_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ' The "Datei: " prefix matters: the OK handler recovers the path by taking everything
        ' after the first space of this text.
        XpsAbschluss1.StatusText = "Datei: " & msDateiname

        ' The extension is compared in lower case, so ".RTF" also loads as rich text; any other
        ' extension, or none, loads as plain text.
        If IO.Path.GetExtension(msDateiname).ToLower = ".rtf" Then
            CrtlRTFext1.LoadFile(msDateiname, RichTextBoxStreamType.RichText)
        Else
            CrtlRTFext1.LoadFile(msDateiname, RichTextBoxStreamType.PlainText)
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' Any error while saving is skipped, so the dialog still closes with OK.
        On Error Resume Next
        Dim sDatei As String = XpsAbschluss1.StatusText
        ' Example: "Datei: C:\a b.rtf" has its first space at 1-based position 7, so Mid from 8
        ' gives "C:\a b.rtf", including the later space.
        Dim iPos As Integer = InStr(sDatei, " ")

        If iPos Then
            sDatei = Trim(Mid(sDatei, iPos + 1))
            ' The file is always written in rich-text format, whatever format it was loaded in.
            CrtlRTFext1.SaveFile(sDatei, RichTextBoxStreamType.RichText)
        Else
            MsgBox("Speichern nicht möglich: Dateiname fehlt.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, mksTitel)
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Sending F1 makes the help provider open the topic set for this form in the Load handler.
        SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick

        ' The key combination is passed on only when the main menu is running, with a job name
        ' chosen by the caller flag.
        If Helper.HauptmenueGestartet() Then

            Dim oRAKeys As New RAclsRAKeys
            Dim sJobName As String
            If bAufruferWord Then sJobName = "32word" Else sJobName = "Writer"
            oRAKeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), sJobName)
        End If
    End Sub


#End Region

#Region "Druckplatzhalter"

    Private Sub TreatMenuHandler(ByVal Art As EventHandlerArt, Optional ByVal oMenuItem As ToolStripItemCollection = Nothing)
        ' Without an explicit collection, it starts at the placeholder menu and recurses into
        ' submenus.
        Dim oMenu As ToolStripItemCollection = If(oMenuItem Is Nothing, Me.mnuPlatzhalter.DropDownItems, oMenuItem)
        Dim oMenuObj As Object, oMenuSwitchItem As ToolStripMenuItem
        For Each oMenuObj In oMenu
            ' The exact type test skips separators and other ToolStrip items.
            If oMenuObj.GetType Is GetType(ToolStripMenuItem) Then
                oMenuSwitchItem = oMenuObj
                ' Only items without children get the handler; items with children are searched
                ' recursively instead.
                If oMenuSwitchItem.DropDownItems.Count > 0 Then
                    TreatMenuHandler(Art, oMenuSwitchItem.DropDownItems)
                Else
                    Try
                        If Art = EventHandlerArt.Add Then
                            AddHandler oMenuSwitchItem.Click, AddressOf Me.FuegePlatzhalterEin
                        Else
                            RemoveHandler oMenuSwitchItem.Click, AddressOf Me.FuegePlatzhalterEin
                        End If
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("TreatMenuHandler", "Fehler", ex.Message, ex.StackTrace)
                    End Try
                End If
            End If
        Next
    End Sub

    Protected Overridable Sub FuegePlatzhalterEin(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If sender.GetType Is GetType(ToolStripMenuItem) Then
                Dim objMenuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                ' The token to insert is the menu text up to its first space; text with no space
                ' inserts nothing.
                Dim iPos As Integer = objMenuItem.Text.IndexOf(Space(1))

                If iPos >= 0 Then
                    Dim jobname As String = objMenuItem.Text.Substring(0, iPos).Trim
                    ' Menu text doubles ampersands to show them literally, so "&&&&" on the item
                    ' becomes "&&" in the inserted token.
                    jobname = jobname.Replace("&&&&", "&&")
                    ' The last character is taken before any wrapping, so it reflects the bare
                    ' token.
                    Dim sEnde As String = jobname.Substring(jobname.Length - 1)

                    If jobname.StartsWith("$") And jobname.Length > 1 Then
                        ' Example: "$Name" becomes "<$Name>"; a lone "$" stays unwrapped.
                        jobname = "<" & jobname & ">"
                    End If
                    CrtlRTFext1.RTFControl.SelectedText = jobname

                    ' Tokens ending in "!" or ")" leave the caret one character back; for
                    ' "Anrede()" it sits between the brackets.
                    If sEnde = "!" Or sEnde = ")" Then CrtlRTFext1.RTFControl.SelectionStart -= 1

                    If CrtlRTFext1.RTFControl.Enabled Then
                        CrtlRTFext1.RTFControl.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FuegePlatzhalterEin", "Fehler", ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>Öffnet Fenster zum Einfügen von Word-Datenmergefeldern.</summary>
    Private Sub WDMToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WDMToolStripMenuItem.Click
        ' The control gets the same help file as the form, and the dialog below receives it too.
        Me.CrtlRTFext1.Hilfedatei = RaHelpProvider1.HelpNamespace

        Try

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("WDMToolStripMenuItem_Click", "frmWDMTextvariablen")
            Dim frm As New frmWDMTextvariablen(Me.CrtlRTFext1.Hilfedatei, oXPTrace)
            ' Both handlers are called back while ShowDialog runs and are removed again
            ' afterwards.
            AddHandler frm.PlatzhalterZumEinfuegen, AddressOf WDMeinfuegenPlatzhalter
            AddHandler frm.BestimmeMaskeWDMfuerAktPos, AddressOf WDMBestimmeMaske

            ' Reset before the lookup, which sets the value only when it finds an empty or "??"
            ' mask.
            miSelStartStoppStelle = 0
            Dim sMaske As String = BestimmeMaskeWDMfuerAktPos()
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("WDMToolStripMenuItem_Click", "Maske(n):", sMaske)

            frm.WDMMaske = sMaske
            frm.TopMost = True
            frm.ShowDialog()

            RemoveHandler frm.BestimmeMaskeWDMfuerAktPos, AddressOf WDMBestimmeMaske
            RemoveHandler frm.PlatzhalterZumEinfuegen, AddressOf WDMeinfuegenPlatzhalter
            frm.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message, , "WDMToolStripMenuItem_Click")
        End Try

    End Sub

    Private Sub ArtikelPronomenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArtikelPronomenToolStripMenuItem.Click
        Me.CrtlRTFext1.Hilfedatei = RaHelpProvider1.HelpNamespace
        Me.CrtlRTFext1.EndungPlatzhalterVisible = True
    End Sub

    Private Sub CrtlRTFext1_CenterForm(ByVal sender As System.Object, ByVal e As galvolin.tvp.CenterFormEventArgs) Handles CrtlRTFext1.CenterForm
        RaiseEvent CenterForm(sender, e)
    End Sub

    Private Function BestimmeMaskeWDMfuerAktPos() As String
        Dim sMaske As String = String.Empty

        Try

            ' Only text before the caret is searched, so the mask belongs to the nearest marker
            ' above the cursor.
            Dim sText As String = Me.CrtlRTFext1.RTFControl.Text.Substring(0, Me.CrtlRTFext1.RTFControl.SelectionStart)
            Dim iStart As Integer = InStrRev(sText, "&&*Maske:")

            If iStart Then
                ' The marker "&&*Maske:" is 9 characters long, so iStart becomes the 1-based
                ' position right after it.
                iStart += 9
                ' RichTextBox text uses a bare line feed as its line end, so the mask runs up to
                ' the next LF. With no LF before the caret, the mask stays empty.
                Dim iEnd As Integer = InStr(iStart, sText, vbLf, CompareMethod.Text)
                If iEnd Then
                    sMaske = Mid(sText, iStart, iEnd - iStart)
                End If

                If sMaske.Trim = "??" Then
                    ' This gives the 1-based position of the first "?". Example: marker at 1, then
                    ' iStart 10 and index 0 give 10; the insertion later selects from 0-based 9,
                    ' covering "??".
                    miSelStartStoppStelle = iStart + sMaske.IndexOf("?")
                    sMaske = String.Empty 'keine Maske, nur Selektionsbereich einstellen !
                Else
                    sMaske = sMaske.Trim
                    If sMaske.Length = 0 Then
                        ' A negative value marks an empty mask; its magnitude minus one is the
                        ' 0-based position right after the marker.
                        miSelStartStoppStelle = -1 * iStart
                    End If
                End If
            End If
        Catch
            ' Selektionshandling nicht modifizieren !
            Call GenerateError("Bestimme Maske")
        End Try
        Return sMaske
    End Function

    Private Sub WDMeinfuegenPlatzhalter(ByRef sText As String)
        Try
            Dim rtb As System.Windows.Forms.RichTextBox = CrtlRTFext1.RTFControl, selPos As Integer

            ' Marker text has three cases: replace a "??" placeholder, fill an empty mask, or
            ' insert a new marker line.
            If sText.StartsWith("&&*Maske:") Then
                'handelt sich um Maskenident ...
                If miSelStartStoppStelle > 0 Then
                    selPos = rtb.SelectionStart : rtb.SelectionStart = miSelStartStoppStelle - 1 : rtb.SelectionLength = 2
                    ' The caret is put back after accounting for the two replaced characters.
                    ' Example: caret 20 and text "ABC" give 20+3-2=21.
                    sText = sText.Substring(9) : rtb.SelectedText = sText : rtb.SelectionLength = 0 : rtb.SelectionStart = selPos + sText.Length - 2
                    miSelStartStoppStelle = 0
                ElseIf miSelStartStoppStelle < 0 Then
                    selPos = rtb.SelectionStart : rtb.SelectionStart = -1 * miSelStartStoppStelle - 1 : rtb.SelectionLength = 0
                    ' Nothing is replaced here, so the caret moves by the full inserted length.
                    sText = sText.Substring(9) : rtb.SelectedText = sText : rtb.SelectionLength = 0 : rtb.SelectionStart = selPos + sText.Length
                    miSelStartStoppStelle = 0
                Else
                    ' With no pending position, the marker is inserted on a line of its own.
                    rtb.SelectedText = vbLf & sText & vbLf
                End If
            Else
                rtb.SelectedText = sText
            End If
            If rtb.Enabled Then rtb.Focus()
            rtb = Nothing
            ' sText is passed by reference: the dialog reads back an empty string on success or
            ' the exception message on failure.
            sText = String.Empty

        Catch ex As Exception
            sText = ex.Message
        End Try
    End Sub

    Private Sub WDMBestimmeMaske(ByRef sMaske As String)
        ' Adapts the mask lookup to the event's by-reference signature. It also updates
        ' miSelStartStoppStelle, which the next insertion reads.
        sMaske = BestimmeMaskeWDMfuerAktPos()
    End Sub

#End Region


End Class
End Namespace
