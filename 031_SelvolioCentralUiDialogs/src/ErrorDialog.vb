' Shows one modal error report at a time. The Show overloads fill in an empty hint text and the
' shared theme, then the five-argument Show guards ShowAsync with a lock object and a busy flag,
' so an error raised while a report is open does not open a second window. ShowAsync builds a
' DialogWindow, copies CrashReporter's command bindings into it, and renders the report as HTML: a
' full report when there is an exception, otherwise a simple one from the name and text. A nested
' call named "MainWindow" falls back to a plain MessageBox that uses no dialog window.
Imports System.Drawing
Imports Selvolio.Central.Detail
Imports Selvolio.Common.Automation
Imports System.Windows
Imports Selvolio.Central.Networking
Imports Selvolio.Central.Trap
Imports System.Drawing.Imaging
Imports System.Windows.Input
Imports galvolin.common.ramain

''' <summary>
''' Fehlerdialog
''' </summary>
Public Class ErrorDialog

    Private Const DEFAULT_TITLE = "NOVADESK Problemmeldung"
    Private Const ACCEPT_DIVISION = 300
    Private Const MOBILE_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/error64.png"
    Private Const DARK_IMAGE = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/error64.png"
    Private Const CLOSE_LINK = "<div align='center'><span style='color:#444;font-size:11px;font-weight:bold;'><a href='javascript:void(0)' onclick='history.back()'>SCHLIE&szlig;EN</a></span></div></body></html>"
    Public Shared LinkClicked As HintDialog.LinkClickedEventHandler

    ''' <summary>
    ''' Öffentliche Anzeigefunktion, die die Prozedur asynchron oder synchron mit Deadlock-Vermeidung aufruft
    ''' </summary>
    ''' <param name="Name">Funktion, in der ein Ausnahmefehler aufgetreten ist</param>
    ''' <param name="ex">Ausnahmefehler</param>
    ''' <param name="title">Beschriftung</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal name As String, ByVal ex As Exception, ByVal title As String) As DialogButtons

        ' Passes an empty hint text; the four-argument overload then adds the shared theme.
        Return Show(name, ex, title, String.Empty)

    End Function

    ''' <summary>
    ''' Öffentliche Anzeigefunktion, die die Prozedur asynchron oder synchron mit Deadlock-Vermeidung aufruft
    ''' </summary>
    ''' <param name="Name">Funktion, in der ein Ausnahme-Fehler aufgetreten ist</param>
    ''' <param name="ex">Ausnahme-Fehler</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="hinttext">Fehlertext</param>
    ''' <param name="theme">Designkonzept (Hell versus Dunkel)</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal name As String, ByVal ex As Exception, ByVal title As String, ByVal hinttext As String, ByVal theme As DialogThemes) As DialogButtons
        ' Stays Cancel when the call is skipped because another error report is already open.
        Dim result = DialogButtons.Cancel

        ' The flag is read before the lock is taken. A call made while a report is open, including
        ' a nested call on the same thread (SyncLock lets the owning thread enter again),
        ' therefore skips the dialog instead of opening a second one.
        If Not _locked Then
            SyncLock _LockObject
                ' Deadlock-Vermeidung
                If Not _locked Then
                    ' Set before the report is shown and cleared after it closes; while it is
                    ' True, every other call goes to the Else branch below.
                    _locked = True
                    ' mit Deadlock-Vermeidung
                    CrashReporter.LinkClicked = Nothing
                    ' Blocks until the user closes the modal report window.
                    result = ShowAsync(name, ex, title, hinttext, theme)
                    _locked = False
                End If
            End SyncLock
        Else
            ' Sonderfall
            If name = "MainWindow" Then
                ' Only a nested call named "MainWindow" gets this notice; any other nested call
                ' returns Cancel without showing anything.
                ShowOutOfMemoryMessage()
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Öffentliche Anzeigefunktion, die die Prozedur asynchron oder synchron mit Deadlock-Vermeidung aufruft
    ''' </summary>
    ''' <param name="Name">Funktion, in der ein Ausnahme-Fehler aufgetreten ist</param>
    ''' <param name="ex">Ausnahme-Fehler</param>
    ''' <param name="title">Beschriftung</param>
    ''' <param name="hinttext">Fehlertext</param>
    ''' <returns>Immer OK</returns>
    Public Overloads Shared Function Show(ByVal name As String, ByVal ex As Exception, ByVal title As String, ByVal hinttext As String) As DialogButtons
        ' Falls back to the theme currently held in SharedProperties.
        Return Show(name, ex, title, hinttext, SharedProperties.Theme)
    End Function

    ''' <summary>
    ''' Shared by all calls; serializes access to the _locked flag and so to the single report
    ''' window.
    ''' </summary>
    Private Shared _LockObject As Object = New Object
    Private Shared _locked As Boolean = False

    ''' <summary>
    ''' Asynchrone Anzeige
    ''' </summary>
    ''' <param name="name">Funktion, in der ein Ausnahme-Fehler aufgetreten ist</param>
    ''' <param name="ex">Ausnahme-Fehler</param>
    ''' <param name="title">Titel</param>
    ''' <param name="textbody">Fehlertext</param>
    Public Shared Function ShowAsync(ByVal name As String, ByVal ex As Exception, ByVal title As String, ByVal textbody As String, ByVal theme As DialogThemes) As DialogButtons
        ' Stays Cancel unless the user confirms and the extra content window further below is not
        ' opened.
        Dim result = DialogButtons.Cancel

        ' title must not be Nothing; an empty or blank title gets the default heading.
        If title.Trim.Length = 0 Then
            title = DEFAULT_TITLE
        End If

        Dim iconSource = If(theme.Equals(DialogThemes.Mobile),
                                                    MOBILE_IMAGE,
                                                    DARK_IMAGE)

        ' A non-empty shared ImageSource replaces the theme icon with the resource named after it
        ' plus "64.png"; for example, "warning" gives .../Resources/warning64.png.
        If SharedProperties.ImageSource.Trim.Length > 0 Then
            iconSource = "pack://application:,,,/Selvolio.Central.Ui.Dialogs;component/Resources/" & SharedProperties.ImageSource & "64.png"
        End If

        ' The window is disposed at the end of the block, after ShowDialog has returned.
        Using dwin As New DialogWindow()

            Dim detailstemplate = My.Resources.ErrorReport
            Dim advisorytext = My.Resources.Advisorytext

            dwin.Title = title

            dwin.MainImage.Source = New Media.ImageSourceConverter().ConvertFromString(iconSource)

            ' Copies the command bindings registered on CrashReporter into this window, so the
            ' window handles the commands they bind.
            For Each kvp As KeyValuePair(Of String, CommandBinding) In CrashReporter.CommandBindings
                dwin.CommandBindings.Add(kvp.Value)
            Next

            Dim details = String.Empty
            ' With an exception, the full report is built from it. For a VB6Exception, StackTrace
            ' is the tab-separated "ErrorObject:" line built by its constructor.
            If ex IsNot Nothing Then
                details = ex.StackTrace

                dwin.DisplayHtml.NavigateToString(CrashReporter.GetVBFormattedReport(ex,
                                                                                     name,
                                                                                     textbody,
                                                                                     detailstemplate,
                                                                                     advisorytext,
                                                                                     False,
                                                                                     theme))
            Else
                ' Without an exception, only the name, the text and the two templates go into the
                ' simpler report.
                dwin.DisplayHtml.NavigateToString(CrashReporter.GetVBFormattedSimpleReport(name,
                                                                                           textbody,
                                                                                           detailstemplate,
                                                                                           advisorytext,
                                                                                           False,
                                                                                           theme))
            End If

            ' The plain text block is hidden, so the content appears only as HTML.
            dwin.MainText.Visibility = Visibility.Hidden
            dwin.btnOK.Tag = Nothing
            dwin.btnOK.ToolTip = Nothing
            ' Captions are fixed to Ja, Nein and Wiederholen, and any tag or tooltip the window
            ' set beforehand is cleared.
            dwin.btnOK.Content = "Ja"
            dwin.btnCancel.Tag = Nothing
            dwin.btnCancel.ToolTip = Nothing
            dwin.btnCancel.Content = "Nein"
            dwin.btnRetry.Tag = Nothing
            dwin.btnRetry.ToolTip = Nothing
            dwin.btnRetry.Content = "Wiederholen"
            dwin.btnCancel.Visibility = Visibility.Visible

            ' The dark look applies on a mobile box or with the Mobile theme.
            If RARuntime.Instance.RAPlatz.IsMobileBox OrElse theme.Equals(DialogThemes.Mobile) Then
                dwin.setDarkTheme()
            End If

            ' ShowDialog returns a Nullable(Of Boolean). Only True enters this block, so any other
            ' way of closing keeps Cancel.
            If dwin.ShowDialog() Then
                ' When the window holds compressed cloud content and the lower-cased Windows user
                ' name is listed in CloudAgent.Programmerteam, that content opens in a second,
                ' non-modal window and the result stays Cancel.
                If dwin.CompressedCloudContent IsNot Nothing AndAlso CloudAgent.Programmerteam.Contains(Environment.UserName.ToLower) Then
                    dwin.CompressedCloudContent.setColumnMinWidth()
                    Dim frame As New DialogWindow
                    ' Takes the outer HTML of the element with id "Content" and replaces every
                    ' "small" with "html"; for example, "<small>x</small>" becomes
                    ' "<html>x</html>".
                    frame.DisplayHtml.NavigateToString(dwin.CompressedCloudContent.GetElementByIdSafe("Content").OuterHtml.Replace("small", "html"))
                    frame.Show()
                Else
                    result = DialogButtons.OK
                End If
            End If

        End Using

        Return result
    End Function


    ''' <summary>
    ''' Zeigt eine einfache Meldung mit fester Schrift, die keine Fensterbestandteile verwendet
    ''' </summary>
    Private Shared Sub ShowOutOfMemoryMessage()
        ' Hier wird alles vermieden, was auch nur etwas Platz im Store verbrauchen könnte

        MessageBox.Show(My.Resources.MemoryMessage, "NOVADESK", MessageBoxButton.OK)
    End Sub

End Class
