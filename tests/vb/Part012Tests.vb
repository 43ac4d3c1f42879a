' Runs xUnit facts on claim accounts against a runtime started on a copied data tree. The shared
' constructor points the user's "Global" registry values at that copy, loads the runtime from
' them, then puts the workstation's values back, keeping the data folder in Dat for the file
' tests. xUnit builds a new instance for each fact, so the constructor and Dispose pair sets the
' conversion state to 46 around every test and restores the earlier value. The facts cover
' interest, fees, court-number check digits, claim catalogues, working days, case numbers, and
' claim accounts saved, reloaded and listed.
Imports System.IO
Imports galvolin.common.ramain
Imports selvolio.math.Financial
Imports selvolio.zv
Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Foko
Imports selvolio.zv.Interest
Imports Xunit

''' <summary>
''' 012_selvoliozv (claim accounts, ZV): interest calculator, fees, court number check digit,
''' working days and holidays, and a claim account saved to and loaded from its legacy file,
''' on a copy of start/data (the registry values point at it, as the program's start sets them).
''' </summary>
Public Class Part012Tests
    Implements IDisposable

    ''' <summary>
    ''' Folder ra\dat of the copy; later tests assert it is set before writing or reading account
    ''' files there.
    ''' </summary>
    Private Shared ReadOnly Dat As String
    ''' <summary>
    ''' Registry value found before this test ran, or Nothing when there was none; Dispose writes it
    ''' back.
    ''' </summary>
    Private ReadOnly _konvertierungsstand As String

    Shared Sub New()
        Dat = StartRuntime()
    End Sub

    Private Shared Function StartRuntime() As String
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        ' Both spellings of each path key and of the user number are written, so whichever
        ' spelling the runtime queries finds the copy.
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", Path.Combine(ra, "dat")}, {"NetRAPath", Path.Combine(ra, "dat")}, {"Datpath", Path.Combine(ra, "dat")},
            {"ExePath", Path.Combine(ra, "exe")}, {"ExeRA", Path.Combine(ra, "exe")}, {"Exera", Path.Combine(ra, "exe")},
            {"BenutzerNummer", "1"}, {"Benutzernummer", "1"}}
        Dim before As New Dictionary(Of String, String)
        For Each v In values
            Dim old As String = Nothing
            ' The earlier value is read before overwriting, so the same loop can restore it after
            ' the runtime has read the new one.
            reg.QueryUserInformationString("Global", v.Key, old)
            before(v.Key) = old
            reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
        RARuntime.Instance.RARefresh()
        ' Passing RAErrorString as the message shows the runtime's own reason if reading the
        ' workstation and user INI files fails.
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString)
        ' The runtime keeps what it read; the workstation's values go back for the other tests.
        For Each v In before
            ' A value that was absent before is deleted instead of being written back empty.
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
        Return Path.Combine(ra, "dat")
    End Function

    ''' <summary>The case files need the conversion state of the participant model (46), asked on every read.</summary>
    Public Sub New()
        Dim reg As New RAclsRegistry()
        ' Keeps the current state so that Dispose can restore it after this test.
        reg.QueryUserInformationString("Global", "Konvertierungsstand", _konvertierungsstand)
        reg.WriteUserInformationString("Global", "Konvertierungsstand", "46")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim reg As New RAclsRegistry()
        ' An empty list is the same as none.
        reg.WriteUserInformationString("Global", "Konvertierungsstand", If(_konvertierungsstand, ""))
    End Sub

    <Fact>
    Public Sub InterestCalculatorComputesDaysOver360()
        ' 1000 at 5 % over 2024 with the euro method: 1 Jan to 31 Dec is 365 days, and 1000 × 0.05
        ' × 365 / 360 = 50.694, which rounds to 50.69.
        Dim iv As New InterestValue(1000D, 5D, TZinsmethode.zmEurozinsmethode, False, #1/1/2024#, #12/31/2024#) With {
            .Zinskennung = Zinsart.FestzinsPA1, .ArtDerBerechnung = InterestValue.Berechnungsart.Verzinsung}
        Assert.True(iv.ReCalc().Good)
        Assert.Equal(50.69D, Math.Round(iv.ZinsErgebnis.Zinsbetrag, 2))
    End Sub

    <Fact>
    Public Sub InterestCalculatorRejectsMissingKindOfCalculation()
        ' Same figures but without ArtDerBerechnung: ReCalc reports failure and no result object
        ' is produced.
        Dim iv As New InterestValue(1000D, 5D, TZinsmethode.zmEurozinsmethode, False, #1/1/2024#, #12/31/2024#) With {.Zinskennung = Zinsart.FestzinsPA1}
        Assert.False(iv.ReCalc().Good)
        Assert.Null(iv.ZinsErgebnis)
    End Sub

    <Fact>
    Public Sub FeeOfValueAndHalfCourtFee()
        Dim gm = LibFactory.GetGebührenmanager()
        Assert.Equal(222.0, gm.BerechneGebühr(3000, #6/1/2024#))
        ' The court fee for the same value of 3000 is taken from the calculation basis in force on
        ' that date; 59.5 is half of 119.
        Assert.Equal(59.5, gm.BerechneGerichtskostenMb(3000, gm.GetBerechnungsgrundlage(#6/1/2024#), #6/1/2024#))
    End Sub

    <Fact>
    Public Sub CourtNumberCheckDigit()
        ' The eleventh digit is the check digit: the computed 2 matches the trailing 2, so "…902"
        ' passes and "…903" fails, while a ten-digit input gives -1.
        Assert.Equal(2, Gericht.GerichteManager.BerechnePrüfzifferFürGerichtsnummer("12345678902"))
        Assert.True(Gericht.GerichteManager.PrüfeGerichtsnummer("12345678902"))
        Assert.False(Gericht.GerichteManager.PrüfeGerichtsnummer("12345678903"))
        Assert.Equal(-1, Gericht.GerichteManager.BerechnePrüfzifferFürGerichtsnummer("1234567890"))
    End Sub

    <Fact>
    Public Sub ClaimCatalogueNumbersOfTheDunningCatalogueAndTheDefaultOne()
        Assert.Equal("Rechtsanwalts-/Rechtsbeistandshonorar", LibFactory.GetKatalog()(24))
        Assert.Equal("- Nicht festgelegt -", LibFactory.GetMbKatalog()(0))
        ' The True argument selects the dunning catalogue, which rejects both 99 and the "not set"
        ' entry 0, while the normal catalogue accepts 99 without treating it as a claim that can
        ' be catalogued.
        Dim normal As New Core.KatalognummerManager(), mb As New Core.KatalognummerManager(True)
        Assert.True(normal.IsValid(99) AndAlso Not normal.IsKatalogisierbarerAnspruch(99))
        Assert.False(mb.IsValid(99) OrElse mb.IsValid(0))
        Assert.Equal({"Rechnung", "Zahlungsaufforderung", ""}, {43, 71, 3}.Select(Function(n) normal.GetAnspruchsbezeichnung(n)))
    End Sub

    <Fact>
    Public Sub WorkingDaysSkipWeekendsAndHolidays()
        Assert.Equal(#3/31/2024#, DateUtils.ErmittleOstersonntag(2024))
        ' 25 Dec 2024 is a Wednesday and 26 Dec is the second Christmas holiday, so the next
        ' working day is Friday the 27th.
        Assert.Equal(#12/27/2024#, DateUtils.GetNextWerktag(#12/25/2024#))
        ' 30 Mar 2024 is a Saturday and 29 Mar is Good Friday, two days before Easter Sunday on
        ' the 31st, so the step back ends on Thursday the 28th.
        Assert.Equal(#3/28/2024#, DateUtils.GetPreviousWerktag(#3/30/2024#))
        Assert.Equal("1. Weihnachtsfeiertag", DateUtils.ErmittleFeiertagsbezeichnung(#12/25/2024#))
    End Sub

    <Fact>
    Public Sub ClaimAccountIsSavedAsLegacyFileAndLoadedAgain()
        Assert.NotNull(Dat)
        ' "17/24" is the case number in the file-control format; the saved file is later expected
        ' under zvt as "17z".
        Dim nummer = ZvAktennummer.GetFromFileControlFormat("17/24")
        Dim fm = LibFactory.GetFokoManager()
        Dim io = DirectCast(fm, IFokoManagerIO)
        Dim foko As Forderungskonto = Nothing
        Dim fehler As String = ""
        Assert.True(fm.CreateFoko(nummer, foko, fehler), fehler)
        foko.Buchungen.Add(New ClsFokoBuchung With {.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung, .Buchungstext = "Hauptforderung",
                           .Buchungsdatum = #1/1/2024#, .Betrag = 1000, .Zinssatz = 5, .Zinsbeginn = Zinsbeginn.AbDatum, .Zinsdatum = #1/1/2024#})
        ' Saving goes through the IFokoManagerIO view of the same manager, which writes the legacy
        ' file.
        Assert.True(io.Save(foko, fehler), fehler)
        Assert.True(File.Exists(Path.Combine(Dat, "zvt", "17z")))
        Dim geladen As Forderungskonto = Nothing
        ' Reading back with the mode for all data checks that the booking survives the round trip
        ' through the file.
        Assert.True(io.Load(nummer, geladen, galvolin.stm.clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, fehler), fehler)
        Assert.Equal(1, geladen.Buchungen.Count)
        Assert.Equal(1000.0, geladen.Buchungen(0).Betrag)
        Assert.True(geladen.Recalc(ZvTypes.FokoStatusEnum.FokoAnzeigen, #12/31/2024#, fehler), fehler)
        Assert.Equal(1000.0, geladen.Summe.SummeHauptforderungen)
        Assert.Equal(50.56, Math.Round(geladen.Summe.SummeHauptforderungszinsen, 2))
    End Sub

    <Fact>
    Public Sub BalanceListOfASavedAccountReadsItsGermanBookingDates()
        Assert.NotNull(Dat)
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        ' Under German culture the balance list prints booking dates as dd.MM.yyyy, which the
        ' "01.07.2024 Zahlung" check relies on.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE") ' as the start runs zv-foko and zv-salden
        Try
            Dim nummer = ZvAktennummer.GetFromFileControlFormat("20/24")
            Dim fm = LibFactory.GetFokoManager()
            Dim foko As Forderungskonto = Nothing
            Dim fehler As String = ""
            Assert.True(fm.CreateFoko(nummer, foko, fehler), fehler)
            foko.Buchungen.Add(New ClsFokoBuchung With {.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung, .Buchungstext = "Hauptforderung",
                               .Buchungsdatum = #1/1/2024#, .Betrag = 1000, .Zinssatz = 5, .Zinsbeginn = Zinsbeginn.AbDatum, .Zinsdatum = #1/1/2024#})
            ' A 300 payment on 1 Jul, split by the NACHBGB rule, is set against the 1000 claim and
            ' its interest.
            foko.Buchungen.Add(New ClsFokoBuchung With {.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein, .Buchungstext = "Zahlung",
                               .Buchungsdatum = #7/1/2024#, .Betrag = 300, .Zahlungsverteilung = Zahlungsverteilung.NACHBGB})
            Assert.True(DirectCast(fm, IFokoManagerIO).Save(foko, fehler), fehler)

            Dim liste As Foko.UI.SaldenView = Nothing
            Dim gesamt As Decimal
            ' Errors come back in fehler, not as an exception, so an empty fehler is asserted
            ' next.
            fm.CreateSaldenlisteFromZvAktennummer(nummer, #12/31/2024#, liste, gesamt, fehler)

            Assert.Equal("", fehler)
            Assert.Contains("01.07.2024 Zahlung", liste.Fokos.Last().ToString())
            Assert.Equal(743.61D, gesamt)
        Finally
            ' The thread's culture is put back even on failure, so later tests on this thread keep
            ' their own.
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
    End Sub

    <Fact>
    Public Sub CaseNumbersInFileControlFormat()
        Dim nummer As ZvAktennummer = Nothing
        ' "123/21+2-5" splits into number 123, two-digit year 21 (read as 2021), sub-file 2 after
        ' "+" and sub-account "5" after "-", and it formats back to the same text.
        Assert.True(ZvAktennummer.TryParse("123/21+2-5", nummer))
        Assert.Equal(2021, nummer.Jahrgang)
        Assert.Equal(2, nummer.Unteraktennummer)
        Assert.Equal("5", nummer.Unterkonto)
        Assert.Equal("123/21+2-5", nummer.AsFileControlFormat)
        ' Number 0 is rejected by TryParse, while text that is no case number at all makes
        ' GetFromFileControlFormat throw.
        Assert.False(ZvAktennummer.TryParse("0/21", nummer))
        Assert.Throws(Of AktennummerFormatException)(Function() ZvAktennummer.GetFromFileControlFormat("abc"))
    End Sub
End Class
