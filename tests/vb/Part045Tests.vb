' Tests print file numbering and the word processor start against the process-wide runtime,
' pointed at a temporary copy of start/data. The shared constructor points the registry's Global
' paths at that copy, loads the runtime's settings, then puts the registry back. Each numbering
' test first calls Parameters, because the parameters decide whether numbers come from a per-year
' counter file (yy.dat in the user's folder) or from parameter 47. Tests share one runtime, so
' they run one after another.
Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.Office
Imports Selvolio.Office.Druckdateien
Imports Xunit

''' <summary>
''' 045_SelvolioOffice: print file numbers from the pool's year counters and the word processor's start,
''' with the runtime on a copy of start/data. The mobile box's numbering is not tested: it names its
''' local cache folder after the box (002's CloudBoxNameProvider, a kernel32 call) and shows a message box
''' when that fails, as it always does here.
''' </summary>
Public Class Part045Tests

    Private Shared ReadOnly Dat As String
    ''' <summary>
    ''' Two-digit current year, which names the counter file and ends each year-marked number, as in
    ''' D43-yy.
    ''' </summary>
    Private Shared ReadOnly YY As String = Format(Today, "yy")

    Shared Sub New()
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        Dim before As New Dictionary(Of String, String)
        ' Both spellings of each name are set. Benutzer names get "1", Exe names get ra\exe and
        ' the rest get ra\dat. The old value is read first so it can be put back.
        For Each name In {"DatPath", "NetRAPath", "Datpath", "ExePath", "ExeRA", "Exera", "BenutzerNummer", "Benutzernummer"}
            Dim old As String = Nothing
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(name.StartsWith("Benutzer", StringComparison.OrdinalIgnoreCase), "1", Path.Combine(ra, If(name.StartsWith("Exe", StringComparison.OrdinalIgnoreCase), "exe", "dat"))))
        Next
        ' The refresh makes the runtime pick up the new registry values before the settings are
        ' read. On failure, the assert shows the runtime's error text.
        RARuntime.Instance.RARefresh()
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString)
        For Each v In before
            ' A value that was empty or missing before is deleted rather than written back empty.
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
        Dat = Path.Combine(ra, "dat")
    End Sub

    ''' <summary>Sets parameters (283 none, 108/280/642 as given) for one test.</summary>
    Private Shared Sub Parameters(p108 As String, p280 As String, p642 As String)
        Assert.NotNull(Dat)
        With RARuntime.Instance
            ' Every call writes all four parameters, so no value from an earlier test carries
            ' over.
            .RAWriteDatDollar(108, p108) : .RAWriteDatDollar(280, p280) : .RAWriteDatDollar(642, p642) : .RAWriteDatDollar(283, "")
        End With
    End Sub

    Private Shared Function NewFolder() As String
        ' Joined with a backslash as the suite's pool paths are.
        Dim folder = RARuntime.Instance.RAAddBackSlash(Dat) & "t" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub NextPrintFileComesFromTheYearCounterInTheUsersFolder()
        Parameters("100", "J", "A")
        Dim counter = Path.Combine(Dat, "d1", YY & ".dat")
        File.WriteAllText(counter, "000041")
        ' The existing file for 42 is RTF while a DOCX is asked for, so a number counts as taken
        ' whatever its extension.
        File.WriteAllText(Path.Combine(Dat, "d1", "D42-" & YY & ".RTF"), "")
        Dim dd As New DruckdateiNummer() With {.DDNummer_DocType = DruckdateiNummer.eDDNummerType.eDT_DOCX}
        ' Clearing drops any working number left by an earlier test.
        dd.DDNummer_Cache(DruckdateiNummer.eDDNummerCache.eDC_CLEAR)
        Dim sFile As String = Nothing, sShort As String = Nothing, sBody As String = Nothing
        Dim lNr, lUser As Integer
        ' A return of 0 means success. The user number 1 is the value set in the constructor,
        ' which is why the file lands in d1.
        Assert.Equal(0, dd.DDNummer_GetNextDD(sFile, sShort, lNr, lUser, sBody))
        ' 42 is taken by a file on disk, so the counter moves on to 43.
        Assert.Equal("D43-" & YY & ".DOCX", sShort)
        Assert.Equal(43, lNr)
        Assert.Equal(1, lUser)
        Assert.Equal("43-" & YY, sBody)
        Assert.EndsWith("d1" & Path.DirectorySeparatorChar & "D43-" & YY & ".DOCX", sFile)
        ' The counter is written back as the number handed out, padded to six digits.
        Assert.Equal("000043", File.ReadAllText(counter))
    End Sub

    <Fact>
    Public Sub WithoutYearMarkTheNumberComesFromParameter47()
        ' An empty first parameter means no year mark, so parameter 47 is the counter: 7 is read
        ' and 8 is handed out and stored.
        Parameters("", "J", "")
        Dim dd As New DruckdateiNummer() With {.DDNummer_DocType = DruckdateiNummer.eDDNummerType.eDT_RTF}
        dd.DDNummer_Cache(DruckdateiNummer.eDDNummerCache.eDC_CLEAR)
        RARuntime.Instance.RAWriteDatDollar(47, "7")
        Dim sFile As String = Nothing, sShort As String = Nothing
        Dim lNr, lUser As Integer
        dd.DDNummer_GetNextDD(sFile, sShort, lNr, lUser)
        Assert.Equal("D8.RTF", sShort)
        Assert.Equal("8", RARuntime.Instance.RADatDollar(47).Trim())
        ' The number handed out stays as the working number until the cache is cleared.
        Assert.Equal("8", dd.DDNummer_Cache(DruckdateiNummer.eDDNummerCache.eDT_SAVE))
        Assert.Equal("", dd.DDNummer_Cache(DruckdateiNummer.eDDNummerCache.eDC_CLEAR))
        ' RESTORE returns the number saved before the clear.
        Assert.Equal("8", dd.DDNummer_Cache(DruckdateiNummer.eDDNummerCache.eDT_RESTORE))
    End Sub

    <Fact>
    Public Sub AYearPassedInOnlyReadsTheCounterAndOldYearsAreRefused()
        Parameters("", "", "")
        Dim folder = NewFolder()
        File.WriteAllText(Path.Combine(folder, "24.dat"), "000041")
        Dim dd As New DruckdateiNummer()
        Dim sDDnr As String = Nothing
        ' The year 2024 maps to 24.dat. The body is lowercase and takes the stored 41 without
        ' adding one.
        Assert.Equal("d41-24", dd.DDNummer_GetDDBody(folder, "2024", sDDnr))
        Assert.Equal("41", sDDnr)
        Assert.Equal("000041", File.ReadAllText(Path.Combine(folder, "24.dat")))
        ' For an old year, an empty body comes back.
        Assert.Equal("", dd.DDNummer_GetDDBody(folder, "2007", sDDnr))
    End Sub

    <Fact>
    Public Sub TheWordProcessorStartReportsWhyItDidNotStart()
        Dim starter As New StartTextverarbeitungSimple()
        Assert.False(starter.StarteEineTextverarbeitung(StartTextverarbeitungSimple.Textverarbeitung.raTV_keine, StartTextverarbeitungSimple.WindowStyle.NormalFocus))
        ' wdReturn holds the reason after a False result.
        Assert.Equal(StartTextverarbeitungSimple.wdResultwert.wdResult_SchnittstelleNichtEingerichtet, starter.wdReturn)
        Assert.False(starter.StarteEineTextverarbeitung(StartTextverarbeitungSimple.Textverarbeitung.raTV_Winword, StartTextverarbeitungSimple.WindowStyle.Hide))
        Assert.Equal(StartTextverarbeitungSimple.wdResultwert.wdResult_CreateObjectFailed, starter.wdReturn)
        ' A WindowStyle outside the enum makes the call throw, with the message on the inner
        ' exception.
        Dim ex = Assert.Throws(Of Exception)(Function() starter.StarteEineTextverarbeitung(StartTextverarbeitungSimple.Textverarbeitung.raTV_Winword, CType(5, StartTextverarbeitungSimple.WindowStyle)))
        Assert.Equal("falscher Wert für WindowStyle", ex.InnerException.Message)
    End Sub
End Class
