' Shows a hint in a modal dialog, or passes it to an asynchronous display path, unless stored
' settings say the hint should be suppressed. Callers pass the text and a show key. Switches
' appended to the key are cut off and stored in SharedProperties, which the suppression checks and
' ShowIntern read, and which are reset before Show returns. Suppression draws on a per-key INI
' flag with an optional re-show interval, a legacy flag held in another INI or in the registry, a
' per-user temp file of keys shown for the running host process, a daily-tip stamp and log, a
' month rule for FAQ hints, and admin workstations. ShowIntern chooses how to render the text,
' shows the dialog, records the user's choice in the profile, and routes link clicks through
' OnLinkClicked.
Imports Selvolio.Shared.View
Imports System.IO
Imports galvolin.common.ramain
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports System.Management

Public Class HintDialog
    Private Const DEFAULT_TITLE As String = "SELVOLIO Hinweis"
    Private Const DEFAULT_IMAGE As String = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/lightbulb_on64.png"
    Private Const DARK_IMAGE As String = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/lightbulb_on64.png"
    ''' <summary>
    ''' Raised by OnLinkClicked for links it does not handle itself. Because the event is Shared, a
    ''' subscriber stays attached across every dialog until it removes its own handler.
    ''' </summary>
    Public Shared Event LinkClicked(href As String)

    ''' <summary>
    ''' Passing an empty title and key means the default title is applied and every key-based
    ''' suppression check is skipped.
    ''' </summary>
    Public Shared Function Show(text As String) As DialogButtons
        Return Show(text, String.Empty, String.Empty, SharedProperties.Theme)
    End Function

    Public Shared Function Show(text As String, showkey As String) As DialogButtons
        Return Show(text, String.Empty, showkey)
    End Function

    Public Shared Function Show(text As String, title As String, showkey As String) As DialogButtons
        Return Show(text, title, showkey, SharedProperties.Theme)
    End Function

    ''' <summary>
    ''' The key is parsed from its end toward its start. Each switch is found with IndexOf, and the
    ''' key is cut at that position, so everything after the switch is dropped. Switches must
    ''' therefore be appended in the reverse of the order they are tested. With "tip1 /img:x /tm",
    ''' the " /tm" step leaves "tip1 /img:x" and the image step then reads "x". With "tip1 /tm
    ''' /img:x", the first cut would also remove "/img:x".
    ''' </summary>
    Public Shared Function Show(text As String, title As String, showkey As String, theme As DialogThemes) As DialogButtons
        Dim result As DialogButtons = DialogButtons.Cancel
        If showkey.Contains(" /tm") Then
            SharedProperties.Topmost = True
            showkey = showkey.Substring(0, showkey.IndexOf(" /tm"))
        End If
        If showkey.Contains(" /foo:") Then
            SharedProperties.FooterText = showkey.Substring(showkey.IndexOf(" /foo:") + " /foo:".Length)
            showkey = showkey.Substring(0, showkey.IndexOf(" /foo:"))
        End If
        If showkey.Contains(" /cbt:") Then
            SharedProperties.CheckboxText = showkey.Substring(showkey.IndexOf(" /cbt:") + " /cbt:".Length)
            showkey = showkey.Substring(0, showkey.IndexOf(" /cbt:"))
        End If
        If showkey.Contains(" /ivl:") Then
            ' The interval is a number followed by a unit letter, for example "3d". It is
            ' interpreted in DoNotShowAgain and after the dialog closes in ShowIntern.
            SharedProperties.IgnoreDoNotShowInterval = showkey.Substring(showkey.IndexOf(" /ivl:") + " /ivl:".Length)
            showkey = showkey.Substring(0, showkey.IndexOf(" /ivl:"))
        End If
        If showkey.Contains(" /linf:") Then
            SharedProperties.LinkInfoText = showkey.Substring(showkey.IndexOf(" /linf:") + " /linf:".Length)
            showkey = showkey.Substring(0, showkey.IndexOf(" /linf:"))
        End If
        If showkey.Contains(" /obs:") Then
            ' Expects exactly file|section|entry. Any other part count leaves the legacy settings
            ' unset, but the switch is still stripped from the key.
            Dim val() As String = showkey.Substring(showkey.IndexOf(" /obs:") + " /obs:".Length).Split("|"c)
            If val.Length = 3 Then
                SharedProperties.ObsoleteIniFile = val(0)
                SharedProperties.ObsoleteIniSection = val(1)
                SharedProperties.ObsoleteIniEntry = val(2)
            End If
            showkey = showkey.Substring(0, showkey.IndexOf(" /obs:"))
        End If
        If showkey.Contains(" /img:") Then
            SharedProperties.ImageSource = showkey.Substring(showkey.IndexOf(" /img:") + " /img:".Length)
            showkey = showkey.Substring(0, showkey.IndexOf(" /img:"))
        End If
        If showkey.Contains(" /exlnk") Then
            SharedProperties.ExecuteHyperlinks = True
            showkey = showkey.Substring(0, showkey.IndexOf(" /exlnk"))
        End If
        If title.Trim.Length = 0 Then
            title = DEFAULT_TITLE
        End If
        ' Titles containing this text are treated as daily tips, and at most one is meant per day.
        ' A tip is skipped when the stored Daystamp already equals CurrentDay, or when its key is
        ' already in the daily-tip log.
        If showkey.Length > 0 AndAlso title.ToLower.Contains("wussten sie schon") Then
            If CurrentDay.ToString("dd.MM.yyyy").Equals(RARuntime.Instance.RAGetProfile("DailyTip", "Daystamp", "", SharedProperties.IniFile)) OrElse GetDailyTipKeys.Contains(showkey) Then
                result = DialogButtons.OK
                SharedProperties.ResetDefaults()
                Return result
            End If
        End If
        If showkey.Length > 0 Then
            ' OrElse stops at the first check that suppresses the hint. Inside, And does not
            ' short-circuit, so IsSessionShown runs, and writes the session file, whenever
            ' DoNotShowAgain is False, even if the async flag then cancels its result.
            If DoNotShowAgain(showkey) OrElse (IsSessionShown(showkey) And Not [Async].IsAsyncShown) OrElse IsElapsedShown() OrElse IsAdminAP() Then
                result = DialogButtons.OK
                SharedProperties.ResetDefaults()
                Return result
            End If
        End If
        ' The async path returns Default rather than OK or Cancel, because no answer exists yet
        ' when Show returns.
        If SharedProperties.ShowAsync OrElse ([Async].IsAsyncDPI And Not [Async].IsAsyncShown) Then
            Dim asyncDialog As [Async] = New [Async]()
            ' Current SharedProperties values are turned back into switches because ResetDefaults
            ' clears them below. They are appended in exactly the reverse of the parse order
            ' above, so the receiving side can strip them the same way.
            asyncDialog.ShowAsync(text, title, showkey & If(SharedProperties.ImageSource.Trim.Length > 0, " /img:" & SharedProperties.ImageSource.Trim, String.Empty) &
                If(SharedProperties.ObsoleteIniFile.Trim.Length > 0, " /obs:" & String.Join("|", SharedProperties.ObsoleteIniFile, SharedProperties.ObsoleteIniSection, SharedProperties.ObsoleteIniEntry), String.Empty) &
                If(SharedProperties.LinkInfoText.Trim.Length > 0, " /linf:" & SharedProperties.LinkInfoText.Trim, String.Empty) & If(SharedProperties.ExecuteHyperlinks, " /exlnk", String.Empty) &
                If(SharedProperties.IgnoreDoNotShowInterval.Trim.Length > 0, " /ivl:" & SharedProperties.IgnoreDoNotShowInterval.Trim, String.Empty) &
                If(SharedProperties.CheckboxText.Trim.Length > 0, " /cbt:" & SharedProperties.CheckboxText.Trim, String.Empty) &
                If(SharedProperties.FooterText.Trim.Length > 0, " /foo:" & SharedProperties.FooterText.Trim, String.Empty) &
                If(SharedProperties.Topmost, " /tm", String.Empty), False)
            result = DialogButtons.Default
        Else
            ' ShowIntern catches its own exceptions, so the resolve handler is removed again after
            ' it returns.
            AssemblyResolver.Instance.AddResolveHandler()
            result = ShowIntern(text, title, showkey, theme)
            AssemblyResolver.Instance.RemoveResolveHandler()
        End If
        ' Every return path in Show calls ResetDefaults, so switch values from one call never
        ' reach the next.
        SharedProperties.ResetDefaults()
        Return result
    End Function

    ''' <summary>
    ''' Today is shifted by the INI offset, which defaults to 0. With an offset of 1, CurrentDay is
    ''' tomorrow, so a tip stamped today no longer matches and another tip may show.
    ''' </summary>
    Private Shared ReadOnly Property CurrentDay As DateTime
        Get
            Dim offset As Integer = RARuntime.Instance.RAGetProfileInteger("DailyTip", "DaystampOffset", 0, SharedProperties.IniFile)
            Return DateTime.Today.AddDays(offset)
        End Get
    End Property

    Private Shared Function IsAdminAP() As Boolean
        Return RARuntime.Instance.RAPlatz.IsAdminWorkStation
    End Function

    Private Shared Function IsDirektVersion() As Boolean
        Return RARuntime.Instance.RAPlatz.IsvVersion
    End Function

    Private Shared Function ShowIntern(text As String, title As String, showkey As String, theme As DialogThemes) As DialogButtons
        Dim result As DialogButtons = DialogButtons.Cancel
        Dim isHtml As Boolean = text.ToLower.StartsWith("<html>")
        ' Any ".pdf" counts as a file, even an http address. Because the isFile branch is tested
        ' before isInternetPage below, such text goes through the file-copy path.
        Dim isFile As Boolean = (text.ToLower.EndsWith(".htm") AndAlso Not text.ToLower.StartsWith("http")) OrElse (text.ToLower.EndsWith(".pdf"))
        ' A title with this prefix sends a file to the PDF display and keeps the browser hidden.
        Dim isFileForm As Boolean = title.StartsWith("Elektronische Eingangsrechnung -")
        Dim isInternetPage As Boolean = text.ToLower.StartsWith("http")
        Dim isContentPage As Boolean = text.ToLower.StartsWith("content:")
        ' Both constants hold the same URI, so the theme does not change the starting image. An
        ' ImageSource switch replaces it with Resources/<name>64.png; for example, "ratube" gives
        ' ".../ratube64.png".
        Dim imagesource As String = If(theme.Equals(DialogThemes.Mobile), DEFAULT_IMAGE, DARK_IMAGE)
        If SharedProperties.ImageSource.Trim.Length > 0 Then
            imagesource = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.ImageSource & "64.png"
        End If
        Try
            Using dialog As DialogWindow = New DialogWindow()
                dialog.Title = title
                dialog.MainImage.Source = CType(New ImageSourceConverter().ConvertFromString(imagesource), ImageSource)
                ' Override names containing "ratube" get a fixed 1280x720 window that can be
                ' resized.
                If imagesource.ToLower.Contains("ratube") Then
                    dialog.Width = 1280
                    dialog.Height = 720
                    dialog.ResizeMode = System.Windows.ResizeMode.CanResize
                Else
                    ' Without an override the image equals DEFAULT_IMAGE. In that case the left
                    ' column is given the right column's width, the image is hidden, and the image
                    ' is used as the window icon instead.
                    If imagesource.Equals(DEFAULT_IMAGE) Then
                        dialog.colLeft.Width = dialog.colRight.Width
                        dialog.MainImage.Visibility = Visibility.Collapsed
                        dialog.Icon = dialog.MainImage.Source
                    End If
                End If
                ' When this runtime setting contains "I", the OK button's content is switched by
                ' Common.SwitchButtonContent.
                If RARuntime.Instance.RADat(249).Contains("I") Then
                    Common.SwitchButtonContent(New System.Windows.Controls.Button() {dialog.btnOK}, False)
                End If
                ' "content:intro" maps to the embedded resource Contents/intro.html. isHtml is set
                ' so that the browser becomes visible. When no stream is returned, nothing is
                ' navigated.
                If isContentPage Then
                    isHtml = True
                    Dim stream As System.Windows.Resources.StreamResourceInfo =
                        System.Windows.Application.GetResourceStream(
                            New Uri("pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Contents/" & text.Substring("content:".Length) & ".html",
                                    UriKind.RelativeOrAbsolute))
                    If stream IsNot Nothing Then
                        dialog.DisplayHtml.NavigateToStream(stream.Stream)
                    End If
                Else
                    If isHtml Then
                        ' Style is applied first, then characters above 127 are encoded, because
                        ' NavigateToString is given the result. FAQ hints also keep the final HTML
                        ' in WebbrowserContent.
                        Dim htmlcontent As String = HTMLEncodeSpecialChars(StringExtensions.applyStyle(text))
                        dialog.DisplayHtml.NavigateToString(htmlcontent)
                        If SharedProperties.SpecialType.ToLower.Equals("faq") Then
                            dialog.WebbrowserContent = htmlcontent
                        End If
                        AddHandler dialog.LinkClicked, AddressOf OnLinkClicked
                    Else
                        If isFile Then
                            Try
                                ' Copies go into the user's roaming AppData folder under the same
                                ' file name, and any existing copy is overwritten.
                                Dim target As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), Path.GetFileName(text))
                                Dim dir As IO.DirectoryInfo = New IO.DirectoryInfo(text)
                                ' A full path that starts with two separators, such as
                                ' "\\server\share\a.htm", is a UNC path and is copied locally.
                                ' Paths on a mapped network drive are copied too. Paths on local
                                ' drives are used in place.
                                If dir.FullName.StartsWith(String.Empty.PadLeft(2, Path.DirectorySeparatorChar)) Then
                                    File.Copy(text, target, True)
                                    text = target
                                Else
                                    Dim drive As DriveInfo = New System.IO.DriveInfo(System.IO.Path.GetPathRoot(dir.FullName))
                                    If drive.DriveType = DriveType.Network Then
                                        File.Copy(text, target, True)
                                        text = target
                                    End If
                                End If
                                If isFileForm Then
                                    dialog.DisplayPdf = text
                                Else
                                    dialog.DisplayHtml.Navigate(New Uri("file://" & text.Replace("\", "/")))
                                    AddHandler dialog.LinkClicked, AddressOf OnLinkClicked
                                End If
                            Catch ex As Exception
                                ' After the error dialog, execution continues and the hint dialog
                                ' is still shown with whatever content was set.
                                SharedProperties.ResetDefaults()
                                ErrorDialog.Show("Html-Hinweis anzeigen", ex, "Fehler", "Dateipfad " & text & " prüfen")
                            End Try
                        Else
                            If isInternetPage Then
                                dialog.DisplayHtml.Navigate(New Uri(text))
                                AddHandler dialog.LinkClicked, AddressOf OnLinkClicked
                            Else
                                dialog.MainText.Text = text
                            End If
                        End If
                    End If
                End If
                ' A file-form PDF keeps the browser hidden even though isFile is set, because its
                ' content goes to DisplayPdf.
                dialog.DisplayHtml.Visibility = If((isHtml Or isFile Or isInternetPage) And Not isFileForm, Visibility.Visible, Visibility.Hidden)
                dialog.MainText.Visibility = If(isHtml Or isFile Or isInternetPage, Visibility.Hidden, Visibility.Visible)
                ' File content fills the primary screen from the top-left corner. Other content
                ' uses the stored position, but only when both coordinates are set.
                If isFile Then
                    dialog.MaxHeight = Integer.MaxValue
                    dialog.MaxWidth = Integer.MaxValue
                    dialog.Left = 0.0
                    dialog.Top = 0.0
                    dialog.Width = System.Windows.SystemParameters.FullPrimaryScreenWidth
                    dialog.Height = System.Windows.SystemParameters.FullPrimaryScreenHeight
                Else
                    ' Equals is used because NaN = NaN is False, while
                    ' Double.NaN.Equals(Double.NaN) is True. This lets a NaN coordinate be
                    ' detected.
                    If Not (SharedProperties.Left.Equals(Double.NaN) Or SharedProperties.Top.Equals(Double.NaN)) Then
                        dialog.WindowStartupLocation = System.Windows.WindowStartupLocation.Manual
                        dialog.Left = SharedProperties.Left
                        dialog.Top = SharedProperties.Top
                    End If
                End If
                ' Without checkbox text, keyed hints get the do-not-show button, and the cancel
                ' column takes the accept column's width. With checkbox text, the checkbox is
                ' shown instead and carries that text.
                If String.IsNullOrEmpty(SharedProperties.CheckboxText) Then
                    dialog.btnDoNotShow.Visibility = If(showkey.Trim.Length > 0, Visibility.Visible, Visibility.Hidden)
                    If showkey.Trim.Length > 0 Then
                        dialog.CancelColumn.Width = dialog.AcceptColumn.Width
                    End If
                Else
                    dialog.chkDoNotShow.Visibility = If(showkey.Trim.Length > 0, Visibility.Visible, Visibility.Hidden)
                End If
                If SharedProperties.CheckboxText.Length > 0 Then
                    dialog.CheckboxText.Text = SharedProperties.CheckboxText
                End If
                If theme.Equals(DialogThemes.Mobile) Then
                    dialog.setDarkTheme()
                End If
                ' Sets Silent on the browser's underlying ActiveX object through its private
                ' field, which suppresses the browser's own dialog boxes. Any reflection failure
                ' is ignored.
                If isInternetPage OrElse text.ToLower.EndsWith(".pdf") Then
                    Try
                        Dim x As Object = GetType(System.Windows.Controls.WebBrowser).GetField("_axIWebBrowser2", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog.DisplayHtml)
                        x.GetType().InvokeMember("Silent", BindingFlags.SetProperty, Nothing, x, New Object() {True})
                    Catch
                    End Try
                End If

                dialog.Topmost = True
                ' A closed window with no True result counts as Cancel.
                result = If(dialog.ShowDialog().GetValueOrDefault(), DialogButtons.OK, DialogButtons.Cancel)
                ' The do-not-show choice is stored only when the result's numeric value is
                ' nonzero.
                If result <> 0 Then
                    If showkey.Length > 0 Then
                        If dialog.chkDoNotShow.IsChecked.GetValueOrDefault() Then
                            ' Replace changes every dot in the INI file name. For example,
                            ' "user.ini" becomes "user-mbox.ini" on a mobile box, the same file
                            ' DoNotShowAgain reads as a fallback.
                            RARuntime.Instance.RAPutProfileBoolean("Hinweis", showkey, True, If(RARuntime.Instance.RAPlatz.IsMobileBox, SharedProperties.IniFile.Replace(".", "-mbox."), SharedProperties.IniFile))
                            Dim ivl As String = SharedProperties.IgnoreDoNotShowInterval.Trim
                            ' The last character is the unit and the rest is the count. "3d" gives
                            ' value "3" and unit "d", so a re-show time three days from now is
                            ' written in sortable "s" format. An unknown unit leaves wait at
                            ' MinValue and nothing is written. A non-numeric count throws, which
                            ' the outer Catch swallows, returning the result already set.
                            If ivl.Length > 1 Then
                                Dim value, remain As String
                                Dim wait As DateTime = DateTime.MinValue
                                remain = ivl.Substring(ivl.Length - 1, 1)
                                value = ivl.Substring(0, ivl.Length - 1)
                                Select Case remain
                                    Case "m"
                                        wait = DateTime.Now.AddMinutes(Integer.Parse(value))
                                    Case "h"
                                        wait = DateTime.Now.AddHours(Integer.Parse(value))
                                    Case "d"
                                        wait = DateTime.Now.AddDays(Integer.Parse(value))
                                    Case "M"
                                        wait = DateTime.Now.AddMonths(Integer.Parse(value))
                                End Select
                                If wait > DateTime.MinValue Then
                                    RARuntime.Instance.RAPutProfile("Wiedervorlage", showkey, wait.ToString("s"), SharedProperties.IniFile)
                                End If
                            End If
                        End If
                    End If
                End If
                ' The daily-tip stamp and log entry are written whichever button closed the
                ' dialog, so the tip is not offered again that day.
                If showkey.Length > 0 AndAlso title.ToLower.Contains("wussten sie schon") Then
                    RARuntime.Instance.RAPutProfile("DailyTip", "Daystamp", CurrentDay.ToString("dd.MM.yyyy"), SharedProperties.IniFile)
                    SetDailyTipKey(showkey)
                End If
                If isHtml OrElse isFile Then
                    RemoveHandler dialog.LinkClicked, AddressOf OnLinkClicked
                End If
            End Using
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Once the log holds more than 30 keys, it is deleted before appending, so it restarts with
    ''' just the new key. All errors are ignored.
    ''' </summary>
    Private Shared Sub SetDailyTipKey(showkey As String)
        Try
            If GetDailyTipKeys().Length > 30 Then
                ClearDailyTipKeys()
            End If
            File.AppendAllLines(_logfile, New String() {showkey}, System.Text.Encoding.UTF8)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A missing or unreadable log yields an empty array, so no key counts as logged.
    ''' </summary>
    Private Shared Function GetDailyTipKeys() As String()
        Dim keys As String() = {}
        If File.Exists(_logfile) Then
            Try
                keys = File.ReadAllLines(_logfile, System.Text.Encoding.UTF8)
            Catch

            End Try
        End If
        Return keys
    End Function

    Private Shared Sub ClearDailyTipKeys()
        Try
            If File.Exists(_logfile) Then File.Delete(_logfile)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Each UTF-16 code unit above 127 becomes a numeric entity; for example, "ä" (228) becomes
    ''' "&amp;#228;". Characters outside the Basic Multilingual Plane are written as two separate
    ''' surrogate entities.
    ''' </summary>
    Private Shared Function HTMLEncodeSpecialChars(ByVal text As String) As String
        Dim sb As New StringBuilder()
        For Each c As Char In text
            If Convert.ToInt32(c) > 127 Then
                sb.Append(String.Format("&#{0};", Convert.ToInt32(c)))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns True when the hint must be skipped. The main INI is checked first, and the
    ''' mobile-box INI only when that check finds nothing.
    ''' </summary>
    Private Shared Function DoNotShowAgain(showkey As String) As Boolean
        Dim result As Boolean = RARuntime.Instance.RAGetProfileBoolean("Hinweis", showkey, False, SharedProperties.IniFile)
        If RARuntime.Instance.RAPlatz.IsMobileBox And result = False Then
            result = RARuntime.Instance.RAGetProfileBoolean("Hinweis", showkey, False, SharedProperties.IniFile.Replace(".", "-mbox."))
        End If
        Dim time As DateTime = Nothing
        ' The stored re-show time is used only when the current call passed an interval switch. A
        ' time in the future keeps the hint suppressed; a past time returns False, so the hint
        ' shows again while the INI flag stays set. A value that fails to parse leaves the flag's
        ' result unchanged.
        If result AndAlso SharedProperties.IgnoreDoNotShowInterval.Trim.Length > 1 Then
            Dim val As String = RARuntime.Instance.RAGetProfile("Wiedervorlage", showkey, String.Empty, SharedProperties.IniFile)
            If Not String.IsNullOrEmpty(val) Then
                If DateTime.TryParse(val, time) Then
                    result = time > DateTime.Now
                End If
            End If
        End If
        ' The legacy source is consulted only when nothing suppressed the hint so far, and only
        ' when all three legacy parts are set.
        If result = False AndAlso SharedProperties.ObsoleteIniFile.Length > 0 AndAlso SharedProperties.ObsoleteIniSection.Length > 0 AndAlso SharedProperties.ObsoleteIniEntry.Length > 0 Then
            ' A legacy file named "registry" means a registry value is read instead, and any
            ' nonzero value counts as suppressed.
            If SharedProperties.ObsoleteIniFile.ToLower.Equals("registry") Then
                Dim reg As RAclsRegistry = New RAclsRegistry()
                Dim obs_entry As Integer = 0
                reg.Company = "SELVOLIO"
                reg.ProductName = "SELVOLIO"
                reg.QueryUserInformationLong(SharedProperties.ObsoleteIniSection, SharedProperties.ObsoleteIniEntry, obs_entry)
                result = Not obs_entry = 0
            Else
                result = RARuntime.Instance.RAGetProfileBoolean(SharedProperties.ObsoleteIniSection, SharedProperties.ObsoleteIniEntry, False, SharedProperties.ObsoleteIniFile)
            End If
            ' A legacy hit is copied into the normal flag, so later calls are settled by the first
            ' check.
            If result Then
                RARuntime.Instance.RAPutProfileBoolean("Hinweis", showkey, True, If(RARuntime.Instance.RAPlatz.IsMobileBox, SharedProperties.IniFile.Replace(".", "-mbox."), SharedProperties.IniFile))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' The per-user file has a first line "procid=&lt;pid&gt;", followed by "key=&lt;key&gt;" lines
    ''' separated by blank lines. A trailing "*" marks a key recorded while muted. A hint counts as
    ''' shown when its unstarred key is recorded for the running host process.
    ''' </summary>
    Private Shared Function IsSessionShown(key As String) As Boolean
        Dim result As Boolean = False
        Try
            If key.Trim.Length > 0 Then
                Dim filename As String
                Dim muted As Boolean
                Dim hint_time As DateTime
                Dim searchProcess As ManagementObjectSearcher
                Dim queryCollection As ManagementObjectCollection
                Dim searchPid As UInt32

                filename = Path.Combine(Path.GetTempPath, "HintSession" & RARuntime.Instance.RABenutzer.lNummer.ToString & ".txt")
                muted = False
                ' Muted means another hint stamped Dialog.ini less than 7.5 seconds ago. FAQ and
                ' prio1 hints are never muted.
                If Not SharedProperties.SpecialType.ToLower.Equals("faq") AndAlso Not SharedProperties.SpecialType.ToLower.Equals("prio1") AndAlso
                        DateTime.TryParse(RARuntime.Instance.RAGetProfile("System", "Timestamp", String.Empty, "Dialog.ini"), hint_time) AndAlso hint_time.AddSeconds(7.5) > DateTime.Now Then
                    muted = True
                End If
                ' When this runtime setting contains "log", each check is appended to a per-user
                ' log, together with the key, the entry assembly name and the muted state.
                If RARuntime.Instance.RADat(274).Contains("log") Then
                    Dim logfile As String = Path.Combine(Path.GetTempPath, "HintLog" & RARuntime.Instance.RABenutzer.lNummer.ToString & ".txt")
                    File.AppendAllLines(logfile, {DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss.fff") & New String("."c, 10) & key & New String("."c, 10) & If(Assembly.GetEntryAssembly Is Nothing, String.Empty, Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly.CodeBase)),
                                                  "    " & muted.ToString})
                End If

                ' The body runs once for each running process with the fixed name, each time
                ' against the same file. With no such process, nothing is recorded and the result
                ' stays False.
                searchProcess = New ManagementObjectSearcher("select ProcessId from Win32_Process where Name='32ra.exe'")
                queryCollection = searchProcess.Get()
                For Each moProcess As ManagementObject In queryCollection
                    searchPid = CType(moProcess("ProcessId"), UInt32)
                    Dim printhints As String() = {}
                    If File.Exists(filename) Then
                        printhints = File.ReadAllLines(filename, System.Text.Encoding.Default)

                        ' The file belongs to an earlier host process. Only starred keys are
                        ' carried over. Reading backwards, each starred key starts a block, and
                        ' earlier key lines are kept until a non-key line. For example, [procid=5,
                        ' "", key=a, "", key=b, key=c*] becomes [procid=<new>, key=b, key=c*, ""].
                        If printhints.Length > 0 AndAlso Not printhints.First.Equals("procid=" & searchPid.ToString) Then
                            If printhints.Where(Function(x As String) x.StartsWith("key=") AndAlso x.EndsWith("*")).Any Then
                                Dim reset As List(Of String) = New List(Of String)
                                Dim startread As Boolean = False
                                For index As Integer = printhints.Length - 1 To 0 Step -1
                                    If printhints(index).StartsWith("key=") AndAlso printhints(index).EndsWith("*") Then
                                        If Not startread Then reset.Insert(0, String.Empty)
                                        reset.Insert(0, printhints(index))
                                        startread = True
                                    ElseIf startread AndAlso printhints(index).StartsWith("key=") Then
                                        reset.Insert(0, printhints(index))
                                    Else
                                        startread = False
                                    End If
                                Next
                                Array.Resize(printhints, reset.Count + 1)
                                printhints(0) = "procid=" & searchPid
                                For index As Integer = 0 To reset.Count - 1
                                    printhints(index + 1) = reset(index)
                                Next
                                reset = Nothing
                            End If
                        End If

                        ' The key was already shown this session, so the hint is suppressed. A
                        ' starred key is unstarred when not muted, so this showing counts. A new
                        ' key is appended, preceded by a blank separator line when not muted.
                        If printhints.Length > 0 AndAlso printhints.First.Equals("procid=" & searchPid.ToString) Then
                            If printhints.Contains("key=" + key) Then
                                result = True
                            ElseIf printhints.Contains("key=" + key + "*") Then
                                If Not muted Then '-- wegen duration ************************
                                    Dim idx As Integer = Array.IndexOf(printhints, "key=" + key + "*")
                                    printhints(idx) = printhints(idx).TrimEnd("*"c)
                                End If
                            Else
                                If Not muted Then '-- wegen duration ************************
                                    Array.Resize(printhints, printhints.Length + 1)
                                    printhints(printhints.Length - 1) = String.Empty
                                End If
                                Array.Resize(printhints, printhints.Length + 1)
                                printhints(printhints.Length - 1) = "key=" + key + If(muted, "*", "")
                            End If
                        Else
                            ' A file from an earlier process with no starred keys is discarded and
                            ' rebuilt below.
                            Array.Resize(printhints, 0)
                        End If
                    End If
                    ' A muted hint is reported as shown, so it is skipped. Otherwise the
                    ' Dialog.ini timestamp is renewed, which mutes other hints for the next 7.5
                    ' seconds. An empty list is replaced by the pid line and this key.
                    If Not result Then
                        If muted Then '-- wegen duration ************************
                            result = True
                        Else
                            RARuntime.Instance.RAPutProfile("System", "Timestamp", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss.fff"), "Dialog.ini")
                        End If
                        If printhints.Length = 0 Then
                            Array.Resize(printhints, 2)
                            printhints(0) = "procid=" & searchPid
                            printhints(1) = "key=" + key + If(muted, "*", "")
                        End If
                        File.WriteAllLines(filename, printhints, System.Text.Encoding.Default)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' FAQ hints show only from January to March, and are suppressed in every later month.
    ''' </summary>
    Private Shared Function IsElapsedShown() As Boolean
        If SharedProperties.SpecialType.ToLower.Equals("faq") Then
            If Date.Today.Month > 3 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Removes each character that is invalid in a file name; for example, "a:b" becomes "ab".
    ''' </summary>
    Private Shared Function RemoveInvalidFileNameChars(UserInput As String) As String
        For Each item As Char In Path.GetInvalidFileNameChars()
            UserInput = UserInput.Replace(CStr(item), "")
        Next
        Return UserInput
    End Function

    Private Shared Sub OnLinkClicked(href As String)
        ' Compiled-help addresses, matched case-insensitively, open in the help viewer. Links
        ' containing the checked executable name send a fixed command to the host. Every other
        ' link is passed to LinkClicked subscribers.
        If href.StartsWith("mk:@MSITStore:", StringComparison.OrdinalIgnoreCase) Then
            Process.Start("hh.exe", href)
        Else
            If href.Contains("32areg.exe") Then
                RARuntime.Instance.RASendTo32RA("", "/M:A17", "")
            Else
                RaiseEvent LinkClicked(href)
            End If
        End If
    End Sub

    ''' <summary>
    ''' As a Shared field initializer, this runs when the class is first used, so RARuntime must
    ''' already be available at that point.
    ''' </summary>
    Private Shared _logfile As String = Path.Combine(RARuntime.Instance.RAPlatz.LogfilePath, "DailyTip.log")

End Class
