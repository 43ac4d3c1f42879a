Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.Central.Documents.Channels

''' <summary>
''' Commands of 027_SelvolioCentralDocumentsChannels: the output channels of a document for an address (the COM
''' class Functions as the letter programs call it). Sending ends at the outside programs it starts (GO mailer,
''' e-message creator) and the late-bound output and document manager assemblies; the error report is 031's WPF
''' dialog, which Mono lacks.
''' </summary>
Public Module Cmd027

    ''' <summary>Hands key=value arguments to Functions.SetProperty; the others are returned.</summary>
    Private Function SetProperties(fn As Functions, args As IEnumerable(Of String)) As List(Of String)
        Dim rest As New List(Of String)
        For Each arg In args
            If arg.Contains("=") Then
                fn.SetProperty(arg.Substring(0, arg.IndexOf("="c)), arg.Substring(arg.IndexOf("="c) + 1))
            Else
                rest.Add(arg)
            End If
        Next
        Return rest
    End Function

    <Command("chan-get", "<addressnumber> [key=value...]  the channels of the address (GetChannelSetting), e.g. akte=12/24 checkadrwndonly=true")>
    Public Function GetChannels(args As String()) As Integer
        Need(args, 1, "chan-get <addressnumber> [key=value...]")
        Dim fn As New Functions()
        SetProperties(fn, args.Skip(1))
        Dim channels = fn.GetChannelSetting(CInt(args(0)))
        Console.WriteLine($"address {args(0)}: {channels} ({CInt(channels)}), sending required: {fn.IsSendingRequired}")
        Return 0
    End Function

    <Command("chan-send", "<addressnumber> <file[|file]> [channels] [key=value...]  SendFile over the address's channels or the given ones (e.g. GoApp,EMail)")>
    Public Function Send(args As String()) As Integer
        Need(args, 2, "chan-send <addressnumber> <file[|file]> [channels] [key=value...]")
        Dim fn As New Functions()
        Dim rest = SetProperties(fn, args.Skip(2))
        fn.GetChannelSetting(CInt(args(0)))
        If rest.Count > 0 Then fn.SelectedChannels = CType([Enum].Parse(GetType(DocumentChannel), rest(0), True), DocumentChannel)
        ' A GO recipient dialog (showgodialog=true) is confirmed with its preselection after 1.5 s.
        RunAfter(1500, Sub()
                           If Application.OpenForms.Count > 0 Then Application.OpenForms(Application.OpenForms.Count - 1).DialogResult = DialogResult.OK
                       End Sub)
        Try
            Console.WriteLine("sent: " & fn.SendFile(args(1)).ToString())
        Catch ex As Exception
            Console.WriteLine($"send ran up to the error report ({ex.GetType().Name}: {ex.Message})")
        End Try
        Dim exports = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "go", "exp")
        If Directory.Exists(exports) Then
            For Each f In Directory.GetFiles(exports)
                Console.WriteLine("GO export " & Path.GetFileName(f) & ":" & vbLf & File.ReadAllText(f).TrimEnd())
            Next
        End If
        Return 0
    End Function

    <Command("chan-lxb", "<file[|file]> [password]  packs the files into an LXB archive in the temp folder (ConvertToLxb); with a password it is then encrypted (EncryptLxbFile)")>
    Public Function Lxb(args As String()) As Integer
        Need(args, 1, "chan-lxb <file[|file]> [password]")
        ' modCommon is a Friend module and nothing in the program calls these two yet: reached by reflection.
        Dim m = GetType(Functions).Assembly.GetType("Selvolio.Central.Documents.Channels.modCommon")
        Dim archive = CStr(m.GetMethod("ConvertToLxb").Invoke(Nothing, {args(0)}))
        Console.WriteLine("LXB: " & archive & " (" & New FileInfo(archive).Length & " bytes)")
        If args.Length > 1 Then Console.WriteLine("encrypted: " & CStr(m.GetMethod("EncryptLxbFile").Invoke(Nothing, {archive, args(1)})) & " (" & New FileInfo(archive).Length & " bytes)")
        Return 0
    End Function
End Module
