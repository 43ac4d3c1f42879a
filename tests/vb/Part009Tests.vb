' Tests master data: case-file locks, file-number parsing and formatting, department and
' case-worker lists, and IBAN checks. The shared constructor points the registry at a copy of the
' start data with user number 1, starts the runtime and then restores the registry. The lock texts
' and the lists therefore come from that copy and name user 1.
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.stm
Imports Xunit

''' <summary>009_galvolinstm (master data): file numbers, IBAN check, case-file locks (runtime on a copy of start/data).</summary>
Public Class Part009Tests

    ''' <summary>Starts the runtime on a data copy, as the program's start does (test classes run one at a time).</summary>
    Shared Sub New()
        ' Each value written is read first and put back after the runtime has read the paths;
        ' values that were empty or absent are deleted again.
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", "dat"}, {"NetRAPath", "dat"}, {"Datpath", "dat"}, {"ExePath", "exe"}, {"ExeRA", "exe"}, {"Exera", "exe"}}
        Dim before As New Dictionary(Of String, String)
        For Each name In values.Keys.Concat({"BenutzerNummer", "Benutzernummer"})
            Dim old As String = Nothing
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(values.ContainsKey(name), Path.Combine(ra, values(name)), "1"))
        Next
        RARuntime.Instance.RARefresh()
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        For Each v In before
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
    End Sub

    <Fact>
    Public Sub LockIsHeldUntilReleased()
        Dim s As New SperrenClass()
        Assert.True(s.Sperren("17/24"))
        ' The lock info names user 1, the user number the shared constructor set.
        Assert.StartsWith("BenutzerNr:1 am ", s.SperrInfoLesen("17/24"))
        Dim fehler As String = Nothing
        ' A second instance cannot take the held lock and gets the reason in fehler.
        Assert.False(New SperrenClass().Sperren("17/24", fehler))
        Assert.StartsWith("Die Akte ""17/24"" ist durch Benutzer 1 seit ", fehler)
        Assert.True(s.Entsperren("17/24"))
        Assert.False(New SperrenClass().IstGesperrt("17/24"))
        ' After Entsperren the file counts as free and can be locked again.
        Assert.True(New SperrenClass().Sperren("17/24"))
    End Sub

    <Fact>
    Public Sub FileNumberSplitsIntoNumberYearAndKey()
        Dim c As New AktenNrConvert With {.Akte = "17/24"}
        Assert.Equal(17, c.AktenNummer)
        Assert.Equal(2024, c.AktenJahrgang)
        ' The key is year * 1000000 + number: 2024 * 1000000 + 17 = 2024000017.
        Assert.Equal(2024000017, c.AkteToInt)
    End Sub

    <Fact>
    Public Sub FileNumberYearsBelow50AreThisCenturyAndFormatKeepsTwoDigits()
        Dim c As New AktenNrConvert With {.Akte = "5/98"}
        Assert.Equal(1998, c.AktenJahrgang)
        Assert.Equal("5/98", c.Akte)
        c.Akte = "7"
        ' Without a slash no year is read, so the year is 0.
        Assert.Equal(0, c.AktenJahrgang)
        c.Akte = "x/1"
        ' A non-numeric number part leaves the 7 of the previous value in place, while year 1
        ' becomes 2001.
        Assert.Equal(7, c.AktenNummer)
        Assert.Equal(2001, c.AktenJahrgang)
    End Sub

    <Fact>
    Public Sub FileNumberParsesSubFileAndParty()
        ' The two True arguments allow the sub-file and party parts after the year.
        Dim a As New clsAktennummer("123/24-2M1", True, True)
        Assert.True(a.OK)
        Assert.Equal(2, a.UnteraktenNummer)
        Assert.Equal("123/24-2M1", a.GetAktennummerFull())
    End Sub

    <Fact>
    Public Sub FileNumberParserPadsYearsRejectsPartsNotAllowedAndReadsAddressReferences()
        Assert.Equal("123/09", New clsAktennummer("123/9").GetAktennummerHauptakte())
        ' With no slash, 00519 is split into number 5 and year 19.
        Assert.Equal("5/19A2", New clsAktennummer("00519A2", False, True).GetAktennummerFull())
        ' Without those arguments the sub-file part makes the number invalid.
        Assert.False(New clsAktennummer("123/24-2").OK)
        Assert.False(New clsAktennummer("12x/ab", True, True).OK)
        Assert.False(New clsAktennummer("").OK)
        ' A leading * reads an address number instead of a file number, so the full file number is
        ' empty.
        Dim adr As New clsAktennummer("*A42")
        Assert.True(adr.OK)
        Assert.Equal(42, adr.Adressnummer)
        Assert.Equal("", adr.GetAktennummerFull())
    End Sub

    <Fact>
    Public Sub DepartmentsAreReadFromFixedRecordsWithBlankRateAsMinusOne()
        Dim col As New colReferate()
        Assert.Equal(3, col.Count)
        Assert.Equal("02", col(1).Referat)
        Assert.Equal("Arbeitsrecht", col(1).Kontobezeichnung)
        Assert.Equal(19.0, col(1).dblmehrwertsteuervorschlag)
        Assert.Equal(-1.0, col(2).dblmehrwertsteuervorschlag)
    End Sub

    <Fact>
    Public Sub CaseWorkersAreReadFromTheirColumns()
        Dim col As New galvolin.stm.Sachbearbeiter.colSachbearbeiter()
        Assert.Equal(2, col.Count)
        Assert.Equal("B", col(1).AktenSachbearbeiter)
        Assert.Equal("BB", col(1).WiedervorlagenSachbearbeiter)
        Assert.Equal("BERND", col(1).KalenderSachbearbeiter)
        ' The name is trimmed before comparing because its column may keep padding.
        Assert.Equal("Beispiel", col(1).Name.Trim())
        Assert.Equal(2, col(1).iBenutzerNr)
    End Sub

    <Fact>
    Public Sub IbanCheckAcceptsAValidIban()
        ' Spaces between the groups are accepted.
        Assert.Equal(clsIBANValidation.ReturnType.IsValid, clsIBANValidation.CheckIBAN("DE89 3704 0044 0532 0130 00"))
    End Sub

    <Fact>
    Public Sub IbanCheckNamesEachFault()
        ' Each input differs from the valid one in a single place: the check digits, the country
        ' code, one missing digit, or a letter in a digit position.
        Assert.Equal(clsIBANValidation.ReturnType.WrongChecksum, clsIBANValidation.CheckIBAN("DE88370400440532013000"))
        Assert.Equal(clsIBANValidation.ReturnType.UnknownCountryCode, clsIBANValidation.CheckIBAN("QQ89370400440532013000"))
        Assert.Equal(clsIBANValidation.ReturnType.WrongLength, clsIBANValidation.CheckIBAN("DE8937040044053201300"))
        Assert.Equal(clsIBANValidation.ReturnType.WrongStructure, clsIBANValidation.CheckIBAN("DEX9370400440532013000"))
    End Sub
End Class
