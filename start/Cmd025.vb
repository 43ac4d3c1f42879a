' Provides console commands that drive the UI library directly. Each public function checks its
' minimum argument count with Need and writes what it finds to the console. Commands that open a
' dialog first switch the thread to German culture. They then arm a WinForms timer before the
' blocking modal call, through PressOkAfter025 or a timer of their own. On its tick the timer
' finds the dialog and presses its OK button, which FindOk025 locates by walking the control tree
' with Descendants025. Printing commands route a RAPrinter through PageImages025, so that
' PrintPages025 can save the first page as an image.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.ui
Imports galvolin.ui.wdm

''' <summary>Commands of 025_galvolinui: message dialog, pick lists (masks) and their edit dialog, date/amount/file number
''' entry, letterhead and form lists, block and form printing (RAPrinter), RTF merging, bar codes, printers. Dialogs are
''' shown (under Xvfb); a last number argument closes them after that many ms (OK is pressed).</summary>
Public Module Cmd025

    ''' <summary>The suite runs in German (dates dd.MM.yyyy, decimal comma) on Windows, as on its users' machines.</summary>
    Private Sub German025()
        ' The forms ask Windows for its product name (HKLM); Mono's registry is given the one of the suite's platform.
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            ' The value is written only when none exists, so a product name already in the
            ' registry is kept. CreateSubKey opens the key if it already exists.
            If key.GetValue("ProductName") Is Nothing Then key.SetValue("ProductName", "Windows 10 Pro")
        End Using
        ' Both cultures are set on the current thread only. Dialogs shown from this thread
        ' therefore format and parse dates and amounts by German rules, where "1,50" is one and a
        ' half.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("de-DE")
    End Sub

    ''' <summary>
    ''' The last argument counts as a close delay only when there are more than `required` arguments
    ''' and it is numeric. With required=1, "ui-info Hallo 500" gives 500, but "ui-info 500" gives 0
    ''' because 500 is then the prompt itself.
    ''' </summary>
    Private Function CloseMs025(args As String(), required As Integer) As Integer
        Return If(args.Length > required AndAlso IsNumeric(args.Last()), CInt(args.Last()), 0)
    End Function

    ''' <summary>After ms, presses the accept button of the newest window, or its first button named OK, or closes it.</summary>
    Private Sub PressOkAfter025(ms As Integer, Optional tick As Boolean = False)
        ' A delay of zero or less arms nothing, so the dialog waits for a user.
        If ms <= 0 Then Return
        ' This timer's Tick is raised on the UI thread by the message loop. That loop keeps
        ' running inside a modal dialog, so the handler can reach the dialog's controls.
        Dim timer As New Timer With {.Interval = ms}
        AddHandler timer.Tick, Sub()
                                   ' Disposing the timer on its first tick stops it, so the
                                   ' handler runs once.
                                   timer.Dispose()
                                   ' The newest entry of OpenForms is taken. If another form
                                   ' opened after the intended dialog, that form is the one acted
                                   ' on.
                                   Dim form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If tick Then
                                       ' With tick set, every check box anywhere in the form's
                                       ' control tree is ticked before confirming. This is how the
                                       ' "check" option of ui-info works.
                                       For Each box In Descendants025(form).OfType(Of CheckBox)()
                                           box.Checked = True
                                       Next
                                   End If
                                   ' The order of preference is the form's accept button, then an
                                   ' OK button from FindOk025. Only when neither exists is the
                                   ' form closed without a result.
                                   If form.AcceptButton IsNot Nothing Then
                                       form.AcceptButton.PerformClick()
                                   Else
                                       Dim ok = FindOk025(form)
                                       If ok IsNot Nothing Then ok.PerformClick() Else form.Close()
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' If an XPSAbschluss bar exists anywhere below c, its idOK button is returned. Otherwise the
    ''' search goes depth first, testing each child before its own children, and returns the first
    ''' visible XPButton whose DialogResult is OK, or Nothing.
    ''' </summary>
    Private Function FindOk025(c As Control) As XPButton
        Dim bar = Descendants025(c).OfType(Of XPSAbschluss)().FirstOrDefault()
        If bar IsNot Nothing Then Return bar.Button(XPSAbschluss.btnIds.idOK)
        For Each child As Control In c.Controls
            Dim b = TryCast(child, XPButton)
            If b IsNot Nothing AndAlso b.Visible AndAlso b.DialogResult = DialogResult.OK Then Return b
            Dim found = FindOk025(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Command("ui-info", "<prompt> [title] [icon] [check] [close-ms]  XPInfo.ShowDialog (icon: Information, Warning, Error, Question, ...; check ticks the box) -> result")>
    Public Function Info025(args As String()) As Integer
        German025()
        Need(args, 1, "ui-info <prompt> [title] [icon] [check] [close-ms]")
        ' "check" may stand anywhere after the prompt. It is filtered out below so that it never
        ' shifts the title or icon position.
        Dim tick = args.Skip(1).Contains("check")
        ' The close delay is cut from the end before filtering, so texts holds prompt, title and
        ' icon in order. For example, {"Hi","Titel","Warning","check","300"} becomes
        ' {"Hi","Titel","Warning"}.
        Dim texts = args.Take(args.Length - If(CloseMs025(args, 1) > 0, 1, 0)).Where(Function(a) a <> "check").ToArray()
        ' The icon name is matched case-insensitively. An unknown name makes Enum.Parse throw.
        Dim icon = If(texts.Length > 2, CType([Enum].Parse(GetType(XPInfoDialogIconEnum), texts(2), True), XPInfoDialogIconEnum), XPInfoDialogIconEnum.Information)
        ' The timer must be armed before ShowDialog, because that call blocks until the dialog
        ' closes.
        PressOkAfter025(CloseMs025(args, 1), tick)
        Dim result = XPInfo.ShowDialog(texts(0), If(texts.Length > 1, texts(1), ""), icon, True)
        Console.WriteLine("Result: " & result)
        Return 0
    End Function

    <Command("ui-comfo", "<mask-id> [new]  pick list of a mask from mas\masken.dat (XPComfo, or XPComfoNew over ra.data.mask): settings and entries")>
    Public Function Comfo025(args As String()) As Integer
        German025()
        Need(args, 1, "ui-comfo <mask-id> [new]")
        Dim items As IEnumerable
        ' The list control sits on a host form that is never shown and is disposed at the end of
        ' the Using block.
        Using form As New Form()
            ' Only the exact second argument "new" selects XPComfoNew. Any other value uses
            ' XPComfo.
            If args.Length > 1 AndAlso args(1) = "new" Then
                Dim comfo As New XPComfoNew()
                form.Controls.Add(comfo)
                ' The id goes through CInt before the cast to XPMasken, so a non-numeric id
                ' throws. Items are read only after Maske has been set.
                comfo.Maske = CType(CInt(args(0)), XPMasken)
                Dim mask = comfo.Mask
                Console.WriteLine("Mask " & CInt(mask.Maske) & ": " & mask.Name & " | file " & mask.FilenameComplete & " | cols " & mask.Cols & " | default " & mask.DefaultIndex)
                items = comfo.Items
            Else
                Dim comfo As New XPComfo()
                form.Controls.Add(comfo)
                comfo.Maske = CType(CInt(args(0)), XPMasken)
                Console.WriteLine("Mask " & CInt(comfo.Maske) & ": " & comfo.Items.Count & " entries, selected " & comfo.SelectedIndex & " """ & comfo.Text & """")
                items = comfo.Items
            End If
            ' Both list kinds are expected to hold XPComfoItem objects. DirectCast throws on any
            ' other item.
            For Each item In items
                Console.WriteLine("  " & String.Join(" | ", DirectCast(item, XPComfoItem).Cells))
            Next
        End Using
        Return 0
    End Function

    <Command("ui-comfo-edit", "<mask-id> [add-entry] [close-ms]  edit dialog of a pick list (frmComfoEdit via XPComfo.ShowEditDlg); OK saves the mask file")>
    Public Function ComfoEdit025(args As String()) As Integer
        German025()
        Need(args, 1, "ui-comfo-edit <mask-id> [add-entry] [close-ms]")
        Dim ms = CloseMs025(args, 1)
        ' args(1) is the new entry unless it is the only extra argument and numeric, in which case
        ' it is the delay. So {"7","500"} adds nothing, while {"7","a<Tab>b","500"} adds a row of
        ' two cells.
        Dim entry = If(args.Length > 1 AndAlso Not (args.Length = 2 AndAlso ms > 0), args(1), Nothing)
        Using form As New Form()
            Dim comfo As New XPComfo()
            form.Controls.Add(comfo)
            comfo.Maske = CType(CInt(args(0)), XPMasken)
            Console.WriteLine("Before: " & comfo.Items.Count & " entries; user may edit: " & galvolin.ui.RA.ActiveUserMayDoThat())
            If ms > 0 Then
                ' Here a dedicated timer is used instead of PressOkAfter025, because the row must
                ' be in the dialog's grid before OK is pressed.
                Dim timer As New Timer With {.Interval = ms}
                AddHandler timer.Tick, Sub()
                                           timer.Dispose()
                                           ' The dialog is looked up by type, not taken as the
                                           ' newest form. If it is not open yet, the tick does
                                           ' nothing, and since the timer is already disposed
                                           ' there is no retry.
                                           Dim dlg = Application.OpenForms.OfType(Of frmComfoEdit)().FirstOrDefault()
                                           If dlg Is Nothing Then Return
                                           ' Grid is a non-public instance field read by
                                           ' reflection. If that field is renamed, GetField
                                           ' returns Nothing and this line throws.
                                           Dim grid = DirectCast(GetType(frmComfoEdit).GetField("Grid", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dlg), XPGrid)
                                           If entry IsNot Nothing Then
                                               ' Cells are separated by tabs. Values beyond the
                                               ' grid's column count are dropped.
                                               Dim cells = entry.Split(CChar(vbTab))
                                               grid.Rows.Add(cells.Cast(Of Object)().Take(grid.ColumnCount).ToArray())
                                           End If
                                           Dim ok = FindOk025(dlg)
                                           If ok IsNot Nothing Then ok.PerformClick() Else dlg.Close()
                                       End Sub
                timer.Start()
            End If
            ' The same permission flag printed above is passed in. The call blocks until the
            ' dialog closes, and the list is printed again afterwards to show what OK saved.
            comfo.ShowEditDlg(galvolin.ui.RA.ActiveUserMayDoThat())
            Console.WriteLine("After: " & comfo.Items.Count & " entries")
            For Each item In comfo.Items
                Console.WriteLine("  " & String.Join(" | ", DirectCast(item, XPComfoItem).Cells))
            Next
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Yields every control below c, not c itself, with each child followed by its own descendants.
    ''' The sequence is lazy, so it reflects the tree at the moment it is enumerated.
    ''' </summary>
    Private Function Descendants025(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants025(x)))
    End Function

    <Command("ui-entry", "<date|month|amount> <text> [close-ms]  type a text into XPDateEdit / XPBetrag and leave the field -> value")>
    Public Function Entry025(args As String()) As Integer
        German025()
        Need(args, 2, "ui-entry <date|month|amount> <text> [close-ms]")
        Using form As New Form With {.Text = "ui-entry"}
            Dim field As TextBox
            ' Any first argument other than "amount" or "month", including "date", gets a plain
            ' date field.
            Select Case args(0)
                Case "amount" : field = New XPBetrag()
                Case "month" : field = New XPDateEdit() With {.Pattern = XPDateEditPattern.MonthAndYear}
                Case Else : field = New XPDateEdit()
            End Select
            ' The second box exists only to take the focus away, so that the field runs its leave
            ' handling.
            Dim other As New TextBox With {.Top = 40}
            form.Controls.Add(field)
            form.Controls.Add(other)
            ' The work waits for Shown because focus can only move once the form is visible.
            AddHandler form.Shown, Sub()
                                       field.Focus()
                                       field.Text = args(1)
                                       other.Focus()
                                       ' DoEvents processes the pending focus messages, so the
                                       ' field has handled losing focus before Value is read.
                                       Application.DoEvents()
                                       If TypeOf field Is XPBetrag Then
                                           Console.WriteLine("Value: " & DirectCast(field, XPBetrag).Value & " | Text: " & field.Text)
                                       Else
                                           Dim d = DirectCast(field, XPDateEdit)
                                           Console.WriteLine("Value: " & If(d.Value.HasValue, d.Value.Value.ToString("dd.MM.yyyy"), "(none)") & " | State: " & d.State.ToString() & " | Text: " & d.Text)
                                       End If
                                       ' Closing is scheduled only after the output is written.
                                       ' Math.Max keeps the interval at least 1 ms, because
                                       ' WinForms rejects 0, so a missing delay closes the form on
                                       ' the first tick.
                                       Dim timer As New Timer With {.Interval = Math.Max(1, CloseMs025(args, 2))}
                                       AddHandler timer.Tick, Sub()
                                                                  timer.Dispose()
                                                                  form.Close()
                                                              End Sub
                                       timer.Start()
                                   End Sub
            ' Application.Run runs the message loop that raises Shown and the timer's tick, and it
            ' returns once the form has closed.
            Application.Run(form)
        End Using
        Return 0
    End Function

    <Command("ui-aktennr", "<file-number> [unterakten 0|1] [korrespondenz 0|1]  parse a file number (uiAktennummer)")>
    Public Function Aktennr025(args As String()) As Integer
        Need(args, 1, "ui-aktennr <file-number> [unterakten 0|1] [korrespondenz 0|1]")
        ' Both flags default to on when their argument is missing, and any value other than "1"
        ' turns them off. For example, "ui-aktennr 12/24 0" switches the first off and leaves the
        ' second on.
        Dim a As New uiAktennummer(args(0), args.Length < 2 OrElse args(1) = "1", args.Length < 3 OrElse args(2) = "1")
        Console.WriteLine("OK: " & a.OK & " | Nr " & a.LaufendeNummer & " / " & a.Jahrgang & " - " & a.UnteraktenNummer & " | Beteiligter " & a.BeteiligtenArt & a.BeteiligtenNummer)
        ' The formatted numbers are requested only when parsing succeeded.
        If a.OK Then Console.WriteLine("Hauptakte: " & a.GetAktennummerHauptakte() & " | mit Unterakte: " & a.GetAktennummerMitUnterakte() & " | full: " & a.GetAktennummerFull())
        Return 0
    End Function

    <Command("ui-lists", "<bk|bkwbk|formular <ext>|formtypes>  letterheads, forms of a kind, form types (DataSources)")>
    Public Function Lists025(args As String()) As Integer
        Need(args, 1, "ui-lists <bk|bkwbk|formular <ext>|formtypes>")
        Dim list As IEnumerable
        Select Case args(0)
            ' "bkwbk" passes True to GetBKList and "bk" passes False.
            Case "bk", "bkwbk" : list = DataSources.GetBKList(args(0) = "bkwbk")
            Case "formular"
                Need(args, 2, "ui-lists formular <ext>")
                list = DataSources.GetFormularList(args(1)).Select(Function(f) f.Text & "  (" & f.FilePath & ")")
            ' Any other first argument, not only "formtypes", lists the form types.
            Case Else : list = DataSources.GetFormularTypenListe()
        End Select
        ' A Nothing list is reported as "(none)" and still returns 0.
        If list Is Nothing Then
            Console.WriteLine("(none)")
            Return 0
        End If
        For Each item In list
            Console.WriteLine("  " & item.ToString())
        Next
        Return 0
    End Function

    ''' <summary>Prints into page images (A4 at 100 dpi) instead of a printer, which this machine has none of.</summary>
    Private Class PageImages025
        Inherits Printing.PrintController
        ''' <summary>
        ''' Holds one bitmap per page in print order. The bitmaps stay here after printing so the
        ''' caller can save them.
        ''' </summary>
        Public ReadOnly Pages As New List(Of Bitmap)
        Private _g As Graphics

        ''' <summary>
        ''' Each new page gets a fresh white bitmap, and the document draws on the Graphics returned
        ''' here.
        ''' </summary>
        Public Overrides Function OnStartPage(document As Printing.PrintDocument, e As Printing.PrintPageEventArgs) As Graphics
            Dim page As New Bitmap(827, 1169)
            Pages.Add(page)
            _g = Graphics.FromImage(page)
            _g.Clear(Color.White)
            Return _g
        End Function

        Public Overrides Sub OnEndPage(document As Printing.PrintDocument, e As Printing.PrintPageEventArgs)
            ' Only the Graphics is released. The page bitmap stays in Pages.
            _g.Dispose()
        End Sub
    End Class

    ''' <summary>Prints the document of a RAPrinter (PDrucken) into page images and reports the pages.</summary>
    Private Sub PrintPages025(rap As RAPrinter, outPng As String)
        Dim pages As New PageImages025()
        ' The controller must be set before printing so that output goes to bitmaps instead of a
        ' printer.
        rap.PrintController = pages
        ' Without an installed printer the document reports its error in a message box: it is closed after 2 s.
        PressOkAfter025(2000)
        rap.PDrucken(0)
        Console.WriteLine("Printer: " & If(rap.PrinterSettings.IsValid, rap.PrinterSettings.PrinterName, "(none installed)") & " | pages printed: " & pages.Pages.Count)
        ' Only the first page is saved, and only when an output path was given.
        If pages.Pages.Count > 0 AndAlso Not String.IsNullOrEmpty(outPng) Then
            pages.Pages(0).Save(outPng, Drawing.Imaging.ImageFormat.Png)
            Console.WriteLine("Page 1: " & outPng)
        End If
    End Sub

    <Command("ui-block", "<file.rtf|.txt> [$VAR=value ...] [out.png]  RAPrinter text block: change, fill ^FristNN and $WZ, print (page images), text")>
    Public Function Block025(args As String()) As Integer
        German025()
        Need(args, 1, "ui-block <file.rtf|.txt> [$VAR=value ...] [out.png]")
        Dim rap As New RAPrinter()
        rap.BLoadBlockFile(args(0), False)
        ' Each later argument containing "=" is split at its first "=". So "$WZ=a=b" sets $WZ to
        ' "a=b".
        For Each a In args.Skip(1).Where(Function(x) x.Contains("="))
            rap.BChangeBlock(a.Substring(0, a.IndexOf("="c)), a.Substring(a.IndexOf("="c) + 1))
        Next
        ' The page is built after all replacements, so the printed text shows the new values.
        rap.BPrintBlockPage(0, False)
        Console.WriteLine("Text: " & rap.PDoc.ToText().Trim())
        ' The first later argument ending in ".png" names the image. Without one, nothing is
        ' saved.
        PrintPages025(rap, args.Skip(1).FirstOrDefault(Function(x) x.EndsWith(".png")))
        Return 0
    End Function

    <Command("ui-form", "<file> [formular-typ] [VAR=value ...] [out.png]  RAPrinter WDM form from the pool: variables, fill, print (page images)")>
    Public Function Form025(args As String()) As Integer
        German025()
        Need(args, 1, "ui-form <file> [formular-typ] [VAR=value ...] [out.png]")
        Dim rap As New RAPrinter()
        ' The second argument is taken as the form type only when it is numeric. Otherwise the
        ' type is 2, so "ui-form f.wdm A=1" uses type 2.
        Dim typ = If(args.Length > 1 AndAlso IsNumeric(args(1)), CInt(args(1)), 2)
        Dim pool = galvolin.ui.RA.PoolPath
        ' The pool's "formular" folder is checked first. If the file is not there, DatPath is
        ' passed as the location instead.
        If Not File.Exists(Path.Combine(pool, "formular", args(0))) Then pool = galvolin.ui.RA.DatPath
        Console.WriteLine("Loaded: " & rap.CLoadWDMFormular(pool, args(0), typ) & " (" & pool & ")")
        ' The loaded form is taken to be the last element of PDoc and must be a RepData, or
        ' DirectCast throws.
        Dim rep = DirectCast(rap.PDoc.Last(), RepData)
        ' Pages are counted from 1 and variables from 0 within each page. The values listed are
        ' the ones read from the file, before any changes.
        For p = 1 To rep.Pages()
            For v = 0 To rep.VarCount(p) - 1
                Console.WriteLine("  Page " & p & " var " & rep.VarList(p, v) & " = """ & rap.CGetFormular(rep.VarList(p, v)) & """")
            Next
        Next
        ' Each change is read back at once, so the "set" line shows the value the form actually
        ' holds.
        For Each a In args.Skip(1).Where(Function(x) x.Contains("="))
            rap.CChangeFormular(a.Substring(0, a.IndexOf("="c)), a.Substring(a.IndexOf("="c) + 1))
            Console.WriteLine("  set " & a.Substring(0, a.IndexOf("="c)) & " -> """ & rap.CGetFormular(a.Substring(0, a.IndexOf("="c))) & """")
        Next
        PrintPages025(rap, args.Skip(1).FirstOrDefault(Function(x) x.EndsWith(".png")))
        Return 0
    End Function

    <Command("ui-form-edit", "<file> [formular-typ] [close-ms]  WDM form shown in the input panel (wdm.FormularEdit): its input fields")>
    Public Function FormEdit025(args As String()) As Integer
        German025()
        Need(args, 1, "ui-form-edit <file> [formular-typ] [close-ms]")
        ' The second argument is the type only when numeric and not the sole close delay. So
        ' {"f.wdm","3"} gives type 2 and closes after 3 ms, while {"f.wdm","3","500"} gives type 3
        ' and 500 ms.
        Dim typ = If(args.Length > 1 AndAlso IsNumeric(args(1)) AndAlso Not (args.Length = 2 AndAlso CloseMs025(args, 1) > 0), CInt(args(1)), 2)
        Dim pool = galvolin.ui.RA.PoolPath
        If Not File.Exists(Path.Combine(pool, "formular", args(0))) Then pool = galvolin.ui.RA.DatPath
        Using form As New Form With {.Text = "ui-form-edit " & args(0), .Size = New Size(900, 700)}
            Dim edit As New FormularEdit With {.Dock = DockStyle.Fill}
            form.Controls.Add(edit)
            AddHandler edit.VarChanged, Sub(s, e) Console.WriteLine("VarChanged: " & e.VarName)
            Console.WriteLine("Loaded: " & edit.LoadWdmFrm(pool, args(0), typ))
            ' Controls with a non-empty Tag are counted as input fields.
            Dim fields = Descendants025(edit).Where(Function(c) c.Tag IsNot Nothing).ToList()
            Console.WriteLine("Input fields: " & fields.Count)
            Dim ms = CloseMs025(args, 1)
            If ms > 0 Then
                Dim timer As New Timer With {.Interval = ms}
                AddHandler timer.Tick, Sub()
                                           timer.Dispose()
                                           form.Close()
                                       End Sub
                timer.Start()
            End If
            ' Without a delay, the form stays open until it is closed by hand.
            Application.Run(form)
        End Using
        Return 0
    End Function

    <Command("ui-rtf", "<merge a.rtf b.rtf out.rtf | block name file.rtf>  RTFUtiles: merge two RTF documents, or get a named block")>
    Public Function Rtf025(args As String()) As Integer
        Need(args, 3, "ui-rtf <merge a.rtf b.rtf out.rtf | block name file.rtf>")
        If args(0) = "merge" Then
            Need(args, 4, "ui-rtf merge a.rtf b.rtf out.rtf")
            ' The second document is appended to the first with "\par " placed between them.
            Dim merged = RTFUtiles.MergeRTFs(File.ReadAllText(args(1)), File.ReadAllText(args(2)), "\par ")
            File.WriteAllText(args(3), merged)
            ' The RichTextBox turns the merged RTF into plain text, and line feeds are printed as
            ' " / ".
            Using box As New RichTextBox With {.Rtf = merged}
                Console.WriteLine("Merged text: " & box.Text.Replace(vbLf, " / "))
            End Using
        Else
            ' Any first argument other than "merge" means block mode, where args(1) is the block
            ' name and args(2) the file.
            Console.WriteLine(RTFUtiles.getRTFBlock(args(1), File.ReadAllText(args(2))))
        End If
        Return 0
    End Function

    <Command("ui-barcode", "<EAN8|EAN13|DataMatrix> <text> <out.png> [scale]  bar code image of the grid's bar code cells (galvolin.ui.barcode)")>
    Public Function Barcode025(args As String()) As Integer
        Need(args, 3, "ui-barcode <EAN8|EAN13|DataMatrix> <text> <out.png> [scale]")
        ' The scale defaults to 1. A non-numeric scale makes CInt throw.
        Dim scale = If(args.Length > 3, CInt(args(3)), 1)
        Dim image As Bitmap
        ' Matching ignores case, and any name other than EAN8 or EAN13 produces a DataMatrix.
        ' DataMatrix takes the text in its constructor, while the EAN classes take it in Encode.
        Select Case args(0).ToUpperInvariant()
            Case "EAN8" : image = New galvolin.ui.barcode.EAN8().Encode(args(1), scale)
            Case "EAN13" : image = New galvolin.ui.barcode.EAN13().Encode(args(1), scale)
            Case Else : image = New galvolin.ui.barcode.DataMatrix(args(1)).Encode(scale)
        End Select
        image.Save(args(2), Drawing.Imaging.ImageFormat.Png)
        Console.WriteLine(args(0) & " " & args(1) & ": " & image.Width & "x" & image.Height & " -> " & args(2))
        Return 0
    End Function

    <Command("ui-printers", "[printer]  printers (RAPrinterCombo) and the trays of one (RATrayCombo)")>
    Public Function Printers025(args As String()) As Integer
        Using form As New Form()
            Dim rap As New RAPrinter()
            Dim printers As New RAPrinterCombo()
            form.Controls.Add(printers)
            Console.WriteLine("Printers: " & String.Join(", ", UIGlobalVars.GetPrinterList()))
            ' Without an argument, the tray list is for the RAPrinter's default printer name
            ' PName.
            Dim name = If(args.Length > 0, args(0), rap.PName)
            Console.WriteLine("Trays of """ & name & """: " & String.Join(", ", UIGlobalVars.GetTrayList(name)))
        End Using
        Return 0
    End Function

End Module
