' Tests of the DMS part cover several areas: Aktennummer parsing, year expansion, formatting and
' ordering; CDatenPool's conversions between pool paths and short pools; and the default cryptor.
' The cryptor tests check that it encrypts a file in place, detects it, restores it with its case
' number, and leaves small files plain. The shared constructor starts the runtime once, before any
' test, with paths into a copy of start/data.
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.RAM
Imports Xunit
Imports DMS = galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources

''' <summary>004/005 galvolin.bu.dms (DMS): case numbers, pools, (runtime on a copy of start/data).</summary>
Public Class Part004Tests

    ''' <summary>
    ''' The dat and exe folders the runtime is given both lie under the ra folder of the copy.
    ''' </summary>
    Private Shared ReadOnly _ra As String = Path.Combine(CopyOfStartData(), "ra")

    ''' <summary>Starts the runtime on a data copy, as the program's start does (test classes run one at a time).</summary>
    Shared Sub New()
        Dim reg As New RAclsRegistry()
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", "dat"}, {"NetRAPath", "dat"}, {"Datpath", "dat"}, {"ExePath", "exe"}, {"ExeRA", "exe"}, {"Exera", "exe"}}
        Dim before As New Dictionary(Of String, String)
        ' Each path key is written in every spelling listed, and both user-number spellings get
        ' "1".
        For Each name In values.Keys.Concat({"BenutzerNummer", "Benutzernummer"})
            Dim old As String = Nothing
            ' The old value is kept so the registry can be restored after the runtime has read it.
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(values.ContainsKey(name), Path.Combine(_ra, values(name)), "1"))
        Next
        ' The runtime must read the settings while the test values are in place, so these calls
        ' come before the restore.
        RARuntime.Instance.RARefresh()
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        For Each v In before
            ' Keys that were empty or absent before are deleted instead of being written back as
            ' empty strings.
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
    End Sub

    <Fact>
    Public Sub CaseNumberSplitsFormatsAndOrders()
        ' "123/23-2" splits into number 123, year 23 expanded to 2023 and sub-file 2. Akte keeps
        ' the short form, while ToString writes the four-digit year.
        Dim a As New Aktennummer("123/23-2")
        Assert.Equal(123, a.Nummer)
        Assert.Equal(CShort(2023), a.Jahrgang4)
        Assert.Equal(CByte(2), a.UnterAkte)
        Assert.Equal("123/23-2", a.Akte)
        Assert.Equal("123/2023-2", a.ToString)
        ' 123/2023 sorts before 7/2024, so the year weighs before the number.
        Assert.True(a < New Aktennummer("7/24"))
        Assert.True(New Aktennummer("7/24") > a)
    End Sub

    <Fact>
    Public Sub CaseNumberYearsAbove50AreLastCenturyAndUnreadableNumbersAreEmpty()
        ' The two-digit year 87 becomes 1987, while a four-digit year is kept.
        Assert.Equal(CShort(1987), New Aktennummer("5/87").Jahrgang4)
        Assert.Equal(CShort(2023), New Aktennummer("5/2023").Jahrgang4)
        ' Text that cannot be read gives number 0 and year 2000.
        Dim x As New Aktennummer("abc")
        Assert.Equal(0, x.Nummer)
        Assert.Equal(CShort(2000), x.Jahrgang4)
    End Sub

    <Fact>
    Public Sub PoolPathAndShortPoolConvertBothWays()
        ' The trailing separator is trimmed so the pool path has exactly one separator before p01.
        Dim p01 = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath.TrimEnd("\"c, "/"c), "p01")
        Assert.Equal("\p01", CDatenPool.GetShortPool(p01))
        ' The path converted back from the short pool comes out lower-case.
        Assert.Equal(p01.ToLower, CDatenPool.GetPoolPathFromShort("\p01"))
        ' The data path itself has a single space as its short pool.
        Assert.Equal(" ", CDatenPool.GetShortPool(RARuntime.Instance.RAPlatz.sDatPath))
        Assert.False(CDatenPool.IsExternalPool(p01))
        ' A folder outside the data path counts as an external pool.
        Assert.True(CDatenPool.IsExternalPool(Path.Combine(Path.GetTempPath(), "anderer-pool")))
    End Sub

    ''' <summary>A document file encrypted as the DMS stores it, told apart, and restored with its case number.</summary>
    <Fact>
    Public Sub DocumentFileIsEncryptedAndRestoredWithItsCaseNumber()
        Dim file = Path.GetTempFileName()
        ' The 19-character sentence repeated 40 times gives 760 bytes, well above the 200-byte
        ' limit.
        Dim plain = Text.Encoding.UTF8.GetBytes(String.Concat(Enumerable.Repeat("Brief in der Akte. ", 40)))
        IO.File.WriteAllBytes(file, plain)
        Using ds = DMSDocumentDataSourceBase.CreateNewDataSource(DataSourceModel.XML)
            Dim cryptor = DMS.DMSDocumentCryptionFactory.GetDefaultCryptor()
            ' Encryption happens in place, and the case number travels with the file.
            Assert.True(cryptor.Encrypt(ds, file, New DMS.DMSCryptFileInfo With {.Akte = New DMS.Aktennummer("123/23")}))
            Assert.True(cryptor.IsEncrypted(ds, file))
            Assert.NotEqual(plain, IO.File.ReadAllBytes(file))
            ' Decrypt restores the original bytes and returns the stored case number.
            Dim info = cryptor.Decrypt(ds, file)
            Assert.Equal("123/23", info.Akte.Akte)
            Assert.Equal(plain, IO.File.ReadAllBytes(file))
            Assert.False(cryptor.IsEncrypted(ds, file))
        End Using
    End Sub

    ''' <summary>Files under 200 bytes are left plain, and a plain file gives no crypt info.</summary>
    <Fact>
    Public Sub SmallFilesStayPlain()
        Dim file = Path.GetTempFileName()
        ' Four bytes lie under the 200-byte limit.
        IO.File.WriteAllText(file, "kurz")
        Using ds = DMSDocumentDataSourceBase.CreateNewDataSource(DataSourceModel.XML)
            Dim cryptor = DMS.DMSDocumentCryptionFactory.GetDefaultCryptor()
            ' Encrypt reports success even though it leaves the small file unchanged.
            Assert.True(cryptor.Encrypt(ds, file, New DMS.DMSCryptFileInfo With {.Akte = New DMS.Aktennummer("1/24")}))
            Assert.False(cryptor.IsEncrypted(ds, file))
            Assert.Equal("kurz", IO.File.ReadAllText(file))
            Assert.Null(cryptor.Decrypt(ds, file))
        End Using
    End Sub

End Class
