' Shows a modal error dialog for a message or an exception and lets the user mail the problem
' report. Every Show overload ends in the five-argument Exception overload. That overload fills a
' WPF details table and builds an HTML copy of the same rows, because each CreateTableRow call
' appends to both. It also writes ex.ToString() to a temp file. Shared fields carry state from
' Show into the event handlers: the HTML body, the window handle captured on Loaded, and the
' button set by the Retry handler, all read later by SendAsEMail or by Show. SharedProperties is
' reset before and after each dialog.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Text

Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.SharedUi
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Selvolio.Shared.View

''' <summary>
''' Class to prepare ErrorDialog and it's various function calls quickly.<br/>
''' Whenever data are collections then throw, they will be listed in message text<br/>
''' In order to get always best results, one should at least write what the current function does, eg. inside Begin of Using block.<br/>
''' whereas funcname is the short description, details might be longer and hinttext is an additional paragraph shown in non-bold style<br/>
''' </summary>
Public Class ErrorDialog
    Private Const DEFAULT_TITLE = "Falkwerk Problem"
    Private Const DEFAULT_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/warning64.png"
    ''' <summary>
    ''' Both image URIs point to the same resource, so the theme choice currently does not change
    ''' the shown image.
    ''' </summary>
    Private Const DARK_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/warning64.png"
    ''' <summary>
    ''' Placeholder shown wherever a value is empty, e.g. an unknown program name or an empty table
    ''' cell.
    ''' </summary>
    Private Const STR_UNKNOWN = "<unbekannt>"
    ''' <summary>
    ''' Filled by Show just before the window opens and read by SendAsEMail as the mail body, so it
    ''' always holds the report of the most recent dialog.
    ''' </summary>
    Private Shared _HtmlBody As String = String.Empty
    ''' <summary>
    ''' Fixed temp path overwritten by each Show call; SendAsEMail deletes it after a send attempt.
    ''' </summary>
    Private Shared _AttachmentFile As String = Path.Combine(Path.GetTempPath(), "Problemdetails.txt")
    ''' <summary>
    ''' Reset to OK before each ShowDialog; only OnRetryClicked changes it, and Show returns it only
    ''' when ShowDialog yields True.
    ''' </summary>
    Private Shared _ButtonClicked As DialogButtons = DialogButtons.OK
    ''' <summary>
    ''' Captured in OnWindowLoaded and passed to the mail Logon call as the owning window.
    ''' </summary>
    Private Shared _DialogHandle As IntPtr = 0

    ''' <summary>
    ''' The text becomes the exception message, the function name becomes the unknown placeholder,
    ''' and the empty title is later replaced by the default title.
    ''' </summary>
    Public Overloads Shared Function Show(text As String) As DialogButtons
        Return Show(STR_UNKNOWN, text, String.Empty)
    End Function

    ''' <summary>
    ''' The details are wrapped in an Exception that is never thrown, so it has no stack trace. The
    ''' detail table then gets only the description, program and version rows.
    ''' </summary>
    Public Overloads Shared Function Show(funcname As String, details As String, title As String) As DialogButtons
        Return Show(funcname, New Exception(details), title, String.Empty, SharedProperties.Theme)
    End Function

    Public Overloads Shared Function Show(funcname As String, details As String, title As String, hinttext As String) As DialogButtons
        Return Show(funcname, New Exception(details), title, hinttext, SharedProperties.Theme)
    End Function

    Public Overloads Shared Function Show(funcname As String, details As String, title As String, hinttext As String, theme As DialogThemes) As DialogButtons
        Return Show(funcname, New Exception(details), title, hinttext, theme)
    End Function

    Public Overloads Shared Function Show(funcname As String, ex As Exception, title As String) As DialogButtons
        Return Show(funcname, ex, title, String.Empty, SharedProperties.Theme)
    End Function

    Public Overloads Shared Function Show(funcname As String, ex As Exception, title As String, hinttext As String) As DialogButtons
        Return Show(funcname, ex, title, hinttext, SharedProperties.Theme)
    End Function


    ''' <summary>
    ''' Builds the report, shows the window and maps the outcome to a DialogButtons value. Title and
    ''' hinttext must not be Nothing, because Trim and Length are called on them.
    ''' </summary>
    Public Overloads Shared Function Show(funcname As String, ex As Exception, title As String, hinttext As String, theme As DialogThemes) As DialogButtons
        ' Cancel is kept if the window closes without a True dialog result.
        Dim result As DialogButtons = DialogButtons.Cancel

        '...adopt image using default or dark theme
        Dim img As String = If(theme.Equals(DialogThemes.Mobile), DARK_IMAGE, DEFAULT_IMAGE)

        ' The resolve handler is registered before the dialog window type is first used.
        AssemblyResolver.Instance.AddResolveHandler()

        '...reset properties to defaults for each call
        SharedProperties.ResetDefaults()

        ' Opens the HTML letter; CreateTableRow appends the rows and the closing part is appended
        ' after the last row.
        Dim htmlrows As New StringBuilder($"<html><body style=""font-size:14px; font-family:Verdana""><div><p>Sehr geehrte Damen und Herren,</p></div><div><p>folgendes Problem ist in der Anwendung Falkwerk bei der Funktion '{funcname}' aufgetreten:</br></p></div><table border=""0""><tbody align=""center"" style=""font-family:verdana; color:darkblue"">")

        If (title.Trim().Length = 0) Then title = DEFAULT_TITLE

        Using win As New DialogWindow()
            If (Async.IsAsyncShown()) Then win.StayTopmost = True

            win.Title = title
            win.btnDetails.Visibility = System.Windows.Visibility.Visible
            win.MainImage.Source = New Media.ImageSourceConverter().ConvertFromString(img)
            win.MainText.Text = $"Bei der Funktion '{funcname}' ist ein Problem aufgetreten (s. Details)."
            win.MainText.Visibility = System.Windows.Visibility.Visible
            win.DisplayHtml.Visibility = System.Windows.Visibility.Hidden

            ' The hint row only gets automatic height when there is hint text, otherwise it keeps
            ' its layout height.
            If (hinttext.Length > 0) Then
                win.HintText.Text = hinttext
                win.rowHintText.Height = New GridLength(1, GridUnitType.Auto)
                win.HintText.Visibility = System.Windows.Visibility.Visible
            End If

            '...enable disabled content
            If (RARuntime.Instance.RADat(249).Contains("I")) Then
                Common.SwitchButtonContent(New Controls.Button() {win.btnOK, win.btnDetails, win.btnRetry}, False)
            End If

            Dim detailstable As New Table() With {
                .FontSize = win.DetailsText.FontSize,
                .FontFamily = win.DetailsText.FontFamily
            }
            ' Column widths 1.2 and 2 stars give the caption column 1.2/3.2, i.e. 37.5 % of the
            ' table width.
            detailstable.Columns.Add(New TableColumn() With {.Width = New GridLength(1.2, GridUnitType.Star)})
            detailstable.Columns.Add(New TableColumn() With {.Width = New GridLength(2, GridUnitType.Star)})
            Dim tablegrp As New TableRowGroup()
            detailstable.RowGroups.Add(tablegrp)

            tablegrp.Rows.Add(CreateTableRow("Beschreibung:", ex.Message, htmlrows))
            Dim strfilename As String = String.Empty
            ' Without an entry assembly, a stack trace in the "ErrorObject: " format is used
            ' instead. It is split on tabs, so "ErrorObject: \tapp.exe\tObj\tFunc\t12" yields the
            ' file name "app.exe" at index 1, and the object, function and line at indexes 2, 3
            ' and 4.
            If (Not System.Reflection.Assembly.GetEntryAssembly() Is Nothing) Then
                strfilename = Assembly.GetEntryAssembly().Location
            Else
                If (Not ex.StackTrace Is Nothing AndAlso ex.StackTrace.StartsWith("ErrorObject: ")) Then
                    strfilename = ex.StackTrace.Split(vbTab)(1)
                End If
            End If

            Dim strversion As String = String.Empty
            If strfilename.Length > 0 AndAlso File.Exists(strfilename) Then
                Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(strfilename)
                strversion = $" {fvi.FileVersion}"
            End If

            Dim strverfile As String = STR_UNKNOWN
            ' The whole content of the version file becomes the Version row; if the file is
            ' missing, the unknown placeholder is used.
            Dim fcfgfile As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Winexe\update\rmx.prg.exe.ver")
            If (File.Exists(fcfgfile)) Then strverfile = File.ReadAllText(fcfgfile)

            tablegrp.Rows.Add(CreateTableRow("Programm:", If(strfilename.Length = 0, STR_UNKNOWN, $"{System.IO.Path.GetFileName(strfilename)}{strversion}"), htmlrows))
            tablegrp.Rows.Add(CreateTableRow("Version:", strverfile, htmlrows))

            ' This row goes only into the HTML mail, not into the WPF table.
            htmlrows.Append($"<tr><td style=""font-weight:bold;"">Programmfunktion:</td><td>{If(title.Length = 0, STR_UNKNOWN, title)}</td></tr>")

            ' Passing True requests file and line information, which is only available when
            ' symbols exist for the frames.
            Dim stack As New StackTrace(ex, True)
            ' Real frames take precedence; the tab-separated "ErrorObject: " fields are used only
            ' when the exception has no frames.
            If (stack.FrameCount > 0) OrElse (Not ex.StackTrace Is Nothing AndAlso ex.StackTrace.StartsWith("ErrorObject: ")) Then

                Dim stackdetail As String() = ex.StackTrace.Split(vbTab)

                Dim fn As String = String.Empty
                If stack.FrameCount > 0 Then

                    ' Source file names of the frames, without extension, are joined with ", ";
                    ' frames without file information are skipped.
                    For Each sf As StackFrame In stack.GetFrames()
                        If (Not String.IsNullOrEmpty(sf.GetFileName())) Then
                            fn &= $"{If(fn.Length > 0, ", ", "")}{Path.GetFileNameWithoutExtension(sf.GetFileName())}"
                        End If
                    Next
                ElseIf (ex.StackTrace.StartsWith("ErrorObject: ") AndAlso stackdetail.Length > 2) Then
                    fn = stackdetail(2)
                End If
                tablegrp.Rows.Add(CreateTableRow("Objektname:", fn, htmlrows))

                Dim methodnames As String = String.Empty
                If stack.FrameCount > 0 Then
                    ' Method names are collected in frame order, skipping frames whose module
                    ' scope is the core runtime library.
                    For Each sf As StackFrame In stack.GetFrames()
                        If (Not String.IsNullOrEmpty(sf.GetMethod().Name)) Then
                            If Not sf.GetMethod().Module Is Nothing Then
                                If Not sf.GetMethod().Module.ScopeName.Equals("CommonLanguageRuntimeLibrary") Then
                                    methodnames &= $"{If(methodnames.Length > 0, ", ", "")}{sf.GetMethod().Name}"
                                End If
                            End If
                        End If
                    Next
                ElseIf (ex.StackTrace.StartsWith("ErrorObject: ") AndAlso stackdetail.Length > 3) Then
                    methodnames = stackdetail(3)
                End If
                tablegrp.Rows.Add(CreateTableRow("Funktion:", methodnames, htmlrows))

                Dim linenos As String = String.Empty
                If stack.FrameCount > 0 Then
                    ' Only positive line numbers are kept; without symbols all are 0, so the cell
                    ' shows the unknown placeholder.
                    For Each sf As StackFrame In stack.GetFrames()
                        If (sf.GetFileLineNumber() > 0) Then
                            linenos &= $"{If(linenos.Length > 0, ", ", "")}{sf.GetFileLineNumber().ToString()}"
                        End If
                    Next
                ElseIf (ex.StackTrace.StartsWith("ErrorObject: ") AndAlso stackdetail.Length > 4) Then
                    linenos = stackdetail(4)
                End If
                tablegrp.Rows.Add(CreateTableRow("Zeile:", linenos, htmlrows))

            ElseIf (Not ex.StackTrace Is Nothing) Then
                tablegrp.Rows.Add(CreateTableRow("Details:", ex.StackTrace, htmlrows))
            End If

            htmlrows.Append("<tbody></table><div><p>Wir bitten um Prüfung dieser Problembeschreibung.</br></p></div><div><p>Mit freundlichen Grüßen</br></p></div></body></html>")
            _HtmlBody = htmlrows.ToString()

            Dim flowdoc As New FlowDocument() With {.PagePadding = New Thickness(0)}
            flowdoc.Blocks.Add(detailstable)
            ' The table is embedded as an inline of the details text through a scroll viewer with
            ' its vertical scroll bar disabled.
            Dim fdvs As New FlowDocumentScrollViewer() With {.Document = flowdoc, .VerticalScrollBarVisibility = ScrollBarVisibility.Disabled}
            win.DetailsText.Inlines.Add(fdvs)

            Try
                ' A failed write is ignored; the dialog still opens, and the send step only
                ' attaches the file if it exists.
                File.WriteAllText(_AttachmentFile, ex.ToString())
            Catch
                '...never mind
            End Try

            '...rename buttons after content switch to disabled state and change to darker theme
            If theme.Equals(DialogThemes.Mobile) Then win.setDarkTheme()

            ' Handlers are attached right before ShowDialog and removed after it returns, so the
            ' shared methods stay bound only while this window is open.
            AddHandler win.Loaded, AddressOf OnWindowLoaded
            AddHandler win.btnDetails.Click, AddressOf OnButtonSendClicked

            _ButtonClicked = DialogButtons.OK
            ' The retry handler is wired only when the Retry flag is set in
            ' SharedProperties.Buttons; the same test decides the removal below.
            If (SharedProperties.Buttons And DialogButtons.Retry) = DialogButtons.Retry Then AddHandler win.btnRetry.Click, AddressOf OnRetryClicked

            ' A True result after Retry gives Retry, and a True result otherwise gives OK; a False
            ' or missing result gives Cancel.
            result = If(win.ShowDialog().GetValueOrDefault(), _ButtonClicked, DialogButtons.Cancel)

            If (SharedProperties.Buttons And DialogButtons.Retry) = DialogButtons.Retry Then RemoveHandler win.btnRetry.Click, AddressOf OnRetryClicked
            RemoveHandler win.btnDetails.Click, AddressOf OnButtonSendClicked
            RemoveHandler win.Loaded, AddressOf OnWindowLoaded
        End Using

        '...reset properties to defaults for each call
        SharedProperties.ResetDefaults()
        ' Besides the general reset, attachment and recipient are cleared so a later send does not
        ' reuse them.
        SharedProperties.AttachmentFile = String.Empty
        SharedProperties.Recipient = String.Empty

        Return result
    End Function


    Private Shared Sub OnRetryClicked(sender As Object, e As RoutedEventArgs)
        _ButtonClicked = DialogButtons.Retry
    End Sub

    Private Shared Sub OnWindowLoaded(sender As Object, e As RoutedEventArgs)
        ' The native handle comes from the HwndSource hosting the loaded window.
        _DialogHandle = CType(PresentationSource.FromVisual(sender), HwndSource).Handle
    End Sub

    Private Shared Sub OnButtonSendClicked(sender As Object, e As RoutedEventArgs)
        ' Sending only happens when the button's tooltip or content equals "Senden"; any other
        ' click on the details button does nothing here.
        If (Object.Equals(CType(sender, Button).ToolTip, "Senden") OrElse Object.Equals(CType(sender, Button).Content, "Senden")) Then
            Dim kdnr As Integer = 0
            Dim kdsw As Integer = 0
            ' The customer number outputs are filled through the call's ByRef arguments. In the
            ' subject the second part keeps the last two digits, so 1234 shows as "34" and 7 as
            ' "07".
            RARuntime.Instance.RAErzeuge_KdNr(RARuntime.Instance.RADat(199), "", "", kdnr, kdsw)
            SendAsEMail($"Falkwerk Ausnahme zur Lizenznummer {kdnr.ToString()}/{(kdsw Mod 100).ToString("00")}", "Sehr geehrte Damen und Herren," & vbCrLf & vbCrLf & "bei der Ausführung der Anwendung Falkwerk ist ein Problem gem. Anhang aufgetreten.", _AttachmentFile)
        End If
    End Sub

    ''' <summary>
    ''' The mail library is loaded by file path, first from the program directory and then next to
    ''' the executing assembly, and driven entirely by reflection through the EMail type and its
    ''' nested MAIL_KOMPONENTE type.
    ''' </summary>
    Private Shared Sub SendAsEMail(subject As String, body As String, attachment As String)
        Try
            Dim outputdll As String = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "talrevik.central.generic.output.dll")

            If Not File.Exists(outputdll) Then outputdll = Path.Combine(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath), "talrevik.central.generic.output.dll")

            Dim assm = System.Reflection.Assembly.LoadFile(outputdll)

            Dim emailtype As Type = assm.GetType("galvolin.common.out.EMail")
            Dim mailcompt As Type = assm.GetType("galvolin.common.out.EMail+MAIL_KOMPONENTE")
            Dim flds() As FieldInfo = mailcompt.GetFields()

            ' If the component field is not found by name, or the constructor taking that type is
            ' missing, nothing is sent and no message appears.
            Dim fld As FieldInfo = flds.Where(Function(x) x.Name.Equals("OUTLOOK")).FirstOrDefault()

            If (Not fld Is Nothing) Then
                Dim ctor As ConstructorInfo = emailtype.GetConstructor(New Type() {mailcompt})
                If Not ctor Is Nothing Then

                    ' The field value is read as a static field and passed to the constructor.
                    Dim emailobj As Object = ctor.Invoke(New Object() {fld.GetValue(mailcompt)})

                    ' A file named in SharedProperties overrides the passed attachment, but it is
                    ' still attached only when the attachment argument is non-empty.
                    If SharedProperties.AttachmentFile.Length > 0 Then
                        If attachment.Length > 0 AndAlso File.Exists(SharedProperties.AttachmentFile) Then
                            emailtype.GetMethod("AddAttachment").Invoke(emailobj, New Object() {SharedProperties.AttachmentFile})
                        End If
                    Else
                        If attachment.Length > 0 AndAlso File.Exists(_AttachmentFile) Then
                            emailtype.GetMethod("AddAttachment").Invoke(emailobj, New Object() {attachment})
                        End If
                    End If

                    ' Logon gets the dialog handle and empty credentials; recipients, the popup
                    ' and Logoff follow only when it returns True.
                    If CType(emailtype.GetMethod("Logon").Invoke(emailobj, New Object() {_DialogHandle, String.Empty, String.Empty}), Boolean) Then

                        ' The recipient from SharedProperties wins; otherwise a fixed support
                        ' address is used.
                        If SharedProperties.Recipient.Length > 0 Then
                            emailtype.GetMethod("AddRecipientTo").Invoke(emailobj, New Object() {SharedProperties.Recipient})
                        Else
                            emailtype.GetMethod("AddRecipientTo").Invoke(emailobj, New Object() {"support@falkwerk.example"})
                        End If

                        ' The HTML report built by Show is the body; the mail is presented in a
                        ' popup rather than sent directly.
                        emailtype.GetMethod("SendMailPopup").Invoke(emailobj, New Object() {subject, _HtmlBody})

                        emailtype.GetMethod("Logoff").Invoke(emailobj, Nothing)

                    End If
                End If
            End If

        Catch exc As Exception
            ' Any failure while loading or calling the mail library is shown to the user as a
            ' message box.
            MessageBox.Show(exc.ToString(), "Export per Mail", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.[Error])
        Finally
            Try
                ' Only the attachment argument, the temp report, is deleted, never a file named in
                ' SharedProperties; I/O errors on deletion are ignored.
                If (attachment.Length > 0) Then File.Delete(attachment)
            Catch e As IOException
                '...ignore
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds one two-cell row with a bold caption and appends the same pair to the HTML builder.
    ''' An empty text becomes the unknown placeholder, and text must not be Nothing.
    ''' </summary>
    Private Shared Function CreateTableRow(caption As String, text As String, ByRef htmlrow As StringBuilder) As System.Windows.Documents.TableRow
        Dim row As New System.Windows.Documents.TableRow()
        Dim para As New Paragraph()

        para.Inlines.Add(New Run() With {.Text = caption, .FontWeight = FontWeights.Bold})
        row.Cells.Add(New TableCell(para))

        Dim para2 As New Paragraph() With {.TextAlignment = TextAlignment.Left}
        para2.Inlines.Add(New Run() With {.Text = If(text.Length = 0, STR_UNKNOWN, text)})
        row.Cells.Add(New TableCell(para2))

        '...html version of table
        htmlrow.Append($"<tr><td style=""font-weight:bold;"">{caption}</td><td>{If(text.Length = 0, STR_UNKNOWN, text)}</td></tr>")

        Return row
    End Function
End Class
