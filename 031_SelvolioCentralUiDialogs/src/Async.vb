Imports System.Threading
Imports System.Text.RegularExpressions

''' <summary>
''' Shows a dialog apart from its caller: on a thread of its own (STA, own dispatcher) that hosts the dialog.
''' On that thread IsAsyncShown is True, so the dialog classes show in-process there; the settings travel as
''' the switches that the callers append to the title or the hint key.
''' </summary>
Public Class [Async]

    <ThreadStatic> Private Shared _asyncShown As Boolean

    ''' <summary>
    ''' True on the thread that hosts an asynchronous dialog.
    ''' </summary>
    Public Shared Function IsAsyncShown() As Boolean
        Return _asyncShown
    End Function

    ''' <summary>
    ''' True when the screen runs above 96 dpi, where the dialogs are shown apart from a caller that is not DPI-aware.
    ''' </summary>
    Public Shared Function IsAsyncDPI() As Boolean
        Return DpiValue > 96
    End Function

    ''' <summary>
    ''' The screen's dpi; 96 where none can be read.
    ''' </summary>
    Public Shared ReadOnly Property DpiValue As Integer
        Get
            Try
                Using g = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                    Return CInt(g.DpiX)
                End Using
            Catch
                Return 96
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Shows the dialog on its host thread.
    ''' </summary>
    ''' <param name="arguments">"&lt;DialogType&gt;Message|Question|Chiffre&lt;/DialogType&gt;" (a question with
    ''' "&lt;DefaultButton&gt;n&lt;/DefaultButton&gt;"); anything else is a hint's key with its switches</param>
    ''' <param name="wait">waits for the answer; else returns Default at once</param>
    Public Function ShowAsync(text As String, title As String, arguments As String, wait As Boolean) As DialogButtons
        Dim result = DialogButtons.Default
        Dim failure As Exception = Nothing
        ' A failing host ends alone, as a process of its own would; a caller that waits learns of it.
        Dim host As New Thread(Sub()
                                   _asyncShown = True
                                   Try
                                       Dim answer = ShowHosted(text, title, arguments)
                                       If wait Then result = answer
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                               End Sub)
        host.SetApartmentState(ApartmentState.STA)
        host.IsBackground = Not wait
        host.Start()
        If wait Then
            host.Join()
            If failure IsNot Nothing Then Throw New InvalidOperationException("The dialog host failed: " & failure.Message, failure)
        End If
        Return result
    End Function

    ''' <summary>
    ''' The host's part: it starts from the default settings, as a process of its own would, and calls the dialog.
    ''' </summary>
    Friend Shared Function ShowHosted(text As String, title As String, arguments As String) As DialogButtons
        SharedProperties.ResetDefaults()
        Select Case Regex.Match(arguments, "<DialogType>(.*?)</DialogType>").Groups(1).Value
            Case "Message"
                Return MessageDialog.Show(text, title)
            Case "Question"
                Return QuestionDialog.Show(text, title, CInt(Val(Regex.Match(arguments, "<DefaultButton>(.*?)</DefaultButton>").Groups(1).Value)))
            Case "Chiffre"
                Return InputDialog.Show(text, title)
            Case Else
                Return HintDialog.Show(text, title, arguments)
        End Select
    End Function

End Class
