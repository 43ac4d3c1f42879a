' Drives the PreviewControl and the UltraButtonBar on real forms from the command line and prints
' what each control ends up showing. The preview commands pass a job to ShowPreview, which hosts
' one PreviewControl on a modal form, runs the job once the form is shown and then prints the
' result through Describe. ShowPreview also runs a 100 ms timer that raises the blank page's
' DocumentCompleted for each new WebBrowser and reports and closes every other open form, so the
' HTML view and its message boxes do not wait for input. A trailing number is read by CloseMs and
' handed to RunAfter, which closes the form after that many ms.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Xml.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports pdftron.PDF
Imports SELVOLIO.SA.Controls

''' <summary>Commands of 049/050_SELVOLIOSAControls: the file preview (PDF, RTF, image, HTML/text, unknown; password
''' panel), text in the preview, its saved view settings, page source, the button bar. A last number argument closes the
''' window after that many ms.</summary>
Public Module Cmd049

    <Command("ctl-preview", "<file> [password] [close-ms]  PreviewControl.PreviewFile: the view its extension picks, password panel")>
    Public Function Preview(args As String()) As Integer
        Need(args, 1, "ctl-preview <file> [password] [close-ms]")
        ' CloseMs(args, 1) is non-zero only when there are at least two arguments and the last one
        ' is a number.
        Dim ms = CloseMs(args, 1)
        ' The password sits in args(1) only if it is not itself the close time: with (a.pdf, 500)
        ' the count 2 is not above 2, so the password is empty; with (a.pdf, secret) the count 2
        ' is above 1, so it is secret.
        Dim password = If(args.Length > If(ms > 0, 2, 1), args(1), "")
        ShowPreview(Sub(pc)
                        ' The handler is attached before PreviewFile so that a password request
                        ' raised during the preview is printed.
                        AddHandler pc.RequestPassword, Sub(s, e) Console.WriteLine("RequestPassword: " & e.File & " | Handled: " & e.Handled)
                        pc.PreviewFile(args(0), password)
                    End Sub, ms)
        Return 0
    End Function

    <Command("ctl-text", "<text> [error] [close-ms]  PreviewControl.ShowTextOnly: the text (or error text) as HTML in the preview")>
    Public Function PreviewText(args As String()) As Integer
        Need(args, 1, "ctl-text <text> [error] [close-ms]")
        ' The second argument turns on error text only when it is the exact word error; a number
        ' there is taken as the close time instead.
        ShowPreview(Sub(pc) pc.ShowTextOnly(args(0), args.Length > 1 AndAlso args(1) = "error"), CloseMs(args, 1))
        Return 0
    End Function

    <Command("ctl-settings", "<settings.xml> <file> [close-ms]  PreviewControlSettings: loads the XML, previews, saves GetFromControl as XML")>
    Public Function PreviewSettings(args As String()) As Integer
        Need(args, 2, "ctl-settings <settings.xml> <file> [close-ms]")
        ' One serializer reads the settings file before the preview and writes it back when the
        ' form closes.
        Dim serializer As New XmlSerializer(GetType(PreviewControl.PreviewControlSettings))
        ShowPreview(Sub(pc)
                        ' A missing settings file is not an error: the control keeps its own
                        ' settings, and the file is created on close.
                        If File.Exists(args(0)) Then
                            Using reader = File.OpenRead(args(0))
                                pc.Settings = CType(serializer.Deserialize(reader), PreviewControl.PreviewControlSettings)
                            End Using
                        End If
                        Console.WriteLine("Loaded: " & Describe(pc.Settings))
                        pc.PreviewFile(args(1))
                        ' The settings are taken from the control as the form closes, so view or
                        ' zoom changes made in the window are what File.Create writes over the old
                        ' file.
                        AddHandler pc.FindForm().FormClosing, Sub()
                                                                  Dim current = PreviewControl.PreviewControlSettings.GetFromControl(pc)
                                                                  Using writer = File.Create(args(0))
                                                                      serializer.Serialize(writer, current)
                                                                  End Using
                                                                  Console.WriteLine("Saved: " & Describe(current))
                                                              End Sub
                    End Sub, CloseMs(args, 2))
        Return 0
    End Function

    <Command("ctl-source", "<url>  PreviewControl.GetSourceCode: the page source (WebClient)")>
    Public Function Source(args As String()) As Integer
        Need(args, 1, "ctl-source <url>")
        Dim text = PreviewControl.GetSourceCode(args(0))
        ' Only the first line of the source is shown, split at line feeds and trimmed, together
        ' with the total length.
        Console.WriteLine("Source: " & text.Length & " chars | " & text.Split(ControlChars.Lf)(0).Trim())
        Return 0
    End Function

    <Command("ctl-buttonbar", "<ID[:Left|Right|Spring],...> [click-ID] [close-ms]  UltraButtonBar: items laid out, draw filter, ItemClicked")>
    Public Function ButtonBar(args As String()) As Integer
        Need(args, 1, "ctl-buttonbar <ID[:Left|Right|Spring],...> [click-ID] [close-ms]")
        Using form As New Form With {.Text = "ctl-buttonbar", .Size = New Size(640, 160)}
            Dim bar As New UltraButtonBar()
            form.Controls.Add(bar)
            ' Each comma-separated entry is an ID with an optional alignment after a colon, for
            ' example Save:Right; both names must match the enum members exactly, because
            ' Enum.Parse is called without ignoring case.
            For Each spec In args(0).Split(","c)
                Dim parts = spec.Split(":"c)
                Dim item = bar.CreateItem_Button(CType([Enum].Parse(GetType(UltraButtonBarID), parts(0)), UltraButtonBarID), parts(0))
                If parts.Length > 1 Then item.Align = CType([Enum].Parse(GetType(UltraButtonBarAlignment), parts(1)), UltraButtonBarAlignment)
                bar.Items.Add(item)
            Next
            ' The sender is cast to UltraButtonBarControl, so the click reports that control's ID
            ' and SubID.
            AddHandler bar.ItemClicked, Sub(s, e)
                                            Dim item = CType(s, UltraButtonBarControl)
                                            Console.WriteLine("ItemClicked: " & item.ID.ToString() & "/" & item.SubID)
                                        End Sub
            ' Prints which UITypeEditor the Items property declares for the designer.
            Console.WriteLine("Items editor: " & TypeDescriptor.GetProperties(bar)("Items").GetEditor(GetType(UITypeEditor)).GetType().Name)
            AddHandler form.Shown, Sub()
                                       Using bmp As New Bitmap(100, 48), g = Graphics.FromImage(bmp)
                                           ' Items are listed by their button's left edge, so the
                                           ' printout follows the laid-out order on screen rather
                                           ' than the order they were added.
                                           For Each item In bar.Items.OrderBy(Function(i) i.Control.Left)
                                               Dim button = CType(item.Control, UltraButton)
                                               ' The draw filter is queried on a 100x48 bitmap,
                                               ' with an element built from the button's own UI
                                               ' element, so the phases it filters and the back
                                               ' colour it sets can be printed without painting the
                                               ' form.
                                               Dim params As New UIElementDrawParams(New UltraButtonUIElement(button.ControlUIElement) With {.Rect = New Rectangle(0, 0, 100, 48)}, g)
                                               Dim phases = button.DrawFilter.GetPhasesToFilter(params)
                                               Dim bordersDrawn = button.DrawFilter.DrawElement(DrawPhase.BeforeDrawBorders, params)
                                               button.DrawFilter.DrawElement(DrawPhase.BeforeDrawBackColor, params)
                                               Console.WriteLine(item.ID.ToString() & "/" & item.SubID & " " & item.Align.ToString() & " pos " & item.Position & " at " & item.Control.Left & "," & item.Control.Top & " size " & item.Control.Width & "x" & item.Control.Height &
                                                                 " | filter " & phases.ToString() & ", borders drawn " & bordersDrawn & ", back " & params.AppearanceData.BackColor.Name)
                                           Next
                                       End Using
                                       ' A numeric second argument is the close time, not a button
                                       ' ID, so only a non-numeric one is parsed and clicked.
                                       If args.Length > 1 AndAlso Not IsNumeric(args(1)) Then
                                           CType(bar.Items.GetItem(CType([Enum].Parse(GetType(UltraButtonBarID), args(1)), UltraButtonBarID)).Control, UltraButton).PerformClick()
                                       End If
                                   End Sub
            ' Scheduled before ShowDialog because the dialog blocks; the timer ticks inside the
            ' dialog's message loop.
            RunAfter(CloseMs(args, 1), Sub() form.Close())
            form.ShowDialog()
        End Using
        Return 0
    End Function

    ''' <summary>Shows a PreviewControl on a form, runs the job when it is shown and prints what the control shows.</summary>
    Private Sub ShowPreview(job As Action(Of PreviewControl), ms As Integer)
        ' The form owns the control through its Controls collection, so disposing the form at the
        ' end of Using also disposes the preview.
        Using form As New Form With {.Text = "PreviewControl", .Size = New Size(500, 600)}
            Dim pc As New PreviewControl With {.Dock = DockStyle.Fill}
            form.Controls.Add(pc)
            ' The job runs from Shown, not before ShowDialog, so the control has a handle and a
            ' size when the file is loaded.
            AddHandler form.Shown, Sub()
                                       job(pc)
                                       Console.WriteLine(Describe(pc))
                                   End Sub
            ' Mono has no browser engine behind WebBrowser: the start raises the blank page's DocumentCompleted that the
            ' HTML view waits for, and closes the message box by which the view then reports that it has no document.
            Dim engine As New Timer With {.Interval = 100}
            ' Remembers the browsers already completed, so each WebBrowser gets the event once
            ' even though the timer keeps ticking.
            Dim completed As New HashSet(Of WebBrowser)
            AddHandler engine.Tick, Sub()
                                        ' HashSet.Add returns False for a browser already in the
                                        ' set, so the filter selects only new browsers without a
                                        ' document; ToList takes the list before any event handler
                                        ' can change the controls.
                                        For Each wb In pc.Controls.OfType(Of WebBrowser)().Where(Function(b) b.Document Is Nothing AndAlso completed.Add(b)).ToList()
                                            GetType(WebBrowser).GetMethod("OnDocumentCompleted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(wb, {New WebBrowserDocumentCompletedEventArgs(New Uri("about:blank"))})
                                        Next
                                        ' Every open form other than the preview form is treated
                                        ' as a message box; the snapshot from ToList is needed
                                        ' because Close removes forms from OpenForms while the
                                        ' loop runs.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                            ' Reads the private text field when the form type has
                                            ' one and falls back to the form's Text when it does
                                            ' not.
                                            Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                            Console.WriteLine("MessageBox: " & CStr(If(text Is Nothing, box.Text, text.GetValue(box))).Replace(vbCrLf, " | "))
                                            box.Close()
                                        Next
                                    End Sub
            engine.Start()
            RunAfter(ms, Sub() form.Close())
            form.ShowDialog()
            ' Stops the timer after the dialog returns, so it no longer ticks against the closed
            ' form's controls.
            engine.Dispose()
        End Using
    End Sub

    Private Function Describe(pc As PreviewControl) As String
        ' The password panel is checked first: while it is visible, the current view is not
        ' described at all.
        Dim passwordPanel = pc.Controls("pnlDocumentPassword")
        If passwordPanel.Visible Then Return "Password panel: " & passwordPanel.Controls("lblMessage").Text
        Dim view = pc.CurrentViewControl
        Dim pdf = TryCast(view, PDFViewCtrl)
        Dim rtf = TryCast(view, RichTextBox)
        Dim image = TryCast(view, PictureBoxEx)
        Dim html = TryCast(view, WebBrowser)
        ' The checks run from PDF to the generic control, so a view matching none of the four
        ' known types is described by its type name and text, and no view at all gives No view.
        If pdf IsNot Nothing Then
            Return "PDF view: " & pdf.GetPageCount() & " pages | " & pdf.GetPageViewMode().ToString() & " | zoom " & pdf.GetZoom() & " | PDF/A banner: " & pc.Controls("pnlExtraInfo").Visible
        ElseIf rtf IsNot Nothing Then
            Return "RTF view: " & rtf.Text.Trim() & " | zoom " & rtf.ZoomFactor
        ElseIf image IsNot Nothing Then
            Return "Image view: " & image.Image.Width & "x" & image.Image.Height & " | zoom " & image.ZoomFactor
        ElseIf html IsNot Nothing Then
            Return "HTML view (WebBrowser)" & If(html.Document IsNot Nothing AndAlso html.Document.Body IsNot Nothing, ": " & html.Document.Body.InnerHtml, "")
        ElseIf view IsNot Nothing Then
            Return view.GetType().Name & ": " & view.Text.Replace(vbCrLf, " | ")
        End If
        Return "No view"
    End Function

    Private Function Describe(settings As PreviewControl.PreviewControlSettings) As String
        Return "PDF " & settings.PDF.ViewMode.ToString() & " zoom " & settings.PDF.Zoomfactor & " | RTF zoom " & settings.RTF.Zoomfactor & " | Image zoom " & settings.Image.Zoomfactor & " | HTML zoom " & settings.HTML.Zoomfactor
    End Function
End Module
