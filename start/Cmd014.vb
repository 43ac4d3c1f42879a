' Console commands that try parts of the core library: the phonetic key of names, the hooks of
' ObjectCollectionBase through a subclass that prints each one, an event fired through EventHelper
' with a SynchronizeInvoke target, and Win32 drive-mapping lookups. The drive lookups go through
' Report, so a missing DLL or entry point prints a message instead of ending the command. Each
' command returns 0 once it completes.
Imports System.Threading
Imports ra.business.cloudbox.Logic
Imports talrevik.central.Core
Imports talrevik.central.Core.Collections
Imports talrevik.central.Core.Winapi

''' <summary>Commands of 014_talrevikcentralCore: phonetic keys, the observable collection, cross-thread events, drive mapping.</summary>
Public Module Cmd014

    <Command("core-phonetic", "<name> [name...]  Cologne phonetic key of each name (LibFactory.GetDefaultPhonetic)")>
    Public Function CorePhonetic(args As String()) As Integer
        Need(args, 1, "core-phonetic <name> [name...]")
        ' One key object serves every name given.
        Dim phonetic = LibFactory.GetDefaultPhonetic()
        For Each name In args
            Console.WriteLine(name & " -> " & phonetic.GetKey(name))
        Next
        Return 0
    End Function

    ''' <summary>The collection of the command: prints each hook of ObjectCollectionBase it receives.</summary>
    Private Class ReportingCollection
        Inherits ObjectCollectionBase(Of String)

        Public Overrides Sub OnItemAdded(item As String)
            Console.WriteLine("added: " & item)
        End Sub

        Public Overrides Sub OnItemRemoved(item As String)
            Console.WriteLine("removed: " & item)
        End Sub

        Public Overrides Sub OnItemsRemoved(items As IEnumerable(Of String))
            Console.WriteLine("removed all: " & String.Join(", ", items))
        End Sub

        Protected Overrides Sub OnDispose()
            Console.WriteLine("disposed")
            ' The base disposal still runs after the message is printed.
            MyBase.OnDispose()
        End Sub
    End Class

    <Command("core-list", "<item> [item...] [-item...]  add the items to an ObjectCollectionBase, remove those given as -item, then the rest")>
    Public Function CoreList(args As String()) As Integer
        Need(args, 1, "core-list <item> [item...] [-item...]")
        Using items As New ReportingCollection()
            For Each a In args
                ' A leading minus removes the rest of the text, e.g. "-b" removes "b"; every other
                ' argument is added.
                If a.StartsWith("-") Then items.Remove(a.Substring(1)) Else items.Add(a)
            Next
            Console.WriteLine("count: " & items.Count)
            ' The items still left are removed in one call before Using disposes the collection,
            ' so "disposed" is printed last.
            items.RemoveAll()
        End Using
        Return 0
    End Function

    <Command("core-event", "<text>  fire an event through EventHelper.FireEvent and a SynchronizeInvoke worker thread")>
    Public Function CoreEvent(args As String()) As Integer
        Need(args, 1, "core-event <text>")
        ' The caller's thread id and name are printed so they can be compared with the handler's.
        Console.WriteLine("caller thread: " & Thread.CurrentThread.ManagedThreadId & " '" & Thread.CurrentThread.Name & "'")
        Dim handler As Func(Of String, String) =
            Function(text)
                Console.WriteLine("handler thread: " & Thread.CurrentThread.ManagedThreadId & " '" & Thread.CurrentThread.Name & "' got " & text)
                Return text.ToUpperInvariant()
            End Function
        Using sync As New SynchronizeInvoke()
            ' The SynchronizeInvoke object lives only for this one call and is disposed right
            ' after it.
            Console.WriteLine("result: " & CStr(EventHelper.FireEvent(sync, handler, args(0))))
        End Using
        Return 0
    End Function

    <Command("core-drive", "<letter> [path]  drive mapping of a letter (Subst, kernel32) and UNC path (MPR, mpr.dll)")>
    Public Function CoreDrive(args As String()) As Integer
        Need(args, 1, "core-drive <letter> [path]")
        ' Only the first character of the first argument counts as the drive letter; without a
        ' path its root is used, e.g. "Z" gives "Z:\".
        Dim path = If(args.Length > 1, args(1), args(0)(0) & ":\")
        Report("Subst.GetDriveMapping(" & args(0)(0) & ")", Function() Subst.GetDriveMapping(args(0)(0)))
        Report("MPR.GetUNCPath(" & path & ")", Function() MPR.GetUNCPath(path))
        Report("MPR.IsDriveMapped(" & args(0)(0) & ")", Function() MPR.IsDriveMapped(args(0)(0)).ToString())
        Return 0
    End Function

    Private Sub Report(call_ As String, run As Func(Of String))
        Try
            Console.WriteLine(call_ & " = """ & run() & """")
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Console.WriteLine(call_ & ": the Win32 call failed: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub
End Module
