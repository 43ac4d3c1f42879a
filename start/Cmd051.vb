' Runs the helpers of the core library from the command line, one command per area, and prints
' each call's result next to its name. Most commands call the helpers in a fixed order and then
' read the effect back: core-log reads the log file it wrote, core-store loads what it just saved,
' core-lock locks, checks and unlocks the same file, and core-window saves one form's bounds and
' restores them on a second form. Arguments are positional and are mostly passed on unchanged; the
' few defaults (30 days, an empty password, the name SELVOLIO) are set inside each command.
Imports System.IO
Imports System.Xml
Imports SELVOLIO.SA.Core

''' <summary>Commands of 051_SELVOLIOSACore: logging, files and paths, hashes, XML/JSON storage, INI cache, lock files, XML, encodings, attachment splitting, window state, Win32 helpers.</summary>
Public Module Cmd051

    <Command("core-log", "<log-file> <text>  Util.WriteLog and Logger.AddText into a log file")>
    Public Function Log(args As String()) As Integer
        Need(args, 2, "core-log <log-file> <text>")
        ' The default log file is set first, so both the direct WriteLog call and the logger's
        ' forwarded text go into the file given on the command line.
        Util.SetDefaultLogFile(args(0))
        Util.WriteLog(args(1))
        Using logger As New Logger()
            ' The logger's WriteLog event is routed to Util.WriteLog, so the logger's output lands
            ' in the same default log file.
            AddHandler logger.WriteLog, Sub(s, e) Util.WriteLog(e.ToString())
            logger.AddText("core-log", args(1))
        End Using
        ' The whole log file is printed, including lines written by earlier runs.
        For Each line In File.ReadAllLines(args(0))
            Console.WriteLine(line)
        Next
        Return 0
    End Function

    <Command("core-files", "<names <path>|copy <file> <folder>|convert <text>>  Util path names, copy/backup/move/delete, conversions")>
    Public Function Files(args As String()) As Integer
        ' Need is given the minimum count of two and the usage text; copy needs a third argument,
        ' which is checked again inside its branch.
        Need(args, 2, "core-files names <path> | copy <file> <folder> | convert <text>")
        Select Case args(0)
            Case "names"
                Dim p = args(1)
                Console.WriteLine("AddBS: " & Util.AddBS(p) & " | RemoveBS: " & Util.RemoveBS(p))
                Console.WriteLine("ExtractPath: " & Util.ExtractPath(p) & " | ExtractFileName: " & Util.ExtractFileName(p) & " | ExtractExtension: " & Util.ExtractExtension(p) & " | ExtractFolderName: " & Util.ExtractFolderName(p))
            Case "copy"
                Need(args, 3, "core-files copy <file> <folder>")
                ' Trailing slashes are removed and exactly one is added, so out and out// both
                ' become out/ before file names are appended.
                Dim folder = args(2).TrimEnd("/"c) & "/"
                Console.WriteLine("CreateDirectory: " & Util.CreateDirectory(folder))
                Dim target = folder & Util.ExtractFileName(args(1))
                Console.WriteLine("CopyFile: " & Util.CopyFile(args(1), target, True))
                ' Create, restore and delete of the backup run in this order on the copied file,
                ' so the copy is where the backup helpers look for it.
                Console.WriteLine("Backup_Create: " & Util.Backup_Create(target, True, False) & " | Backup_Restore: " & Util.Backup_Restore(target, False) & " | Backup_Delete: " & Util.Backup_Delete(target))
                ' The unique name is computed while the copy still exists in the folder, and the
                ' copy is then moved to that name and deleted.
                Dim unique = Util.GetUniqueFileName(folder, Util.ExtractFileName(args(1)))
                Console.WriteLine("GetUniqueFileName: " & unique)
                Console.WriteLine("MoveFile: " & Util.MoveFile(target, folder & unique) & " -> " & folder & unique)
                Console.WriteLine("GetTempFileName: " & Util.GetTempFileName(Util.GetTempDirectory()))
                Console.WriteLine("DeleteFile: " & Util.DeleteFile(folder & unique) & " | exists: " & File.Exists(folder & unique))
            Case Else
                ' Any other first word converts args(1), with -1 and Date.MinValue as the
                ' fallbacks passed for text that is not a number or a date.
                Console.WriteLine("ToInt: " & Util.ToInt(args(1), -1) & " | ToBoolean: " & Util.ToBoolean(args(1)) & " | ToDateTime: " & Util.ToDateTime(args(1), Date.MinValue).ToString("yyyy-MM-dd HH:mm:ss"))
        End Select
        Return 0
    End Function

    <Command("core-hash", "<SHA256|SHA384|SHA512|MD5|RIPEMD160> <text-or-file> [file2]  hash; with file2 IsSameFileVersion/IsFileOutOfDate")>
    Public Function Hash(args As String()) As Integer
        Need(args, 2, "core-hash <type> <text-or-file> [file2]")
        ' Enum.Parse is called with ignoreCase True, so sha256 and SHA256 both select the same
        ' hash type; an unknown name throws.
        Dim type = CType([Enum].Parse(GetType(HashType), args(0), True), HashType)
        ' The second argument is hashed as a file whenever a file of that name exists, otherwise
        ' as text, so a text that happens to be an existing path is hashed as that file.
        If File.Exists(args(1)) Then
            Console.WriteLine("CalculateFileHash: " & Util.CalculateFileHash(args(1), type))
        Else
            Console.WriteLine("CalculateHash: " & Util.CalculateHash(args(1), type, True))
        End If
        If args.Length > 2 Then
            ' IsFileOutOfDate is asked about the first file with a limit of 30 days.
            Console.WriteLine("IsSameFileVersion: " & Util.IsSameFileVersion(args(1), args(2)) & " | IsFileOutOfDate(30 days): " & Util.IsFileOutOfDate(args(1), 30))
        End If
        Return 0
    End Function

    <Command("core-store", "<xml|json> <file> <password|-> [text...]  save texts (encrypted with a password) and load them back; no texts: load only")>
    Public Function Store(args As String()) As Integer
        Need(args, 3, "core-store <xml|json> <file> <password|-> [text...]")
        ' A single dash stands for no password, so the file is saved and loaded with an empty
        ' password.
        Dim password = If(args(2) = "-", "", args(2))
        Dim texts = args.Skip(3).ToList()
        Dim loaded As List(Of String)
        ' Only the word json selects the JSON helper; any other first argument stores XML.
        If args(0) = "json" Then
            ' Without texts after the password nothing is written and the existing file is only
            ' loaded.
            If texts.Count > 0 Then SerializerHelper_Json(Of List(Of String)).SerializeToFile(texts, args(1), password)
            loaded = SerializerHelper_Json(Of List(Of String)).DeserializeFromFile(args(1), password, Nothing)
        Else
            If texts.Count > 0 Then SerializerHelper.Serialize(texts, args(1), password)
            loaded = SerializerHelper.Deserialize(Of List(Of String))(args(1), password, True)
        End If
        Console.WriteLine("Loaded " & loaded.Count & " texts: " & String.Join(", ", loaded))
        Return 0
    End Function

    <Command("core-ini", "<file> <section> [key] [default]  CachedINIReader: value (string/int/bool) or the section's entries")>
    Public Function Ini(args As String()) As Integer
        Need(args, 2, "core-ini <file> <section> [key] [default]")
        If args.Length > 2 Then
            Dim def = If(args.Length > 3, args(3), "")
            ' Read takes the section, key and default first and the file last, while
            ' ContainsSection and GetEntryNames take the file first. The same key is read three
            ' times, and the type of the default (text, -1, False) chooses the string, integer or
            ' boolean reading.
            Console.WriteLine("Read: " & CachedINIReader.Read(args(1), args(2), def, args(0)) & " | int: " & CachedINIReader.Read(args(1), args(2), -1, args(0)) & " | bool: " & CachedINIReader.Read(args(1), args(2), False, args(0)))
        Else
            Console.WriteLine("ContainsSection: " & CachedINIReader.ContainsSection(args(0), args(1)))
            Console.WriteLine("Sections: " & String.Join(", ", CachedINIReader.GetSectionNames(args(0))))
            Console.WriteLine("Entries: " & String.Join(", ", CachedINIReader.GetEntryNames(args(0), args(1))))
        End If
        Return 0
    End Function

    <Command("core-accel", "[key] [days]  AppStartAccelerator.Start: this program's start profile in %TEMP%\SELVOLIO\StartAccelerator (old or other versions' profiles are deleted)")>
    Public Function Accel(args As String()) As Integer
        ' The optional second argument is the number of days, 30 if absent; CInt throws when it is
        ' not a number. The optional first argument is the key, empty if absent.
        AppStartAccelerator.Start(If(args.Length > 1, CInt(args(1)), 30), If(args.Length > 0, args(0), ""))
        Dim dir = Util.GetTempDirectory("SELVOLIO\StartAccelerator\", False)
        Console.WriteLine("Profile folder: " & dir)
        For Each f In Directory.GetFiles(dir)
            Console.WriteLine("  " & Path.GetFileName(f))
        Next
        Return 0
    End Function

    <Command("core-lock", "<file> <content>  Locker: lock, check, read, lock again, unlock")>
    Public Function Lock(args As String()) As Integer
        Need(args, 2, "core-lock <file> <content>")
        ' The file is locked twice in a row, so the second result shows how Lock answers for a
        ' file already locked by this instance.
        Console.WriteLine("Lock: " & Locker.Lock(args(0), args(1)))
        Console.WriteLine("IsLocked: " & Locker.IsLocked(args(0)) & " | IsLockedByThisInstance: " & Locker.IsLockedByThisInstance(args(0)))
        Console.WriteLine("TryReadLockedFileContent: " & Locker.TryReadLockedFileContent(args(0)))
        Console.WriteLine("Lock again: " & Locker.Lock(args(0), args(1)))
        ' Unlock runs again after the instance unlock, so its result shows the answer for a file
        ' that is no longer locked; the existence check shows whether the lock file is left
        ' behind.
        Console.WriteLine("UnlockIfIsLockedByThisInstance: " & Locker.UnlockIfIsLockedByThisInstance(args(0)) & " | Unlock again: " & Locker.Unlock(args(0)) & " | exists: " & File.Exists(args(0)))
        Return 0
    End Function

    <Command("core-xml", "<xml-file> <xpath-of-parent> <child> [default-bool]  XmlHelper.GetChildNodeValue")>
    Public Function Xml(args As String()) As Integer
        Need(args, 3, "core-xml <xml-file> <xpath-of-parent> <child> [default-bool]")
        Dim doc As New XmlDocument()
        doc.Load(args(0))
        ' SelectSingleNode returns Nothing when the XPath matches no node, and that Nothing is
        ' passed on as the parent.
        Dim parent = doc.SelectSingleNode(args(1))
        Console.WriteLine("Value: " & XmlHelper.GetChildNodeValue(parent, args(2)))
        ' The optional fourth argument is a boolean default, and CBool turns it into the value for
        ' the boolean overload.
        If args.Length > 3 Then Console.WriteLine("Bool: " & XmlHelper.GetChildNodeValue(parent, args(2), CBool(args(3))))
        Return 0
    End Function

    <Command("core-encoding", "<file>  EncodingDetector and CharsetDetectorA")>
    Public Function EncodingOf(args As String()) As Integer
        Need(args, 1, "core-encoding <file>")
        Dim name = EncodingDetector.FromFile(args(0))
        ' The encoding name is printed even when GetEncoding returns Nothing; the code page is
        ' added only when an encoding is found.
        Dim enc = EncodingDetector.GetEncoding(name)
        Console.WriteLine("EncodingDetector: " & name & If(enc Is Nothing, "", " (code page " & enc.CodePage & ")"))
        Console.WriteLine("CharsetDetectorA: " & CharsetDetectorA.FromFile(args(0)))
        Return 0
    End Function

    <Command("core-split", "<max-bytes> <out-folder> <file...>  AttachmentSplitter: mail parts under a size")>
    Public Function Split(args As String()) As Integer
        Need(args, 3, "core-split <max-bytes> <out-folder> <file...>")
        ' The size limit comes first on the command line, then the output folder, and every later
        ' argument is a file to split.
        Dim result = AttachmentSplitter.Split(args.Skip(2).ToList(), args(1), CLng(args(0)))
        Console.WriteLine("Messages: " & result.CountMessages)
        For Each item In result.Items
            Console.WriteLine("  " & item.MessageNumber & ": " & item.File & " (" & Util.GetFileSize(item.File) & " bytes)")
        Next
        Return 0
    End Function

    <Command("core-window", "<key> <x> <y> <w> <h>  WindowPositionAndSize: save a form's bounds (HKCU) and restore them on a new form")>
    Public Function Window(args As String()) As Integer
        Need(args, 5, "core-window <key> <x> <y> <w> <h>")
        Using f As New Form()
            ' Manual start position with Show before the bounds are set keeps the bounds given
            ' here from being replaced by a default placement.
            f.StartPosition = FormStartPosition.Manual
            f.Show()
            f.DesktopBounds = New Rectangle(CInt(args(1)), CInt(args(2)), CInt(args(3)), CInt(args(4)))
            WindowPositionAndSize.Save(f, args(0))
            Console.WriteLine("Saved: " & f.DesktopBounds.ToString())
        End Using
        Using g As New Form()
            ' The second form is never shown; the restored bounds and state are read from it
            ' directly.
            WindowPositionAndSize.Restore(g, args(0))
            Console.WriteLine("Restored: " & g.DesktopBounds.ToString() & " " & g.WindowState.ToString())
        End Using
        Return 0
    End Function

    <Command("core-win32", "<ipc|instance|service|accent|folder> [arg]  Win32/Windows-service/shell helpers, run up to their system call")>
    Public Function Win32(args As String()) As Integer
        Need(args, 1, "core-win32 <ipc|instance|service|accent|folder> [arg]")
        ' Without a second argument every helper gets SELVOLIO as its name, service or root
        ' folder.
        Dim arg = If(args.Length > 1, args(1), "SELVOLIO")
        Select Case args(0)
            Case "ipc"
                Console.WriteLine("IPC.Send: " & IPC.Send(arg, "Hallo"))
            Case "instance"
                Dim helper As New InstanceHelper(arg)
                Console.WriteLine("IsOtherInstanceRunning: " & helper.IsOtherInstanceRunning())
                helper.CleanUp()
            Case "service"
                Console.WriteLine("ServiceStatus: " & ServiceHelper.GetServiceStatusText(arg))
            Case "accent"
                Console.WriteLine("Accent: " & ColorHelper.AccentColorSet.GetImmersiveColor(ImmersiveColor.SystemAccent).ToString())
            Case Else
                ' With a root folder the shell's folder dialog ("Shell.Application") is used.
                Console.WriteLine("BrowseForDirectory: " & Util.BrowseForDirectory("", arg))
        End Select
        Return 0
    End Function
End Module
