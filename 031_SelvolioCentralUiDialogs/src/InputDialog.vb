' Shows a chiffre input dialog and returns OK or Cancel, either in-process as a modal InputWindow
' or through the [Async] helper. On the [Async] path a background worker hosts a named pipe server
' that passes the dialog's BeforeOKClick and LinkClicked messages to the shared events, and it
' answers BeforeOKClick with the cancel flag. On the in-process path the window's events are
' forwarded to the same shared events, and the entered text is stored in InputText. Both paths end
' by resetting SharedProperties.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Pipes
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows
Imports System.Windows.Controls
Imports Selvolio.Shared.View
Imports galvolin.common.ramain

''' <summary>
''' Provides a dialog containing a ChiffreBox 
''' </summary>
Public Class InputDialog
    Private Const DEFAULT_TITLE As String = "Lexora Eingabe"

    ''' <summary>
    ''' Shared so that handlers get input from either path; a handler sets cancel to True to reject
    ''' the entered value.
    ''' </summary>
    Public Shared Event BeforeOKClick(chiffre As String, ByRef cancel As Boolean)
    Public Shared Event LinkClicked(href As String)

    Public Shared Function Show(text As String, title As String) As DialogButtons
        Dim result As DialogButtons = DialogButtons.Cancel

        ' widthCalc is 120 unless the per-user chiffre.flg file exists, in which case it is 96; it
        ' only feeds the path decision below.
        Dim widthCalc = 120
        Dim filePath = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", RARuntime.Instance.RABenutzer.lNummer.ToString(), $"chiffre.flg")
        If File.Exists(filePath) Then
            widthCalc = 96
        End If

        ' With the file present, 96 > 96 is False, so only ShowAsync selects the [Async] path;
        ' without the file, that path is also taken when no async dialog is shown yet.
        If SharedProperties.ShowAsync OrElse (widthCalc > 96 And Not [Async].IsAsyncShown()) Then
            ' The pipe server is started before ShowAsync is called, so it can wait for the
            ' dialog's connection while the dialog runs.
            Dim serverInstance = New BackgroundWorker
            AddHandler serverInstance.DoWork, AddressOf OnDoWork
            serverInstance.WorkerSupportsCancellation = True
            serverInstance.RunWorkerAsync()
            Dim asyncInstance = New [Async]
            result = asyncInstance.ShowAsync(text, title, "<DialogType>Chiffre</DialogType>", True)
            serverInstance.CancelAsync()

        Else
            result = ShowIntern(text, title)
        End If
        SharedProperties.ResetDefaults()

        Return result
    End Function

    Private Shared Sub OnDoWork(sender As Object, e As DoWorkEventArgs)
        Try
            ' Grants read/write and instance creation to the current user, and full control to
            ' creator owner and LocalSystem.
            Dim ps As PipeSecurity = New PipeSecurity()
            Dim currentUser As SecurityIdentifier
            Using identity = WindowsIdentity.GetCurrent()
                currentUser = identity.User
            End Using
            ps.AddAccessRule(New PipeAccessRule(currentUser, PipeAccessRights.ReadWrite Or PipeAccessRights.CreateNewInstance, AccessControlType.Allow))
            ps.AddAccessRule(New PipeAccessRule(New SecurityIdentifier(WellKnownSidType.CreatorOwnerSid, Nothing), PipeAccessRights.FullControl, AccessControlType.Allow))
            ps.AddAccessRule(New PipeAccessRule(New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), PipeAccessRights.FullControl, AccessControlType.Allow))
            ' A duplex, message-mode server named InputDialog, with up to 254 instances and
            ' 20-byte in and out buffers.
            Dim pipe = New NamedPipeServerStream("InputDialog", PipeDirection.InOut, 254, PipeTransmissionMode.Message, PipeOptions.WriteThrough, 20, 20, ps)
            Using reader = New StreamReader(pipe)
                Using writer = New StreamWriter(pipe)
                    Try
                        pipe.WaitForConnection()
                        Dim msg As String
                        ' Reads one line per message until the client closes and ReadLine returns
                        ' Nothing. A BeforeOKClick line carries the entered value after its prefix
                        ' and is answered with True or False. A LinkClicked line is raised without
                        ' a reply, and other lines are ignored.
                        While (True)
                            msg = reader.ReadLine()
                            If (msg Is Nothing) Then Exit While
                            If (msg.StartsWith("BeforeOKClick:")) Then
                                Dim chiffre = msg.Substring("BeforeOKClick:".Length)
                                Dim cancel = False
                                RaiseEvent BeforeOKClick(chiffre, cancel)
                                writer.WriteLine(cancel.ToString())
                                writer.Flush()
                            ElseIf (msg.StartsWith("LinkClicked:")) Then
                                RaiseEvent LinkClicked(msg.Substring("LinkClicked:".Length))
                            End If
                        End While
                    Catch ex As Exception
                    Finally
                        ' Disconnects only a client that is still connected.
                        If pipe.IsConnected Then pipe.Disconnect()
                    End Try
                End Using
            End Using
        Catch ex As Exception
        End Try

    End Sub

    Private Shared Function ShowIntern(text As String, title As String) As DialogButtons
        Dim result As DialogButtons = DialogButtons.Cancel
        Try
            Using inputWnd = New InputWindow()
                inputWnd.Title = title
                inputWnd.MainText.Text = text
                ' The link is hidden when the text contains lohn in any letter case.
                If text.ToLower().Contains("lohn") Then inputWnd.LinkLabel.Visibility = Visibility.Hidden
                AddHandler inputWnd.BeforeOKClick, AddressOf OnBeforeOKClick
                AddHandler inputWnd.LinkClicked, AddressOf OnLinkClicked
                ' When entry 249 of RADat contains I, the contents of the OK and Cancel buttons
                ' are switched through Common.SwitchButtonContent.
                If RARuntime.Instance.RADat(249).Contains("I") Then Common.SwitchButtonContent(New Button() {inputWnd.btnOK, inputWnd.btnCancel}, False)

                ' ShowDialog gives Nothing or False after Escape, closing the window or using the
                ' link, so each of these yields Cancel.
                result = If(inputWnd.ShowDialog().GetValueOrDefault(), DialogButtons.OK, DialogButtons.Cancel)

                ' InputText holds the password only after OK; otherwise it is set to an empty
                ' string.
                _InputText = If(result.Equals(DialogButtons.OK), inputWnd.ChiffreBox.Password, String.Empty)
            End Using
        Catch ex As Exception
            ' On any exception the error is shown and the result stays Cancel.
            ErrorDialog.Show("Eingabe anzeigen", ex, "Leider ist ein Problem aufgetreten")
        End Try

        Return result
    End Function

    Public Shared Property InputText As String

    ''' <summary>
    ''' The cancel flag is passed ByRef through to the shared handlers, so their decision reaches
    ''' the window.
    ''' </summary>
    Public Shared Sub OnBeforeOKClick(chiffre As String, ByRef cancel As Boolean)
        RaiseEvent BeforeOKClick(chiffre, cancel)
    End Sub

    Private Shared Sub OnLinkClicked(href As String)
        Dim lizenz = New selvolio.business.lizenzierung.lizenz(selvolio.business.lizenzierung.lizenz.eWasStarten.selvoliosupport)
    End Sub

    ''' <summary>
    ''' Only the key dpivalue, compared without regard to case, is supported; any other key returns
    ''' the Integer 0.
    ''' </summary>
    Public Shared Function GetProperty(key As String) As Object
        If (key.ToLower().Equals("dpivalue")) Then
            Return [Async].DpiValue
        Else
            Return 0
        End If
    End Function
End Class
