' Computes fees, expense flat rates and booking classifications for a claim account from a value
' in dispute, a booking date and a fee basis. A date is turned into a BerechnungsgrundlagenEnum by
' cutoff checks. That basis selects a Gebührenart, and BerechneEuroGebühr or BerechneDmGebühr
' turns value and factor into a fee by walking step tables. Expense shares of 20 or 15 percent,
' capped by GetMaxAuslagenByBerechnungsgrundlage, are derived from such fees. The public text
' constants are used to build the booking texts offered by GetUiGebührenByDate and to recognise
' stored texts again in the IsBuchungstext functions, both through BuchungstextOhneParagraphen.
' All rounding goes through one rounder instance that is locked on every use.
Imports selvolio.zv.Core
Imports selvolio.zv.Foko
Imports selvolio.math.Financial

Namespace Gebühr

  ''' <summary>
  ''' Instance methods depend only on their arguments, the current date, the settings and runtime
  ''' values they read, and _runder; the shared methods need no instance at all.
  ''' </summary>
  Public Class Gebührenmanager

    ''' <summary>
    ''' Fee basis. ManuelleBerechnung is not treated as RVG by IsBerechnungsgrundlageRvg, so it
    ''' takes the 15 percent expense path, and MapBerechnungsgrundlage maps it to Unbekannt.
    ''' </summary>
    Public Enum BerechnungsgrundlagenEnum
      ManuelleBerechnung = 0
      BRAGO = 1
      Rvg2004 = 2
      Rvg2013 = 3
      Rvg2021 = 4
    End Enum


    ''' <summary>
    ''' Selects a fee table. BerechneEuroGebühr knows every member except Unbekannt, while
    ''' BerechneDmGebühr knows only BRAGO, PKH and GKG; any other member makes them return 0.
    ''' </summary>
    Public Enum Gebührenart
      Unbekannt = 0
      GKG = 3
      BRAGO = 5
      PKH = 6
      KostO = 7
      GKG_7_2013 = 8
      RVG_7_2013 = 9
      PKH_7_2013 = 10
      KostO_7_2013 = 11
      GKG_1_2021 = 12
      RVG_1_2021 = 13
      PKH_1_2021 = 14
    End Enum

    ''' <summary>
    ''' The IsBuchungstext functions match booking texts by substring, so editing one of these
    ''' strings also changes which stored texts are recognised. The _2 variants carry the extra ",
    ''' 1008" item, which GetUiGebührenByDate uses when there is more than one creditor.
    ''' </summary>
    Public Const sRAGebMB As String = "RA-Geb. Mahnbescheid"
    Public Const sRAGebMB_RVG As String = "MB-Geb. §§ 2 Abs. 2, 13 Nr. 3305 VV RVG"
    Public Const sRAGebMB_RVG_2 As String = "MB-Geb. §§ 2 Abs. 2, 13 Nr. 3305, 1008 VV RVG"
    Public Const sRAGebMB_Nr_RVG As String = "MB-Geb. Nr. 3305 VV RVG"
    Public Const sP2_3307 As String = "Widerspruchsgebühr §§ 2 Abs. 2, 13 Nr. 3307 VV RVG"
    Public Const sP2_3307_2 As String = "Widerspruchsgebühr §§ 2 Abs. 2, 13 Nr. 3307, 1008 VV RVG"
    Public Const sNr_3307 As String = "Widerspruchsgebühr Nr. 3307 VV RVG"
    Public Const sRAGebVB As String = "RA-Geb. Vollstr.bescheid"
    Public Const sRAGebVB_RVG As String = "VB-Geb. §§ 2 Abs. 2, 13 Nr. 3308 VV RVG"
    Public Const sP13_1000_Nr1 As String = "Einigungsgebühr § 13 Nr. 1000 Nr. 1 VV RVG"
    Public Const sP13_1000_Nr2 As String = "Einigungsgebühr Nr. 1000 Nr. 2 VV RVG, § 31b RVG"
    Public Const sP13_1003_1000 As String = "Einigungsgebühr § 13 Nr. 1003, 1000 VV RVG"
    Public Const sP2_2300 As String = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2300 VV RVG"
    Public Const sP2_2300_2 As String = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2300, 1008 VV RVG"
    Public Const sNr_2300 As String = "RA-Geb. Nr. 2300 VV RVG"
    Public Const sP2_2301 As String = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2301 VV RVG"
    Public Const sP2_2301_2 As String = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2301, 1008 VV RVG"
    Public Const sNr_2301 As String = "RA-Geb. Nr. 2301 VV RVG"
    Public Const sP2_2302 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 2302 VV RVG"
    Public Const sP2_2302_2 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 2302, 1008 VV RVG"
    Public Const sNr_2302 As String = "RA-Geb. Nr. 2302 VV RVG"
    Public Const sP2_2400 As String = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2400 VV RVG"
    Public Const sP2_2400_2 As String = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2400, 1008 VV RVG"
    Public Const sNr_2400 As String = "RA-Geb. Nr. 2400 VV RVG"
    Public Const sP2_2402 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 2402 VV RVG"
    Public Const sP2_2402_2 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 2402, 1008 VV RVG"
    Public Const sNr_2402 As String = "RA-Geb. Nr. 2402 VV RVG"
    Public Const sP2_3309 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3309 VV RVG"
    Public Const sP2_3309_2 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3309, 1008 VV RVG"
    Public Const sNr_3309 As String = "RA-Geb. Nr. 3309 VV RVG"
    Public Const sP2_3310 As String = "Terminsgebühr §§ 2 Abs. 2, 13 Nr. 3310 VV RVG"
    Public Const sP2_3310_2 As String = "Terminsgebühr §§ 2 Abs. 2, 13 Nr. 3310, 1008 VV RVG"
    Public Const sNr_3310 As String = "Terminsgebühr Nr. 3310 VV RVG"
    Public Const sP2_3311 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3311 VV RVG"
    Public Const sP2_3311_2 As String = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3311, 1008 VV RVG"
    Public Const sNr_3311 As String = "RA-Geb. Nr. 3311 VV RVG"
    Public Const sP2_3312 As String = "Terminsgebühr §§ 2 Abs. 2, 13 Nr. 3312 VV RVG"
    Public Const sP2_3312_2 As String = "Terminsgebühr §§ 2 Abs. 2, 13 Nr. 3312, 1008 VV RVG"
    Public Const sNr_3312 As String = "Terminsgebühr Nr. 3312 VV RVG"
    Public Const sP2_3320 As String = "Verfahrensgebühr für Anmeldung einer Insolvenzforderung §§ 2 Abs. 2, 13 Nr. 3320, 3317 VV RVG"
    Public Const sP2_3320_2 As String = "Verfahrensgebühr für Anmeldung einer Insolvenzforderung §§ 2 Abs. 2, 13 Nr. 3320, 3317, 1008 VV RVG"
    Public Const sNr_3320 As String = "Verfahrensgebühr für Anmeldung einer Insolvenzforderung Nr. 3320, 3317 VV RVG"
    Public Const p118 As String = "RA-Geb. § 118 BRAGO"
    Public Const p118_2 As String = "RA-Geb. §§ 118,6 I BRAGO"
    Public Const s_Nr_ As String = " Nr. "
    Public Const sVVRVG As String = " VV RVG"
    Public Const sNr1008 As String = ", 1008"
    Public Const sNr7008 As String = " Nr. 7008"
    ''' <summary>
    ''' BuchungstextOhneParagraphen replaces these three prefixes with s_Nr_. For example,
    ''' sP2_13_14_Nr turns sP2_2300 into the text of sNr_2300.
    ''' </summary>
    Public Const sP2_13_Nr As String = " §§ 2 Abs. 2, 13 Nr. "
    Public Const sP2_13_14_Nr As String = " §§ 2 Abs. 2, 13, 14 Nr. "
    Public Const sP13_Nr As String = " § 13 Nr. "
    Public Const sRAGebVB_RVG_2 As String = "VB-Geb. §§ 2 Abs. 2, 13 Nr. 3308, 1008 VV RVG"
    Public Const sRAGebVB_Nr_RVG As String = "VB-Geb. Nr. 3308 VV RVG"
    Public Const sPTE_RVG As String = "Post- und Telekommunikationsentgelt Nr. 7002 VV RVG"
    Public Const sMwSt_RVG As String = " % Mehrwertsteuer Nr. 7008 VV RVG"
    Public Const sAnrechnung_RVG As String = "Anrechnung gem. Vorbem. 3 IV VV RVG aus Wert "
    Public Const sInkassovergütungMB As String = "Inkassovergütung für MB-Antrag"

    ''' <summary>
    ''' Values written into a booking by SetGesetzlichenVerzugszins.
    ''' </summary>
    Private Const GesetzlicheVerzugszinsart As String = "D"
    Private Const GesetzlicherVerzugszinssatz As Double = 5.0
    ''' <summary>
    ''' One rounder per instance, taken from the math factory. Every Runde call in this class sits
    ''' inside SyncLock _runder, so calls on the same rounder object are serialized; keep any new
    ''' Runde call inside such a block.
    ''' </summary>
    Private ReadOnly _runder As IRundung = selvolio.math.Factory.GetRundungsrechner()

    ''' <summary>
    ''' Maps a fee basis to the generic RaGebühr calculation kind; ManuelleBerechnung and any
    ''' undefined value give Unbekannt.
    ''' </summary>
    Public Shared Function MapBerechnungsgrundlage(value As BerechnungsgrundlagenEnum) As ZvTypes.BerechnungsartEnum

      Select Case value
        Case BerechnungsgrundlagenEnum.Rvg2021
          Return ZvTypes.BerechnungsartEnum.RaGebührRvg2021
        Case BerechnungsgrundlagenEnum.Rvg2013
          Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013
        Case BerechnungsgrundlagenEnum.Rvg2004
          Return ZvTypes.BerechnungsartEnum.RaGebührRvg
        Case BerechnungsgrundlagenEnum.BRAGO
          Return ZvTypes.BerechnungsartEnum.RaGebührBrago
        Case BerechnungsgrundlagenEnum.ManuelleBerechnung
          Return ZvTypes.BerechnungsartEnum.Unbekannt
        Case Else
          Return ZvTypes.BerechnungsartEnum.Unbekannt
      End Select

    End Function

    ''' <summary>
    ''' Splits a gross fee into VAT, an expense flat rate and the net fee. VAT is taken out only
    ''' when mwstAbzug is False, with the rate taken from the booking date. With mwstAbzug True the
    ''' rate is 0 and mwstBetrag keeps whatever the caller passed. Example on an RVG basis at 19
    ''' percent: a gross of 119 gives VAT 119*19/119 = 19, leaving 100; the expenses are 100/6,
    ''' about 16.67, which is below the cap of 20, so the net fee is about 83.33.
    ''' </summary>
    Public Function CalcNettoGebuehr(gebührenBruttobetrag As Double, mwstAbzug As Boolean, buchungsdatum As DateTime,
                                     ByRef auslagenPauschale As Double, ByRef mwstBetrag As Double,
                                     berechnungsgrundlage As BerechnungsgrundlagenEnum) As Double

      Dim nettoGebühr As Double = gebührenBruttobetrag
      ' This cap is applied once more after the inclusive-expense split below.
      Dim maxAuslagen As Double = Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage))

      ' Mehrwertsteuer pauschal. Abzug der Mehrwertsteuer vom Bruttobetrag
      Dim mwstSatz As Double
      If mwstAbzug Then
        mwstSatz = 0
      Else
        mwstSatz = MehrwertsteuerUtils.GetMehrwertsteuerSatz(buchungsdatum)
      End If
      SyncLock _runder
        If mwstSatz > 0 Then
          ' With rate s, gross*s/(100+s) is the tax contained in a gross amount, for example
          ' 19/119 of the gross at 19 percent.
          mwstBetrag = _runder.Runde(nettoGebühr*mwstSatz/(100.0 + mwstSatz))
          nettoGebühr = _runder.Runde(nettoGebühr - mwstBetrag)
        End If
      End SyncLock

      ' Rechnung aufmachen, von der inclusive Auslagen
      auslagenPauschale = GetAuslagenAusGebührInklusiveAuslagen(nettoGebühr, True, berechnungsgrundlage, False, False)
      If auslagenPauschale > maxAuslagen Then
        auslagenPauschale = maxAuslagen
      End If
      SyncLock _runder
        ' The net fee is what remains after VAT and expenses. It is rounded again because both
        ' parts were rounded separately.
        nettoGebühr = _runder.Runde(nettoGebühr - auslagenPauschale)
      End SyncLock
      Return nettoGebühr
    End Function

    ''' <summary>
    ''' The creditor count comes from the account's master data, so foko and its Stammdaten must be
    ''' set.
    ''' </summary>
    Public Shared Function GetGebührenerhöhung(foko As Forderungskonto) As Double
      Return GetGebührenerhöhung(foko.Stammdaten.AnzahlGläubiger)
    End Function

    ''' <summary>
    ''' Adds 0.3 to the fee factor for each creditor beyond the first, clamped to the range 0 to
    ''' 2.0. One creditor gives 0 and three give 0.6. Eight or more give 2.0, because 7*0.3 = 2.1 is
    ''' cut. A count of 0 or less gives 0.
    ''' </summary>
    Public Shared Function GetGebührenerhöhung(anzahlGläubiger As Integer) As Double
      Dim gebührenerhöhung As Double = (anzahlGläubiger - 1)*0.3
      gebührenerhöhung = Math.Max(0, Math.Min(gebührenerhöhung, 2.0))
      Return gebührenerhöhung
    End Function

    ''' <summary>
    ''' Factor in tenths: 10 for Mahnbescheid, 5 for Vollstreckungsbescheid and 0 otherwise.
    ''' GetQuoteAusZehntelsatz turns 10 into 1.0.
    ''' </summary>
    Public Shared Function GetZehntelsatz(mv As ZvTypes.MahnverfahrenType) As Double

      Select Case mv
        Case ZvTypes.MahnverfahrenType.Mahnbescheid
          Return 10.0
        Case ZvTypes.MahnverfahrenType.Vollstreckungsbescheid
          Return 5
        Case Else
          Return 0
      End Select
    End Function

    ''' <summary>
    ''' Factor in tenths per measure. A dunning letter or an instalment business fee gives 13, or 3
    ''' when einfachesSchreiben is set. The two settlement kinds give 15 and 10, Zwangsversteigerung
    ''' gives 4, and everything else gives 3. Divide by 10 to get the quote, so 13 means 1.3.
    ''' </summary>
    Public Shared Function GetZehntelsatz(maßnahme As ZvTypes.MaßnahmeType, einfachesSchreiben As Boolean) As Double

      Select Case maßnahme
        Case ZvTypes.MaßnahmeType.Mahnschreiben
          Return If(einfachesSchreiben, 3, 13)
        Case ZvTypes.MaßnahmeType.TeilzahlungsvereinbarungGeschäftsgebühr
          Return If(einfachesSchreiben, 3, 13)
        Case ZvTypes.MaßnahmeType.TeilzahlungsvereinbarungEinigungsgebühr_1000
          Return 15
        Case ZvTypes.MaßnahmeType.TeilzahlungsvereinbarungEinigungsgebühr_1000_1003
          Return 10
        Case ZvTypes.MaßnahmeType.Zwangsversteigerung
          Return 4
        Case Else
          Return 3
      End Select
    End Function

    ''' <summary>
    ''' The waiting period comes from the settings and is raised to at least one day. Buchungsdatum
    ''' plus that period goes through DateUtils.GetNextWerktag, and the result of that call is moved
    ''' one more day.
    ''' </summary>
    Public Function GetBeginnVerzinsungGeschäftsgebühr(buchungsdatum As DateTime) As DateTime

      Dim wartefrist As Integer = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings().Values.MahnschreibenMahnfristInTagen

      If wartefrist < 1 Then wartefrist = 1 ' mindestens 1 Tag

      Return DateUtils.GetNextWerktag(buchungsdatum.AddDays(wartefrist)).AddDays(1)

    End Function

    ''' <summary>
    ''' Minimum court costs for a dunning order, applied in BerechneGerichtskostenMbIntern. Rvg2004,
    ''' BRAGO and ManuelleBerechnung all share the last value.
    ''' </summary>
    Public Function GetMindestGerichtskostenByBerechnungsgrundlage(berechnungsgrundlage As BerechnungsgrundlagenEnum) As Double

      If berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 Then
        Return 36.0
      ElseIf berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2013 Then
        Return 32.0
      Else
        Return 23.0
      End If

    End Function

    ''' <summary>
    ''' Floor for table fees, used in GetRvgAuslagenAusStreitwert and GetMbAuslagen. Only Rvg2021
    ''' and Rvg2013 get the higher value.
    ''' </summary>
    Public Function GetMindestgebührByBerechnungsgrundlage(berechnungsgrundlage As BerechnungsgrundlagenEnum) As Decimal

      If berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 Then
        Return 15
      ElseIf berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2013 Then
        Return 15
      Else
        Return 10
      End If

    End Function

    ''' <summary>
    ''' Cap without a reduction, which gives the full cap of 20.
    ''' </summary>
    Public Function GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage As BerechnungsgrundlagenEnum) As Decimal
      Return GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage, 0)
    End Function

    ''' <summary>
    ''' Both branches give 20, so the basis does not change the cap. The reduction counts only when
    ''' it is positive, and the result never drops below 0. Nothing or -5 give 20, 5 gives 15 and 30
    ''' gives 0.
    ''' </summary>
    Public Function GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage As BerechnungsgrundlagenEnum, reduzierungMaximalerAuslagen As Decimal?) As Decimal

      Dim maxAuslagen = If(berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021, 20, 20)

      Return Math.Max(0, maxAuslagen - Math.Max(0, reduzierungMaximalerAuslagen.GetValueOrDefault()))

    End Function

    ''' <summary>
    ''' Rvg2013 and Rvg2021 share the higher value; every other basis gets the lower one.
    ''' </summary>
    Public Function GetMaximalenStreitwertFürVermögensauskunft(berechnungsgrundlage As BerechnungsgrundlagenEnum) As Decimal

      If berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 Then
        Return 2000
      ElseIf berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2013 Then
        Return 2000
      Else
        Return 1500
      End If

    End Function

    ''' <summary>
    ''' Formats the value with two decimals via ToString("0.00"); the decimal separator follows the
    ''' current culture.
    ''' </summary>
    Public Function GetMaxInkassovergütungString(dt As Date) As String
      Return GetMaxInkassovergütungValue(dt).ToString("0.00")
    End Function

    ''' <summary>
    ''' Returns the same fixed amount for every date; dt is not consulted.
    ''' </summary>
    Public Function GetMaxInkassovergütungValue(dt As DateTime) As Double
      Return 25
    End Function

    ''' <summary>
    ''' Estimates capped expenses for a value in dispute, using today's table for the fee kind of a
    ''' plain Gebühr booking without PKH. The fee is first raised to the minimum fee.
    ''' GetAuslagenAusNettogebühr then takes its share, and the cap is applied once more.
    ''' </summary>
    Public Function GetRvgAuslagenAusStreitwert(foko As Forderungskonto, streitwert As Double,
                                                berechnungsgrundlage As BerechnungsgrundlagenEnum) As Double

      Dim gebührenArt = GetRaGebührenartByBerechnungsgrundlage(False, ZvTypes.BuchungsartEnum.Gebühr, berechnungsgrundlage)
      Dim gebühr = Math.Max(BerechneGebühr(gebührenArt, streitwert, Date.Today), Convert.ToDouble(GetMindestgebührByBerechnungsgrundlage(berechnungsgrundlage)))

      Dim auslagen = Math.Min(GetAuslagenAusNettogebühr(gebühr, True, berechnungsgrundlage, False, False),
                              Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage)))
      SyncLock _runder
        Return _runder.Runde(auslagen)
      End SyncLock
    End Function

    ''' <summary>
    ''' Both the InkassoR check and the Rvg2021 check give RVG_1_2021. Dates not past the
    ''' IsRvg2013Date cutoff give BRAGO, and that includes Rvg2004 dates.
    ''' </summary>
    Public Shared Function GetGebührenartByDate(dt As Date) As Gebührenart
      If IsInkassoRDate(dt) Then
        Return Gebührenart.RVG_1_2021
      ElseIf IsRvg2021Date(dt) Then
        Return Gebührenart.RVG_1_2021
      ElseIf IsRvg2013Date(dt) Then
        Return Gebührenart.RVG_7_2013
      Else
        Return Gebührenart.BRAGO
      End If
    End Function

    ''' <summary>
    ''' Groups every Mahngebühr, Mb, Vb and RaGebühr calculation kind by its fee basis. Any other
    ''' kind, such as Unbekannt, falls back to the basis valid today.
    ''' </summary>
    Public Function GetBerechnungsgrundlage(b As ZvTypes.BerechnungsartEnum) As BerechnungsgrundlagenEnum
      Select Case b
        Case ZvTypes.BerechnungsartEnum.MahngebührBrago,
            ZvTypes.BerechnungsartEnum.MbGebührBrago,
            ZvTypes.BerechnungsartEnum.VbGebührBrago,
            ZvTypes.BerechnungsartEnum.RaGebührBrago
          Return BerechnungsgrundlagenEnum.BRAGO

        Case ZvTypes.BerechnungsartEnum.RaGebührRvg,
            ZvTypes.BerechnungsartEnum.MahngebührRvg,
            ZvTypes.BerechnungsartEnum.MbGebührRvg,
            ZvTypes.BerechnungsartEnum.VbGebührRvg
          Return BerechnungsgrundlagenEnum.Rvg2004

        Case ZvTypes.BerechnungsartEnum.RaGebührRvg2013,
            ZvTypes.BerechnungsartEnum.MahngebührRvg2013,
            ZvTypes.BerechnungsartEnum.MbGebührRvg2013,
            ZvTypes.BerechnungsartEnum.VbGebührRvg2013
          Return BerechnungsgrundlagenEnum.Rvg2013

        Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021,
            ZvTypes.BerechnungsartEnum.MbGebührRvg2021,
            ZvTypes.BerechnungsartEnum.VbGebührRvg2021,
            ZvTypes.BerechnungsartEnum.RaGebührRvg2021
          Return BerechnungsgrundlagenEnum.Rvg2021

        Case Else

          Return GetDefaultBerechnungsgrundlage()
      End Select
    End Function

    ''' <summary>
    ''' Without a date the basis valid today is used, which is never BRAGO.
    ''' </summary>
    Public Function GetBerechnungsgrundlage(d As Date?) As BerechnungsgrundlagenEnum
      If d.HasValue Then
        Return GetBerechnungsgrundlage(d.Value)
      Else
        Return GetDefaultBerechnungsgrundlage()
      End If
    End Function

    ''' <summary>
    ''' Checks the cutoffs from newest to oldest, so a date past several cutoffs takes the newest
    ''' basis. Each check is strict, so a cutoff day itself still belongs to the older basis.
    ''' </summary>
    Public Function GetBerechnungsgrundlage(d As Date) As BerechnungsgrundlagenEnum
      If IsRvg2021Date(d) Then
        Return BerechnungsgrundlagenEnum.Rvg2021
      ElseIf IsRvg2013Date(d) Then
        Return BerechnungsgrundlagenEnum.Rvg2013
      ElseIf IsRvg2004Date(d) Then
        Return BerechnungsgrundlagenEnum.Rvg2004
      Else
        Return BerechnungsgrundlagenEnum.BRAGO
      End If
    End Function

    ''' <summary>
    ''' Rvg2004, BRAGO and ManuelleBerechnung all map to the BRAGO table.
    ''' </summary>
    Public Shared Function GetRaGebührenart(bg As BerechnungsgrundlagenEnum) As Gebührenart
      Select Case bg
        Case BerechnungsgrundlagenEnum.Rvg2013
          Return Gebührenart.RVG_7_2013
        Case BerechnungsgrundlagenEnum.Rvg2021
          Return Gebührenart.RVG_1_2021
        Case Else
          Return Gebührenart.BRAGO
      End Select
    End Function

    ''' <summary>
    ''' Sets the default interest on a booking: start on the following day, plus the fixed rate and
    ''' kind constants of this class.
    ''' </summary>
    Public Sub SetGesetzlichenVerzugszins(ByRef buchung As ClsFokoBuchung)
      buchung.Zinsbeginn = Zinsbeginn.Folgetag
      buchung.Zinssatz = GesetzlicherVerzugszinssatz
      buchung.Zinsart = GesetzlicheVerzugszinsart
    End Sub

    ''' <summary>
    ''' Picks the calculation kind for a booking in two steps. First the fee basis gives a generic
    ''' RaGebühr kind; for ManuelleBerechnung this falls back to the booking date. Then a recognised
    ''' booking text overrides it with the Mahnschreiben, Mb or Vb kind. Auslagen bookings are
    ''' classified only by court cost texts. For any other buchungsart, ret stays at the enum's
    ''' default value.
    ''' </summary>
    Public Function GetBerechnungsart(buchungstext As String, buchungsart As ZvTypes.BuchungsartEnum,
                                      dt As DateTime, berechnungsgrundlage As BerechnungsgrundlagenEnum) As ZvTypes.BerechnungsartEnum

      Dim ret As ZvTypes.BerechnungsartEnum

      Select Case buchungsart
        Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.SonstigeKosten,
            ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenEvGebühr

          Select Case berechnungsgrundlage
            Case BerechnungsgrundlagenEnum.Rvg2021
              ret = ZvTypes.BerechnungsartEnum.RaGebührRvg2021
            Case BerechnungsgrundlagenEnum.Rvg2013
              ret = ZvTypes.BerechnungsartEnum.RaGebührRvg2013
            Case BerechnungsgrundlagenEnum.Rvg2004
              ret = ZvTypes.BerechnungsartEnum.RaGebührRvg
            Case BerechnungsgrundlagenEnum.BRAGO
              ret = ZvTypes.BerechnungsartEnum.RaGebührBrago
            Case Else
              ret = GetBerechnungsart(dt)
          End Select

          ' The length of a Nothing or empty text is 0, which VB reads as False, so the text
          ' checks are skipped. The first matching text wins. BRAGO texts always set a fixed Brago
          ' kind, whatever the basis.
          If Len(buchungstext) Then
            If IsBuchungstextNr2300(buchungstext) Then
              ret = GetBerechnungsartMahnschreiben(berechnungsgrundlage)
            ElseIf IsBuchungstextNr2301(buchungstext) Then
              ret = GetBerechnungsartMahnschreiben(berechnungsgrundlage)
            ElseIf IsBuchungstextNr2302(buchungstext) Then
              ret = GetBerechnungsartMahnschreiben(berechnungsgrundlage)
            ElseIf IsBuchungstextMahnbescheidRvg(buchungstext) Then
              ret = GetBerechnungsartMbGebühr(berechnungsgrundlage)
            ElseIf IsBuchungstextVollstreckungsbescheidRvg(buchungstext) Then
              ret = GetBerechnungsartVbGebühr(berechnungsgrundlage)
            ElseIf IsBuchungstextNr2400(buchungstext) Then
              ret = GetBerechnungsartMahnschreiben(berechnungsgrundlage)
            ElseIf IsBuchungstextNr2402(buchungstext) Then
              ret = GetBerechnungsartMahnschreiben(berechnungsgrundlage)
            ElseIf IsBuchungstextMahnschreibenBrago(buchungstext) Then
              ret = ZvTypes.BerechnungsartEnum.MahngebührBrago
            ElseIf IsBuchungstextMahnbescheidBrago(buchungstext) Then
              ret = ZvTypes.BerechnungsartEnum.MbGebührBrago
            ElseIf IsBuchungstextVollstreckungsbescheidBrago(buchungstext) Then
              ret = ZvTypes.BerechnungsartEnum.VbGebührBrago
            End If
          End If

        ' Mahnbescheid court cost texts are tested before Vollstreckungsbescheid ones. Both tests
        ' accept " Mahnbesch", so such a text is classified as Mb.
        Case ZvTypes.BuchungsartEnum.Auslagen
          If IsBuchungstextGerichtskostenMb(buchungstext) Then
            ret = GetBerechnungsartMbGebühr(berechnungsgrundlage)
          ElseIf IsBuchungstextGerichtskostenVb(buchungstext) Then
            ret = GetBerechnungsartVbGebühr(berechnungsgrundlage)
          Else
            ret = GetBerechnungsart(dt)
          End If

      End Select

      Return ret

    End Function

    ''' <summary>
    ''' Uses the same cutoff order as GetBerechnungsgrundlage(Date) and returns the generic RaGebühr
    ''' kind.
    ''' </summary>
    Public Function GetBerechnungsart(dt As Date) As ZvTypes.BerechnungsartEnum
      If IsRvg2021Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.RaGebührRvg2021
      ElseIf IsRvg2013Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013
      ElseIf IsRvg2004Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.RaGebührRvg
      Else
        Return ZvTypes.BerechnungsartEnum.RaGebührBrago
      End If
    End Function

    ''' <summary>
    ''' Date-based variant; the overload that takes a BerechnungsgrundlagenEnum maps a basis
    ''' instead.
    ''' </summary>
    Public Function GetBerechnungsartMbGebühr(dt As Date) As ZvTypes.BerechnungsartEnum

      If IsRvg2021Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.MbGebührRvg2021
      ElseIf IsRvg2013Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.MbGebührRvg2013
      ElseIf IsRvg2004Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.MbGebührRvg
      Else
        Return ZvTypes.BerechnungsartEnum.MbGebührBrago
      End If

    End Function

    Public Function IsBerechnungsartMbGebühr(ba As ZvTypes.BerechnungsartEnum) As Boolean
      Select Case ba
        Case ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührBrago, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg2013
          Return True
        Case Else
          Return False
      End Select
    End Function

    Public Function IsBerechnungsartVbGebühr(ba As ZvTypes.BerechnungsartEnum) As Boolean
      Select Case ba
        Case ZvTypes.BerechnungsartEnum.VbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührBrago, ZvTypes.BerechnungsartEnum.VbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg2013
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' True for every Vb, Mb, Mahngebühr and RaGebühr kind, the Brago ones included; only other
    ''' kinds give False.
    ''' </summary>
    Public Function IsBerechnungsartRVG(ba As ZvTypes.BerechnungsartEnum) As Boolean
      Select Case ba
        Case ZvTypes.BerechnungsartEnum.VbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührBrago, ZvTypes.BerechnungsartEnum.VbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg2013
          Return True
        Case ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührBrago, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg2013
          Return True
        Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührBrago, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg2013
          Return True
        Case ZvTypes.BerechnungsartEnum.RaGebührRvg2021, ZvTypes.BerechnungsartEnum.RaGebührBrago, ZvTypes.BerechnungsartEnum.RaGebührRvg, ZvTypes.BerechnungsartEnum.RaGebührRvg2013
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' An unknown basis, such as ManuelleBerechnung, is replaced by today's basis and mapped again.
    ''' GetDefaultBerechnungsgrundlage never returns ManuelleBerechnung, so the recursion ends after
    ''' one step.
    ''' </summary>
    Public Function GetBerechnungsartMahnschreiben(
        berechnungsgrundlage As BerechnungsgrundlagenEnum) As ZvTypes.BerechnungsartEnum
      Select Case berechnungsgrundlage
        Case BerechnungsgrundlagenEnum.Rvg2021
          Return ZvTypes.BerechnungsartEnum.MahngebührRvg2021
        Case BerechnungsgrundlagenEnum.Rvg2013
          Return ZvTypes.BerechnungsartEnum.MahngebührRvg2013
        Case BerechnungsgrundlagenEnum.Rvg2004
          Return ZvTypes.BerechnungsartEnum.MahngebührRvg
        Case BerechnungsgrundlagenEnum.BRAGO
          Return ZvTypes.BerechnungsartEnum.MahngebührBrago
        Case Else
          Return GetBerechnungsartMahnschreiben(GetDefaultBerechnungsgrundlage())
      End Select
    End Function

    Public Function IsBerechnungsartMahnschreibenGebühr(ba As ZvTypes.BerechnungsartEnum) As Boolean
      Select Case ba
        Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührBrago, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg2013
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' Same mapping and fallback as GetBerechnungsartMahnschreiben, for the Mb kind.
    ''' </summary>
    Public Function GetBerechnungsartMbGebühr(berechnungsgrundlage As BerechnungsgrundlagenEnum) As ZvTypes.BerechnungsartEnum

      Select Case berechnungsgrundlage
        Case BerechnungsgrundlagenEnum.Rvg2021
          Return ZvTypes.BerechnungsartEnum.MbGebührRvg2021
        Case BerechnungsgrundlagenEnum.Rvg2013
          Return ZvTypes.BerechnungsartEnum.MbGebührRvg2013
        Case BerechnungsgrundlagenEnum.Rvg2004
          Return ZvTypes.BerechnungsartEnum.MbGebührRvg
        Case BerechnungsgrundlagenEnum.BRAGO
          Return ZvTypes.BerechnungsartEnum.MbGebührBrago
        Case Else
          Return GetBerechnungsartMbGebühr(GetDefaultBerechnungsgrundlage())
      End Select
    End Function

    ''' <summary>
    ''' Date-based variant with the same cutoff order as GetBerechnungsart(Date).
    ''' </summary>
    Public Function GetBerechnungsartVbGebühr(dt As Date) As ZvTypes.BerechnungsartEnum

      If IsRvg2021Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.VbGebührRvg2021
      ElseIf IsRvg2013Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.VbGebührRvg2013
      ElseIf IsRvg2004Date(dt) Then
        Return ZvTypes.BerechnungsartEnum.VbGebührRvg
      Else
        Return ZvTypes.BerechnungsartEnum.VbGebührBrago
      End If

    End Function

    Public Function GetBerechnungsartVbGebühr(berechnungsgrundlage As BerechnungsgrundlagenEnum) As ZvTypes.BerechnungsartEnum
      Select Case berechnungsgrundlage
        Case BerechnungsgrundlagenEnum.Rvg2021
          Return ZvTypes.BerechnungsartEnum.VbGebührRvg2021
        Case BerechnungsgrundlagenEnum.Rvg2013
          Return ZvTypes.BerechnungsartEnum.VbGebührRvg2013
        Case BerechnungsgrundlagenEnum.Rvg2004
          Return ZvTypes.BerechnungsartEnum.VbGebührRvg
        Case BerechnungsgrundlagenEnum.BRAGO
          Return ZvTypes.BerechnungsartEnum.VbGebührBrago
        Case Else
          Return GetBerechnungsartVbGebühr(GetDefaultBerechnungsgrundlage())
      End Select
    End Function

    ''' <summary>
    ''' Splits the expenses out of an amount that already contains them. RVG bases use 20 percent of
    ''' the net fee, so the expense share of the inclusive amount is 0.2/1.2 = 1/6. Example: 120 on
    ''' an RVG basis gives exactly 20, the cap.
    ''' </summary>
    Public Function GetAuslagenAusGebührInklusiveAuslagen(gebührInklusiveAuslagen As Double, euroGebühr As Boolean, berechnungsgrundlage As BerechnungsgrundlagenEnum, gebührenKürzung As Boolean, auslagenUngekürztBeiGebührenkürzung As Boolean) As Double
      Dim d As Double = 0

      ' On the RVG path, euroGebühr and both cut flags are not consulted.
      If IsBerechnungsgrundlageRvg(berechnungsgrundlage) Then
        d = gebührInklusiveAuslagen * (1 / 6)
        ' Over the cap, the cap itself is returned without rounding.
        If d > Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage)) Then
          Return Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage))
        Else
          SyncLock _runder
            Return _runder.Runde(d)
          End SyncLock
        End If
      End If

      ' With both cut flags set, net expenses are 0.15/0.9 of net, one sixth, so the inclusive
      ' share becomes 1/7. Otherwise 15 percent of net gives 0.15/1.15 = 3/23. Both match
      ' GetAuslagenAusNettogebühr.
      If gebührenKürzung AndAlso auslagenUngekürztBeiGebührenkürzung Then
        d = gebührInklusiveAuslagen * (1 / 7)
      Else
        d = gebührInklusiveAuslagen * (3 / 23)
      End If

      If d > Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage)) Then
        Return Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage))
      End If

      SyncLock _runder
        ' Euro amounts use the rounder's default; others are rounded to 2 places with
        ' kaufmaennisch.
        If euroGebühr Then
          Return _runder.Runde(d)
        Else
          Return _runder.Runde(d, 2, TRundungsmethode.kaufmaennisch)
        End If
      End SyncLock

    End Function

    ''' <summary>
    ''' Overload without a cap reduction, which keeps the full cap.
    ''' </summary>
    Public Function GetAuslagenAusNettogebühr(nettogebühr As Double,
                                              euroGebühr As Boolean, berechnungsgrundlage As BerechnungsgrundlagenEnum,
                                              gebührenKürzung As Boolean,
                                              auslagenUngekürztBeiGebührenkürzung As Boolean) As Double
      Return GetAuslagenAusNettogebühr(nettogebühr, euroGebühr, berechnungsgrundlage,
                                       gebührenKürzung, auslagenUngekürztBeiGebührenkürzung, 0)
    End Function

    ''' <summary>
    ''' Expense flat rate from a net fee: 20 percent on RVG bases and 15 percent otherwise, capped
    ''' by GetMaxAuslagenByBerechnungsgrundlage with the given reduction. Example: a net fee of 80
    ''' on an RVG basis gives 16. A net fee of 150 gives 30, which is cut to 20, or to 15 with a
    ''' reduction of 5.
    ''' </summary>
    Public Function GetAuslagenAusNettogebühr(nettogebühr As Double,
                                              euroGebühr As Boolean,
                                              berechnungsgrundlage As BerechnungsgrundlagenEnum,
                                              gebührenKürzung As Boolean,
                                              auslagenUngekürztBeiGebührenkürzung As Boolean,
                                              reduzierungMaximalerAuslagen As Decimal?) As Double

      Dim auslagen As Double = 0#

      If IsBerechnungsgrundlageRvg(berechnungsgrundlage) Then
        auslagen = nettogebühr*0.2
        auslagen = Math.Min(auslagen,
                            Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(
                              berechnungsgrundlage, reduzierungMaximalerAuslagen)))
        SyncLock _runder
          Return _runder.Runde(auslagen)
        End SyncLock
      End If

      auslagen = nettogebühr*0.15

      ' When the fee is cut but the expenses stay uncut, dividing by 0.9 raises the share to one
      ' sixth of the net fee. For example, a net fee of 60 gives 10 instead of 9. This path is
      ' reached only on non-RVG bases.
      If gebührenKürzung Then
        If auslagenUngekürztBeiGebührenkürzung Then
          auslagen /= 0.9
        End If
      End If

      auslagen = Math.Min(auslagen,
                          Convert.ToDouble(GetMaxAuslagenByBerechnungsgrundlage(berechnungsgrundlage,
                                                                                reduzierungMaximalerAuslagen)))

      SyncLock _runder
        If euroGebühr Then
          Return _runder.Runde(auslagen)
        Else
          Return _runder.Runde(auslagen, 2, TRundungsmethode.kaufmaennisch)
        End If
      End SyncLock

    End Function

    ''' <summary>
    ''' Most measures have one value for Rvg2004 and another for every other basis, BRAGO included.
    ''' Measures listed without an assignment, and all unlisted ones, return 0.
    ''' </summary>
    Public Shared Function GetDefaultGerichtskostenFürMaßnahme(
        maßnahme As ZvTypes.MaßnahmeType, grundlage As BerechnungsgrundlagenEnum) As Double

      Dim d As Double = 0

      Select Case maßnahme
        Case ZvTypes.MaßnahmeType.Pfüb
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 15, 20)
        Case ZvTypes.MaßnahmeType.ZvAuftrag
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 20, 20)
        Case ZvTypes.MaßnahmeType.Vermögensauskunft
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 30, 35)
        Case ZvTypes.MaßnahmeType.Testausdruck
          d = 0
        Case ZvTypes.MaßnahmeType.VorläufigesZahlungsverbotOhnePfüb,
            ZvTypes.MaßnahmeType.VorläufigesZahlungsverbotMitPfüb
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 12.5, 16)
        Case ZvTypes.MaßnahmeType.Zwangshypothek
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 30, 30)
        Case ZvTypes.MaßnahmeType.ZwangshypothekMehrereGrundstücke
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 30, 30)
        Case ZvTypes.MaßnahmeType.AnfrageSchuldnerverzeichnis
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 15, 20)
        Case ZvTypes.MaßnahmeType.Verhaftungsauftrag
          d = 30
        Case ZvTypes.MaßnahmeType.Vollstreckungsandrohung
          d = If(grundlage = BerechnungsgrundlagenEnum.Rvg2004, 15, 15)
        Case ZvTypes.MaßnahmeType.PfübForderungAusUnerlaubterHandlung
        Case ZvTypes.MaßnahmeType.RäumUndZvAuftrag
        Case ZvTypes.MaßnahmeType.Sachstandsanfrage
        Case ZvTypes.MaßnahmeType.TeilzahlungsvereinbarungGeschäftsgebühr
        Case ZvTypes.MaßnahmeType.TeilzahlungsvereinbarungEinigungsgebühr_1000
        Case ZvTypes.MaßnahmeType.TeilzahlungsvereinbarungEinigungsgebühr_1000_1003
        Case ZvTypes.MaßnahmeType.Unterhaltspfändung
        Case ZvTypes.MaßnahmeType.Zustellungsauftrag
      End Select

      Return d
    End Function

    ''' <summary>
    ''' Basis valid today. Dates not past the IsRvg2013Date cutoff yield Rvg2004; the result is
    ''' never BRAGO.
    ''' </summary>
    Public Function GetDefaultBerechnungsgrundlage() As BerechnungsgrundlagenEnum
      If IsRvg2021() Then
        Return BerechnungsgrundlagenEnum.Rvg2021
      ElseIf IsRvg2013() Then
        Return BerechnungsgrundlagenEnum.Rvg2013
      Else
        Return BerechnungsgrundlagenEnum.Rvg2004
      End If
    End Function

    ''' <summary>
    ''' Only the three RVG members count. BRAGO and ManuelleBerechnung take the 15 percent expense
    ''' rules.
    ''' </summary>
    Public Shared Function IsBerechnungsgrundlageRvg(berechnungsgrundlage As BerechnungsgrundlagenEnum) As Boolean
      Return berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 OrElse berechnungsgrundlage =
             BerechnungsgrundlagenEnum.Rvg2013 OrElse berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2004
    End Function

    Public Shared Function IsRvg2013() As Boolean
      Return IsRvg2013Date(Date.Today)
    End Function

    Public Shared Function IsRvg2021() As Boolean
      Return IsRvg2021Date(Date.Today)
    End Function

    ''' <summary>
    ''' True only strictly after the DateSerial cutoff, counted in days by DateDiff, so the cutoff
    ''' day itself gives False. The other DateDiff checks below follow the same pattern.
    ''' </summary>
    Public Shared Function IsRvg2006_07(dt As Date) As Boolean
      Return DateDiff(DateInterval.Day, DateSerial(2006, 6, 30), dt) > 0
    End Function

    Public Shared Function IsRvg2013(dt As DateTime) As Boolean
      Return IsRvg2013Date(dt)
    End Function

    Public Shared Function IsRvg2013Date(dt As Date) As Boolean
      Return DateDiff(DateInterval.Day, DateSerial(2013, 7, 31), dt) > 0
    End Function

    Public Shared Function IsRvg2021Date(dt As Date) As Boolean
      Return DateDiff(DateInterval.Day, DateSerial(2020, 12, 31), dt) > 0
    End Function

    ''' <summary>
    ''' Unlike the DateDiff checks, this comparison is inclusive and ignores the time of day, so the
    ''' start day itself already counts.
    ''' </summary>
    Private Shared ReadOnly _inkassoRStartDate As New DateTime(2021, 10, 1)

    Public Shared Function IsInkassoRDate(dt As Date) As Boolean
      Return dt.Date >= _inkassoRStartDate
    End Function

    Public Shared Function IsRvg2004Date(dt As DateTime) As Boolean
      Return DateDiff(DateInterval.Day, DateSerial(2004, 6, 30), dt) > 0
    End Function

    ''' <summary>
    ''' Nothing gives False; otherwise true only strictly before the cutoff.
    ''' </summary>
    Public Shared Function IsBragoDate(dt As Date?) As Boolean
      If Not dt.HasValue Then Return False
      Return DateDiff(DateInterval.Day, DateSerial(2004, 7, 1), dt.Value) < 0
    End Function

    ''' <summary>
    ''' IndexOf returns 0 when the text starts with "118", and this test does not count that case.
    ''' Any later occurrence, as in p118 and p118_2, does count.
    ''' </summary>
    Public Shared Function IsBuchungstextMahnschreibenBrago(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.IndexOf("118") > 0
    End Function

    Public Shared Function IsBuchungstextMahnbescheidBrago(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(sRAGebMB)
    End Function

    Public Shared Function IsBuchungstextVollstreckungsbescheidBrago(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(sRAGebVB)
    End Function

    ''' <summary>
    ''' Both the plain and the _2 constant go through BuchungstextOhneParagraphen the same way
    ''' GetUiGebührenByDate builds its texts. A text produced there under the same runtime setting
    ''' is therefore recognised here. The _2 form keeps its ", 1008" part.
    ''' </summary>
    Public Shared Function IsBuchungstextMahnbescheidRvg(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sRAGebMB_RVG)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sRAGebMB_RVG_2, False))
    End Function

    Public Shared Function IsBuchungstextVollstreckungsbescheidRvg(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sRAGebVB_RVG)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sRAGebVB_RVG_2, False))
    End Function

    ''' <summary>
    ''' Matches any of the three settlement texts. sP13_1000_Nr2 contains none of the replaced
    ''' prefixes, so it is compared as it stands.
    ''' </summary>
    Public Shared Function IsBuchungstextEinigungsgebührRvg(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sP13_1000_Nr1)) OrElse _
             sBuchungstext.Contains(BuchungstextOhneParagraphen(sP13_1000_Nr2)) OrElse _
             sBuchungstext.Contains(BuchungstextOhneParagraphen(sP13_1003_1000))
    End Function

    ''' <summary>
    ''' Same pattern for the business fee texts; in GetBerechnungsart each of these leads to the
    ''' Mahnschreiben kind.
    ''' </summary>
    Public Shared Function IsBuchungstextNr2300(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2300)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2300_2, False))
    End Function

    Public Shared Function IsBuchungstextNr2301(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2301)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2301_2, False))
    End Function

    Public Shared Function IsBuchungstextNr2302(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2302)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2302_2, False))
    End Function

    Public Shared Function IsBuchungstextNr2400(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2400)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2400_2, False))
    End Function

    Public Shared Function IsBuchungstextNr2402(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      Return sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2402)) OrElse sBuchungstext.Contains(BuchungstextOhneParagraphen(sP2_2402_2, False))
    End Function

    ''' <summary>
    ''' Padding with spaces lets " MB " and " GK " match at the very start or end of the text. The
    ''' text must name the order (" Mahnbesch" or " MB ") and the court costs (" Ger.Kost" or " GK
    ''' "). Both tests are case-sensitive.
    ''' </summary>
    Public Shared Function IsBuchungstextGerichtskostenMb(sBuchungstext As String) As Boolean
      If String.IsNullOrEmpty(sBuchungstext) Then Return False
      sBuchungstext = " " & sBuchungstext & " "
      If Not (sBuchungstext.Contains(" Mahnbesch") OrElse sBuchungstext.Contains(" MB ")) Then Return False
      Return sBuchungstext.Contains(" Ger.Kost") OrElse sBuchungstext.Contains(" GK ")
    End Function

    ''' <summary>
    ''' Same test for the Vollstreckungsbescheid, with " VB " as the short form. A Nothing text
    ''' concatenates as empty, which gives two spaces and False.
    ''' </summary>
    Public Shared Function IsBuchungstextGerichtskostenVb(sBuchungstext As String) As Boolean

      Dim b As Boolean = False

      sBuchungstext = " " + sBuchungstext + " "
      If InStr(sBuchungstext, " Mahnbesch") > 0 Or InStr(sBuchungstext, " VB ") > 0 Then
        b = InStr(sBuchungstext, " Ger.Kost") > 0 Or InStr(sBuchungstext, " GK ") > 0
      End If

      Return b
    End Function

    ''' <summary>
    ''' Shortens paragraph references to " Nr. " unless replaceAll is False and the runtime value
    ''' read here contains "PAR", compared case-insensitively. Example: sP2_2300 becomes "RA-Geb.
    ''' Nr. 2300 VV RVG", equal to sNr_2300. With ohneZusatzErhöhung, ", 1008" is also dropped, so
    ''' sP2_2300_2 gives the same text. Passing False keeps "RA-Geb. Nr. 2300, 1008 VV RVG".
    ''' </summary>
    Public Shared Function BuchungstextOhneParagraphen(buchungstext As String, Optional ohneZusatzErhöhung As Boolean = True, Optional replaceAll As Boolean = False) As String
      If replaceAll OrElse InStr(1, galvolin.common.ramain.RARuntime.Instance.RADatDollar(257), "PAR", CompareMethod.Text) = 0 Then
        buchungstext = Replace(buchungstext, sP2_13_14_Nr, s_Nr_)
        buchungstext = Replace(buchungstext, sP2_13_Nr, s_Nr_)
        buchungstext = Replace(buchungstext, sP13_Nr, s_Nr_)
        If ohneZusatzErhöhung Then
          ' Replace with Nothing as the replacement deletes every occurrence.
          buchungstext = Replace(buchungstext, sNr1008, Nothing)
        End If
      End If
      Return buchungstext
    End Function

    ''' <summary>
    ''' Only GKG and GKG_7_2013 give True; GKG_1_2021 and all other kinds give False.
    ''' </summary>
    Public Shared Function IsGkgGebührenart(ga As Gebührenart) As Boolean

      Select Case ga
        Case Gebührenart.GKG, Gebührenart.GKG_7_2013
          Return True
        Case Else
          Return False
      End Select

    End Function

    ''' <summary>
    ''' Court costs as of today, using the GKG table of the basis.
    ''' </summary>
    Public Function BerechneGerichtskostenMb(streitwert As Double, berechnungsgrundlage As BerechnungsgrundlagenEnum) As Double
      Dim gebührArt As Gebührenart = GetGebührenartGerichtskostenByBerechnungsgrundlage(berechnungsgrundlage)
      Return BerechneGerichtskostenMbIntern(streitwert, gebührArt, berechnungsgrundlage, DateTime.Today)
    End Function

    Public Function BerechneGerichtskostenMb(streitwert As Double, berechnungsgrundlage As BerechnungsgrundlagenEnum, berechnungsdatum As DateTime) As Double
      Dim gebührArt As Gebührenart = GetGebührenartGerichtskostenByBerechnungsgrundlage(berechnungsgrundlage)
      Return BerechneGerichtskostenMbIntern(streitwert, gebührArt, berechnungsgrundlage, berechnungsdatum)
    End Function

    ''' <summary>
    ''' Uses today's basis.
    ''' </summary>
    Public Function BerechneGerichtskostenMb(streitwert As Double) As Double
      Return BerechneGerichtskostenMb(streitwert, GetDefaultBerechnungsgrundlage())
    End Function

    ''' <summary>
    ''' Half the table fee, raised to the minimum, then rounded. Example on Rvg2021 with a value of
    ''' 1000: the GKG_1_2021 table gives 38 for the band up to 500 plus 20 for the one started step
    ''' towards 2000, so 58. Half of that is 29, below the minimum of 36, so 36 is returned.
    ''' </summary>
    Private Function BerechneGerichtskostenMbIntern(streitwert As Double, gebührArt As Gebührenart, berechnungsgrundlage As BerechnungsgrundlagenEnum, berechnungsdatum As DateTime) As Double
      Dim d = 0.5*BerechneGebühr(gebührArt, streitwert, berechnungsdatum, 1)

      Dim min As Double = GetMindestGerichtskostenByBerechnungsgrundlage(berechnungsgrundlage)
      If d < min Then d = min
      SyncLock _runder
        Return _runder.Runde(d)
      End SyncLock

    End Function

    ''' <summary>
    ''' Converts tenths to a quote, so 13 gives 1.3.
    ''' </summary>
    Public Function GetQuoteAusZehntelsatz(zehntelsatz As Double) As Double
      Return zehntelsatz/10.0
    End Function

    ''' <summary>
    ''' Adds the creditor increase; for example, 13 tenths with three creditors gives 1.3 + 0.6 =
    ''' 1.9.
    ''' </summary>
    Public Function GetQuoteInklusiveErhöhungAusZehntelsatz(zehntelsatz As Double, foko As Forderungskonto) As Double
      Return GetQuoteAusZehntelsatz(zehntelsatz) + GetGebührenerhöhung(foko)
    End Function


