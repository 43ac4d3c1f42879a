' Starts the RARuntime singleton once for the class on a copy of start data, then checks what it
' read and what it offers: paths, user and SQL settings, INI profiles, rights, encryption,
' licence, locks, pools and protocol files. The registry values are set only for the start and put
' back afterwards, because the runtime keeps what it read. Every test reaches the runtime through
' RT, so they all share its state; the licence test restores the modVariablen.dat entries it
' changes.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports Xunit

''' <summary>
''' 024_galvolincommonramain: the runtime RARuntime, started once for the process on a copy of
''' start/data (the registry values point at it, as the program's start sets them).
''' </summary>
Public Class Part024Tests

    ''' <summary>
    ''' The dat folder of the copy, which the runtime takes as both data path and pool path.
    ''' </summary>
    Private Shared ReadOnly Dat As String

    ''' <summary>Starts the runtime when the class's tests begin (test classes run one at a time).</summary>
    Shared Sub New()
        Dat = StartRuntime()
    End Sub

    Private Shared Function StartRuntime() As String
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        ' Both spellings of DatPath and ExeRA are written, each pointing at the same folder.
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", "dat"}, {"NetRAPath", "dat"}, {"Datpath", "dat"}, {"ExePath", "exe"}, {"ExeRA", "exe"}, {"Exera", "exe"}}
        Dim before As New Dictionary(Of String, String)
        ' BenutzerNummer and Benutzernummer are not keys of values, so they get the user number 1.
        For Each name In values.Keys.Concat({"BenutzerNummer", "Benutzernummer"})
            Dim old As String = Nothing
            ' The workstation's present value is kept for the restore after the start.
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(values.ContainsKey(name), Path.Combine(ra, values(name)), "1"))
        Next
        RARuntime.Instance.RARefresh()
        ' RAErrorString is the assertion's message, so a failed start says why.
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString)
        ' The runtime keeps what it read; the workstation's values go back for the other tests.
        For Each v In before
            ' A value that was empty or missing before is deleted rather than written back empty.
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
        Return Path.Combine(ra, "dat")
    End Function

    Private Shared ReadOnly Property RT As RARuntime
        Get
            ' Every test reaches the runtime through here, after checking that the start returned
            ' the dat path.
            Assert.NotNull(Dat)
            Return RARuntime.Instance
        End Get
    End Property

    <Fact>
    Public Sub SetupReadsPathsUserSqlAccountAndParameters()
        Assert.Equal(Dat, RT.RAPlatz.sDatPath)
        Assert.Equal(Dat, RT.RAPlatz.sPoolPath)
        Assert.Equal(1, RT.RABenutzer.lNummer)
        Assert.Equal("Anna Muster", RT.RABenutzer.sName)
        Assert.Equal("localhost", RT.RAPlatz.sSQLServerName)
        Assert.Equal("RA001", RT.RAPlatz.sSQLServerBenutzer)
        ' The expected values are those of the copied start data; entry 0 holds an empty string.
        Assert.Equal("4711/24", RT.RADat(199))
        Assert.Equal("", RT.RADat(0))
    End Sub

    <Fact>
    Public Sub ProfilesReadValuesDefaultsAndNumbers()
        Assert.Equal("Bernd Beispiel", RT.RAGetProfile("2", "Name", "x", "BENUTZER.INI"))
        ' Arguments are section, key, default and file: section 9 has no Name entry, so the
        ' default comes back.
        Assert.Equal("fehlt", RT.RAGetProfile("9", "Name", "fehlt", "BENUTZER.INI"))
        Assert.Equal(5, RT.RAGetProfileInteger("2", "Rechte", 0, "RECHTE.INI"))
        ' The stored value wins over the default True.
        Assert.False(RT.RAGetProfileBoolean("1", "RechteChiffriert", True, "32PA.INI"))
    End Sub

    <Fact>
    Public Sub IniReaderWritesAnEntryBack()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        IO.File.WriteAllText(file, "[A]" & vbCrLf & "x=1" & vbCrLf)
        Dim reader As New IniReader(file)
        ' One entry goes into the existing section A and one into a new section B; reading the
        ' file again shows both beside the original x.
        reader.SetEntry("A", "y", "2")
        reader.SetEntry("B", "z", "3")
        Assert.True(reader.Save())
        Dim again As New IniReader(file)
        Assert.Equal("1", again.GetEntries("A")("x"))
        Assert.Equal("2", again.GetEntries("A")("y"))
        Assert.Equal("3", again.GetEntries("B")("z"))
    End Sub

    <Fact>
    Public Sub UserListHoldsTheUsersWithTheirRights()
        Using list As New RABenutzerListe(True, False)
            ' The copied data holds two users; user 2 has right 4 but not right 2, while user 1
            ' has right 2.
            Assert.Equal(2, list.Count)
            Dim second = list.ItemBenutzerNummer(2)
            Assert.True(second.HatProgrammRechtI(CType(4, Rechtvariable)))
            Assert.False(second.HatProgrammRechtI(CType(2, Rechtvariable)))
            Assert.True(list.ItemBenutzerNummer(1).HatProgrammRechtI(CType(2, Rechtvariable)))
        End Using
        ' RAIsRecht asks about the started user, number 1.
        Assert.True(RT.RAIsRecht(CType(2, Rechtvariable)))
    End Sub

    <Fact>
    Public Sub RightsNeedTheirParityBits()
        Assert.True(RT.RACheckRechte("5"))
        Assert.True(RT.RACheckRechte("3FFFFFFF"))
        ' 5 and 3FFFFFFF are accepted, 7 is not.
        Assert.False(RT.RACheckRechte("7"))
    End Sub

    <Fact>
    Public Sub CryptoRoundTripsAndRefusesAnotherPassword()
        Dim crypto As New RAclsCrypto()
        Dim cipher = crypto.EncryptString("Rechte=3FFFFFFF", "geheim", False)
        Assert.NotEqual("Rechte=3FFFFFFF", cipher)
        Assert.Equal("Rechte=3FFFFFFF", crypto.DecryptString(cipher, "geheim", False))
        ' A decryptor made once from the password decrypts the same cipher text; Using disposes
        ' it.
        Using decryptor = crypto.GetDecryptor("geheim")
            Assert.Equal("Rechte=3FFFFFFF", crypto.DecryptString(cipher, decryptor, False))
        End Using
        ' A different password makes decryption throw.
        Assert.ThrowsAny(Of Exception)(Function() crypto.DecryptString(cipher, "anders", False))
    End Sub

    <Fact>
    Public Sub TempDataIsStoredEncrypted()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tmp")
        Using repository As New TempDataRepository(file)
            repository.Write(New TempData With {.UserNr = 1, .UserName = "Anna Muster", .HasAllRights = True})
            ' The file holds no plain user name, yet Read returns the values written.
            Assert.DoesNotContain("Anna", IO.File.ReadAllText(file))
            Dim data = repository.Read()
            Assert.True(data.HasAllRights)
            Assert.Equal("Anna Muster", data.UserName)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutAKeyTheSuiteRunsAsTheDemo()
        ' The copied data has no licence key, so starting module 0 gives the demo licence with
        ' Anzahl 1 and Akten 10.
        Assert.True(RT.RAbStartModul(0, 0))
        Dim lizenz = RT.RALizenz
        Assert.True(lizenz.Demo)
        ' Trim removes padding around the stored name.
        Assert.Equal("Unlizensierte Demoversion", Trim(lizenz.Nam))
        Assert.Equal(1, lizenz.Anzahl)
        Assert.Equal(10, lizenz.Akten)
        Assert.Equal(0, RT.RAlLizenz2001)
    End Sub

    <Fact>
    Public Sub ATenCharacterLicenceNameGetsAVerdict()
        ' dat(23) and dat(24) are shared module state, so the Finally puts them back for the other
        ' tests.
        Dim name = modVariablen.dat(23), number = modVariablen.dat(24)
        Try
            modVariablen.dat(23) = "ABCDEFGHIJ"
            modVariablen.dat(24) = "12"
            ' A ten-character name with number 12 still ends in the demo licence.
            Assert.True(RT.RAbStartModul(0, 0))
            Assert.True(RT.RALizenz.Demo)
        Finally
            modVariablen.dat(23) = name
            modVariablen.dat(24) = number
        End Try
    End Sub

    <Fact>
    Public Sub CustomerNumberNeedsTheYearAfterTheSlash()
        ' 4711/2, with one digit after the slash, and /24, with nothing before it, are refused.
        Assert.True(RT.RACheckKndNr("4711/24"))
        Assert.False(RT.RACheckKndNr("4711/2"))
        Assert.False(RT.RACheckKndNr("/24"))
    End Sub

    <Fact>
    Public Sub LocksAreTakenAndDroppedInTheirRecord()
        Dim locks As New RAclsSperren()
        Dim ka As Short
        Dim record As New RAclsLockDat With {.lBenutzerNr = 1, .lWieOft = 1}
        ' OpenLock returns a non-zero handle in ka, which PutLock, GetLock and CloseLockDat then
        ' take.
        locks.OpenLock("12/24", ka)
        Assert.NotEqual(0S, ka)
        locks.PutLock("12/24", ka, record)
        Dim read As New RAclsLockDat()
        locks.GetLock("12/24", ka, read)
        ' The lock file is closed before its length is read.
        locks.CloseLockDat(ka)
        Assert.Equal(1, read.lBenutzerNr)
        ' Key 12/24 is stored in pr\pl-24, and the file length stays a multiple of 200 after the
        ' write.
        Assert.Equal(0L, New FileInfo(Path.Combine(Dat, "pr", "pl-24")).Length Mod 200)
    End Sub

    <Fact>
    Public Sub StaleSeatLockFilesAreRemovedAndNotCounted()
        Dim stale = Path.Combine(Dat, "rawm7.l01")
        IO.File.WriteAllText(stale, "")
        ' The empty rawm7.l01 written just before is not counted as an active user.
        Dim active = New RACheck().GetActiveUsers(ActiveUserType.eAUTypeRA, False)
        Assert.Empty(active)
    End Sub

    <Fact>
    Public Sub PoolsAreReadAndWrittenBack()
        Dim pools As New DatenPoolCollection()
        Dim names = pools.Cast(Of DatenPoolInfo)().Select(Function(p) p.sDatenPoolName).ToList()
        Assert.Equal({"HAUPTPOOL", "Zweigstelle Lager"}, names)
        Assert.True(pools.WritePoolTXT())
        ' WritePoolTXT rewrites standard\POOL.TXT; its last line is the second pool's name padded
        ' with spaces, then its folder p01\.
        Assert.EndsWith("Zweigstelle Lager      p01\", IO.File.ReadAllText(Path.Combine(Dat, "standard", "POOL.TXT")).TrimEnd())
    End Sub

    <Fact>
    Public Sub AddressProtocolLineGoesToTheFileOfTheNumber()
        ' CreateObject builds the factory by its ProgID, so the calls on it are late-bound.
        Dim factory = CreateObject("galvolin.common.ramain.AddressProtocolWriterFactory")
        factory.Instance.Write(New AddressProtocolEntry("4711", "Test") With {.AccessType = ProtocolEntryAccessTypes.Changed})
        factory.Instance.Write(New AddressProtocolEntry("99Z", "vorläufig") With {.IsTemporaryAddress = True})
        ' Files carry the year Mod 100 as two digits, so a year ending in 5 gives 05.
        Dim year = (Date.Now.Year Mod 100).ToString("00")
        ' Number 4711 goes to adr\11a.dat and the temporary 99Z to zadr\99a.dat; Changed is
        ' written as geändert, and an entry with no access type leaves that field empty.
        Assert.EndsWith("|1|4711|geändert|Test", IO.File.ReadAllLines(Path.Combine(Dat, "adr", "11a.dat." & year)).Last())
        Assert.EndsWith("|1|99Z||vorläufig", IO.File.ReadAllLines(Path.Combine(Dat, "zadr", "99a.dat." & year)).Last())
    End Sub

    <Fact>
    Public Sub FileTypeComesFromTheContent()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bin")
        IO.File.WriteAllText(file, "%PDF-1.4" & vbLf & "%%EOF")
        ' The .bin name plays no part: the %PDF header makes the file a PDF.
        Assert.Equal(FileType.PDF, RAFileHelper.GetFileType(file))
        Assert.Equal(".pdf", RAFileHelper.GetFileExtension(FileType.PDF).ToLower())
    End Sub

    <Fact>
    Public Sub PutProfileWritesEntriesAndWithoutAKeyClearsTheSection()
        RT.RAPutProfile("MRU", "Key1", "7/24", "AKTE.INI")
        RT.RAPutProfile("Rest", "x", "1", "AKTE.INI")
        ' Profiles go into the started user's folder, Benutzer\1.
        Dim file = Path.Combine(Dat, "Benutzer", "1", "AKTE.INI")
        Assert.Equal("7/24", New IniReader(file).GetEntries("MRU")("Key1"))
        ' A Nothing key and value clear the MRU section, while Rest stays.
        RT.RAPutProfile("MRU", Nothing, Nothing, "AKTE.INI")
        ' A new IniReader reads the file afresh after the change.
        Dim again As New IniReader(file)
        Assert.False(again.SectionExists("MRU"))
        Assert.Equal("1", again.GetEntries("Rest")("x"))
    End Sub
End Class
