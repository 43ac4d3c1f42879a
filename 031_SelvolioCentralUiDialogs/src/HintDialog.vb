Imports Selvolio.Shared.View
Imports Selvolio.Win32
Imports Selvolio.Common.Automation
Imports galvolin.common.ramain

Imports System.Windows

''' <summary>
''' Hinweisdialog, der sich bei Wiederholung in einem gesetzten Zeitraum selbst beendet
''' </summary>
Public Class HintDialog

    ''' <summary>
    ''' Shared event, so subscribers stay attached across all dialog calls.
    ''' </summary>
    Public Shared Event LinkClicked(ByVal href As String)

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    Public Overloads Shared Function Show(ByVal text As String) As DialogButtons
        ' These short overloads pass "Hinweis" as the profile key, which turns on the do-not-show
        ' checkbox, and leave the default heading empty.
        Return Show(text, String.Empty, "Hinweis", String.Empty, SharedProperties.Theme)
    End Function

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    ''' <param name="title">Beschriftung</param>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String) As DialogButtons
        Return Show(text,
                    title,
                    "Hinweis",
                    String.Empty,
                    SharedProperties.Theme)
    End Function

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="key">Schlüssel für die Definition der Profilvariable</param>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal key As String) As DialogButtons
        Return Show(text,
                    title,
                    key,
                    String.Empty,
                    SharedProperties.Theme)
    End Function

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="key">Schlüssel für die Definition der Profilvariable</param>
    ''' <param name="theme">Wechsel zwischen hellem und dunklem Designkonzept</param>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal key As String, ByVal theme As DialogThemes) As DialogButtons
        Return Show(text,
                    title,
                    key,
                    String.Empty,
                    theme)
    End Function

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="key">Schlüssel für die Definition der Profilvariable</param>
    ''' <param name="defaultheading">Standardüberschrift</param>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal key As String, ByVal defaultheading As String) As DialogButtons
        Return Show(text, title, key, defaultheading, SharedProperties.Theme)
    End Function

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="key">Schlüssel für die Definition der Profilvariable</param>
    ''' <param name="defaultheading">Standardüberschrift</param>
    ''' <param name="theme">Wechsel zwischen hellem und dunklem Designkonzept</param>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal key As String, ByVal defaultheading As String, ByVal theme As DialogThemes) As DialogButtons
        Dim result As DialogButtons = DialogButtons.OK

        ' While IsAsyncDPI is False the middle clause is always True, so the async path runs
        ' whenever no async dialog is already shown.
        If Not Async.IsAsyncDPI() AndAlso (SharedProperties.ShowAsync OrElse Not Async.IsAsyncDPI()) AndAlso Not Async.IsAsyncShown() Then
            Dim s As New Async()
            ' Options travel as " /xx:" switches appended to the title. The theme sent is
            ' SharedProperties.Theme, not the theme parameter.
            result = s.ShowAsync(text,
                                 title &
                                 If(key <> String.Empty, " /if:" & key, String.Empty) &
                                 If(CType(SharedProperties.Theme, Integer) > 0, " /thm:" & CType(SharedProperties.Theme, Integer), String.Empty) &
                                 If(SharedProperties.FooterText IsNot Nothing AndAlso SharedProperties.FooterText.Trim.Length > 0, " /foo:" & SharedProperties.FooterText.Trim, String.Empty) &
                                 If(SharedProperties.AlternativeButtonStyle, " /abs", String.Empty) &
                                 If(SharedProperties.ImageSource.Trim.Length > 0, " /img:" & SharedProperties.ImageSource.Trim, String.Empty),
                                 "Hint",
                                 key <> String.Empty)
        Else
            ' The resolve handler is registered only while the in-process dialog is showing.
            AssemblyResolver.Instance.AddResolveHandler()
            result = ShowIntern(text, title, key, defaultheading)
            AssemblyResolver.Instance.RemoveResolveHandler()
        End If

        ' Settings made through SetProperty are cleared after every call, so they apply to one
        ' dialog only.
        SharedProperties.ResetDefaults()

        Return result
    End Function

    ''' <summary>
    ''' Zugriff auf die Ausgabefunktion
    ''' </summary>
    ''' <param name="text">Inhalt</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="key">Schlüssel für die Definition der Profilvariable</param>
    ''' <param name="defaultheading">Standardüberschrift</param>
    Private Shared Function ShowIntern(ByVal text As String, ByVal title As String, ByVal key As String, ByVal defaultheading As String) As DialogButtons
        ' Because this is True, the Ja/Nein labels below are always used.
        Dim AlternativeButtonStyle = True
        Dim orgWidth = SharedProperties.Width


        Dim theme = SharedProperties.Theme
        Dim result As DialogButtons = DialogButtons.Cancel
        ' HTML is detected only by a case-insensitive "<html>" prefix; leading whitespace makes
        ' the text count as plain.
        Dim sourceIsHtml As Boolean = text.ToLower.StartsWith("<html>")
        Dim iconSource = If(theme.Equals(DialogThemes.Mobile),
           "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/hint64.png",
           "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/hint64.png")

        ' title must not be Nothing; an empty or blank title takes the default heading.
        If title.Trim.Length = 0 Then
            title = defaultheading
        End If

        ' ImageSource names a resource, e.g. "warning" becomes ".../Resources/warning64.png".
        If SharedProperties.ImageSource.Trim.Length > 0 Then
            iconSource = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.ImageSource & "64.png"
        End If

        Using win = New HintDialogWindow()
            ' Kept on top while another dialog is shown asynchronously.
            If Async.IsAsyncShown() Then
                win.StayTopmost = True
            End If
            win.Title = title
            win.MainImage.Source = New Media.ImageSourceConverter().ConvertFromString(iconSource)

            If sourceIsHtml Then
                ' The style is applied first, then every character above 127 becomes a numeric
                ' entity, e.g. "ä" (228) becomes "&#228;".
                win.DisplayHtml.NavigateToString(HTMLEncodeSpecialChars(applyStyle(text)))
            Else
                win.MainText.Text = text
            End If

            ' The HTML view is shown and the plain text hidden whatever sourceIsHtml is.
            win.DisplayHtml.Visibility = Visibility.Visible
            win.MainText.Visibility = Visibility.Hidden

            If SharedProperties.AlternativeButtonStyle Or AlternativeButtonStyle Then
                win.btnOK.Tag = Nothing
                win.btnOK.ToolTip = Nothing
                win.btnOK.Content = "Ja"
                win.btnCancel.Tag = Nothing
                win.btnCancel.ToolTip = Nothing
                win.btnCancel.Content = "Nein"
            Else


                If RARuntime.Instance.RADat(249).Contains("I") Then
                    Common.SwitchButtonContent({win.btnOK, win.btnCancel, win.btnRetry})

                Else
                    win.btnOK.ToolTip = "OK"
                    win.btnCancel.ToolTip = "Abbruch"

                End If

            End If

            ' Only the OK button stays visible; the cancel column gets the accept column's width.
            win.btnCancel.Visibility = Visibility.Hidden
            win.CancelColumn.Width = win.AcceptColumn.Width

            If theme.Equals(DialogThemes.Mobile) Then
                win.setDarkTheme()
            End If

            ' The checkbox appears only when a profile key is given.
            If Not String.IsNullOrEmpty(key) Then
                win.chkDoNotShow.Visibility = Visibility.Visible

                If SharedProperties.CheckboxText.Length > 0 Then
                    win.CheckboxText.Text = SharedProperties.CheckboxText
                End If

                result = If(win.ShowDialog(), DialogButtons.OK, DialogButtons.Cancel)
                If result <> 0 Then
                    If win.chkDoNotShow.IsChecked Then
                        ' Stores the current time in ticks. On a mobile box every "." in the name
                        ' becomes "-mbox.", e.g. "hint.ini" becomes "hint-mbox.ini".
                        RARuntime.Instance.RAPutProfileString(title, key, Date.Now.Ticks, If(RARuntime.Instance.RAPlatz.IsMobileBox, key.Replace(".", "-mbox."), key))
                        If SharedProperties.ShowAsync AndAlso Not Async.IsAsyncShown() Then
                            win.Close()
                        End If
                    End If
                    ' Rückgabe zurücksetzen, falls nicht das Profil, sondern der Button eine bewusste Ansicht signalisiert
                    result = DialogButtons.OK
                End If
            Else
                result = If(win.ShowDialog(), DialogButtons.OK, DialogButtons.Cancel)
            End If
        End Using

        SharedProperties.ResetDefaults()

        Return result
    End Function

    ''' <summary>
    ''' Encodierung nicht darstellbarer UTF-8-Zeichen als HTML-Entities
    ''' </summary>
    ''' <param name="text">Zu analysierender Text</param>
    ''' <returns>Analysierter Text</returns>
    Private Shared Function HTMLEncodeSpecialChars(ByVal text As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In text
            ' Works per UTF-16 unit, so a surrogate pair becomes two entities.
            If Convert.ToInt32(c) > 127 Then
                sb.Append(String.Format("&#{0};", Convert.ToInt32(c)))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

End Class
