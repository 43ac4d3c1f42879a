' Console commands over the DMS libraries: case number parsing and ordering, data pool paths,
' E-Akte rights, document encryption, the feature version gate and the rubric list. Each command
' passes its arguments to one library area and prints one line per result. dms-crypt and
' dms-version change state and undo it in the same run. The document is encrypted and then
' decrypted back, and each begin call on a version object is paired with its end call inside a
' Using block.
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.RAM
Imports galvolin.bu.dms.DMSData.VersionControl
Imports DMSCrypt = galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources

''' <summary>Commands of the DMS (004/005 galvolin.bu.dms): case numbers (Aktennummer), pools (CDatenPool), E-Akte rights (CRechteEWF, RECHTE.INI).</summary>
Public Module Cmd004

    <Command("dms-aktennr", "<nummer/jj[-u]> [<nummer/jj[-u]>]  parses a case number of the E-Akte (Aktennummer): parts, forms, sort key; with two numbers their order")>
    Public Function AktenNr(args As String()) As Integer
        Need(args, 1, "dms-aktennr 123/23-2 [7/24]")
        Dim a As New Aktennummer(args(0))
        Console.WriteLine("Nummer: " & a.Nummer & "  Jahrgang: " & a.Jahrgang4 & "  Unterakte: " & a.UnterAkte &
                          "  Akte: " & a.Akte & "  Voll: " & a.ToString & "  Schlüssel: " & a.SortKey)
        If args.Length > 1 Then
            Dim b As New Aktennummer(args(1))
            ' The nested If prints '<' or '>' when that operator holds and '=' otherwise. Two
            ' numbers that are neither less nor greater, such as 7/24 and 7/24, print as equal.
            Console.WriteLine(a.ToString & If(a < b, " < ", If(a > b, " > ", " = ")) & b.ToString)
        End If
        ' The exit code is 1 when the parsed Nummer is not positive.
        Return If(a.Nummer > 0, 0, 1)
    End Function

    <Command("dms-pool", "[<kurzpool|pfad>]  the current data pool and its short name (CDatenPool); with an argument the other form of that pool")>
    Public Function Pool(args As String()) As Integer
        Console.WriteLine("Pool: " & CDatenPool.sCurrPoolPath & "  Kurz: " & CDatenPool.sCurrShortPool & "  Name: " & CDatenPool.sCurrPoolName &
                          "  Extern: " & CDatenPool.IsCurrentPoolExtern)
        For Each p In CDatenPool.getDatenPools()
            Console.WriteLine("  " & p.Key & " = " & p.Value)
        Next
        If args.Length > 0 Then
            ' An absolute path is turned into its short pool name. Anything else is taken as a
            ' short name and turned into its path.
            If CDatenPool.IsPathAbsolute(args(0)) Then
                Console.WriteLine(args(0) & " -> " & CDatenPool.GetShortPool(args(0)))
            Else
                Console.WriteLine(args(0) & " -> " & CDatenPool.GetPoolPathFromShort(args(0)))
            End If
        End If
        Return 0
    End Function

    <Command("dms-rechte", "<benutzer> <referat> <sb> <postkorb-benutzer>  E-Akte rights of a user from the pool's RECHTE.INI (CRechteEWF)")>
    Public Function Rechte(args As String()) As Integer
        Need(args, 4, "dms-rechte 2 01 AB 3")
        ' CInt throws on a non-numeric user number. The fourth argument is converted with CInt
        ' again below for the send-to-basket check, while the other checks receive their arguments
        ' as text.
        Dim ben = CInt(args(0))
        Console.WriteLine("Referat " & args(1) & ": " & CRechteEWF.hasReferatRightX(ben, args(1)))
        Console.WriteLine("Sachbearbeiter " & args(2) & ": " & CRechteEWF.hasSBRightX(ben, args(2)))
        Console.WriteLine("Postkorb " & args(3) & ": " & CRechteEWF.hasPostkorbRightX(ben, args(3)))
        Console.WriteLine("In Postkorb senden " & args(3) & ": " & CRechteEWF.HasRightToSendToPostBasket(ben, CInt(args(3))))
        Return 0
    End Function

    <Command("dms-crypt", "<datei> <nummer/jj>  encrypts a document file in place as the DMS stores it (DMSDocumentCryptionFactory), then decrypts it again")>
    Public Function Crypt(args As String()) As Integer
        Need(args, 2, "dms-crypt brief.txt 123/23")
        ' The original bytes are kept in memory so the round trip can be compared byte for byte
        ' after decryption.
        Dim before = IO.File.ReadAllBytes(args(0))
        Using ds = DMSDocumentDataSourceBase.CreateNewDataSource(DataSourceModel.XML)
            Dim cryptor = DMSCrypt.DMSDocumentCryptionFactory.GetDefaultCryptor()
            ' The file info ties the encryption to the case number from the second argument and to
            ' record ID 1.
            Dim ok = cryptor.Encrypt(ds, args(0), New DMSCrypt.DMSCryptFileInfo With {.Akte = New DMSCrypt.Aktennummer(args(1)), .DMSDocumentRecordID = 1})
            Console.WriteLine("Verschlüsselt: " & ok & "  erkannt: " & cryptor.IsEncrypted(ds, args(0)) & "  Bytes: " & before.Length & " -> " & New IO.FileInfo(args(0)).Length)
            Dim info = cryptor.Decrypt(ds, args(0))
            ' same is True only if decryption restored exactly the bytes read before encryption.
            ' The exit code needs both this and a successful Encrypt.
            Dim same = before.SequenceEqual(IO.File.ReadAllBytes(args(0)))
            Console.WriteLine("Entschlüsselt: " & If(info Is Nothing, "-", info.ToString()) & "  wie vorher: " & same)
            Return If(ok AndAlso same, 0, 1)
        End Using
    End Function

    <Command("dms-version", "<feature> [migrate]  the E-Akte feature's version gate (DMSVersionControl.beginRunning/endRunning); with migrate its migration (DMSVersionControlManager), e.g. Major; runs up to 024's kernel32 INI calls")>
    Public Function Version(args As String()) As Integer
        Need(args, 1, "dms-version FileStructure [migrate]")
        Dim info = DMSVersionControlManager.getVersionInfo(args(0))
        Console.WriteLine(info.ModuleName & "/" & info.sFeatureName & "  Version: " & info.iVersionNr & "  Fallback: " & info.iFallBackVersionNr & "  Stufe: " & info.sFeatureLevel)
        If args.Length > 1 Then
            ' Any second argument, whatever its text, runs the migration path instead of the
            ' running gate. beginMigration and endMigration(True) are called in that order within
            ' one statement.
            Using m As New DMSVersionControlManager(args(0))
                Console.WriteLine("beginMigration: " & m.beginMigration() & " (" & m.LastMigrationRequestStatus.ToString() & ")  endMigration: " & m.endMigration(True) & "  freigegeben: " & m.IsReleased)
            End Using
        Else
            Using v As New DMSVersionControlManager.DMSVersionControl(args(0))
                Console.WriteLine("beginRunning: " & v.beginRunning() & " (" & v.LastRunningStatus.ToString() & ", " & v.LastVersionStatusActionFlags.ToString() & ")  freigegeben: " & v.IsReleased)
                ' endRunning is called whatever beginRunning returned, before the object is
                ' disposed.
                v.endRunning()
            End Using
        End If
        Return 0
    End Function

    <Command("dms-rubriken", "  the E-Akte's rubrics (RubrikCollection from mas\Rubrik.msk of the pool, else of the data folder): key, text, colour")>
    Public Function Rubriken(args As String()) As Integer
        For Each kv In DMSCrypt.RubrikCollection.Instance
            ' An empty Color prints as '-'; otherwise its red, green and blue components are
            ' printed.
            Console.WriteLine("'" & kv.Key & "'  " & kv.Value.Text & "  " & If(kv.Value.Color.IsEmpty, "-", kv.Value.Color.R & "," & kv.Value.Color.G & "," & kv.Value.Color.B))
        Next
        Return 0
    End Function

End Module
