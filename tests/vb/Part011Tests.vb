Imports System.IO
Imports galvolin.bu.wdm
Imports galvolin.common.ramain
Imports galvolin.stm
Imports Xunit

''' <summary>011_galvolinbuwdm (text variable manager): the variable list, letter placeholders, date formats, the
''' recipient block, the store's status and mode (runtime on a copy of start/data).</summary>
Public Class Part011Tests

    ''' <summary>Starts the runtime on a data copy, as the program's start does (test classes run one at a time).</summary>
    Shared Sub New()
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

    ''' <summary>Runs a check with parameters RADat(index) written (RAWriteDatDollarEx) as values, and restores them.</summary>
    Private Shared Sub WithDat(settings As Dictionary(Of Integer, String), check As Action)
        Dim old = settings.Keys.ToDictionary(Function(i) i, Function(i) RARuntime.Instance.RADat(i))
        Try
            For Each s In settings
                RARuntime.Instance.RAWriteDatDollarEx(s.Key, s.Value)
            Next
            check()
        Finally
            For Each s In old
                RARuntime.Instance.RAWriteDatDollarEx(s.Key, s.Value)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub VariableListOffersFileAndOfficeVariablesTypedByName()
        Dim wdm As New WDMClass()
        wdm.GetDaten(0)
        Assert.Equal(WDMDatenClass.VARTYPES.VAR_DATUM, wdm.Daten("raw$aktdatum").VarTyp)
        Assert.Equal(Date.Now.ToString("dd.MM.yyyy"), wdm.Daten("RAW$AktDatum").Value)
        Assert.Equal(WDMDatenClass.VARTYPES.VAR_ADRESSE, wdm.Daten("RAA$Mandant.Adressnummer").VarTyp)
        Assert.Equal(WDMDatenClass.VARTYPES.VAR_CHECKBOX, wdm.Daten("RAA$Mandant.Vorsteuer").VarTyp)
        Assert.Equal(WDMDatenClass.VARTYPES.VAR_TEXT, wdm.Daten("RAA$Mandant.NName").VarTyp)
        ' Without a file number the file's variables stay empty.
        Assert.Equal("", wdm.Daten("RAA$Aktennummer").Value)
        Assert.False(wdm.Daten.ContainsKey("RAA$Mandant.Adressnummer.NName"))
    End Sub

    <Fact>
    Public Sub SortOrderOutsideItsRangeFallsBackToNone()
        Dim wdm As New WDMClass()
        wdm.VarNameSortOrder = WDMClass.eVARNAMESORTORDER.VNSORT_BY_LEN_DESC
        Assert.Equal(WDMClass.eVARNAMESORTORDER.VNSORT_BY_LEN_DESC, wdm.VarNameSortOrder)
        wdm.VarNameSortOrder = CType(9, WDMClass.eVARNAMESORTORDER)
        Assert.Equal(WDMClass.eVARNAMESORTORDER.VNSORT_NONE, wdm.VarNameSortOrder)
    End Sub

    <Fact>
    Public Sub ReplaceWithStartLicenceMarksUnknownPlaceholders()
        Using ph As New XPlatzhalter()
            Assert.Equal("Sehr geehrte ??, Ihr Zeichen ??", ph.ReplaceWDM("Start", "Sehr geehrte <Mdt.NName>, Ihr Zeichen <$Az>"))
        End Using
    End Sub

    <Fact>
    Public Sub ReplaceLeavesTextWithoutFileOrPlaceholderAndDropsUnresolvedBlocks()
        Using ph As New XPlatzhalter()
            ' No file number, no pair of angle brackets: nothing to do.
            Assert.Equal("Hallo <Name>", ph.ReplaceWDM("", "Hallo <Name>"))
            Assert.Equal("a > b", ph.ReplaceWDM("Start", "a > b"))
            ' Between <&&+> and <&&->, a line made only of unresolved placeholders goes with its paragraph.
            Dim result = ph.ReplaceWDM("Start", "Kopf\par <&&+><Zusatz>\par <&&->Ende <x>")
            Assert.DoesNotContain("Zusatz", result)
            Assert.DoesNotContain("<&&", result)
            Assert.EndsWith("Ende ??", result)
        End Using
    End Sub

    <Fact>
    Public Sub DateFollowsTheDateSetting()
        Dim d As New Date(2026, 3, 5)
        WithDat(New Dictionary(Of Integer, String) From {{650, ""}, {185, "100"}, {9, ""}},
                Sub()
                    Assert.Equal("05.03.2026", RADatumsformat.GibRADatum(d))
                    Assert.Equal("^TgDatum", RADatumsformat.PlatzhalterDollar6)
                End Sub)
    End Sub

    <Fact>
    Public Sub DateFormatRules()
        ' The highest bit wins: 6 has bits 4 and 2, and 4 is the weekday form.
        WithDat(New Dictionary(Of Integer, String) From {{650, "6"}, {185, ""}, {9, "i"}},
                Sub()
                    Assert.Equal("dddd, dd.MM.yy", RADatumsformat.DatumsFormat)
                    Assert.Equal("^WTgDatum", RADatumsformat.PlatzhalterDollar6)
                End Sub)
        ' Year-first order only when no bit is set; the year has four digits only with "100" in RADat(185).
        WithDat(New Dictionary(Of Integer, String) From {{650, "0"}, {185, "x100"}, {9, "i"}},
                Sub() Assert.Equal("yyyy-MM-dd", RADatumsformat.DatumsFormat))
        ' "&H10" counts as text only.
        WithDat(New Dictionary(Of Integer, String) From {{650, "&H10"}, {185, ""}, {9, ""}},
                Sub()
                    Assert.Equal("dd.MM.yy", RADatumsformat.DatumsFormat)
                    Assert.Equal("^OTgDatum", RADatumsformat.PlatzhalterDollar6)
                End Sub)
        WithDat(New Dictionary(Of Integer, String) From {{185, "100"}, {9, "i"}},
                Sub()
                    Assert.Equal("yyyy-MM-dd", RADatumsformat.GibPlatzhalterDatumsFormat(RADatumsformat.ENUM_PARAMETER.PARAMETER_TgDatum))
                    Assert.Equal("dddd, d. MMMM yyyy", RADatumsformat.GibPlatzhalterDatumsFormat(RADatumsformat.ENUM_PARAMETER.PARMAETER_WTG_Datum))
                End Sub)
    End Sub

    Private Shared Function Lines(data As xBriefData) As String()
        Return data.sDINPlatzhalter.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim()).Where(Function(l) l.Length > 0).ToArray()
    End Function

    <Fact>
    Public Sub RecipientBlockOfAnAddress()
        Dim ph As New xBriefdateiPH With {.bdoAdresse = New Adresse With {.Vor = "Erika", .Nam = "Mustermann", .Stra = "Hauptstr. 5", .PLZ = "10115", .OrtNam = "Berlin"}}
        Dim data = ph.WerteAus()
        Assert.Equal({"Erika Mustermann", "Hauptstr. 5", "10115 Berlin"}, Lines(data))
        Assert.Equal("10115 Berlin", data.sDollar4)
    End Sub

    <Fact>
    Public Sub RecipientBlockRules()
        ' The full name wins over first and last name; a country code goes in front of the postcode.
        Dim ph As New xBriefdateiPH With {.bdoAdresse = New Adresse With {.Vor_Nachname = "Jan van Dijk", .Vor = "X", .Nam = "Y", .Zus = "c/o Kanzlei",
                                                                           .Stra = "Kerkstraat 1", .PLZ = "1012", .OrtNam = "Amsterdam", .Alkz = "NL"}}
        Dim data = ph.WerteAus()
        Assert.Equal({"Jan van Dijk", "c/o Kanzlei", "Kerkstraat 1", "NL-1012 Amsterdam"}, Lines(data))
        Assert.Equal("c/o Kanzlei", data.sAnredeName)
    End Sub

    <Fact>
    Public Sub ReadyStatusFromTheSetupLogLetsTheHelperReachTheStore()
        Dim log = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "ims", "MDB", "WDM.LOG")
        Directory.CreateDirectory(Path.GetDirectoryName(log))
        Dim fehler As String = Nothing
        Try
            ' The runtime keeps an INI file once it has read it: one state a run.
            File.WriteAllText(log, "[* Wizard *]" & vbCrLf & "Run=2" & vbCrLf)
            Assert.Equal(CInt(WDMClass.eWDMSTATUS.WDMSTAT_READY), New WDMClass().Status())
            ' Ready: the helper goes on to the store, which has no mode set here.
            Assert.False(New WdmDataHelper().ExistiertMaske(1, "MIETE", fehler))
            Assert.Equal("Bei dem Zugriff auf die Maskendaten trat ein Fehler auf.", fehler)
        Finally
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub AddingDataChecksItsArgumentsFirst()
        Dim fehler As String = Nothing
        Assert.Equal(-1, New WdmDataHelper().FügeDatenHinzu("17/24", New Dictionary(Of String, String), fehler))
        Assert.Equal("Es wurden keine Daten übergeben", fehler)
        Assert.Equal(-1, New WdmDataHelper().FügeDatenHinzu("", New Dictionary(Of String, String) From {{"Miete", "500"}}, fehler))
        Assert.Equal("Aktennummer fehlt", fehler)
    End Sub

    <Fact>
    Public Sub ModeGivesTheStoreLetterAndANotaryNumberOnlyInVollzug()
        Dim wdm As New WDMClass()
        ' No mode yet: the letter of the store cannot be named.
        Assert.ThrowsAny(Of Exception)(Function() wdm.ProgMode2Kennzeichen)
        ' The Jet store cannot be opened here (no OLE DB under Mono): the setter runs up to it and throws.
        Assert.ThrowsAny(Of Exception)(Sub() wdm.WDMProgMode = WDMClass.WDMPROGMODES.MODE_AZUBI)
        Assert.Equal("Z", wdm.ProgMode2Kennzeichen)
        wdm.NotarNummer = 7
        Assert.Equal(0, wdm.NotarNummer)
    End Sub

    <Fact>
    Public Sub LogLineGoesToTheWdmLogWithUserAndLevel()
        Dim text = "Maske fehlt " & Guid.NewGuid().ToString("N")
        TraceLogger.LogWarning(text)
        Using r As New StreamReader(New FileStream(TraceLogger.OutputFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Dim line = r.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last(Function(l) l.Contains(text))
            Assert.Contains(" WARN ", line)
            Assert.Contains("Benutzer=1", line)
        End Using
    End Sub

    <Fact>
    Public Sub PickerOffersTheVariablesOfItsStore()
        Using picker As New galvolin.bu.wdm.ui.WDMVariables()
            Assert.True(picker.Initialize())
            Assert.Empty(picker.GetWDMVars(0))
            picker.WDM = New WDMClass()
            Assert.Contains(picker.GetWDMVars(0), Function(v) v.Name = "RAW$AktDatum")
            Assert.ThrowsAny(Of Exception)(Sub() picker.WDM = New WDMClass())
        End Using
    End Sub

    <Fact>
    Public Sub MaskNameDialogClosedWithoutOkIsCancelled()
        Using frm As New frmUIGetMSKName()
            Dim timer As New Timer With {.Interval = 500}
            AddHandler timer.Tick, Sub()
                                       timer.Dispose()
                                       frm.Close()
                                   End Sub
            timer.Start()
            Assert.False(frm.GetMaskenName("MIETE", "Mietsachen", True, "Kanzlei"))
        End Using
    End Sub
End Class
