Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.RAM
Imports Xunit

''' <summary>004/005 galvolin.bu.dms (DMS): case numbers, pools, (runtime on a copy of start/data).</summary>
Public Class Part004Tests

    Private Shared ReadOnly _ra As String = Path.Combine(CopyOfStartData(), "ra")

    ''' <summary>Starts the runtime on a data copy, as the program's start does (test classes run one at a time).</summary>
    Shared Sub New()
        Dim reg As New RAclsRegistry()
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", "dat"}, {"NetRAPath", "dat"}, {"Datpath", "dat"}, {"ExePath", "exe"}, {"ExeRA", "exe"}, {"Exera", "exe"}}
        Dim before As New Dictionary(Of String, String)
        For Each name In values.Keys.Concat({"BenutzerNummer", "Benutzernummer"})
            Dim old As String = Nothing
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(values.ContainsKey(name), Path.Combine(_ra, values(name)), "1"))
        Next
        RARuntime.Instance.RARefresh()
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        For Each v In before
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
    End Sub

    <Fact>
    Public Sub CaseNumberSplitsFormatsAndOrders()
        Dim a As New Aktennummer("123/23-2")
        Assert.Equal(123, a.Nummer)
        Assert.Equal(CShort(2023), a.Jahrgang4)
        Assert.Equal(CByte(2), a.UnterAkte)
        Assert.Equal("123/23-2", a.Akte)
        Assert.Equal("123/2023-2", a.ToString)
        Assert.True(a < New Aktennummer("7/24"))
        Assert.True(New Aktennummer("7/24") > a)
    End Sub

    <Fact>
    Public Sub CaseNumberYearsAbove50AreLastCenturyAndUnreadableNumbersAreEmpty()
        Assert.Equal(CShort(1987), New Aktennummer("5/87").Jahrgang4)
        Assert.Equal(CShort(2023), New Aktennummer("5/2023").Jahrgang4)
        Dim x As New Aktennummer("abc")
        Assert.Equal(0, x.Nummer)
        Assert.Equal(CShort(2000), x.Jahrgang4)
    End Sub

    <Fact>
    Public Sub PoolPathAndShortPoolConvertBothWays()
        Dim p01 = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath.TrimEnd("\"c, "/"c), "p01")
        Assert.Equal("\p01", CDatenPool.GetShortPool(p01))
        Assert.Equal(p01.ToLower, CDatenPool.GetPoolPathFromShort("\p01"))
        Assert.Equal(" ", CDatenPool.GetShortPool(RARuntime.Instance.RAPlatz.sDatPath))
        Assert.False(CDatenPool.IsExternalPool(p01))
        Assert.True(CDatenPool.IsExternalPool(Path.Combine(Path.GetTempPath(), "anderer-pool")))
    End Sub

End Class
