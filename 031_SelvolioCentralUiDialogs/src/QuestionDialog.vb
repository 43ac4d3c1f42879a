' Shows a question dialog and returns the button the user chose. On the Async path, Show packs the
' SharedProperties settings into the title with AppendSharedProperties and sends them with a
' DialogType/DefaultButton fragment. On the in-process path, it strips such suffixes back into
' SharedProperties with ExtractSharedProperties and calls ShowIntern. Both helpers use the same "
' /marker:value" format, written and read in opposite order, so each value runs to the end of the
' remaining title. ShowIntern, the shared _cancelButton and the Activated and click handlers work
' together to add an optional Abbruch button and to choose the focused button.
Imports Selvolio.Shared.View
Imports galvolin.common.ramain

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Fragedialog
''' </summary>
Public Class QuestionDialog

    Private Const DEFAULT_TITLE = "NOVADESK Frage"
    Private Const DEFAULT_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/question64.png"
    Private Const DARK_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/question64.png"

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String) As DialogButtons

        ' Defaults are an empty title, defaultbutton 1 and the shared theme.
        Return Show(text,
                    String.Empty,
                    1,
                    SharedProperties.Theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="title">Beschriftung</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String) As DialogButtons

        Return Show(text,
                    title,
                    1,
                    SharedProperties.Theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="defaultbutton">Standardbutton</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal defaultbutton As Integer) As DialogButtons

        Return Show(text,
                    title,
                    defaultbutton,
                    SharedProperties.Theme)

    End Function

    ''' <summary>
    ''' Öffentliche Einstiegsfunktion
    ''' </summary>
    ''' <param name="text">Fehlertext</param>
    ''' <param name="defaultbutton">Standardbutton</param>
    ''' <param name="theme">Designkonzept (Hell versus Dunkel)</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal text As String, ByVal title As String, ByVal defaultbutton As Integer, ByVal theme As DialogThemes) As DialogButtons
        Dim result = DialogButtons.Cancel

        ' ShowAsync alone is enough to take the Async path. Without it, the path is taken when
        ' IsAsyncDPI is True and IsAsyncShown is False; And evaluates both calls.
        If SharedProperties.ShowAsync OrElse (Async.IsAsyncDPI() And Not Async.IsAsyncShown()) Then
            Dim s As New Async()
            ' The third argument is a small XML fragment; for example, defaultbutton 2 gives
            ' "<DialogType>Question</DialogType><DefaultButton>2</DefaultButton>".
            result = s.ShowAsync(text,
                                 AppendSharedProperties(title),
                                 "<DialogType>Question</DialogType><DefaultButton>" & defaultbutton & "</DefaultButton>",
                                 True)
        Else
            ' The resolver handler is registered only around the in-process display and removed
            ' right after it.
            AssemblyResolver.Instance.AddResolveHandler()
            ' Suffixes on the title are moved into SharedProperties before display, so a caller
            ' passing "Frage /abs" gets the alternative captions and the bare title "Frage".
            result = ShowIntern(text, ExtractSharedProperties(title), defaultbutton, theme)
            AssemblyResolver.Instance.RemoveResolveHandler()
        End If

        ' The Async path never reaches ShowIntern, so this reset covers both paths.
        SharedProperties.ResetDefaults()

        Return result

    End Function

    ''' <summary>
    ''' Übernimmt die im Titel angehängten Eigenschaften in die SharedProperties und entfernt sie aus dem Titel
    ''' </summary>
    ''' <param name="value">Titel mit angehängten Eigenschaften</param>
    ''' <returns>Bereinigter Titel</returns>
    Private Shared Function ExtractSharedProperties(ByRef value As String) As String
        ' Markers are removed from the end, in the reverse of the order AppendSharedProperties
        ' writes them, so each Substring after a marker holds exactly its own value. For example,
        ' "Frage /abs /cbk:k1 /if:a.ini /bkg:red" yields Backcolor "red", IniFile "a.ini",
        ' CheckboxKey "k1", AlternativeButtonStyle True and the return value "Frage". value must
        ' not be Nothing.
        If value.Contains(" /bkg:") Then
            SharedProperties.Backcolor = value.Substring(value.IndexOf(" /bkg:") + " /bkg:".Length)
            ' IndexOf finds the first occurrence, so a title whose own text contains a marker
            ' string is cut at that point.
            value = value.Substring(0, value.IndexOf(" /bkg:"))
        End If

        If value.Contains(" /foo:") Then
            SharedProperties.FooterText = value.Substring(value.IndexOf(" /foo:") + " /foo:".Length)
            value = value.Substring(0, value.IndexOf(" /foo:"))
        End If

        If value.Contains(" /img:") Then
            SharedProperties.ImageSource = value.Substring(value.IndexOf(" /img:") + " /img:".Length)
            value = value.Substring(0, value.IndexOf(" /img:"))
        End If

        If value.Contains(" /btn:") Then
            ' The text after " /btn:" is ignored; the marker only adds the Retry flag to Buttons
            ' with Or, leaving other flags in place.
            SharedProperties.Buttons = SharedProperties.Buttons Or DialogButtons.Retry
            value = value.Substring(0, value.IndexOf(" /btn:"))
        End If

        If value.Contains(" /if:") Then
            SharedProperties.IniFile = value.Substring(value.IndexOf(" /if:") + " /if:".Length)
            value = value.Substring(0, value.IndexOf(" /if:"))
        End If

        If value.Contains(" /cbt:") Then
            SharedProperties.CheckboxText = value.Substring(value.IndexOf(" /cbt:") + " /cbt:".Length)
            value = value.Substring(0, value.IndexOf(" /cbt:"))
        End If

        If value.Contains(" /cbk:") Then
            SharedProperties.CheckboxKey = value.Substring(value.IndexOf(" /cbk:") + " /cbk:".Length)
            value = value.Substring(0, value.IndexOf(" /cbk:"))
        End If

        ' Tested last because " /abs" is written first and carries no value, so by now it is at
        ' the end of the string.
        If value.Contains(" /abs") Then
            SharedProperties.AlternativeButtonStyle = True
            value = value.Substring(0, value.IndexOf(" /abs"))
        End If

        ' value is ByRef, so the caller's variable also ends up holding the cleaned title.
        Return value
    End Function

    ''' <summary>
    ''' Hängt die gesetzten SharedProperties an den Titel an
    ''' </summary>
    ''' <param name="value">Titel</param>
    ''' <returns>Titel mit angehängten Eigenschaften</returns>
    Private Shared Function AppendSharedProperties(ByVal value As String) As String
        ' Each setting is appended only when set, in the order abs, cbk, cbt, if, btn, img, foo,
        ' bkg. The btn value is the Retry member name and is written whenever the Retry flag is
        ' present. CheckboxKey, CheckboxText, IniFile, FooterText and Backcolor must not be
        ' Nothing here.
        value = value &
                If(SharedProperties.AlternativeButtonStyle, " /abs", String.Empty) &
                If(SharedProperties.CheckboxKey.Length > 0, " /cbk:" & SharedProperties.CheckboxKey, String.Empty) &
                If(SharedProperties.CheckboxText.Length > 0, " /cbt:" & SharedProperties.CheckboxText, String.Empty) &
                If(SharedProperties.IniFile.Length > 0, " /if:" & SharedProperties.IniFile, String.Empty) &
                If((SharedProperties.Buttons And DialogButtons.Retry) = DialogButtons.Retry, " /btn:" & DialogButtons.Retry.ToString(), String.Empty) &
                If(SharedProperties.ImageSource.Trim.Length > 0, " /img:" & SharedProperties.ImageSource.Trim, String.Empty) &
                If(SharedProperties.FooterText.Trim.Length > 0, " /foo:" & SharedProperties.FooterText.Trim, String.Empty) &
                If(SharedProperties.Backcolor.Trim.Length > 0, " /bkg:" & SharedProperties.Backcolor.Trim, String.Empty)

        Return value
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
        ' Only text beginning with "<html>", in any case, is treated as HTML; text must not be
        ' Nothing.
        Dim sourceIsHtml As Boolean = text.ToLower.StartsWith("<html>")
        Dim iconSource = If(theme.Equals(DialogThemes.Mobile),
            DEFAULT_IMAGE,
            DEFAULT_IMAGE)

        ' title must not be Nothing; a blank title gets the default question heading.
        If title.Trim.Length = 0 Then
            title = DEFAULT_TITLE
        End If

        ' A non-empty shared ImageSource replaces the question icon with "<ImageSource>64.png"
        ' from the same resource folder.
        If SharedProperties.ImageSource.Trim.Length > 0 Then
            iconSource = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.ImageSource & "64.png"
        End If

        Using win = New DialogWindow()
            ' While Async reports a shown dialog, this window stays on top.
            If Async.IsAsyncShown() Then
                win.StayTopmost = True
            End If
            win.Title = title
            win.MainImage.Source = New ImageSourceConverter().ConvertFromString(iconSource)

            If sourceIsHtml Then
                ' Styling comes first, then every character above 127 becomes a numeric entity
                ' before the string is handed to NavigateToString.
                win.DisplayHtml.NavigateToString(HTMLEncodeSpecialChars(applyStyle(text)))
            Else
                win.MainText.Text = text
            End If

            ' Exactly one of the two content elements is visible.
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
                    Common.SwitchButtonContent({win.btnOK, win.btnCancel, win.btnRetry}, False)

                Else
                    win.btnOK.ToolTip = "OK"
                    win.btnCancel.ToolTip = "Abbruch"

                End If
            End If

            ' Both answer buttons are shown, and the cancel column gets the accept column's width.
            win.btnCancel.Visibility = Visibility.Visible
            win.CancelColumn.Width = win.AcceptColumn.Width

            If theme.Equals(DialogThemes.Mobile) Then
                win.setDarkTheme()
            End If

            ' Any defaultbutton above 1 puts focus on a cancel button when the window is
            ' activated.
            If defaultbutton > 1 Then
                AddHandler win.Activated, AddressOf OnDialogActivated
            End If

            ' The do-not-show checkbox appears only when a CheckboxKey is set, for example through
            ' a " /cbk:" suffix on the title.
            If SharedProperties.CheckboxKey.Length > 0 Then
                win.chkDoNotShow.Visibility = Visibility.Visible
                If SharedProperties.CheckboxText.Length > 0 Then
                    win.CheckboxText.Text = SharedProperties.CheckboxText
                End If
            End If

            ' With -4 column 1 of the bottom bar collapses to zero width, a column as wide as the
            ' accept column is appended, and an Abbruch button with Tag False is placed in column
            ' 5 and focused on activation.
            If defaultbutton = -4 Then
                win.BottomBar.ColumnDefinitions(1).Width = New GridLength(0)
                win.BottomBar.ColumnDefinitions.Add(New ColumnDefinition() With {
                    .Width = win.AcceptColumn.Width
                })
                _cancelButton = New Button() With {
                    .Content = "Abbruch",
                    .Tag = False
                }
                AddHandler _cancelButton.Click, AddressOf OnCancelClick
                Grid.SetColumn(_cancelButton, 5)
                win.BottomBar.Children.Add(_cancelButton)
                AddHandler win.Activated, AddressOf OnDialogActivated
            End If

            ' A window closed without setting DialogResult to True gives Cancel.
            result = If(win.ShowDialog(), DialogButtons.OK, DialogButtons.Cancel)

            ' Only when Buttons equals Retry exactly, for example after a " /btn:" suffix on an
            ' otherwise empty Buttons value, is the result replaced.
            If SharedProperties.Buttons = DialogButtons.Retry Then
                result = DialogButtons.Retry
            End If

            ' Checked after the Retry override so that Abbruch always ends as Cancel, even when
            ' Buttons is Retry.
            If _cancelButton IsNot Nothing AndAlso _cancelButton.Tag.Equals(True) Then
                result = DialogButtons.Cancel
            End If

            ' The enum result converts to Boolean, so the checkbox is stored for any nonzero
            ' result.
            If result Then
                If SharedProperties.CheckboxKey.Length > 0 Then
                    If win.chkDoNotShow.IsChecked Then
                        ' Stores True for CheckboxKey, passing the title and IniFile; on a mobile
                        ' box every dot in the file name becomes "-mbox.", so "q.ini" becomes
                        ' "q-mbox.ini".
                        RARuntime.Instance.RAPutProfileBoolean(title, SharedProperties.CheckboxKey, True, If(RARuntime.Instance.RAPlatz.IsMobileBox, SharedProperties.IniFile.Replace(".", "-mbox."), SharedProperties.IniFile))
                    End If
                End If
            End If
            ' The shared handler is detached before the window is disposed; removing a handler
            ' that was never added has no effect.
            RemoveHandler win.Activated, AddressOf OnDialogActivated
        End Using

        ' ShowIntern is public, so callers that bypass Show also get the reset.
        SharedProperties.ResetDefaults()

        Return result
    End Function

    ''' <summary>
    ''' Created only when defaultbutton is -4; its Tag tells whether Abbruch closed the window.
    ''' </summary>
    Private Shared _cancelButton As Button = Nothing

    Private Shared Sub OnCancelClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Set before Close so that the check after ShowDialog reads True.
        _cancelButton.Tag = True
        Window.GetWindow(sender).Close()
    End Sub

    ''' <summary>
    ''' Einstellen des Fokus
    ''' </summary>
    ''' <param name="sender">Auslösendes Steuerelement</param>
    ''' <param name="e">Weitere Eigenschaften</param>
    Private Shared Sub OnDialogActivated(ByVal sender As Object, ByVal e As EventArgs)

        ' The Abbruch button takes focus when it exists, otherwise the window's btnCancel; the
        ' sender must be a DialogWindow.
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
        ' Each UTF-16 code unit above 127 becomes a decimal entity, for example "ü" (252) becomes
        ' "&#252;"; ASCII, including markup characters, is copied unchanged.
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
