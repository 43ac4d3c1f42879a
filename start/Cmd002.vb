' Console commands over CloudBoxProvider and its helpers: each parses its arguments, calls one
' provider method and prints what came back, returning 1 when a lookup or mapping fails and 0
' otherwise. The collecting commands share PrintBoxes for their output. cloud-map collects the
' boxes of a folder without mapping, picks one by folder name and only then maps it. That is why
' the drive it reports is read from the box object after MapBox returns.
Imports ra.business.cloudbox
Imports ra.business.cloudbox.Logic.Provider
Imports ra.business.cloudbox.Logic.Provider.helper
Imports ra.business.cloudbox.Model

''' <summary>Commands of 002_rabusinesscloudbox: find C-Box/CloudBox/M-Box data folders, map them to drive letters (subst, mpr.dll), unmap, name and licence of a box.</summary>
Public Module Cmd002

    <Command("cloud-boxes", "  collect the cloud boxes (<drive>\ra\de-sync, Dropbox root, Boxcryptor) and map them to drive letters")>
    Public Function CloudBoxes(args As String()) As Integer
        PrintBoxes(CloudBoxProvider.collectAllBoxes())
        Return 0
    End Function

    <Command("cloud-mobile", "[folder [map|user]]  collect the mobile boxes (M-Box) in a folder, else in <Dat>\de-sync; map: map them too; user: the current user's box only")>
    Public Function CloudMobile(args As String()) As Integer
        ' The second argument is the option. With fewer than two arguments it is empty, so
        ' 'cloud-mobile C:\x' falls to the last branch and passes opt = "map", which is False, and
        ' collects without mapping.
        Dim opt = If(args.Length > 1, args(1), "")
        If args.Length = 0 Then
            ' With no folder argument the default collection runs, unmapped.
            PrintBoxes(CloudBoxProvider.CollectAllMobileBoxes(False))
        ElseIf opt = "user" Then
            PrintBoxes(CloudBoxProvider.CollectAllMobileBoxesFromPathForCurrentUser(args(0), False))
        Else
            PrintBoxes(CloudBoxProvider.CollectAllMobileBoxesFromPath(args(0), opt = "map"))
        End If
        Return 0
    End Function

    <Command("cloud-map", "<folder> <box folder name>  map the mobile box found in the folder to a free drive letter")>
    Public Function CloudMap(args As String()) As Integer
        Need(args, 2, "cloud-map <folder> <box folder name>")
        ' FirstOrDefault yields Nothing when no collected box has that folder name. If several
        ' boxes share the name, only the first one is mapped.
        Dim box = CloudBoxProvider.CollectAllMobileBoxesFromPath(args(0), False).FirstOrDefault(Function(b) b.FolderName = args(1))
        If box Is Nothing Then
            Console.WriteLine("no box " & args(1) & " in " & args(0))
            Return 1
        End If
        Dim mapped = CloudBoxProvider.MapBox(box)
        ' box.Mapping is read after MapBox returns, so it shows whatever the call left on this
        ' same box object.
        Console.WriteLine("mapped: " & mapped & ", drive: " & box.Mapping)
        Return If(mapped, 0, 1)
    End Function

    <Command("cloud-unmap", "[drive]  unmap a box drive and delete its folder, or without drive unmap every box drive")>
    Public Function CloudUnmap(args As String()) As Integer
        If args.Length = 0 Then
            CloudBoxProvider.UnmapAllDrives()
            Console.WriteLine("box drives unmapped")
            Return 0
        End If
        Dim done = CloudBoxProvider.UnmapAndDelete(args(0))
        Console.WriteLine("unmapped and deleted: " & done)
        Return If(done, 0, 1)
    End Function

    <Command("cloud-name", "<box folder name>  display name of a box folder (C-Box_NAME R-M_LIZENZ, M-Box LIZENZ!RMO NAME)")>
    Public Function CloudName(args As String()) As Integer
        Need(args, 1, "cloud-name <box folder name>")
        Console.WriteLine(CloudBoxNameProvider.cBoxFolder2DisplayName(args(0)))
        Return 0
    End Function

    <Command("cloud-license", "<ra folder>  licence owner and number of a box's data folder, and its kind")>
    Public Function CloudLicense(args As String()) As Integer
        Need(args, 1, "cloud-license <ra folder>")
        Dim info = SystemInfos.GetLicenseInfo(args(0))
        Console.WriteLine("owner: " & info.LicenseOwner & ", number: " & info.LicenseNumber)
        ' Both kind checks receive the same folder as the licence lookup, so all three lines
        ' describe one data folder.
        Console.WriteLine("cloud box: " & SystemInfos.IsCloudBox(args(0)) & ", mobile box: " & SystemInfos.IsMobileBox(args(0)))
        Return 0
    End Function

    Private Sub PrintBoxes(boxes As List(Of CloudBox))
        Console.WriteLine(boxes.Count & " box(es)")
        For Each box In boxes
            ' An empty Mapping prints as '-', so unmapped boxes still fill the mapping column.
            Console.WriteLine(box.Name & " | " & box.SourcePath & " | licence: " & box.Lizenz & " | cloud: " & box.IsCloudBox & ", mobile: " & box.IsMobileBox &
                              " | mapping: " & If(box.Mapping = "", "-", box.Mapping))
        Next
    End Sub
End Module
