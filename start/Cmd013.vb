' Console commands over the zip wrappers. Create, List, Extract and RemoveEntries each build a
' fresh SharpZipper for one whole-archive call. Archive instead opens one FileSharpZipper inside a
' Using block and calls Save itself after a change. Passwords come from a fixed argument position
' through Password, where "-" means no password. The exit code follows the wrapper's Boolean
' result, except in List and Archive, which return 0 once they finish.
Imports System.IO
Imports galvolin.common.razip
Imports galvolin.common.razip.SharpZip

''' <summary>Commands of 013_galvolincommonrazipSharpZip: zip, list, unzip and remove through SharpZipper and FileSharpZipper.</summary>
Public Module Cmd013

    Private Function Password(args As String(), index As Integer) As String
        ' A missing argument and "-" both give the empty string; e.g. args {"a.zip", "-"} with
        ' index 1 gives "".
        Return If(args.Length > index AndAlso args(index) <> "-", args(index), "")
    End Function

    <Command("zip-create", "<zip> <password|-> <file>...  zip files into a flat archive (SharpZipper.Zip)")>
    Public Function Create(args As String()) As Integer
        Need(args, 3, "zip-create <zip> <password|-> <file>...")
        Dim zipper As New SharpZipper()
        ' Progress events print each entry's name and its rounded percentage while Zip runs.
        AddHandler zipper.ProgressChanged, Sub(s, e) Console.WriteLine("  " & e.Name & " " & Math.Round(e.Percentage) & "%")
        ' Every argument from the third on is a file to add, and the count printed below is
        ' derived the same way.
        Dim ok = zipper.Zip(args.Skip(2).ToList(), args(0), Password(args, 1))
        Console.WriteLine(If(ok, "Zipped " & (args.Length - 2) & " files into " & args(0), "Zip failed"))
        Return If(ok, 0, 1)
    End Function

    <Command("zip-list", "<zip> [password|-] [pattern]  list an archive's entries (SharpZipper.GetFileList)")>
    Public Function List(args As String()) As Integer
        Need(args, 1, "zip-list <zip> [password|-] [pattern]")
        ' When no pattern is given an empty one is passed; matching ignores case.
        For Each name In New SharpZipper().GetFileList(args(0), Password(args, 1), If(args.Length > 2, args(2), ""), StringComparison.OrdinalIgnoreCase)
            Console.WriteLine(name)
        Next
        Return 0
    End Function

    <Command("zip-extract", "<zip> <target-dir> <password|-> <entry>...  unzip entries (SharpZipper.UnZip)")>
    Public Function Extract(args As String()) As Integer
        Need(args, 4, "zip-extract <zip> <target-dir> <password|-> <entry>...")
        ' Entry names start at the fourth argument, after archive, target folder and password.
        Dim ok = New SharpZipper().UnZip(args.Skip(3).ToList(), args(0), args(1), Password(args, 2))
        Console.WriteLine(If(ok, "Extracted " & (args.Length - 3) & " entries to " & args(1), "Unzip failed (unknown entry, wrong password or entry outside the target)"))
        Return If(ok, 0, 1)
    End Function

    <Command("zip-remove", "<zip> <password|-> <entry>...  remove entries (SharpZipper.Remove)")>
    Public Function RemoveEntries(args As String()) As Integer
        Need(args, 3, "zip-remove <zip> <password|-> <entry>...")
        Dim ok = New SharpZipper().Remove(args.Skip(2).ToList(), args(0), Password(args, 1))
        ' After a successful removal the archive is listed again with a new zipper to show what is
        ' left.
        Console.WriteLine(If(ok, "Removed; left: " & String.Join(", ", New SharpZipper().GetFileList(args(0), Password(args, 1))), "Remove failed"))
        Return If(ok, 0, 1)
    End Function

    <Command("zip-archive", "<zip> <password|-> <add|extract|read|remove|list> [file|entry] [dest]  work on one archive (FileSharpZipper)")>
    Public Function Archive(args As String()) As Integer
        Need(args, 3, "zip-archive <zip> <password|-> <add|extract|read|remove|list> [file|entry] [dest]")
        ' The third constructor argument is True for list, read and extract, which only read the
        ' archive; add and remove are followed by Save.
        Using zipper As New FileSharpZipper(args(0), Password(args, 1), args(2) = "list" OrElse args(2) = "read" OrElse args(2) = "extract")
            Select Case args(2)
                Case "add" : zipper.Add(args(3), Path.GetFileName(args(3))) : zipper.Save()
                Case "remove" : zipper.Remove(args(3)) : zipper.Save()
                Case "extract" : Console.WriteLine("Extracted " & zipper.Extract(args(3), args(4)))
                ' The entry is read as text through a StreamReader over its memory stream.
                Case "read" : Console.WriteLine(New StreamReader(zipper.GetEntryMemoryStream(args(3))).ReadToEnd())
            End Select
            ' The entry list and the methods are printed for every operation; an unknown operation
            ' does nothing else.
            Console.WriteLine("Entries: " & String.Join(", ", zipper.GetEntrys()) & " (" & zipper.CompressionMethod.ToString() & ", " & zipper.EncryptionMethod.ToString() & ")")
        End Using
        Return 0
    End Function
End Module
