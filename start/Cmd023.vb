' res-mdb writes the embedded empty database template to the given path, prints CreateMDB's result
' with the file size or 'no file', and returns 1 when CreateMDB reports failure.
Imports System.IO
Imports galvolin.common.resource

''' <summary>Commands of 023_galvolincommonresource: the empty WDM database template.</summary>
Public Module Cmd023

    <Command("res-mdb", "<target-file>  write the embedded empty WDM database template (clsResource.CreateMDB)")>
    Public Function CreateMdb(args As String()) As Integer
        Need(args, 1, "res-mdb <target-file>")
        Dim ok = clsResource.CreateMDB(args(0))
        Dim size = If(File.Exists(args(0)), New FileInfo(args(0)).Length.ToString() & " bytes", "no file")
        Console.WriteLine("CreateMDB(" & args(0) & ") = " & ok & " (" & size & ")")
        Return If(ok, 0, 1)
    End Function
End Module