#Region "neue BerechnungsFunktionen"

    ''' <summary>
    ''' Chooses the table for a booking kind. Fee kinds use the RVG or PKH table of the basis, with
    ''' pkhMerkmal picking PKH. Other costs never use PKH, and Auslagen use the court table. Any
    ''' other buchungsart gives Unbekannt, which makes the fee functions return 0. Rvg2004, BRAGO
    ''' and ManuelleBerechnung fall to the BRAGO or PKH table.
    ''' </summary>
    Public Function GetRaGebührenartByBerechnungsgrundlage(pkhMerkmal As Boolean, buchungsart As ZvTypes.BuchungsartEnum, berechnungsgrundlage As BerechnungsgrundlagenEnum) As Gebührenart

      Select Case buchungsart

        Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr,
             ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr,
             ZvTypes.BuchungsartEnum.MerkpostenEvGebühr

          If berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 Then
            Return CType(If(pkhMerkmal, Gebührenart.PKH_1_2021, Gebührenart.RVG_1_2021), Gebührenart)
          ElseIf berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2013 Then
            Return CType(If(pkhMerkmal, Gebührenart.PKH_7_2013, Gebührenart.RVG_7_2013), Gebührenart)
          Else
            Return CType(If(pkhMerkmal, Gebührenart.PKH, Gebührenart.BRAGO), Gebührenart)
          End If

        Case ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten

          If berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 Then
            Return Gebührenart.RVG_1_2021
          ElseIf berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2013 Then
            Return Gebührenart.RVG_7_2013
          Else
            Return Gebührenart.BRAGO
          End If

        Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.MerkpostenAuslagen

          Return GetGebührenartGerichtskostenByBerechnungsgrundlage(berechnungsgrundlage)

      End Select

      Return Gebührenart.Unbekannt

    End Function

    ''' <summary>
    ''' Same as GetGebührenartByDate without the InkassoR check, which would return the same kind
    ''' anyway.
    ''' </summary>
    Public Function GetRaGebührenartByDate(buchungsdatum As DateTime) As Gebührenart

      If IsRvg2021Date(buchungsdatum) Then
        Return Gebührenart.RVG_1_2021
      ElseIf IsRvg2013Date(buchungsdatum) Then
        Return Gebührenart.RVG_7_2013
      Else
        Return Gebührenart.BRAGO
      End If

    End Function

    ''' <summary>
    ''' Expenses for the dunning order fee of an account. The result is 0 while no order is booked
    ''' and the stored amount when one is present; otherwise it is recomputed as of the booking day.
    ''' In that last case MbGebuchtAm must hold a value, because .Value throws on an empty Nullable.
    ''' </summary>
    Public Function GetMbAuslagen(foko As Forderungskonto, berechnungsdatum As Date) As Double

      Dim res As Double = 0

      If Not foko.Summe.MbGebucht Then Return res

      ' Amounts under half a cent count as not stored.
      If foko.Summe.MbAuslagen > 0.004999999999999 Then

        Return foko.Summe.MbAuslagen

      Else

        Dim mbGebuchtAm = foko.Summe.MbGebuchtAm.Value
        Dim mbStreitwert = foko.Summe.StreitwertMahnbescheid
        ' Fee kind and basis both come from the booking day. Dates not past the IsRvg2013Date
        ' cutoff give the BRAGO table while the basis can still be Rvg2004, which selects the 20
        ' percent rule.
        Dim mbGebührArt = Me.GetRaGebührenartByDate(mbGebuchtAm)
        ' Multiplier of 1 plus the creditor increase, for example 1.6 for three creditors.
        Dim mbErhöhung = 1 + GetGebührenerhöhung(foko)
        Dim berechnungsgrundlage = Me.GetBerechnungsgrundlage(mbGebuchtAm)

        Dim m As Double = Convert.ToDouble(GetMindestgebührByBerechnungsgrundlage(berechnungsgrundlage))

        Dim d = BerechneGebühr(mbGebührArt, mbStreitwert, mbGebuchtAm) * mbErhöhung
        If d < m Then d = m
        res = GetAuslagenAusNettogebühr(d, True, berechnungsgrundlage, False, False)

        Return res

      End If

    End Function

    ''' <summary>
    ''' Court table for a basis; every basis except Rvg2013 and Rvg2021 uses GKG.
    ''' </summary>
    Public Function GetGebührenartGerichtskostenByBerechnungsgrundlage(berechnungsgrundlage As BerechnungsgrundlagenEnum) As Gebührenart
      If berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2021 Then
        Return Gebührenart.GKG_1_2021
      ElseIf berechnungsgrundlage = BerechnungsgrundlagenEnum.Rvg2013 Then
        Return Gebührenart.GKG_7_2013
      Else
        Return Gebührenart.GKG
      End If
    End Function


    ''' <summary>
    ''' Takes the table kind from the date via GetRaGebührenartByDate, then calls the overload
    ''' below.
    ''' </summary>
    Public Function BerechneGebühr(gegenstandswert As Double, berechnungsdatum As DateTime, Optional kuerzungsfaktor As Double = 1) As Double

      Dim gebuehrenArt As Gebührenart = Me.GetRaGebührenartByDate(berechnungsdatum)

      Return BerechneGebühr(gebuehrenArt, gegenstandswert, berechnungsdatum, kuerzungsfaktor)
    End Function

    ''' <summary>
    ''' Dates after the euro cutoff use the euro tables and earlier ones the DM tables.
    ''' kuerzungsfaktor multiplies the table fee before rounding.
    ''' </summary>
    Public Function BerechneGebühr(gebuehrenart As Gebührenart, gegenstandswert As Double, berechnungsdatum As DateTime, Optional kuerzungsfaktor As Double = 1) As Double

      If IsEuroDate(berechnungsdatum) Then
        Return BerechneEuroGebühr(gebuehrenart, gegenstandswert, kuerzungsfaktor)
      Else
        Return BerechneDmGebühr(gebuehrenart, gegenstandswert, kuerzungsfaktor)
      End If

    End Function

    ''' <summary>
    ''' Fee for an undisputed and a disputed part of a claim. Undisputed values up to 50 cost a flat
    ''' 30 times their quote. When both parts are positive, the whole value is charged once at the
    ''' higher quote, capped by the sum of the two separate fees, and the undisputed share is what
    ''' remains after the disputed fee. Example with RVG_1_2021 and quote 1.3 for both parts: 200
    ''' and 300 each cost 49*1.3 = 63.7 before rounding, and 500 together also costs 63.7, so the
    ''' result is 0 undisputed and 63.7 disputed.
    ''' </summary>
    Public Function BerechneInkassodienstleistung(gebuehrenart As Gebührenart, gegenstandswertUnbestritten As Double, quoteUnbestritten As Double, gegenstandswertBestritten As Double, quoteBestritten As Double) As InkassodienstleistungResult

      Dim gebuehrUnbestritten As Double

      If gegenstandswertUnbestritten <= 0 Then
        gebuehrUnbestritten = 0
      ElseIf gegenstandswertUnbestritten <= 50 Then
        gebuehrUnbestritten = 30 * quoteUnbestritten
      Else
        gebuehrUnbestritten = BerechneEuroGebühr(gebuehrenart, gegenstandswertUnbestritten, quoteUnbestritten)
      End If

      Dim gebuehrBestritten As Double

      If gegenstandswertBestritten <= 0 Then
        gebuehrBestritten = 0
      Else
        gebuehrBestritten = BerechneEuroGebühr(gebuehrenart, gegenstandswertBestritten, quoteBestritten)
      End If

      ' When only one side is positive, each fee is returned as computed.
      If gebuehrBestritten > 0 AndAlso gebuehrUnbestritten > 0 Then

        Dim quote = Math.Max(quoteBestritten, quoteUnbestritten)
        Dim diffVeraenderung = Math.Min(BerechneEuroGebühr(gebuehrenart, gegenstandswertBestritten + gegenstandswertUnbestritten, quote), gebuehrBestritten + gebuehrUnbestritten)
        Return New InkassodienstleistungResult(diffVeraenderung - gebuehrBestritten, gebuehrBestritten)
      Else
        Return New InkassodienstleistungResult(gebuehrUnbestritten, gebuehrBestritten)
      End If
    End Function

    ''' <summary>
    ''' Dates strictly after the DateSerial cutoff count as euro dates.
    ''' </summary>
    Private Function IsEuroDate(d As Date) As Boolean

      Return DateDiff(DateInterval.Day, DateSerial(2001, 12, 31), d) > 0

    End Function

    ''' <summary>
    ''' DM variant of the step fee, with the same band walk as BerechneEuroGebühr but only three
    ''' tables. The result is rounded to 2 places with kaufmaennisch.
    ''' </summary>
    Private Function BerechneDmGebühr(gebuehrenart As Gebührenart, gegenstandswert As Double, kuerzungsfaktor As Double) As Double

      If gegenstandswert > 5000000000.0# Then
        Throw New Exception("Der Gegenstands- oder Geschäftswert ist zu groß!" & vbCr & vbCr &
                            "Der größte mögliche Wert ist 5.000.000.000,00")
      End If

      Dim fest, m3, gr, gesamt As Double
      Dim m2, maxW As Integer
      ' Index 0 of each array is unused. wg holds the band bounds in scaled units, nk the step
      ' width within a band, and gebschritt the amount added per started step.
      Dim gebschritt(11), nk(11), wg(11) As Integer

      Select Case gebuehrenart

        Case Gebührenart.BRAGO
          wg(1) = 0 : nk(1) = 0 : gebschritt(1) = 0
          wg(2) = 6 : nk(2) = 6 : gebschritt(2) = 50
          wg(3) = 30 : nk(3) = 6 : gebschritt(3) = 40
          wg(4) = 100 : nk(4) = 10 : gebschritt(4) = 55
          wg(5) = 200 : nk(5) = 20 : gebschritt(5) = 70
          wg(6) = 500 : nk(6) = 50 : gebschritt(6) = 80
          wg(7) = 1000 : nk(7) = 100 : gebschritt(7) = 140
          wg(8) = 40 : nk(8) = 300 : gebschritt(8) = 160
          wg(9) = 100 : nk(9) = 600 : gebschritt(9) = 250
          wg(10) = 1000000 : nk(10) = 1000 : gebschritt(10) = 300
          wg(11) = 1000000 : nk(11) = 1000 : gebschritt(11) = 300
          maxW = 10

        Case Gebührenart.PKH
          wg(1) = 0 : nk(1) = 0 : gebschritt(1) = 0
          wg(2) = 6 : nk(2) = 6 : gebschritt(2) = 50
          wg(3) = 30 : nk(3) = 6 : gebschritt(3) = 40
          wg(4) = 60 : nk(4) = 10 : gebschritt(4) = 55
          wg(5) = 100 : nk(5) = 10 : gebschritt(5) = 15
          wg(6) = 200 : nk(6) = 20 : gebschritt(6) = 10
          wg(7) = 500 : nk(7) = 50 : gebschritt(7) = 40
          maxW = 7

        Case Gebührenart.GKG
          wg(1) = 0 : nk(1) = 0 : gebschritt(1) = 0
          wg(2) = 6 : nk(2) = 6 : gebschritt(2) = 50
          wg(3) = 30 : nk(3) = 6 : gebschritt(3) = 20
          wg(4) = 100 : nk(4) = 10 : gebschritt(4) = 15
          wg(5) = 200 : nk(5) = 20 : gebschritt(5) = 30
          wg(6) = 500 : nk(6) = 50 : gebschritt(6) = 45
          wg(7) = 1000 : nk(7) = 100 : gebschritt(7) = 60
          wg(8) = 40 : nk(8) = 300 : gebschritt(8) = 200
          wg(9) = 100 : nk(9) = 600 : gebschritt(9) = 295
          wg(10) = 1000000 : nk(10) = 1000 : gebschritt(10) = 300
          wg(11) = 1000000 : nk(11) = 1000 : gebschritt(11) = 300
          maxW = 10

        Case Else
          Return 0
      End Select

      ' The DM PKH table is walked only for values up to 50000; above that the flat total below
      ' applies.
      If gebuehrenart = Gebührenart.PKH And gegenstandswert > 50000 Then

        gesamt = 765

      Else

        fest = 0

        ' Each band below the one that holds the value is added whole, as gebschritt times the
        ' band width divided by the step width. Bounds are wg*100; upper bounds from band 8 and
        ' lower bounds from band 9 are multiplied by another 100, so wg(8) = 40 in the BRAGO table
        ' stands for 400000.
        For m2 = 2 To maxW
          m3 = wg(m2 - 1) * 100.0
          If m2 > 8 Then m3 = m3 * 100
          gr = wg(m2) * 100.0
          If m2 > 7 Then gr = gr * 100
          ' nk is scaled in place once for each band reached; the arrays are local, so every call
          ' starts again from the unscaled values.
          nk(m2) = nk(m2) * 100
          If gegenstandswert <= gr Then
            Exit For
          Else
            fest = fest + gebschritt(m2) * (gr - m3) / nk(m2)
          End If
        Next m2

        ' The band that holds the value adds one gebschritt per started step above its lower
        ' bound. Int((v - m3 - 0.005 + nk)/nk) counts those steps, and the 0.005 keeps a value
        ' exactly on a bound in the lower step.
        gesamt = fest + gebschritt(m2) * Int((gegenstandswert - m3 - 0.005 + nk(m2)) / nk(m2))

      End If

      gesamt = gesamt * kuerzungsfaktor

      SyncLock _runder
        Return _runder.Runde(gesamt, 2, TRundungsmethode.kaufmaennisch)
      End SyncLock

    End Function

    ''' <summary>
    ''' Euro step fee. The gebuehrenart picks either a band table or, for the PKH kinds, a ladder of
    ''' fixed amounts. The fee is then multiplied by kuerzungsfaktor and rounded with the rounder's
    ''' default. Example for RVG_1_2021 at 1000: the band up to 500 adds 49 once (500/500 steps).
    ''' The value lies in the band up to 2000 with steps of 500, where Int((1000 - 500 - 0.005 +
    ''' 500)/500) = 1 started step adds 39, for a total of 88.
    ''' </summary>
    Private Function BerechneEuroGebühr(gebuehrenart As Gebührenart, gegenstandswert As Double, kuerzungsfaktor As Double) As Double

      If gegenstandswert > 5000000000.0# Then
        Throw New Exception("Der Gegenstands- oder Geschäftswert ist zu groß!" & vbCr & vbCr &
                            "Der größte mögliche Wert ist 5.000.000.000,00")
      End If

      Dim m1, m3 As Double
      Dim m2, maxW As Integer
      Dim summe As Double = 0
      Dim gesamt As Double = 0
      ' p, r and s hold the value for the PKH ladders. maxW stays 0 there, which skips the band
      ' loop below.
      Dim wg(13), gebschritt(13) As Integer, nk(13) As Integer, p, r, s As Double

      Select Case gebuehrenart

        Case Gebührenart.GKG
          wg(1) = 0
          wg(2) = 3
          wg(3) = 15
          wg(4) = 50
          wg(5) = 100
          wg(6) = 250
          wg(7) = 500
          wg(8) = 20
          wg(9) = 50
          wg(10) = 500000
          nk(1) = 0
          nk(2) = 3
          nk(3) = 3
          nk(4) = 5
          nk(5) = 10
          nk(6) = 30
          nk(7) = 50
          nk(8) = 150
          nk(9) = 300
          nk(10) = 500
          gebschritt(1) = 0
          gebschritt(2) = 25
          gebschritt(3) = 10
          gebschritt(4) = 8
          gebschritt(5) = 15
          gebschritt(6) = 23
          gebschritt(7) = 29
          gebschritt(8) = 100
          gebschritt(9) = 150
          gebschritt(10) = 150
          maxW = 10

        Case Gebührenart.GKG_7_2013
          wg(1) = 0
          wg(2) = 5
          wg(3) = 20
          wg(4) = 100
          wg(5) = 250
          wg(6) = 500
          wg(7) = 2000
          wg(8) = 50
          wg(9) = 500000
          nk(1) = 0
          nk(2) = 5
          nk(3) = 5
          nk(4) = 10
          nk(5) = 30
          nk(6) = 50
          nk(7) = 150
          nk(8) = 300
          nk(9) = 500
          gebschritt(1) = 0
          gebschritt(2) = 35
          gebschritt(3) = 18
          gebschritt(4) = 19
          gebschritt(5) = 26
          gebschritt(6) = 35
          gebschritt(7) = 120
          gebschritt(8) = 179
          gebschritt(9) = 180
          maxW = 9

        Case Gebührenart.GKG_1_2021
          wg(1) = 0
          wg(2) = 5
          wg(3) = 20
          wg(4) = 100
          wg(5) = 250
          wg(6) = 500
          wg(7) = 2000
          wg(8) = 50
          wg(9) = 500000
          nk(1) = 0
          nk(2) = 5
          nk(3) = 5
          nk(4) = 10
          nk(5) = 30
          nk(6) = 50
          nk(7) = 150
          nk(8) = 300
          nk(9) = 500
          gebschritt(1) = 0
          gebschritt(2) = 38
          gebschritt(3) = 20
          gebschritt(4) = 21
          gebschritt(5) = 29
          gebschritt(6) = 38
          gebschritt(7) = 132
          gebschritt(8) = 198
          gebschritt(9) = 198
          maxW = 9

        Case Gebührenart.BRAGO
          wg(1) = 0
          wg(2) = 3
          wg(3) = 15
          wg(4) = 50
          wg(5) = 100
          wg(6) = 250
          wg(7) = 500
          wg(8) = 20
          wg(9) = 50
          wg(10) = 500000
          nk(1) = 0
          nk(2) = 3
          nk(3) = 3
          nk(4) = 5
          nk(5) = 10
          nk(6) = 30
          nk(7) = 50
          nk(8) = 150
          nk(9) = 300
          nk(10) = 500
          gebschritt(1) = 0
          gebschritt(2) = 25
          gebschritt(3) = 20
          gebschritt(4) = 28
          gebschritt(5) = 37
          gebschritt(6) = 40
          gebschritt(7) = 72
          gebschritt(8) = 77
          gebschritt(9) = 118
          gebschritt(10) = 150
          maxW = 10

        Case Gebührenart.RVG_7_2013
          wg(1) = 0
          wg(2) = 5
          wg(3) = 20
          wg(4) = 100
          wg(5) = 250
          wg(6) = 500
          wg(7) = 2000
          wg(8) = 50
          wg(9) = 500000
          nk(1) = 0
          nk(2) = 5
          nk(3) = 5
          nk(4) = 10
          nk(5) = 30
          nk(6) = 50
          nk(7) = 150
          nk(8) = 300
          nk(9) = 500
          gebschritt(1) = 0
          gebschritt(2) = 45
          gebschritt(3) = 35
          gebschritt(4) = 51
          gebschritt(5) = 46
          gebschritt(6) = 75
          gebschritt(7) = 85
          gebschritt(8) = 120
          gebschritt(9) = 150
          maxW = 9

        Case Gebührenart.RVG_1_2021
          wg(1) = 0
          wg(2) = 5
          wg(3) = 20
          wg(4) = 100
          wg(5) = 250
          wg(6) = 500
          wg(7) = 2000
          wg(8) = 50
          wg(9) = 500000
          nk(1) = 0
          nk(2) = 5
          nk(3) = 5
          nk(4) = 10
          nk(5) = 30
          nk(6) = 50
          nk(7) = 150
          nk(8) = 300
          nk(9) = 500
          gebschritt(1) = 0
          gebschritt(2) = 49
          gebschritt(3) = 39
          gebschritt(4) = 56
          gebschritt(5) = 52
          gebschritt(6) = 81
          gebschritt(7) = 94
          gebschritt(8) = 132
          gebschritt(9) = 165
          maxW = 9

        Case Gebührenart.PKH

          ' Above the highest threshold the top amount applies. At or below the lowest threshold,
          ' the ordinary BRAGO table is used with the same factor. Example: 12000 gives 246 before
          ' the factor.
          p = gegenstandswert
          If p > 30000 Then
            gesamt = 391
          ElseIf p > 25000 Then
            gesamt = 354
          ElseIf p > 22000 Then
            gesamt = 318
          ElseIf p > 19000 Then
            gesamt = 293
          ElseIf p > 16000 Then
            gesamt = 272
          ElseIf p > 13000 Then
            gesamt = 257
          ElseIf p > 10000 Then
            gesamt = 246
          ElseIf p > 9000 Then
            gesamt = 242
          ElseIf p > 8000 Then
            gesamt = 238
          ElseIf p > 7000 Then
            gesamt = 234
          ElseIf p > 6000 Then
            gesamt = 230
          ElseIf p > 5000 Then
            gesamt = 225
          ElseIf p > 4500 Then
            gesamt = 219
          ElseIf p > 4000 Then
            gesamt = 212
          ElseIf p > 3500 Then
            gesamt = 204
          ElseIf p > 3000 Then
            gesamt = 195
          Else
            Return BerechneEuroGebühr(Gebührenart.BRAGO, gegenstandswert, kuerzungsfaktor)
          End If

        Case Gebührenart.PKH_7_2013

          ' Same ladder scheme, falling back to RVG_7_2013 at or below 4000.
          r = gegenstandswert
          If r > 30000 Then
            gesamt = 447
          ElseIf r > 25000 Then
            gesamt = 412
          ElseIf r > 22000 Then
            gesamt = 377
          ElseIf r > 19000 Then
            gesamt = 363
          ElseIf r > 16000 Then
            gesamt = 349
          ElseIf r > 13000 Then
            gesamt = 335
          ElseIf r > 10000 Then
            gesamt = 321
          ElseIf r > 9000 Then
            gesamt = 307
          ElseIf r > 8000 Then
            gesamt = 297
          ElseIf r > 7000 Then
            gesamt = 287
          ElseIf r > 6000 Then
            gesamt = 277
          ElseIf r > 5000 Then
            gesamt = 267
          ElseIf r > 4000 Then
            gesamt = 257
          Else
            Return BerechneEuroGebühr(Gebührenart.RVG_7_2013, gegenstandswert, kuerzungsfaktor)
          End If

        Case Gebührenart.PKH_1_2021

          ' Same ladder scheme with more steps, falling back to RVG_1_2021 at or below 4000; for
          ' example, 12000 gives 354.
          s = gegenstandswert
          If s > 50000 Then
            gesamt = 659
          ElseIf s > 45000 Then
            gesamt = 609
          ElseIf s > 40000 Then
            gesamt = 570
          ElseIf s > 35000 Then
            gesamt = 531
          ElseIf s > 30000 Then
            gesamt = 492
          ElseIf s > 25000 Then
            gesamt = 453
          ElseIf s > 22000 Then
            gesamt = 414
          ElseIf s > 19000 Then
            gesamt = 399
          ElseIf s > 16000 Then
            gesamt = 384
          ElseIf s > 13000 Then
            gesamt = 369
          ElseIf s > 10000 Then
            gesamt = 354
          ElseIf s > 9000 Then
            gesamt = 339
          ElseIf s > 8000 Then
            gesamt = 328
          ElseIf s > 7000 Then
            gesamt = 317
          ElseIf s > 6000 Then
            gesamt = 306
          ElseIf s > 5000 Then
            gesamt = 295
          ElseIf s > 4000 Then
            gesamt = 284
          Else
            Return BerechneEuroGebühr(Gebührenart.RVG_1_2021, gegenstandswert, kuerzungsfaktor)
          End If

        Case Gebührenart.KostO

          wg(1) = 0
          wg(2) = 10
          wg(3) = 50
          wg(4) = 500
          wg(5) = 50000
          wg(6) = 250000
          wg(7) = 500000
          wg(8) = 25000
          wg(9) = 500000
          nk(1) = 0
          nk(2) = 10
          nk(3) = 10
          nk(4) = 30
          nk(5) = 100
          nk(6) = 250
          nk(7) = 500
          nk(8) = 2500
          nk(9) = 5000
          gebschritt(1) = 0
          gebschritt(2) = 10
          gebschritt(3) = 8
          gebschritt(4) = 6
          gebschritt(5) = 15
          gebschritt(6) = 16
          gebschritt(7) = 11
          gebschritt(8) = 7
          gebschritt(9) = 7
          maxW = 9

        Case Gebührenart.KostO_7_2013

          wg(1) = 0
          wg(2) = 5
          wg(3) = 20
          wg(4) = 100
          wg(5) = 250
          wg(6) = 500
          wg(7) = 2000
          wg(8) = 50
          wg(9) = 500
          wg(10) = 1000
          wg(11) = 2000
          wg(12) = 3000
          wg(13) = 30000
          nk(1) = 0
          nk(2) = 5
          nk(3) = 5
          nk(4) = 10
          nk(5) = 30
          nk(6) = 50
          nk(7) = 150
          nk(8) = 300
          nk(9) = 500
          nk(10) = 2000
          nk(11) = 2500
          nk(12) = 5000
          nk(13) = 10000
          gebschritt(1) = 0
          gebschritt(2) = 15
          gebschritt(3) = 4
          gebschritt(4) = 6
          gebschritt(5) = 8
          gebschritt(6) = 10
          gebschritt(7) = 27
          gebschritt(8) = 50
          gebschritt(9) = 80
          gebschritt(10) = 130
          gebschritt(11) = 150
          gebschritt(12) = 280
          gebschritt(13) = 120
          maxW = 13

        Case Else
          Return 0

      End Select

      ' Only the band tables set maxW; the PKH ladders keep the amount they set above.
      If maxW > 0 Then

        For m2 = 2 To maxW

          ' m3 and m1 are the lower and upper bound of band m2, scaled by 100, and by a further
          ' 100 from band 9 (lower) or band 8 (upper). So wg(8) = 50 and wg(9) = 500000 stand for
          ' 500000 and 5000000000, the largest value accepted.
          m3 = wg(m2 - 1) * 100
          m1 = wg(m2) * 100

          If m2 > 8 Then m3 = m3 * 100
          If m2 > 7 Then m1 = m1 * 100

          ' nk is scaled in place once for each band reached; the arrays are local, so each call
          ' starts from the unscaled values.
          nk(m2) = nk(m2) * 100

          If gegenstandswert <= m1 Then
            Exit For
          Else
            summe = summe + gebschritt(m2) * (m1 - m3) / nk(m2)
          End If

        Next m2

        ' Counts the started steps in the band that holds the value. The 0.005 keeps exact bounds
        ' in the lower step, so 1000 with steps of 500 starting from 500 counts one step, not two,
        ' and 0 in the first band counts none.
        gesamt = summe + gebschritt(m2) * Int((gegenstandswert - m3 - 0.005 + nk(m2)) / nk(m2))

      End If

      ' kuerzungsfaktor scales the fee before rounding, including the PKH ladder amounts.
      gesamt = gesamt * kuerzungsfaktor

      SyncLock _runder
        Return _runder.Runde(gesamt)
      End SyncLock

    End Function

    ''' <summary>
    ''' Builds the list of fee templates offered for a booking date. Every template is inserted at
    ''' index 0, so the list ends up in the reverse of the order in the code. For non-BRAGO dates,
    ''' the standard fee comes first and the insolvency claim fee last. Creditor counts below 1 are
    ''' treated as 1. With more than one creditor, the _2 texts with the ", 1008" part are used.
    ''' </summary>
    Public Function GetUiGebührenByDate(buchungsdatum As DateTime, foko As Forderungskonto) As IList(Of UiGebühr)

      Dim anzahlGl As Integer = foko.Stammdaten.AnzahlGläubiger
      If anzahlGl < 1 Then anzahlGl = 1

      Dim result As New List(Of UiGebühr)

      Dim gebührenart As Gebührenart = GetGebührenartByDate(buchungsdatum)
      Dim buchungstext As String
      Dim g As UiGebühr
      Dim bg As BerechnungsgrundlagenEnum = Me.GetBerechnungsgrundlage(buchungsdatum)
      Dim ba As ZvTypes.BerechnungsartEnum = Me.GetBerechnungsart(buchungsdatum)

      Dim baMahnschreiben As ZvTypes.BerechnungsartEnum = Me.GetBerechnungsartMahnschreiben(bg)
      Dim baMbGebühr As ZvTypes.BerechnungsartEnum = Me.GetBerechnungsartMbGebühr(bg)
      Dim baVbGebtühr As ZvTypes.BerechnungsartEnum = Me.GetBerechnungsartVbGebühr(bg)

      ' IsBragoDate treats only dates before its cutoff as BRAGO, so RVG templates are built for
      ' every later date. The fee kind and all calculation kinds come from the same buchungsdatum.
      If Not IsBragoDate(buchungsdatum) Then
        ' RVG Gebühren erhöht
        buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_3320), BuchungstextOhneParagraphen(sP2_3320_2, False))
        ' Insolvency claim template; with several creditors, the text and the count switch to the
        ' _2 form.
        g = New UiGebühr(0.5D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.Gesamtforderung) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
        ' The increased Vb text and the creditor count are used only with several creditors, and
        ' only when no Mb is booked yet or the booked Mb was not increased. Otherwise the Vb
        ' template carries no count.
        If anzahlGl > 1 AndAlso (Not foko.Summe.MbGebucht OrElse Not foko.Summe.MbErhöht) Then
          buchungstext = BuchungstextOhneParagraphen(sRAGebVB_RVG_2, False)
          g = New UiGebühr(0.5D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.HauptforderungOhneInkassokosten) With {.Berechnungsart = baVbGebtühr}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, True, ZvTypes.BuchungsartEnum.SonstigeKosten, False, result)
        Else
          buchungstext = BuchungstextOhneParagraphen(sRAGebVB_RVG)
          g = New UiGebühr(0.5D, UiGebühr.StreitwertErmittlungEnum.HauptforderungOhneInkassokosten) With {.Berechnungsart = baVbGebtühr}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, True, ZvTypes.BuchungsartEnum.SonstigeKosten, False, result)
        End If

        buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_3307), BuchungstextOhneParagraphen(sP2_3307_2, False))
        g = New UiGebühr(0.5D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.KeineVorgabe) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sRAGebMB_RVG), BuchungstextOhneParagraphen(sRAGebMB_RVG_2, False))
        ' The Mb template has factor 1, is flagged as an Mb fee through the last InsertUiGebühr
        ' argument, and is booked as SonstigeKosten.
        g = New UiGebühr(1, anzahlGl, UiGebühr.StreitwertErmittlungEnum.HauptforderungOhneInkassokosten) With {.Berechnungsart = baMbGebühr}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.SonstigeKosten, True, result)

        buchungstext = BuchungstextOhneParagraphen(sP2_3312)
        g = New UiGebühr(0.4D, 1) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_3311), BuchungstextOhneParagraphen(sP2_3311_2, False))
        g = New UiGebühr(0.4D, anzahlGl) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        buchungstext = BuchungstextOhneParagraphen(sP2_3310)
        g = New UiGebühr(0.3D, 1) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        ' Every date IsRvg2021Date accepts is also accepted by IsRvg2013Date, so those dates land
        ' here too and get the 2301/2300 texts. Dates accepted by IsRvg2006_07 but not by
        ' IsRvg2013Date get 2302/2300, and earlier RVG dates get 2402/2400.
        If IsRvg2013Date(buchungsdatum) Then
          buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_2301), BuchungstextOhneParagraphen(sP2_2301_2, False))
          g = New UiGebühr(0.3D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.Hauptforderung, True) With {.Berechnungsart = baMahnschreiben}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
          ' The object built here is the one inserted under the 2300 text a few lines below, after
          ' the InkassoR adjustment.
          g = New UiGebühr(1.3D, anzahlGl, 0.3D, 2.5D, UiGebühr.StreitwertErmittlungEnum.Hauptforderung, True) With {.Berechnungsart = baMahnschreiben}
          ' From the InkassoR start day on, each of the six quote values is raised by the
          ' template's creditor increase before being passed to SetInkassodienstleistung.
          If IsInkassoRDate(buchungsdatum) Then
            Dim _ge As Decimal = g.Gebührenerhöhung
            g.SetInkassodienstleistung(New Quote(0.5D + _ge, 1.3D + _ge, 0.9D + _ge), New Quote(0.3D + _ge, 2.5D + _ge, 1.3D + _ge))
          End If
          buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_2300), BuchungstextOhneParagraphen(sP2_2300_2, False))
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
        ElseIf IsRvg2006_07(buchungsdatum) Then
          buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_2302), BuchungstextOhneParagraphen(sP2_2302_2, False))
          g = New UiGebühr(0.3D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.Hauptforderung, True) With {.Berechnungsart = baMahnschreiben}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
          buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_2300), BuchungstextOhneParagraphen(sP2_2300_2, False))
          g = New UiGebühr(1.3D, anzahlGl, 0.3D, 2.5D, UiGebühr.StreitwertErmittlungEnum.Hauptforderung, True) With {.Berechnungsart = baMahnschreiben}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
        Else
          buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_2402), BuchungstextOhneParagraphen(sP2_2402_2, False))
          g = New UiGebühr(0.3D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.Hauptforderung) With {.Berechnungsart = baMahnschreiben}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
          buchungstext = If(anzahlGl = 1, BuchungstextOhneParagraphen(sP2_2400), BuchungstextOhneParagraphen(sP2_2400_2, False))
          g = New UiGebühr(1.3D, anzahlGl, 0.3D, 2.5D, UiGebühr.StreitwertErmittlungEnum.Hauptforderung) With {.Berechnungsart = baMahnschreiben}
          InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)
        End If

        buchungstext = BuchungstextOhneParagraphen(sP13_1003_1000)
        g = New UiGebühr(1) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        buchungstext = BuchungstextOhneParagraphen(sP13_1000_Nr2)
        ' Settlement template with factor 0.7 and FaktorStreitwert 0.5.
        g = New UiGebühr(0.7D) With {.FaktorStreitwert = 0.5D, .Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        buchungstext = BuchungstextOhneParagraphen(sP13_1000_Nr1)
        g = New UiGebühr(1.5D) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        ' The standard RVG fee text is the 3309 one here, because no measure text is passed. The
        ' ", 1008" part stays because ohneZusatzErhöhung is False.
        buchungstext = BuchungstextOhneParagraphen(GetStandardGebührenBuchungstext(True, (anzahlGl > 1), ""), False)
        g = New UiGebühr(0.3D, anzahlGl) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, True, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

      Else

        ' The BRAGO templates use the fixed constants without BuchungstextOhneParagraphen and are
        ' flagged as non-RVG.
        buchungstext = sRAGebVB
        g = New UiGebühr(5D, UiGebühr.StreitwertErmittlungEnum.HauptforderungOhneInkassokosten) With {.Berechnungsart = baVbGebtühr}
        InsertUiGebühr(0, gebührenart, buchungstext, g, False, True, ZvTypes.BuchungsartEnum.SonstigeKosten, False, result)

        buchungstext = sRAGebMB
        g = New UiGebühr(10D, anzahlGl, UiGebühr.StreitwertErmittlungEnum.HauptforderungOhneInkassokosten) With {.Berechnungsart = baMbGebühr}
        InsertUiGebühr(0, gebührenart, buchungstext, g, False, False, ZvTypes.BuchungsartEnum.SonstigeKosten, True, result)

        buchungstext = If(anzahlGl = 1, p118, p118_2)
        g = New UiGebühr(7.5D, anzahlGl, 5D, 10D, UiGebühr.StreitwertErmittlungEnum.Hauptforderung) With {.Berechnungsart = baMahnschreiben}
        InsertUiGebühr(0, gebührenart, buchungstext, g, False, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

        buchungstext = BuchungstextOhneParagraphen(GetStandardGebührenBuchungstext(False, (anzahlGl > 1), ""), False)
        g = New UiGebühr(3D, anzahlGl, 1D, 15D, UiGebühr.StreitwertErmittlungEnum.Gesamtforderung) With {.Berechnungsart = ba}
        InsertUiGebühr(0, gebührenart, buchungstext, g, False, False, ZvTypes.BuchungsartEnum.Gebühr, False, result)

      End If

      Return result

    End Function

    ''' <summary>
    ''' Sets the booking properties on the template and inserts it at index. The callers here always
    ''' pass 0, which puts the newest item first.
    ''' </summary>
    Private Sub InsertUiGebühr(index As Integer, gebuehrenart As Gebührenart, bezeichnung As String, g As UiGebühr, isRvgGebuehr As Boolean, checkMbAuslagen As Boolean, buchungsart As ZvTypes.BuchungsartEnum, isMbGebuehr As Boolean, result As List(Of UiGebühr))
      g.Gebuehrenart = gebuehrenart
      g.Bezeichnung = bezeichnung
      g.Buchungsart = buchungsart
      g.CheckMbAuslagen = checkMbAuslagen
      g.IsMbGebühr = isMbGebuehr
      g.IsRvgGebuehr = isRvgGebuehr
      result.Insert(index, g)
    End Sub

    Public Shared Function GetStandardGebührenBuchungstext(rvgText As Boolean, zusatzErhöhung As Boolean, aktuelleMaßnahme As String) As String
      Dim text As String
      If rvgText Then
        If zusatzErhöhung Then
          text = sP2_3309_2
        Else
          text = sP2_3309
        End If
        If InStr(aktuelleMaßnahme, "Zwangsver") > 0 Then
          text = Replace(text, "3309", "3311")
        End If
      ElseIf zusatzErhöhung Then
        text = "RA-Geb. §§ 57,6 I BRAGO"
      Else
        text = "RA-Geb. § 57 BRAGO"
      End If
      Return text
    End Function

#End Region

  End Class

End Namespace
