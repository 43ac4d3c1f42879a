' Opens each Windows Forms helper of the core UI library on a form and prints what it returns or
' sets: message boxes, the desktop alert, the grid list with its saved column widths, the password
' reveal button, the progress bar, the editors and tooltips, combo box values and the flag enum
' editor. Because each window blocks, the work is scheduled before it opens: CloseMs reads an
' optional trailing number, RunAfter starts a one-shot UI timer, and that timer presses the
' default button, clicks a link or button, or closes the window from inside its message loop. Some
' handlers are called through reflection (OnEnter, OnMouseDown, OnLinkClicked) to stand in for
' user input, and EditorHost plays the designer's part so FlagEnumUIEditor can show its drop-down.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms.Design
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports SELVOLIO.SA.Core
Imports SELVOLIO.SA.Core.UI
Imports SELVOLIO.SA.Core.UI.UITypeEditors

''' <summary>Commands of 052_SELVOLIOSACoreUI: message boxes, desktop alert, grid list with saved widths, password field,
''' progress bar, tooltips/editors/glyphs, combo box values, flag enum editor. A last number argument closes the window
''' after that many ms (the default button is pressed, the link clicked).</summary>
Public Module Cmd052

    <Command("ui-msgbox", "<info|error|yesno|okcancel|check> <message> [header] [close-ms]  MsgHelper message box -> DialogResult")>
    Public Function MsgBox052(args As String()) As Integer
        Need(args, 2, "ui-msgbox <info|error|yesno|okcancel|check> <message> [header] [close-ms]")
        ' A numeric third argument is the close time, so only a non-numeric one is used as the
        ' header.
        Dim header = If(args.Length > 2 AndAlso Not IsNumeric(args(2)), args(2), "")
        ' The default button press is scheduled before the blocking message box call and fires
        ' inside that box's message loop; for check it ticks the check boxes first.
        PressDefaultAfter(CloseMs(args, 2), args(0) = "check")
        Dim cs = CheckState.Unchecked
        Dim result As DialogResult
        Select Case args(0)
            Case "info" : result = MsgHelper.ShowInfoMessageBoxEx(Nothing, args(1), header)
            Case "error" : result = MsgHelper.ShowErrorMessageBoxEx(Nothing, args(1), header)
            Case "yesno" : result = MsgHelper.ShowYesNoQuestion(Nothing, args(1), header)
            Case "okcancel" : result = MsgHelper.ShowOkCancelQuestion(Nothing, args(1), header)
            Case Else
                ' Any other first word shows the box with a check box, OK and Cancel, OK as
                ' default and a warning icon.
                result = MsgHelper.ShowMessageBoxEx(Nothing, args(1), "", header, True, "Nicht mehr anzeigen", cs, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Warning)
        End Select
        ' The check state is printed only for the check box variant, from the cs variable passed
        ' to the call.
        Console.WriteLine("DialogResult: " & result.ToString() & If(args(0) = "check", " | CheckState: " & cs.ToString(), ""))
        Return 0
    End Function

    <Command("ui-alert", "<caption> <message> [href] [data] [close-ms]  DesktopAlert.ShowInfo/ShowError (caption 'error:...') -> LinkClicked")>
    Public Function DesktopAlert052(args As String()) As Integer
        Need(args, 2, "ui-alert <caption> <message> [href] [data] [close-ms]")
        ' The close time is dropped from the texts: (Cap, Msg, 500) gives the texts Cap and Msg,
        ' while (Cap, Msg) gives 0 and keeps both.
        Dim texts = args.Take(args.Length - If(CloseMs(args, 2) > 0, 1, 0)).ToArray()
        Dim alert As New DesktopAlert()
        AddHandler alert.LinkClicked, Sub(s, e) Console.WriteLine("LinkClicked: HRef=" & e.HRef & " | Data=" & Convert.ToString(e.Data))
        If texts(0).StartsWith("error:") Then
            ' Substring(6) strips the six characters of the error: prefix; the error form takes no
            ' link or data.
            alert.ShowError(texts(0).Substring(6), False, texts(1))
        Else
            alert.ShowInfo(texts(0), False, texts(1), If(texts.Length > 2, texts(2), ""), If(texts.Length > 3, texts(3), Nothing))
        End If
        ' The newest open form is taken to be the alert window that was just shown.
        Dim window = Application.OpenForms(Application.OpenForms.Count - 1)
        Console.WriteLine("Alert: " & window.Text & " | " & String.Join(" ", window.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
        Dim ms = CloseMs(args, 2)
        If ms > 0 Then
            RunAfter(ms, Sub()
                             Dim link = window.Controls.OfType(Of LinkLabel)().FirstOrDefault()
                             ' The click is raised only when the alert has a link label whose
                             ' first link covers at least one character, which is the case when a
                             ' link was given.
                             If link IsNot Nothing AndAlso link.Links.Count > 0 AndAlso link.Links(0).Length > 0 Then
                                 GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
                             End If
                             window.Close()
                         End Sub)
        End If
        ' Application.Run shows the alert and keeps a message loop running until the window
        ' closes, which the scheduled timer needs in order to tick.
        Application.Run(window)
        Return 0
    End Function

    ''' <summary>A row of the list the grid shows.</summary>
    Public Class ListEntry
        Public Property Name As String
        Public Property Number As Integer
        Public Overrides Function ToString() As String
            Return Name & " (" & Number & ")"
        End Function
    End Class

    <Command("ui-grid", "<widths.json> <key> <name,name,...> [select-name] [close-ms]  UGrid simple list, selection, column widths per key")>
    Public Function Grid(args As String()) As Integer
        Need(args, 3, "ui-grid <widths.json> <key> <name,name,...> [select-name] [close-ms]")
        ' Numbers come from each name's position, starting at 1: a,b,c gives a (1), b (2), c (3).
        Dim list = args(2).Split(","c).Select(Function(n, i) New ListEntry With {.Name = n, .Number = i + 1}).ToList()
        Using form As New Form With {.Text = "ui-grid " & args(1), .Size = New Size(420, 300)}
            Dim ug As New UltraGrid With {.Dock = DockStyle.Fill}
            form.Controls.Add(ug)
            ug.DataSource = list
            InfragisticsHelper.UGrid.InitializeUltraGridAsSimpleList(ug, "Name")
            Dim band = ug.DisplayLayout.Bands(0)
            InfragisticsHelper.UGrid.SetDefProps_Band(band, True)
            InfragisticsHelper.UGrid.SetDefProps_Column(band, "Name", "Name", False, False)
            InfragisticsHelper.UGrid.SetDefProps_Column(band, "Number", "Nr.", False, False, Infragistics.Win.HAlign.Right)
            ' Widths saved for this key in the JSON file are applied to the band before the form
            ' is shown.
            InfragisticsHelper.UGrid.LoadColumnWidths(band, args(1), args(0))
            Console.WriteLine("Widths loaded: " & String.Join(", ", band.Columns.Cast(Of UltraGridColumn)().Select(Function(c) c.Key & "=" & c.Width)))
            AddHandler form.Shown, Sub()
                                       ' The condition on args.Length is checked per entry, so
                                       ' without a fourth argument no entry matches and the first
                                       ' row is activated instead.
                                       Dim wanted = list.FirstOrDefault(Function(e) args.Length > 3 AndAlso e.Name = args(3))
                                       If wanted IsNot Nothing Then
                                           Console.WriteLine("SelectRowByListObject: " & (InfragisticsHelper.UGrid.SelectRowByListObject(ug, wanted, True, True) IsNot Nothing))
                                       Else
                                           InfragisticsHelper.UGrid.ActivateFirstRow(ug, True)
                                       End If
                                       ' The last entry is the only one whose Number equals the
                                       ' list count, so this finds the last row.
                                       Dim found = InfragisticsHelper.UGrid.FindRow(ug.Rows, Function(r) CType(r.ListObject, ListEntry).Number = list.Count, False)
                                       Console.WriteLine("FindRow(last): " & If(found Is Nothing, "-", found.ListObject.ToString()))
                                   End Sub
            RunAfter(CloseMs(args, 3), Sub() form.Close())
            form.ShowDialog()
            Console.WriteLine("Active list object: " & Convert.ToString(InfragisticsHelper.UGrid.GetActiveListObject(ug, False)))
            ' Name is widened by 10 before saving, so each run stores a width 10 larger than it
            ' loaded: 100 becomes 110, and the next run loads 110.
            band.Columns("Name").Width += 10
            InfragisticsHelper.UGrid.SaveColumnWidths(band, args(1), args(0))
        End Using
        Console.WriteLine("Widths file: " & File.ReadAllText(args(0)))
        Return 0
    End Function

    <Command("ui-password", "<text> [always-enabled true|false] [close-ms]  PasswordRevealEditorButton on an UltraTextEditor")>
    Public Function Password(args As String()) As Integer
        Need(args, 1, "ui-password <text> [always-enabled] [close-ms]")
        Using form As New Form With {.Text = "ui-password", .Size = New Size(300, 100)}
            Dim other As New TextBox With {.Dock = DockStyle.Bottom}
            Dim editor As New UltraTextEditor With {.Name = "txtPassword", .Dock = DockStyle.Top}
            form.Controls.Add(editor)
            form.Controls.Add(other)
            ' The third argument is the always-enabled flag and is True only for the exact text
            ' true.
            PasswordRevealEditorButton.InitializePasswordTextBox(editor, True, args.Length > 1 AndAlso args(1) = "true")
            ' The first Button child of the editor is taken to be the reveal button the
            ' initialisation added.
            Dim button = editor.Controls.OfType(Of Button)().First()
            Console.WriteLine("PasswordChar: " & editor.PasswordChar & " | right buttons: " & editor.ButtonsRight.Count & " (" & editor.ButtonsRight(0).Key & ")")
            AddHandler form.Shown, Sub()
                                       form.Activate()
                                       editor.Focus()
                                       ' DoEvents lets the activation and focus messages be
                                       ' handled before Enter is raised again.
                                       Application.DoEvents()
                                       ' Mono raises Enter before the box has the focus; raise it again once it has, as Windows does.
                                       GetType(Control).GetMethod("OnEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(editor, {EventArgs.Empty})
                                       ' The text is set after focus and Enter, in the order a
                                       ' user's typing would follow.
                                       editor.Text = args(0)
                                       Console.WriteLine("Focused " & editor.Focused & ", typed: reveal button visible " & button.Visible)
                                   End Sub
            RunAfter(CloseMs(args, 1), Sub()
                                        ' Mouse down and mouse up are sent separately so the
                                        ' password character is printed both while the button is
                                        ' held and after it is released.
                                        Press(button, "OnMouseDown")
                                        ' vbNullChar means no password character is set, and the
                                        ' text is shown in clear.
                                        Console.WriteLine("Pressed: PasswordChar " & If(editor.PasswordChar = vbNullChar, "none", editor.PasswordChar.ToString()))
                                        Press(button, "OnMouseUp")
                                        Console.WriteLine("Released: PasswordChar " & editor.PasswordChar)
                                        form.Close()
                                    End Sub)
            form.ShowDialog()
            Console.WriteLine("Text: " & editor.Text)
        End Using
        Return 0
    End Function

    <Command("ui-progress", "<min> <max> <value> <text> [close-ms]  UltraProgressBarEx ProgressInit/ProgressUpdate/ProgressShowAnimation")>
    Public Function Progress(args As String()) As Integer
        Need(args, 4, "ui-progress <min> <max> <value> <text> [close-ms]")
        Using form As New Form With {.Text = "ui-progress", .Size = New Size(620, 80)}
            Dim bar As New UltraProgressBarEx With {.Dock = DockStyle.Top}
            form.Controls.Add(bar)
            AddHandler form.Shown, Sub()
                                       bar.ProgressInit(CInt(args(0)), CInt(args(1)), CInt(args(2)), args(3), True)
                                       Print(bar, "ProgressInit")
                                       bar.ProgressShowAnimation(True, True)
                                       ' The loop runs from the start value up to the maximum
                                       ' inclusive, so a start above the maximum sends no update.
                                       For v = CInt(args(2)) To CInt(args(1))
                                           bar.ProgressUpdate(v, args(3) & " " & v, 0)
                                       Next
                                       Print(bar, "ProgressUpdate")
                                       ' The animation is switched off after the loop, so the
                                       ' final update is what stays visible.
                                       bar.ProgressShowAnimation(False, False)
                                   End Sub
            ' Without a close time the form closes after 1500 ms, so this command never waits for
            ' the user.
            RunAfter(If(CloseMs(args, 4) > 0, CloseMs(args, 4), 1500), Sub() form.Close())
            form.ShowDialog()
        End Using
        Return 0
    End Function

    <Command("ui-editors", "<date yyyy-MM-dd> [tooltip] [close-ms]  UCheckEditor/UOptionSet glyphs, UTextEditor button, UDateTimeEditor, UToolTip")>
    Public Function Editors(args As String()) As Integer
        Need(args, 1, "ui-editors <date yyyy-MM-dd> [tooltip] [close-ms]")
        ' Resource strings are set up before any editor is created.
        InfragisticsHelper.Misc.InitializeInfragisticsResourceStrings()
        Using form As New Form With {.Text = "ui-editors", .Size = New Size(320, 220)}
            Dim check As New UltraCheckEditor With {.Text = "Check", .Dock = DockStyle.Top, .CheckState = CheckState.Indeterminate}
            Dim options As New UltraOptionSet With {.Dock = DockStyle.Top, .Height = 30}
            Dim text As New UltraTextEditor With {.Dock = DockStyle.Top}
            Dim dt As New UltraDateTimeEditor With {.Dock = DockStyle.Top, .MinDate = New Date(2000, 1, 1), .MaxDate = New Date(2030, 12, 31)}
            form.Controls.AddRange({dt, text, options, check})
            InfragisticsHelper.UCheckEditor.InitializeCheckBox(check)
            InfragisticsHelper.UOptionSet.InitializeOptionSet(options)
            Dim glyphs = Sub(name As String, gi As Infragistics.Win.GlyphInfoBase)
                             Dim img = gi.CombinedImage
                             ' GetPixel reads the point at one and a half glyph widths and heights
                             ' of the combined image; the / division gives a Double that is
                             ' rounded to the nearest even integer, so a width of 13 gives 19.5
                             ' and then 20.
                             Console.WriteLine(name & ": " & gi.GetType().Name & " " & gi.GlyphSize.Width & "x" & gi.GlyphSize.Height & " from " & img.Width & "x" & img.Height & ", checked normal centre " & img.GetPixel(gi.GlyphSize.Width * 3 / 2, gi.GlyphSize.Height * 3 / 2).Name)
                         End Sub
            glyphs("CheckBox glyphs", check.GlyphInfo)
            glyphs("Option glyphs", options.GlyphInfo)
            text.ButtonsRight.Add(New EditorButton("clear") With {.Text = "x"})
            ' The button is added first and then hidden by key, so the visible flag printed after
            ' it shows the helper's effect.
            InfragisticsHelper.UTextEditor.ShowTextBoxRightButton(text, "clear", False)
            Console.WriteLine("ShowTextBoxRightButton(clear, False): visible " & InfragisticsHelper.UTextEditor.GetTextBoxRightButton(text, "clear").Visible)
            ' The editor's limits are set to 2000-01-01 and 2030-12-31, so a date outside them
            ' shows how the helper adjusts it for this editor.
            Console.WriteLine("AdjustDateTimeForDateTimeEditor: " & InfragisticsHelper.UDateTimeEditor.AdjustDateTimeForDateTimeEditor(dt, Date.Parse(args(0))).ToString("yyyy-MM-dd"))
            AddHandler form.Shown, Sub()
                                       ' The tooltip text is the second argument unless it is
                                       ' missing or numeric, in which case it is the fixed default
                                       ' text.
                                       InfragisticsHelper.UToolTip.ShowInfoToolTip(text, If(args.Length > 1 AndAlso Not IsNumeric(args(1)), args(1), "Hinweis"))
                                       Console.WriteLine("Tooltip visible: " & InfragisticsHelper.UToolTip.IsVisible())
                                       InfragisticsHelper.UToolTip.ShowImageToolTip(form.PointToScreen(Point.Empty), New Bitmap(1200, 600), "Bild", 2000)
                                       Console.WriteLine("Image tooltip shown (1200x600, thumbnail of at most 1000)")
                                   End Sub
            ' Without a close time the form closes after 3000 ms, hiding the tooltip first.
            RunAfter(If(CloseMs(args, 1) > 0, CloseMs(args, 1), 3000), Sub()
                                                                  InfragisticsHelper.UToolTip.Hide()
                                                                  Console.WriteLine("Tooltip hidden: " & Not InfragisticsHelper.UToolTip.IsVisible())
                                                                  form.Close()
                                                              End Sub)
            form.ShowDialog()
        End Using
        Return 0
    End Function

    <Command("ui-combo", "<id> <id=text,id=text,...>  ComboBoxHelper: select by ID, read the value, then the user32 edit handle")>
    Public Function Combo(args As String()) As Integer
        Need(args, 2, "ui-combo <id> <id=text,...>")
        ' Each id=text pair becomes an item with the text as both its first and second value and
        ' the id as its third; a=b=c gives the id a and the text c.
        Dim items = args(1).Split(","c).Select(Function(p) New ComboBoxItem(p.Split("="c).Last(), p.Split("="c).Last(), p.Split("="c)(0))).ToList()
        Using box As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown}
            box.Items.AddRange(items.ToArray())
            ' The first argument is the ID to select; the value read back is printed as (none)
            ' when nothing is selected.
            ComboBoxHelper.SetSelectedComboBoxValue(box, args(0))
            Console.WriteLine("Selected value: " & If(ComboBoxHelper.GetSelectedComboBoxValue(Of Object)(box), "(none)").ToString())
            ' The search uses the last item's own Value, so it finds an item that is known to be
            ' in the list.
            Dim found = ComboBoxHelper.FindComboBoxItem(items, items.Last().Value)
            Console.WriteLine("FindComboBoxItem(last value): " & found.ID)
            ' The edit handle call goes to user32, which may be absent; the catch prints the
            ' exception type instead of failing the command.
            Try
                Console.WriteLine("Edit handle: " & ComboBoxHelper.GetComboBoxEditHandle(box.Handle).ToString())
            Catch ex As Exception
                Console.WriteLine("GetComboBoxEditHandle: user32 not here (" & ex.GetType().Name & ")")
            End Try
        End Using
        Return 0
    End Function

    <Command("ui-flags", "<AnchorStyles value, e.g. Top,Left> [close-ms]  FlagEnumUIEditor.EditValue drop-down -> combined value")>
    Public Function Flags(args As String()) As Integer
        Need(args, 1, "ui-flags <Top,Left...> [close-ms]")
        Dim target As New Button()
        ' Enum.Parse accepts a comma-separated list such as Top,Left and returns their combined
        ' flags.
        Dim value = [Enum].Parse(GetType(AnchorStyles), args(0))
        ' The host describes the Anchor property of a new button, which is the context and service
        ' the editor asks for.
        Dim host As New EditorHost(target, TypeDescriptor.GetProperties(target)("Anchor"), CloseMs(args, 1))
        ' The host serves as both the type descriptor context and the service provider.
        Dim result = New FlagEnumUIEditor().EditValue(host, host, value)
        Console.WriteLine("EditValue: " & args(0) & " -> " & result.ToString() & " (" & CInt(result) & ")")
        Return 0
    End Function

    ''' <summary>The forms designer's side of a UITypeEditor: the drop-down is shown in a small modal window.</summary>
    Private Class EditorHost
        Implements ITypeDescriptorContext, IWindowsFormsEditorService

        Private ReadOnly _instance As Object
        Private ReadOnly _property As PropertyDescriptor
        Private ReadOnly _closeMs As Integer
        ''' <summary>
        ''' The drop-down form that is open at the moment, kept so that CloseDropDown can close it.
        ''' </summary>
        Private _form As Form

        Public Sub New(instance As Object, prop As PropertyDescriptor, closeMs As Integer)
            _instance = instance : _property = prop : _closeMs = closeMs
        End Sub

        Public ReadOnly Property Container As IContainer Implements ITypeDescriptorContext.Container
        Public ReadOnly Property Instance As Object Implements ITypeDescriptorContext.Instance
            Get
                Return _instance
            End Get
        End Property
        Public ReadOnly Property PropertyDescriptor As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
            Get
                Return _property
            End Get
        End Property
        Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
        End Sub
        Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            ' Only the editor service is provided, and the host itself is that service; every
            ' other service type gets Nothing.
            Return If(serviceType Is GetType(IWindowsFormsEditorService), Me, Nothing)
        End Function

        Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Using form As New Form With {.Text = "ui-flags", .Size = New Size(220, 260), .FormBorderStyle = FormBorderStyle.SizableToolWindow}
                _form = form
                control.Dock = DockStyle.Fill
                ' The editor's control fills a modal form that stands in for the designer's
                ' drop-down.
                form.Controls.Add(control)
                Dim list = TryCast(control, CheckedListBox)
                RunAfter(_closeMs, Sub()
                                       ' Checks the last unchecked item, as a user's click would, then closes the drop-down.
                                       Dim i = Enumerable.Range(0, list.Items.Count).LastOrDefault(Function(n) Not list.GetItemChecked(n))
                                       list.SetItemChecked(i, True)
                                       ' DoEvents lets the list handle the check before the
                                       ' drop-down closes and the editor reads the value.
                                       Application.DoEvents()
                                       CloseDropDown()
                                   End Sub)
                form.ShowDialog()
                ' The control is removed before the form is disposed, so disposing the form does
                ' not dispose the editor's control.
                form.Controls.Remove(control)
            End Using
        End Sub
        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
            _form?.Close()
        End Sub
        Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return dialog.ShowDialog()
        End Function
    End Class

    ''' <summary>The last argument when it is a number: ms until the window is closed; else 0 (the user closes it).</summary>
    Friend Function CloseMs(args As String(), required As Integer) As Integer
        ' The last argument counts only when there are more arguments than required: (a, b, 500)
        ' with required 2 gives 500, (a, 500) with required 2 gives 0.
        Return If(args.Length > required AndAlso IsNumeric(args.Last()), CInt(args.Last()), 0)
    End Function

    Friend Sub RunAfter(ms As Integer, action As Action)
        ' Zero or a negative time schedules nothing, which leaves the window for the user to
        ' close.
        If ms <= 0 Then Return
        Dim timer As New Timer With {.Interval = ms}
        AddHandler timer.Tick, Sub()
                                   ' The timer disposes itself on its first tick, so the action
                                   ' runs exactly once; it ticks only while a message loop is
                                   ' running on this thread.
                                   timer.Dispose()
                                   action()
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Presses the default button of the newest window (ticking its check box first when asked).</summary>
    Private Sub PressDefaultAfter(ms As Integer, tick As Boolean)
        RunAfter(ms, Sub()
                         ' The newest open form is taken to be the message box that the blocking
                         ' call has shown.
                         Dim form = Application.OpenForms(Application.OpenForms.Count - 1)
                         If tick Then
                             For Each c In Descendants(form).OfType(Of CheckBox)()
                                 c.Checked = True
                             Next
                         End If
                         ' Without an accept button the form is simply closed.
                         If form.AcceptButton IsNot Nothing Then form.AcceptButton.PerformClick() Else form.Close()
                     End Sub)
    End Sub

    Private Function Descendants(c As Control) As IEnumerable(Of Control)
        ' Walks the control tree depth first, each control before its own children, at any depth.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    Private Sub Press(button As Button, method As String)
        ' Sends a single left-button event at (2,2) inside the button, so the named handler runs
        ' as it would for a real press or release.
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(button, {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
    End Sub

    Private Sub Print(bar As UltraProgressBarEx, what As String)
        ' Reads the inner progress bar and the first label of the composite control to print
        ' range, value and text.
        Dim pb = Descendants(bar).OfType(Of Infragistics.Win.UltraWinProgressBar.UltraProgressBar)().First()
        Dim label = Descendants(bar).OfType(Of Label)().First()
        Console.WriteLine(what & ": " & pb.Minimum & ".." & pb.Maximum & " value " & pb.Value & " | text " & label.Text)
    End Sub
End Module
