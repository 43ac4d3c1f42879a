' Command-line front end for the master-data services. CaseFileS serves the case-file search,
' single load, recent list and dunning colour. AddressS searches addresses, AppUserS and
' CaseOwnerS list users and case handlers, and two removers and a deleter change address data.
' Each command creates its own service and prints the results separated by tabs. The address text
' search is asynchronous: it runs a WPF dispatcher frame until the service's completion event ends
' it.
Imports System.Windows.Threading
Imports galvolin.common.ramain
Imports Selvolio.MasterData.DataProvider.Addresses
Imports Selvolio.MasterData.DataProvider.Service

''' <summary>Commands of 042_SelvolioMasterDataDataProvider: case-file and address search, one case file, recent case files, dunning colour, users and case handlers, address relations, temporary addresses.</summary>
Public Module Cmd042

    <Command("md-casefiles", "<search text>  search case files (CaseFileS: SQL or the pool's name index); prints number, short and long description")>
    Public Function CaseFiles(args As String()) As Integer
        Need(args, 1, "md-casefiles <search text>")
        Dim service As New CaseFileS()
        ' All arguments are joined with spaces, so a search for several words needs no quotes.
        service.Load(String.Join(" ", args))
        For Each cf In service.CaseFiles
            Console.WriteLine(cf.Number & vbTab & cf.ShortDescription & vbTab & cf.Description)
        Next
        Return 0
    End Function

    <Command("md-casefile", "<number> [users]  load one case file (CaseFileS.LoadCaseFileModel; users: user case files n/50 count)")>
    Public Function CaseFile(args As String()) As Integer
        Need(args, 1, "md-casefile <number> [users]")
        Dim service As New CaseFileS() With {.IncludeUserCaseFiles = args.Contains("users")}
        Dim cf = service.LoadCaseFileModel(args(0))
        ' A missing model and a model with an empty number are both reported as not found, with
        ' exit code 1.
        If cf Is Nothing OrElse cf.Number.Length = 0 Then Console.WriteLine("not found: " & args(0)) : Return 1
        ' Case owner, section and sign are joined without separators.
        Console.WriteLine(cf.Number & vbTab & cf.ShortDescription & vbTab & cf.Description & vbTab & cf.CaseOwner & cf.Section & cf.Sign & If(cf.IsAbgelegt, vbTab & "abgelegt", ""))
        Return 0
    End Function

    <Command("md-recent", "[save <number>|clear]  the user's recent case files (Benutzer\<n>\Akte.ini [AktenMRU]); save adds one, clear empties the list")>
    Public Function Recent(args As String()) As Integer
        Dim service As New CaseFileS() With {.IncludeUserCaseFiles = True}
        ' save and clear are checked independently. After either one, the list is read again, so
        ' the output shows the stored state.
        If args.Length >= 2 AndAlso args(0) = "save" Then service.SaveRecent(service.LoadCaseFileModel(args(1)))
        If args.Length >= 1 AndAlso args(0) = "clear" Then service.ClearAllRecent()
        For Each entry In service.LoadAllRecentRaw()
            Console.WriteLine(entry)
        Next
        Return 0
    End Function

    <Command("md-dunning", "<number>  highest dunning level of the case file (OP list) and the colour of the number box")>
    Public Function Dunning(args As String()) As Integer
        Need(args, 1, "md-dunning <number>")
        Dim service As New CaseFileS()
        Dim level = service.OPMahnstufe(args(0))
        ' The dunning level chosen above is what selects the brush whose colour is printed.
        Console.WriteLine("Mahnstufe " & level & vbTab & service.CaseFileBrush(level).Color.ToString())
        Return 0
    End Function

    <Command("md-addresses", "<number|search text>  search addresses (AddressS: SQL or the ADR text files of pool and GOADR)")>
    Public Function Addresses(args As String()) As Integer
        Need(args, 1, "md-addresses <number|search text>")
        Dim service As New AddressS()
        Dim number As Integer
        ' An argument that parses as an integer loads that address number at once. "Meier 12"
        ' fails to parse and becomes a text search.
        If Integer.TryParse(args(0), number) Then
            service.Load(number)
        Else
            ' The search starts on the dispatcher's timer: run the dispatcher until it completes.
            Dim frame As New DispatcherFrame()
            ' The handler is attached before LoadAsync, so a completion raised during that call
            ' still ends the frame. PushFrame returns only once Continue is False.
            AddHandler service.LoadAsyncCompleted, Sub() frame.Continue = False
            service.LoadAsync(String.Join(" ", args))
            Dispatcher.PushFrame(frame)
        End If
        For Each a In service.Addresses
            Console.WriteLine(a.Number & vbTab & a.FullName & vbTab & a.Street & vbTab & a.City)
        Next
        Return 0
    End Function

    <Command("md-users", "  users of the program (AppUserS) and case handlers (CaseOwnerS)")>
    Public Function Users(args As String()) As Integer
        For Each u In New AppUserS()
            Console.WriteLine("user " & u.Number & vbTab & u.Name)
        Next
        For Each o In New CaseOwnerS()
            Console.WriteLine("owner " & o.Token & vbTab & o.Description)
        Next
        Return 0
    End Function

    <Command("md-remove-relations", "<address no> [case file no...]  remove the address's relations: from the participants of the given case files (AddressRelationsFromCaseFileRemover), else from the addresses that name it (AddressRelationsFromAddressesRemover)")>
    Public Function RemoveRelations(args As String()) As Integer
        Need(args, 1, "md-remove-relations <address no> [case file no...]")
        Dim param As New RemoveAddressRelationsParams()
        param.AddressInfos = {New AddressInfo() With {.AddressNr = args(0), .RelatedCaseFileNrs = args.Skip(1).ToArray()}}
        ' With case-file numbers, the case-file remover is used; with the address number alone,
        ' the addresses remover is used. CType gives both branches of If the interface type.
        Dim remover As IAddressRelationsRemover = If(args.Length > 1, CType(New AddressRelationsFromCaseFileRemover(), IAddressRelationsRemover), New AddressRelationsFromAddressesRemover())
        Console.WriteLine("changed: " & remover.RemoveAddressRelations(param).ChangedDatasetsCount)
        Return 0
    End Function

    <Command("md-delete-temp", "<address no>...  mark addresses temporary through Selvolio.Kanzlei.Datenschutz.Loeschung.exe (TemporaryAddressesDeleter)")>
    Public Function DeleteTemporary(args As String()) As Integer
        Need(args, 1, "md-delete-temp <address no>...")
        Try
            ' CInt converts each argument. A non-numeric one throws, and the handler below reports
            ' the error with exit code 1.
            Call New TemporaryAddressesDeleter().Delete(args.Select(Function(a) CInt(a)).ToList())
            ' The count printed is the number of arguments, not a figure returned by the deleter.
            Console.WriteLine("deleted: " & args.Length)
            Return 0
        Catch ex As Exception
            ' The deletion program is not part of this suite: print what the call met.
            Console.WriteLine(ex.GetType().FullName & ": " & ex.Message)
            Return 1
        End Try
    End Function
End Module
