' Shows a message dialog with Ja and Nein buttons. Show either hands the text and a title carrying
' appended settings to Async.ShowAsync, or shows the window in process through ShowIntern while
' the AssemblyResolver handler is registered. ShowIntern takes its icon, checkbox, caption and
' Retry options from SharedProperties. Its defaultbutton argument decides which button gets focus
' on activation, or, with -4, adds a separate Abbruch button. The shared _cancelButton field and
' the Activated and click handlers carry state between ShowIntern and the window events, and
' SharedProperties.ResetDefaults is called after each display.
Imports galvolin.common.ramain

Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Meldungsdialog
''' </summary>
Public Class MessageDialog

    Private Const DEFAULT_TITLE = "NOVADESK Meldung"
    Private Const MOBILE_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/success64.png"
    Private Const DARK_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/success64.png"

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String) As DialogButtons

        ' Defaults are no title, defaultbutton 1 (no focus change) and the shared theme.
        Return Show(text, String.Empty, 1, SharedProperties.Theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="title">Beschriftung</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String) As DialogButtons

        Return Show(text, title, 1, SharedProperties.Theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="theme">Designkonzept (Hell versus Dunkel)</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal theme As DialogThemes) As DialogButtons

        Return Show(text, title, 1, theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="defaultbutton">Standardbutton</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal defaultbutton As Integer) As DialogButtons

        Return Show(text, title, defaultbutton, SharedProperties.Theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="defaultbutton">Standardbutton</param>
    ''' <param name="theme">Designkonzept (Hell versus Dunkel)</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal defaultbutton As Integer, ByVal theme As DialogThemes) As DialogButtons
        Dim result = DialogButtons.Cancel

        ' And binds tighter than OrElse, so the parenthesis reads ShowAsync OrElse (IsAsyncDPI And
        ' Not IsAsyncShown). Combined with the leading Not IsAsyncDPI(), this path is taken when
        ' IsAsyncDPI is False and ShowAsync is True, provided both IsAsyncDPI calls return the
        ' same value.
        If Not Async.IsAsyncDPI() AndAlso (SharedProperties.ShowAsync OrElse Async.IsAsyncDPI() And Not Async.IsAsyncShown()) Then
            Dim s As New Async()
            ' Shared settings travel as suffixes on the title: " /thm:" with the numeric theme
            ' when it is above zero, " /foo:" with the trimmed footer, then " /abs" and " /img:".
            ' For example, a title of "Info" could become "Info /thm:2 /abs".
            result = s.ShowAsync(text,
                                 title &
                                 If(CType(SharedProperties.Theme, Integer) > 0, " /thm:" & CType(SharedProperties.Theme, Integer), String.Empty) &
                                 If(SharedProperties.FooterText IsNot Nothing AndAlso SharedProperties.FooterText.Trim.Length > 0, " /foo:" & SharedProperties.FooterText.Trim, String.Empty) &
                                 If(SharedProperties.AlternativeButtonStyle, " /abs", String.Empty) &
                                 If(SharedProperties.ImageSource.Trim.Length > 0, " /img:" & SharedProperties.ImageSource.Trim, String.Empty),
                                 "Message",
                                 True)

        Else
            ' The resolver handler is registered only around the in-process display. During it, a
            ' failed assembly load is retried next to this assembly or under ..\..\DLLS.
            AssemblyResolver.Instance.AddResolveHandler()
            result = ShowIntern(text, title, defaultbutton, theme)
            AssemblyResolver.Instance.RemoveResolveHandler()
        End If

        ' The Async path does not pass through ShowIntern, so this reset covers both paths.
        SharedProperties.ResetDefaults()

        Return result

    End Function

    ''' <summary>
    ''' Interne Anzeigefunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="defaultbutton">Standardbutton</param>
    ''' <param name="theme">Designkonzept (Hell versus Dunkel)</param>
    Public Shared Function ShowIntern(ByVal text As String, ByVal title As String, ByVal defaultbutton As Integer, ByVal theme As DialogThemes) As DialogButtons
        Dim AlternativeButtonStyle = True
        Dim result As DialogButtons = DialogButtons.Cancel
        ' Only text that starts with "<html>", in any letter case, is rendered as HTML; leading
        ' blanks or a doctype make it plain text. text must not be Nothing.
        Dim sourceIsHtml As Boolean = text.ToLower.StartsWith("<html>")
        Dim iconSource = If(theme.Equals(DialogThemes.Mobile),
            MOBILE_IMAGE,
            DARK_IMAGE)

        ' title must not be Nothing; a blank title gets the default message heading.
        If title.Trim.Length = 0 Then
            title = DEFAULT_TITLE
        End If

        ' A non-empty shared ImageSource replaces the icon with the resource "<ImageSource>64.png"
        ' from the same folder.
        If SharedProperties.ImageSource.Trim.Length > 0 Then
            iconSource = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.ImageSource & "64.png"
        End If

        Using win = New MessageDialogWindow()
            ' While Async reports a shown dialog, this window is kept on top.
            If Async.IsAsyncShown() Then
                win.StayTopmost = True
            End If
            win.Title = title
            win.MainImage.Source = New Media.ImageSourceConverter().ConvertFromString(iconSource)

            If sourceIsHtml Then
                ' The text is first styled by applyStyle, then every character above 127 is turned
                ' into a numeric entity before NavigateToString receives it.
                win.DisplayHtml.NavigateToString(HTMLEncodeSpecialChars(applyStyle(text)))
            Else
                win.MainText.Text = text
            End If

            ' Exactly one of the two content elements is visible, matching the format detected
            ' above.
            win.DisplayHtml.Visibility = If(sourceIsHtml, Visibility.Visible, Visibility.Hidden)
            win.MainText.Visibility = If(sourceIsHtml, Visibility.Hidden, Visibility.Visible)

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

            ' The Nein button is visible and gets the same width as the accept column.
            win.btnCancel.Visibility = Visibility.Visible
            win.CancelColumn.Width = win.AcceptColumn.Width

            If theme.Equals(DialogThemes.Mobile) Then
                win.setDarkTheme()
            End If

            ' Any defaultbutton above 1 moves focus to a cancel button when the window is
            ' activated; 1 and lower, apart from -4 below, leave focus where the window puts it.
            If defaultbutton > 1 Then
                AddHandler win.Activated, AddressOf OnDialogActivated
            End If

            ' The do-not-show checkbox appears only when a CheckboxKey has been set, with the
            ' shared caption if one is given.
            If SharedProperties.CheckboxKey.Length > 0 Then
                win.chkDoNotShow.Visibility = Visibility.Visible

                If SharedProperties.CheckboxText.Length > 0 Then
                    win.CheckboxText.Text = SharedProperties.CheckboxText
                End If
            End If

            ' With -4 a third button is built. Column 1 of the bottom bar collapses to zero width,
            ' a new column as wide as the accept column is appended, and an Abbruch button with
            ' Tag False goes into column 5. That button takes focus on activation.
            If defaultbutton = -4 Then
                win.BottomBar.ColumnDefinitions(1).Width = New GridLength(0)
                win.BottomBar.ColumnDefinitions.Add(New ColumnDefinition() With {
                    .Width = win.AcceptColumn.Width
                })
                _cancelButton = New Button() With {
                    .Content = "Abbruch",
                    .Tag = False
                }
                ' The click handler sets Tag to True and closes the window, which lets the checks
                ' below tell Abbruch apart from Nein.
                AddHandler _cancelButton.Click, AddressOf OnCancelClick
                Grid.SetColumn(_cancelButton, 5)
                win.BottomBar.Children.Add(_cancelButton)
                AddHandler win.Activated, AddressOf OnDialogActivated
            End If

            ' ShowDialog yields True only when the window sets DialogResult to True; a plain Close
            ' yields False and therefore Cancel.
            result = If(win.ShowDialog(), DialogButtons.OK, DialogButtons.Cancel)

            ' This is an equality test, not a flag test. Only when Buttons is exactly Retry is the
            ' result replaced, whichever button was pressed.
            If SharedProperties.Buttons = DialogButtons.Retry Then
                result = DialogButtons.Retry
            End If

            ' Runs after the Retry override so that Abbruch always wins. With defaultbutton -4,
            ' Buttons = Retry and a click on Abbruch, the result goes from Cancel to Retry and
            ' back to Cancel.
            If _cancelButton IsNot Nothing AndAlso _cancelButton.Tag.Equals(True) Then
                result = DialogButtons.Cancel
            End If

            ' An enum used in an If is converted to Boolean, so this block runs for any nonzero
            ' result value.
            If result Then
                If SharedProperties.CheckboxKey.Length > 0 Then
                    If win.chkDoNotShow.IsChecked Then
                        ' Stores True for CheckboxKey, passing the title and IniFile. On a mobile
                        ' box every dot in the file name becomes "-mbox.", so "dlg.ini" becomes
                        ' "dlg-mbox.ini" and "a.b.ini" becomes "a-mbox.b-mbox.ini".
                        RARuntime.Instance.RAPutProfileBoolean(title, SharedProperties.CheckboxKey, True, If(RARuntime.Instance.RAPlatz.IsMobileBox, SharedProperties.IniFile.Replace(".", "-mbox."), SharedProperties.IniFile))
                        If Not SharedProperties.ShowAsync AndAlso Not Async.IsAsyncShown() Then
                            win.Close()
                        End If
                    End If
                End If
            End If

            ' OnDialogActivated is shared, so it is detached from this window before disposal;
            ' removing a handler that was never added has no effect.
            RemoveHandler win.Activated, AddressOf OnDialogActivated
        End Using

        ' ShowIntern is public, so direct callers also get the reset, not only callers of Show.
        SharedProperties.ResetDefaults()

        Return result
    End Function

    ''' <summary>
    ''' Created only when defaultbutton is -4; its Tag records whether Abbruch was clicked.
    ''' </summary>
    Private Shared _cancelButton As Button = Nothing

    Private Shared Sub OnCancelClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Set before Close so that the check after ShowDialog sees it.
        _cancelButton.Tag = True
        Window.GetWindow(sender).Close()
    End Sub

    ''' <summary>
    ''' Einstellen des Fokus
    ''' </summary>
    ''' <param name="sender">Auslösendes Steuerelement</param>
    ''' <param name="e">Weitere Eigenschaften</param>
    Private Shared Sub OnDialogActivated(ByVal sender As Object, ByVal e As EventArgs)

        ' The extra Abbruch button takes focus when it exists, otherwise the window's btnCancel;
        ' for the cast to succeed, the sender must be a DialogWindow.
        If _cancelButton IsNot Nothing Then
            _cancelButton.Focus()
        Else
            DirectCast(sender, DialogWindow).btnCancel.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Encodierung nicht darstellbarer UTF-8-Zeichen als HTML-Entities
    ''' </summary>
    ''' <param name="text">Zu analysierender Text</param>
    ''' <returns>Analysierter Text</returns>
    Private Shared Function HTMLEncodeSpecialChars(ByVal text As String) As String
        ' Works per UTF-16 code unit. "ü" (252) becomes "&#252;" and "ß" (223) becomes "&#223;",
        ' markup characters such as "<" pass through unchanged, and a character outside the Basic
        ' Multilingual Plane becomes two entities, one per surrogate.
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In text
            If Convert.ToInt32(c) > 127 Then
                sb.Append(String.Format("&#{0};", Convert.ToInt32(c)))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

End Class
