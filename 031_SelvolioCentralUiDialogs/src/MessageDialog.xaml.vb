' Shows a message dialog and returns the DialogButtons value that ended it. The dialog runs either
' in-process through DialogWindow or through the Async helper. Per-dialog options live in
' SharedProperties. On the async path AppendSharedProperties serialises them into the title as
' switches such as " /cbk:key", and on the in-process path ExtractSharedProperties parses those
' switches back out of the title. Show resets SharedProperties to defaults after either path, so
' options must be set before each call. Link clicks in HTML text travel from DialogWindow through
' OnLinkClicked to the shared LinkClicked event.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports galvolin.common.ramain

Public Class MessageDialog

    Public Delegate Sub LinkClickedEventHandler(href As String)
    ''' <summary>
    ''' Shared event: a subscriber receives links from every dialog shown until it unsubscribes.
    ''' </summary>
    Public Shared Event LinkClicked As LinkClickedEventHandler

    Const DEFAULT_TITLE As String = "SELVOLIO Meldung"
    Const DEFAULT_IMAGE As String = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/information64.png"
    ''' <summary>
    ''' Same path as DEFAULT_IMAGE, so the Mobile theme shows the same icon unless ImageSource is
    ''' set.
    ''' </summary>
    Const DARK_IMAGE As String = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/information64.png"
    ''' <summary>
    ''' Shared result slot: ShowIntern sets it to OK before showing, OnRetryClicked sets it to
    ''' Retry, and it is read only when ShowDialog returns True.
    ''' </summary>
    Private Shared _ButtonClicked As DialogButtons = DialogButtons.OK

    Public Shared Function Show(text As String) As DialogButtons
        ' The empty title is replaced by DEFAULT_TITLE in ShowIntern.
        Return Show(text, String.Empty, SharedProperties.Theme)
    End Function

    Public Shared Function Show(text As String, title As String) As DialogButtons
        Return Show(text, title, SharedProperties.Theme)
    End Function

    Public Shared Function Show(text As String, title As String, theme As DialogThemes) As DialogButtons
        Dim returnValue As DialogButtons = DialogButtons.Cancel
        ' The async path is used when requested, or when the DPI setting calls for it and this
        ' process is not itself the async dialog.
        If SharedProperties.ShowAsync OrElse (Async.IsAsyncDPI And Not Async.IsAsyncShown) Then
            Dim _async As New Async
            returnValue = _async.ShowAsync(text, AppendSharedProperties(title), "<DialogType>Message</DialogType>", True)
            ' That dialog ran elsewhere, so its checkbox state is read back from the
            ' "Temp"/"IsChecked" entry of the ini file.
            If SharedProperties.CheckboxKey.Length > 0 Then
                SharedProperties.CheckboxValue = RARuntime.Instance.RAGetProfileBoolean("Temp", "IsChecked", False, SharedProperties.IniFile)
            End If
        Else
            ' The resolver is attached only for the time the window is built and shown.
            AssemblyResolver.Instance.AddResolveHandler()
            returnValue = ShowIntern(text, ExtractSharedProperties(title), theme)
            AssemblyResolver.Instance.RemoveResolveHandler()
            ' When this process is the async dialog, the checkbox state is written to the same ini
            ' entry that the calling side reads in the branch above.
            If SharedProperties.CheckboxKey.Length > 0 AndAlso Async.IsAsyncShown Then
                RARuntime.Instance.RAPutProfileBoolean("Temp", "IsChecked", SharedProperties.CheckboxValue, SharedProperties.IniFile)
            End If
        End If
        SharedProperties.ResetDefaults()
        Return returnValue
    End Function

    ''' <summary>
    ''' Switches are stripped from the end, in the reverse order of AppendSharedProperties. Each
    ''' takes the rest of the string after its marker, and then the string is cut before it.
    ''' Example: "Hinweis /cbk:K1 /cbv /tm" sets Topmost and leaves "Hinweis /cbk:K1 /cbv", then
    ''' sets CheckboxValue and leaves "Hinweis /cbk:K1", then sets CheckboxKey "K1" and leaves
    ''' "Hinweis". If an earlier switch were parsed first, its value would take in the later
    ''' switches.
    ''' </summary>
    Private Shared Function ExtractSharedProperties(ByRef value As String) As String

        Try
            If value.Contains(" /mh:") Then
                ' The leading "0" lets an empty value parse as 0, and " /mh:250" gives 250;
                ' parsing uses the current culture, like the concatenation that wrote it.
                SharedProperties.MaxHeight = Double.Parse("0" & value.Substring(value.IndexOf(" /mh:") + " /mh:".Length))
                value = value.Substring(0, value.IndexOf(" /mh:"))
            End If

            If value.Contains(" /ti:") Then
                SharedProperties.TitleIcon = value.Substring(value.IndexOf(" /ti:") + " /ti:".Length)
                value = value.Substring(0, value.IndexOf(" /ti:"))
            End If

            If value.Contains(" /st:") Then
                SharedProperties.SpecialType = value.Substring(value.IndexOf(" /st:") + " /st:".Length)
                value = value.Substring(0, value.IndexOf(" /st:"))
            End If

            If value.Contains(" /tm") Then
                SharedProperties.Topmost = True
                value = value.Substring(0, value.IndexOf(" /tm"))
            End If

            If value.Contains(" /foo:") Then
                SharedProperties.FooterText = value.Substring(value.IndexOf(" /foo:") + " /foo:".Length)
                value = value.Substring(0, value.IndexOf(" /foo:"))
            End If

            If value.Contains(" /img:") Then
                SharedProperties.ImageSource = value.Substring(value.IndexOf(" /img:") + " /img:".Length)
                value = value.Substring(0, value.IndexOf(" /img:"))
            End If

            ' Any text after " /btn:" is ignored, and the marker alone adds the Retry flag.
            If value.Contains(" /btn:") Then
                SharedProperties.Buttons = SharedProperties.Buttons Or DialogButtons.Retry
                value = value.Substring(0, value.IndexOf(" /btn:"))
            End If

            If value.Contains(" /linf:") Then
                SharedProperties.LinkInfoText = value.Substring(value.IndexOf(" /linf:") + " /linf:".Length)
                value = value.Substring(0, value.IndexOf(" /linf:"))
            End If

            If value.Contains(" /cbv") Then
                SharedProperties.CheckboxValue = True
                value = value.Substring(0, value.IndexOf(" /cbv"))
            End If

            If value.Contains(" /cbt:") Then
                SharedProperties.CheckboxText = value.Substring(value.IndexOf(" /cbt:") + " /cbt:".Length)
                value = value.Substring(0, value.IndexOf(" /cbt:"))
            End If

            If value.Contains(" /cbk:") Then
                SharedProperties.CheckboxKey = value.Substring(value.IndexOf(" /cbk:") + " /cbk:".Length)
                value = value.Substring(0, value.IndexOf(" /cbk:"))
            End If
        Catch ex As Exception
            ' A parse error is shown with the remaining title, and the partly stripped title is
            ' still returned.
            MessageBox.Show(ex.ToString + vbNewLine + value)
        End Try
        Return value
    End Function

    Private Shared Function AppendSharedProperties(value As String) As String
        ' The append order must stay the reverse of the extraction order. NaN MaxHeight counts as
        ' unset and is left out.
        value = value &
            If(SharedProperties.CheckboxKey.Length > 0, " /cbk:" & SharedProperties.CheckboxKey, String.Empty) &
            If(SharedProperties.CheckboxText.Length > 0, " /cbt:" & SharedProperties.CheckboxText, String.Empty) &
            If(SharedProperties.CheckboxValue, " /cbv", String.Empty) &
            If(SharedProperties.LinkInfoText.Length > 0, " /linf:" & SharedProperties.LinkInfoText, String.Empty) &
            If(SharedProperties.Buttons.HasFlag(DialogButtons.Retry), " /btn:" & DialogButtons.Retry.ToString, String.Empty) &
            If(SharedProperties.ImageSource.Trim.Length > 0, " /img:" & SharedProperties.ImageSource.Trim, String.Empty) &
            If(SharedProperties.FooterText.Trim.Length > 0, " /foo:" & SharedProperties.FooterText.Trim, String.Empty) &
            If(SharedProperties.Topmost, " /tm", String.Empty) &
            If(SharedProperties.SpecialType.Trim.Length > 0, " /st:" & SharedProperties.SpecialType.Trim, String.Empty) &
            If(SharedProperties.TitleIcon.Trim.Length > 0, " /ti:" & SharedProperties.TitleIcon.Trim, String.Empty) &
            If(Not Double.IsNaN(SharedProperties.MaxHeight), " /mh:" & SharedProperties.MaxHeight, String.Empty)
        Return value
    End Function

    Private Shared Function ShowIntern(text As String, title As String, theme As DialogThemes) As DialogButtons
        Dim returnValue As DialogButtons = DialogButtons.Cancel

        ' Both prefix checks ignore case because of ToLower.
        Dim html As Boolean = text.ToLower.StartsWith("<html>")
        Dim imageSource As String = If(theme.Equals(DialogThemes.Mobile), DARK_IMAGE, DEFAULT_IMAGE)

        Dim content As Boolean = text.ToLower.StartsWith("content:")

        If SharedProperties.ImageSource.Trim.Length > 0 Then
            ' A name such as "warning" becomes ".../Resources/warning64.png".
            imageSource = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.ImageSource & "64.png"
        End If

        If title.Trim.Length = 0 Then title = DEFAULT_TITLE

        ' Using disposes the window once ShowDialog has returned.
        Using dialog As New DialogWindow
            With dialog
                If Async.IsAsyncShown Then
                    .StayTopmost = True
                End If
                .Title = title
                If SharedProperties.TitleIcon.Length > 0 Then
                    .Icon = New ImageSourceConverter().ConvertFromString("pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.TitleIcon & "64.ico")
                End If
                .MainImage.Source = New ImageSourceConverter().ConvertFromString(imageSource)

                ' When entry 249 of the runtime data contains "I", the images on the three buttons
                ' are collapsed.
                If RARuntime.Instance.RADat(249).Contains("I") Then
                    Common.SwitchButtonContent(New Button() {.btnOK, .btnCancel, .btnRetry}, False)
                End If

                If content Then
                    html = True
                    If text.ToLower.EndsWith("gobd") Then
                        SharedProperties.Width = 700
                    End If
                    ' "content:Hilfe" loads ".../Contents/Hilfe.html"; the name keeps its original
                    ' case, while the suffix tests use the lowercased text.
                    Dim resource = Application.GetResourceStream(New Uri("pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Contents/" & text.Substring("content:".Length) & ".html", UriKind.RelativeOrAbsolute))
                    If resource IsNot Nothing Then
                        If text.ToLower.EndsWith("bedienhinweisaktennr") Then
                            .Title = "Bedienhinweis"
                            SharedProperties.Width = 600
                            SharedProperties.Height = 400
                            Dim s As String = New StreamReader(resource.Stream).ReadToEnd
                            ' The placeholders "yy-2" and "yy-1" are replaced before "yy", because
                            ' replacing "yy" first would turn them into a year followed by "-2" or
                            ' "-1". Each becomes the two-digit year that many years back, and "yy"
                            ' becomes the current one.
                            .DisplayHtml.NavigateToStream(New MemoryStream(System.Text.Encoding.Unicode.GetBytes(s.Replace("yy-2", Date.Today.AddYears(-2).ToString("yy")).Replace("yy-1", Date.Today.AddYears(-1).ToString("yy")).Replace("yy", Date.Today.ToString("yy")))))
                        Else
                            .DisplayHtml.NavigateToStream(resource.Stream)
                        End If
                    End If
                Else
                    If html Then
                        ' Characters above 127 become numeric entities, e.g. "ü" becomes "&#252;",
                        ' so the string passed on is plain ASCII.
                        .DisplayHtml.NavigateToString(HTMLEncodeSpecialChars(StringExtensions.applyStyle(text)))
                        ' Only inline HTML gets the link handler, and content pages do not.
                        AddHandler .LinkClicked, AddressOf OnLinkClicked
                    Else
                        .MainText.Text = text
                    End If
                End If

                ' Exactly one of the HTML view and the plain text block is visible.
                .DisplayHtml.Visibility = If(html, Visibility.Visible, Visibility.Hidden)
                .MainText.Visibility = If(html, Visibility.Hidden, Visibility.Visible)

                If theme.Equals(DialogThemes.Mobile) Then
                    .setDarkTheme()
                End If

                _ButtonClicked = DialogButtons.OK

                ' Retry reports its result only when the Retry flag was requested.
                If SharedProperties.Buttons.HasFlag(DialogButtons.Retry) Then AddHandler .btnRetry.Click, AddressOf OnRetryClicked

                If SharedProperties.CheckboxKey.Length > 0 Then
                    .chkDoNotShow.Visibility = Visibility.Visible
                    ' The checkbox takes its preset value only when a text is also given.
                    If SharedProperties.CheckboxText.Length > 0 Then
                        .CheckboxText.Text = SharedProperties.CheckboxText
                        .chkDoNotShow.IsChecked = SharedProperties.CheckboxValue
                    End If
                End If

                If SharedProperties.SpecialType.ToLower.Equals("bea-agreement") Then
                    If SharedProperties.CheckboxText.Length > 0 AndAlso SharedProperties.CheckboxText.Contains("|") Then
                        ' For this type CheckboxText holds two texts split at "|", and a literal
                        ' "\n" becomes a line break, so "A\nB|C" fills the boxes with "A", a new
                        ' line, "B" and "C".
                        .SpecialTextBox1.Text = SharedProperties.CheckboxText.Split("|"c)(0).Replace("\n", Environment.NewLine)
                        .SpecialTextBox2.Text = SharedProperties.CheckboxText.Split("|"c)(1).Replace("\n", Environment.NewLine)
                    End If
                    .SpecialCheckbox.Visibility = Visibility.Visible
                End If

                ' ShowDialog returns a nullable Boolean; only True yields the clicked button, and
                ' False or Nothing yields Cancel.
                returnValue = If(.ShowDialog().GetValueOrDefault, _ButtonClicked, DialogButtons.Cancel)
                If SharedProperties.SpecialType.ToLower.Equals("bea-agreement") AndAlso returnValue = DialogButtons.OK Then
                    ' An OK counts only when the first radio button is checked; otherwise it
                    ' becomes Cancel.
                    If Not .SpecialRadiobutton1.IsChecked Then returnValue = DialogButtons.Cancel
                End If

                If SharedProperties.CheckboxKey.Length > 0 Then
                    ' The state is passed on to Show, which writes it to the ini file when this
                    ' process is the async dialog.
                    SharedProperties.CheckboxValue = .chkDoNotShow.IsChecked
                End If

                If SharedProperties.Buttons.HasFlag(DialogButtons.Retry) Then RemoveHandler .btnRetry.Click, AddressOf OnRetryClicked
                If html Then RemoveHandler .LinkClicked, AddressOf OnLinkClicked
            End With
        End Using
        Return returnValue
    End Function

    Private Shared Sub OnRetryClicked(sender As Object, e As RoutedEventArgs)
        _ButtonClicked = DialogButtons.Retry
    End Sub

    Private Shared Sub OnLinkClicked(href As String)
        RaiseEvent LinkClicked(href)
    End Sub

    Private Shared Function HTMLEncodeSpecialChars(text As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In text
            ' Each UTF-16 code unit is tested on its own, so a character outside the Basic
            ' Multilingual Plane becomes two entities, one for each surrogate half.
            If Convert.ToInt32(c) > 127 Then
                sb.Append(String.Format("&#{0};", Convert.ToInt32(c)))
            Else
                sb.Append(c)
            End If
        Next

        Return sb.ToString()
    End Function

End Class
