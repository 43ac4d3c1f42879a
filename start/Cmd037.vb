' Commands around the reader of old form files. One computes a TVP mask file name; others load a
' form from a file, from a pool folder or by TVP number, and print its pages, elements and
' variables through PrintForm. FormPool starts the runtime and returns its pool path, throwing
' when startup fails. It is called before every load, so the runtime is always running by then.
Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.Designer.OldFormLoader

''' <summary>Commands of 037_SelvolioDesignerOldFormLoader: the reader of old WinDesign/WDM form files.</summary>
Public Module Cmd037

    ''' <summary>Starts the runtime on the start's data folder; the form files lie under its pool (data/ra/dat).</summary>
    Private Function FormPool() As String
        ' Failure throws here instead of returning an exit code, so the callers need no check of
        ' their own.
        If Not SetupSuite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")) Then Throw New InvalidOperationException("the runtime did not start")
        Return RARuntime.Instance.RAPlatz.sPoolPath
    End Function

    <Command("form-name", "<prefix> <type> <number> <read-only 0|1> <page>  file name of a TVP mask (GetTVPFormName)")>
    Public Function FormName(args As String()) As Integer
        Need(args, 5, "form-name <prefix> <type> <number> <read-only 0|1> <page>")
        ' Only "1" means read-only; CInt converts the numeric arguments.
        Console.WriteLine(OldForm.GetTVPFormName(args(0), CInt(args(1)), CInt(args(2)), args(3) = "1", CInt(args(4))))
        Return 0
    End Function

    <Command("form-load", "<file> | <pool-folder|-> <file> [formular-typ 1|2|3|0]  read a form (- is the runtime's pool): pages, elements, variables")>
    Public Function FormLoad(args As String()) As Integer
        Need(args, 1, "form-load <file> | <pool-folder|-> <file> [formular-typ]")
        ' The runtime is started even for a single file path, although only the two-argument form
        ' uses the pool.
        Dim pool = FormPool()
        Dim form As New OldForm()
        If args.Length = 1 Then
            form.Load(args(0))
        Else
            ' "-" takes the runtime's pool as the folder, and the form type defaults to 0.
            form.Load(If(args(0) = "-", pool, args(0)), args(1), If(args.Length > 2, CInt(args(2)), 0))
        End If
        PrintForm(form)
        Return 0
    End Function

    <Command("form-tvp", "<form-nr> <kennzeichen> <read-only 0|1> <pool-id> [masken-id]  load a TVP mask by number from <pool>\ims\frm")>
    Public Function FormTvp(args As String()) As Integer
        Need(args, 4, "form-tvp <form-nr> <kennzeichen> <read-only 0|1> <pool-id> [masken-id]")
        ' Besides printing the pool, FormPool starts the runtime before the load by number;
        ' masken-id defaults to 0.
        Console.WriteLine("Pool: " & FormPool())
        Dim form As New OldForm()
        form.Load(CInt(args(0)), args(1), args(2) = "1", CInt(args(3)), If(args.Length > 4, CInt(args(4)), 0))
        PrintForm(form)
        Return 0
    End Function

    <Command("form-usertext", "<file> [formular-typ]  read a form from the runtime's pool; the texts of its elements (BT_81..99 from Benutzer\userentr.bin)")>
    Public Function FormUserText(args As String()) As Integer
        Need(args, 1, "form-usertext <file> [formular-typ]")
        Dim pool = FormPool()
        Console.WriteLine("User " & RARuntime.Instance.RABenutzer.lNummer & ", " & Path.Combine(pool, "Benutzer", "userentr.bin"))
        Dim form As New OldForm()
        ' Here the form type defaults to 2, unlike 0 in form-load.
        form.Load(pool, args(0), If(args.Length > 1, CInt(args(1)), 2))
        ' The elements of all pages are flattened, and only Text elements are printed.
        For Each e In form.Pages.SelectMany(Function(p) p.RepElemList).Where(Function(x) x.Type = enumType.Text)
            Console.WriteLine("  Text: " & e.Text)
        Next
        Return 0
    End Function

    Private Sub PrintForm(form As OldForm)
        Dim n = 0
        For Each p In form.Pages
            n += 1
            Dim a = p.TextArea
            ' n numbers the pages from 1. The "0.##" format shows at most two decimals, so 3.456
            ' prints as 3.46 and 4 as 4.
            Console.WriteLine(String.Format("Page {0} {1}: text area {2:0.##},{3:0.##} {4:0.##}x{5:0.##} DIP, font {6} {7}", n, p.FileName, a.Left, a.Top, a.Width, a.Height, a.Font, a.FontSize))
            For Each e In p.RepElemList
                ' Line breaks in an element's text are shown as " | ", and Nothing text prints as
                ' empty.
                Console.WriteLine(String.Format("  {0} {1} at {2:0.##},{3:0.##} {4:0.##}x{5:0.##}, {6} {7} {8}, enabled {9}, tab {10}: {11}",
                                                e.Type, e.VarName & If(e.VarType = enumVarType.CheckBox, " (CheckBox)", ""), e.Left, e.Top, e.Width, e.Height, e.FontFamily, e.FontSize, e.FontStyle, e.Enabled, e.TabIndex, e.Text?.Replace(vbCrLf, " | ")))
            Next
            Console.WriteLine("  Variables: " & String.Join(", ", p.VariableNames))
        Next
        Console.WriteLine("Pages: " & n & "; all variables: " & String.Join(", ", form.AllVariablesNames))
    End Sub
End Module
