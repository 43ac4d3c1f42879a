' Console commands around the DropBox helper class, each forwarding to one of its shared members
' and printing the answer. dropbox-path and dropbox-register return 1 on failure, and the others
' always return 0. Any registration state lives inside DropBox, not in these commands.
Imports talrevik.common.dropbox

''' <summary>Commands of 026_talrevikcommondropbox: the local Dropbox folder, the app registration (DropNet stand-in: the sign-in is refused), quota, sync state.</summary>
Public Module Cmd026

    <Command("dropbox-path", "  local Dropbox root (%APPDATA%\Dropbox: config.db while Dropbox runs, host.db, info.json)")>
    Public Function DropboxPath(args As String()) As Integer
        Console.WriteLine("Dropbox running: " & DropBox.IsDropBoxRunning())
        Dim path = DropBox.GetDropBoxDataPath()
        Console.WriteLine("Dropbox root: " & If(path = "", "(not found)", path))
        ' An empty path means no Dropbox root was found, which gives exit code 1.
        Return If(path = "", 1, 0)
    End Function

    <Command("dropbox-register", "  register """ & DropBox.APP_NAME & """ with a Dropbox account (stored token, else sign-in and the wizard window)")>
    Public Function DropboxRegister(args As String()) As Integer
        Dim registered = DropBox.RegisterApp()
        Console.WriteLine("registered: " & registered)
        ' The exit code mirrors the registration result, 0 when registered and 1 otherwise.
        Return If(registered, 0, 1)
    End Function

    <Command("dropbox-unregister", "  forget the stored Dropbox token (%APPDATA%\selvolio\config\db)")>
    Public Function DropboxUnregister(args As String()) As Integer
        DropBox.UnregisterApp()
        ' IsAppRegistered is queried after UnregisterApp to show whether the stored token is gone.
        Console.WriteLine("registered: " & DropBox.IsAppRegistered())
        Return 0
    End Function

    <Command("dropbox-quota", "  quota of the registered Dropbox account (0 when no account answers)")>
    Public Function DropboxQuota(args As String()) As Integer
        Dim info = DropBox.GetQuotaInfo()
        Console.WriteLine("quota: " & info.quota & ", normal: " & info.normal & ", shared: " & info.shared)
        Return 0
    End Function

    <Command("dropbox-changed", "<path>  is the file or folder still syncing (Dropbox pipe), changed on the server (metadata hash)")>
    Public Function DropboxChanged(args As String()) As Integer
        Need(args, 1, "dropbox-changed <path>")
        Console.WriteLine("changed (local sync): " & DropBox.IsChanged(args(0)))
        ' The wait for local sync runs between the local check and the server comparison. All
        ' three results are printed, whatever each returns.
        Console.WriteLine("synced: " & DropBox.WaitForDropboxSynced(args(0)))
        Console.WriteLine("changed (server): " & DropBox.IsChangedRemote(args(0)))
        Return 0
    End Function
End Module
