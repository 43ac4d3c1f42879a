' Console commands that call the dialog library's entry points and print what they return or where
' they stopped. Show and Hint catch the exception raised when the window is reached and report it
' as a normal outcome. Props feeds key=value pairs to the bridge and prints the shared settings
' they leave, Tooltip builds a small form around the tooltip provider, and Resolve loads one
' assembly with the resolver's handler installed for that call only.
Imports System.IO
Imports System.Reflection
Imports Selvolio.Central.Ui.Dialogs

''' <summary>
''' Commands of 031_SelvolioCentralUiDialogs: the suite's dialogs. The message, question, error, chiffre and
''' hint windows are WPF (DialogWindow, InputWindow), which does not run under Mono: a command runs the dialog's
''' own code up to the window and says so. The VB6 bridge's settings, the hint's "do not show again" state, the
''' WinForms tooltip provider and the assembly probing run whole.
''' </summary>
Public Module Cmd031

    <Command("dialog-show", "<message|question|error|input> <text> [title]  a dialog through its Show, up to the WPF window")>
    Public Function Show(args As String()) As Integer
        Need(args, 2, "dialog-show <message|question|error|input> <text> [title]")
        Dim title = If(args.Length > 2, args(2), String.Empty)
        Dim result As DialogButtons
        Try
            ' The dialog kind is matched case-insensitively, so 'Message' and 'message' open the
            ' same dialog.
            Select Case args(0).ToLower()
                Case "message" : result = MessageDialog.Show(args(1), title)
                Case "question" : result = QuestionDialog.Show(args(1), title, 1)
                Case "error" : result = ErrorDialog.Show(args(1), New InvalidOperationException(args(1)), title)
                Case "input" : result = InputDialog.Show(args(1), title)
                ' ArgumentException is the one failure the When filter below excludes, so an
                ' unknown kind escapes the command instead of being reported as having reached the
                ' window.
                Case Else : Throw New ArgumentException("unknown dialog: " & args(0))
            End Select
        Catch ex As Exception When Not TypeOf ex Is ArgumentException
            Console.WriteLine(args(0) & ": ran up to the WPF window (" & ex.GetType().Name & ": " & ex.Message & ")")
            Return 0
        End Try
        Console.WriteLine(args(0) & ": " & result.ToString())
        Return 0
    End Function

    <Command("dialog-hint", "<text> <title> <key>  a hint with its ""do not show again"" key (Dialog.ini [Hinweis]); a new one runs up to the window")>
    Public Function Hint(args As String()) As Integer
        Need(args, 3, "dialog-hint <text> <title> <key>")
        Try
            ' A hint whose key is already marked as not to be shown again returns without a
            ' window, so only a new key reaches the catch below.
            Console.WriteLine("hint " & args(2) & ": " & HintDialog.Show(args(0), args(1), args(2)).ToString())
        Catch ex As Exception
            Console.WriteLine("hint " & args(2) & ": to be shown; ran up to the WPF window (" & ex.GetType().Name & ": " & ex.Message & ")")
        End Try
        Return 0
    End Function

    <Command("dialog-props", "<key=value>...  the VB6 bridge's SetProperty (RADialogsCom) and the dialog settings it leaves")>
    Public Function Props(args As String()) As Integer
        Need(args, 1, "dialog-props <key=value>...")
        Dim com As New RADialogsCom()
        For Each arg In args
            ' Each argument is split at its first '=', so 'a=b=c' sets key a to 'b=c'; an argument
            ' without '=' makes IndexOf return -1, and Substring(0, -1) then throws
            ' ArgumentOutOfRangeException.
            com.SetProperty(arg.Substring(0, arg.IndexOf("="c)), arg.Substring(arg.IndexOf("="c) + 1))
        Next
        ' Printing SharedProperties after the loop shows what the SetProperty calls left there.
        Console.WriteLine(SharedProperties.ToString().TrimEnd())
        Console.WriteLine("Theme: " & SharedProperties.Theme.ToString() & ", WindowRect: " & SharedProperties.WindowRect.ToString() &
                          ", Checkbox: " & SharedProperties.CheckboxKey & "/" & SharedProperties.CheckboxText & ", dpi: " & InputDialog.GetProperty("dpivalue").ToString())
        Return 0
    End Function

    <Command("dialog-tooltip", "<title> <body> [ms]  a WinForms form whose button carries a TooltipEx tooltip; closes after ms (default 1500)")>
    Public Function Tooltip(args As String()) As Integer
        Need(args, 2, "dialog-tooltip <title> <body> [ms]")
        Try
            ' The form is built in a separate method because the runtime loads TooltipEx when it
            ' compiles the method that uses it; a load failure then arises at this call, where the
            ' catch can see it.
            ShowTooltipForm(args)
        Catch ex As TypeLoadException
            ' TooltipEx keeps its TooltipWindow (WPF) in a field, so the class itself needs WPF.
            Console.WriteLine("TooltipEx ran up to its WPF TooltipWindow (" & ex.GetType().Name & ")")
            Return 0
        End Try
        Console.WriteLine("tooltip """ & args(0) & """ registered; the mouse shows it in a TooltipWindow (WPF)")
        Return 0
    End Function

    Private Sub ShowTooltipForm(args As String())
        Dim tips As New TooltipEx()
        Using form As New Form() With {.Text = "TooltipEx", .Width = 300, .Height = 120}
            Dim button As New Button() With {.Text = args(0), .Left = 20, .Top = 20, .Width = 200}
            form.Controls.Add(button)
            tips.SetTooltipText(button, Nothing, args(0), args(1))
            ' CanExtend is asked about a control and about a plain string, so the output contrasts
            ' the two kinds of target.
            Console.WriteLine("CanExtend(button): " & tips.CanExtend(button) & ", CanExtend(form text): " & tips.CanExtend(form.Text))
            ' The Close call is handed to RunAfter before ShowDialog, which blocks until the form
            ' closes; the third argument gives the delay in milliseconds, 1500 when absent.
            RunAfter(If(args.Length > 2, CInt(args(2)), 1500), Sub() form.Close())
            form.ShowDialog()
        End Using
    End Sub

    <Command("dialog-resolve", "<assembly>  loads an assembly with the dialogs' resolver (next to the dialogs, else ..\..\DLLS)")>
    Public Function Resolve(args As String()) As Integer
        Need(args, 1, "dialog-resolve <assembly>")
        ' The handler is added just before the load and removed in Finally, so the resolver takes
        ' part only in this one Assembly.Load, whether it succeeds or throws.
        AssemblyResolver.Instance.AddResolveHandler()
        Try
            Dim asm = Assembly.Load(args(0))
            Console.WriteLine(asm.GetName().Name & " " & asm.GetName().Version.ToString() & " from " & asm.Location)
        Catch ex As Exception
            Console.WriteLine(args(0) & ": not found (" & ex.GetType().Name & ")")
        Finally
            AssemblyResolver.Instance.RemoveResolveHandler()
        End Try
        Return 0
    End Function

End Module
