' Copies data both ways between the in-memory claim-account objects (Forderungskonto,
' ClsFokoStammdaten, ClsFokoBuchung, ClsFokoBeteiligter and the info classes) and the Zv* database
' entities, using Assign overloads chosen by argument types. Every Assign overload first calls
' ThrowIfNull on both arguments, then copies fields, turning enums to and from Byte and amounts
' between Double and Decimal. Loading works down a hierarchy: the Forderungskonto overload fills
' Stammdaten and its parties, then rebuilds every booking from its ZvBuchungen row, and that row
' in turn pulls in fee, payment, interest and main-claim details. The ZvSalden overload builds a
' balance snapshot from the account's sums and its Akte, and GetFokoNummer rebuilds the composite
' file number from an account row.
Imports Selvolio.Data.Entity.Legacy

Imports galvolin.stm
Imports galvolin.common
Imports selvolio.zv.Core
Imports selvolio.zv.Akten

Namespace Foko.IO.Db
Module AssignMethods

    ''' <summary>Kinds of party in a case (client, opponent).</summary>
    Private Const _lMandant As Integer = galvolin.stm.RABeteiligtenArt.RAMandant
    Private Const _lGegner As Integer = galvolin.stm.RABeteiligtenArt.RAGegner

    ''' <summary>
    ''' Beteiligtenart is stored as the Byte value of FokoBeteiligtenart, and the next overload
    ''' casts it back, so the enum values must fit in a Byte or CByte throws an OverflowException.
    ''' </summary>
    Public Sub Assign(ByVal dest As ZvFokoBeteiligte, ByVal source As ClsFokoBeteiligter)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Adressnummer = source.Adressnummer
        dest.Beteiligtenart = CByte(source.FokoBeteiligtenart)
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoBeteiligter, ByVal source As ZvFokoBeteiligte)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Adressnummer = source.Adressnummer
        dest.FokoBeteiligtenart = CType(source.Beteiligtenart, FokoBeteiligtenart)
    End Sub

    ''' <summary>
    ''' The stored Adressnummer is the represented party's VertrittAdressnummer, and PkaTyp is kept
    ''' as a Byte; the overload that follows reverses both, casting back to ZvTypes.PkaEnum.
    ''' </summary>
    Public Sub Assign(ByVal dest As ZvPkaBeteiligte, ByVal source As ClsFokoStammdaten.ParteiKraftAmtes)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Adressnummer = source.VertrittAdressnummer

        dest.PkaTyp = CType(source.PkaTyp, Byte)
        dest.Bezeichnung = source.Bezeichnung
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoStammdaten.ParteiKraftAmtes, ByVal source As ZvPkaBeteiligte)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.VertrittAdressnummer = source.Adressnummer

        dest.PkaTyp = CType(source.PkaTyp, ZvTypes.PkaEnum)
        dest.Bezeichnung = source.Bezeichnung
    End Sub

    ''' <summary>
    ''' Zahlungsverteilung is stored as the Byte Verrechnungstyp; an HfNummer of zero or below is
    ''' stored as 0, so 3 stays 3 and -1 becomes 0.
    ''' </summary>
    Public Sub Assign(ByVal dest As ZvZahlungsdetails, ByVal source As ClsFokoBuchung)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Verrechnungstyp = CType(source.Zahlungsverteilung, Byte) ' Zahlungen
        dest.HfNummer = If(source.HfNummer > 0, source.HfNummer, 0)
    End Sub

    Public Sub Assign(ByVal dest As ZvGebuehrendetails, ByVal source As ClsFokoBuchung)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Every amount is clamped: positive Doubles pass through CDec and zero or negative ones
        ' become 0D, so Auslagen of -5.0 is saved as 0. Loading turns null back into 0, which
        ' means negative values do not survive a save and reload.
        dest.Auslagen = If(source.Auslagen > 0, CDec(source.Auslagen), 0D)
        dest.Berechnungsgrundlage = CType(source.Berechnungsgrundlage, Byte)
        dest.GebuchtInAktenkonto = source.GebuchtInAktenkonto
        dest.Gegenstandswert = If(source.Gegenstandswert > 0, CDec(source.Gegenstandswert), 0D)
        dest.Massnahme = source.Maßnahme
        dest.Mehrwertsteuer = If(source.Mehrwertsteuer > 0, CDec(source.Mehrwertsteuer), 0D)
        dest.OpRechnungsnummer = source.Rechnungsnummer
        dest.Stornodatum = source.Stornodatum
        dest.TzvBeGebuehr = If(source.TzvBeGebühr > 0, CDec(source.TzvBeGebühr), 0D)
        dest.TzvBeQuote = If(source.TzvBeQuote > 0, CDec(source.TzvBeQuote), 0D)
        dest.TzvRaGebuehr = If(source.TzvRaGebühr > 0, CDec(source.TzvRaGebühr), 0D)
        dest.TzvRaQuote = If(source.TzvRaQuote > 0, CDec(source.TzvRaQuote), 0D)
        dest.Zehntelsatz = If(source.Zehntelsatz > 0, CDec(source.Zehntelsatz), 0D)
    End Sub

    Public Sub Assign(ByVal dest As ZvHfDetails, ByVal source As ClsFokoBuchung)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' fb parses the raw Forderungsbezeichnung only to supply Rechnungsbezeichnung; the raw
        ' text itself is also stored unchanged.
        Dim fb As New ClsForderungsbezeichnung
        fb.Fill(source.Forderungsbezeichnung)

        dest.Forderungsbezeichnung = source.Forderungsbezeichnung
        ' The catalogue number is reduced modulo 255 to fit a Byte, so 300 is stored as 45 and 255
        ' as 0; a missing number stays Nothing.
        If source.Katalognummer.HasValue Then
            dest.Katalognummer1 = CByte(source.Katalognummer.Value Mod 255)
        Else
            dest.Katalognummer1 = Nothing
        End If
        dest.Rechnungsbezeichnung = fb.Bezeichnung
        dest.RechnungsdatumVon = source.Rechnungsdatum
        dest.RechnungsdatumBis = source.RechnungsdatumBis
    End Sub

    Public Sub Assign(ByVal dest As ZvHfAbtretungsdetails, ByVal source As Abtretungsinfo)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Abtretungsdatum = source.Abtretungsdatum
        dest.Name = source.Name
        dest.Ort = source.Ort
        dest.Plz = source.Plz
        dest.Auslandskennzeichen = source.Auslandskennzeichen
    End Sub

    Public Sub Assign(ByVal dest As ZvHfMietdetails, ByVal source As Mietinfo)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Strasse = source.Strasse
        dest.Ort = source.Ort
        dest.Plz = source.Plz
        dest.Auslandskennzeichen = source.Auslandskennzeichen
    End Sub

    Public Sub Assign(ByVal dest As ZvHfVerbraucherkreditdetails, ByVal source As Verbraucherkreditinfo)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Vertragsdatum = source.Vertragsdatum
        ' A missing Zinssatz is stored as 0.
        dest.Zinssatz = source.Zinssatz.GetValueOrDefault
    End Sub

    Public Sub Assign(ByVal dest As ZvHfVertragsdetails, ByVal source As Vertraginfo)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Vertragsart = source.Vertragsart
    End Sub

    Public Sub Assign(ByVal dest As ZvHfZyklusdetails, ByVal source As ClsFokoBuchung)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Buchungsdatum.Value throws InvalidOperationException when the booking has no date, so
        ' this overload needs a dated booking.
        dest.Beginndatum = source.Buchungsdatum.Value
        dest.Enddatum = source.Enddatum
        dest.Werktag = source.Werktag
        ' The frequency flags are tested in this order and the first true one wins, so a booking
        ' flagged both Täglich and Monatlich is saved as täglich; with no flag set the cycle is
        ' statisch.
        If source.Täglich Then
            dest.Zyklusart = ZvTypes.HfZyklusType.täglich
        ElseIf source.Wöchentlich Then
            dest.Zyklusart = ZvTypes.HfZyklusType.wöchentlich
        ElseIf source.Monatlich Then
            dest.Zyklusart = ZvTypes.HfZyklusType.monatlich
        ElseIf source.Vierteljährlich Then
            dest.Zyklusart = ZvTypes.HfZyklusType.vierteljährlich
        ElseIf source.Halbjährlich Then
            dest.Zyklusart = ZvTypes.HfZyklusType.halbjährlich
        ElseIf source.Jährlich Then
            dest.Zyklusart = ZvTypes.HfZyklusType.jährlich
        Else
            dest.Zyklusart = ZvTypes.HfZyklusType.statisch
        End If
    End Sub

    Public Sub Assign(ByVal dest As ZvBuchungen, ByVal source As ClsFokoBuchung)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Betrag is set first and then replaced by DmBetrag for non-euro bookings, so the stored
        ' value is the DM amount; the loading overload treats it that way and converts it back.
        dest.Betrag = CDec(source.Betrag)
        dest.Buchungsart = CType(source.Buchungsart, Byte)
        dest.Buchungsdatum = source.Buchungsdatum
        dest.Buchungstext = source.Buchungstext
        dest.Eurobuchung = source.EuroBuchung
        If Not dest.Eurobuchung Then
            dest.Betrag = CDec(source.DmBetrag)
        End If
        dest.LaufendeNummer = source.LaufendeNummer
        ' CShort requires SchuldnerZuordnung to fit in a Short.
        dest.Schuldnerzuordnung = CShort(source.SchuldnerZuordnung)
        dest.Storniert = source.Storniert
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoBuchung, ByVal source As ZvZahlungsdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' A null HfNummer loads as 0, the same value that saving writes for non-positive numbers.
        dest.Zahlungsverteilung = CType(source.Verrechnungstyp, Core.Zahlungsverteilung)
        dest.HfNummer = If(source.HfNummer, 0)
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoBuchung, ByVal source As ZvGebuehrendetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Auslagen = CDbl(source.Auslagen.GetValueOrDefault())
        dest.Berechnungsgrundlage = CType(source.Berechnungsgrundlage, ZvTypes.BerechnungsartEnum)
        dest.GebuchtInAktenkonto = source.GebuchtInAktenkonto
        dest.Gegenstandswert = CDbl(source.Gegenstandswert.GetValueOrDefault())
        dest.Maßnahme = source.Massnahme
        dest.Mehrwertsteuer = CDbl(source.Mehrwertsteuer.GetValueOrDefault())
        dest.Rechnungsnummer = source.OpRechnungsnummer
        dest.Stornodatum = source.Stornodatum
        dest.TzvBeGebühr = CDbl(source.TzvBeGebuehr.GetValueOrDefault())
        dest.TzvBeQuote = CDbl(source.TzvBeQuote.GetValueOrDefault())
        dest.TzvRaGebühr = CDbl(source.TzvRaGebuehr.GetValueOrDefault())
        dest.TzvRaQuote = CDbl(source.TzvRaQuote.GetValueOrDefault())
        dest.Zehntelsatz = CDbl(source.Zehntelsatz.GetValueOrDefault())
    End Sub

    Public Sub Assign(ByVal dest As ZvZinsdetails, ByVal source As ClsFokoBuchung)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Zinszyklus and Zinsart come from GetZinsinfo, while the rates and dates are copied
        ' directly; the reverse overload joins the two parts into one string again through
        ' ZvUtils.GetZinsartString.
        Dim info = source.GetZinsinfo()
        dest.Zinssatz = CDec(source.Zinssatz)
        dest.Minimalzins = CDec(source.Mindestzins)
        dest.Maximalzins = CDec(source.Maximalzins)
        dest.Zinsbeginntyp = CByte(source.Zinsbeginn)
        dest.Zinsbeginndatum = source.Zinsdatum
        dest.Zinsenddatum = source.Enddatum
        dest.Zinszyklus = CByte(info.Zinszyklus)
        dest.Zinsart = CByte(info.Zinsart)
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoBuchung, ByVal source As ZvZinsdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Zinssatz = CDbl(source.Zinssatz)
        dest.Mindestzins = CDbl(source.Minimalzins.GetValueOrDefault)
        ' Missing limits get defaults: a null Minimalzins loads as Mindestzins 0 and a null
        ' Maximalzins as Maximalzins 1000.
        dest.Maximalzins = CDbl(If(source.Maximalzins, 1000D))
        dest.Zinsbeginn = CType(source.Zinsbeginntyp, Core.Zinsbeginn)
        dest.Zinsdatum = source.Zinsbeginndatum
        dest.Enddatum = source.Zinsenddatum
        dest.Zinsart = ZvUtils.GetZinsartString(CType(source.Zinszyklus, Zinszyklusart), CType(source.Zinsart, ZvTypes.ZinsartType))
    End Sub

    ''' <summary>
    ''' Copies the main-claim fields, then creates a fresh info object only for each detail row that
    ''' is present; absent rows leave dest's existing Abtretungsinfo, Mietinfo,
    ''' Verbraucherkreditinfo and Vertraginfo unchanged.
    ''' </summary>
    Public Sub Assign(ByVal dest As ClsFokoBuchung, ByVal source As ZvHfDetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Katalognummer = source.Katalognummer1
        dest.Rechnungsdatum = source.RechnungsdatumVon
        dest.RechnungsdatumBis = source.RechnungsdatumBis
        dest.Forderungsbezeichnung = source.Forderungsbezeichnung

        ' The cycle overload prepends a letter to dest.Zinsart, so it relies on the interest
        ' details being assigned before this call, as the ZvBuchungen overload does.
        If source.ZvHfZyklusdetails IsNot Nothing Then
            Assign(dest, source.ZvHfZyklusdetails)
        End If

        If source.ZvHfAbtretungsdetails IsNot Nothing Then
            dest.Abtretungsinfo = New Abtretungsinfo
            Assign(dest.Abtretungsinfo, source.ZvHfAbtretungsdetails)
        End If
        If source.ZvHfMietdetails IsNot Nothing Then
            dest.Mietinfo = New Mietinfo
            Assign(dest.Mietinfo, source.ZvHfMietdetails)
        End If
        If source.ZvHfVerbraucherkreditdetails IsNot Nothing Then
            dest.Verbraucherkreditinfo = New Verbraucherkreditinfo

            Assign(dest.Verbraucherkreditinfo, source.ZvHfVerbraucherkreditdetails)
        End If
        If source.ZvHfVertragsdetails IsNot Nothing Then
            dest.Vertraginfo = New Vertraginfo

            Assign(dest.Vertraginfo, source.ZvHfVertragsdetails)
        End If
    End Sub

    Public Sub Assign(ByVal dest As Abtretungsinfo, ByVal source As ZvHfAbtretungsdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Abtretungsdatum = source.Abtretungsdatum
        dest.Name = source.Name
        dest.Ort = source.Ort
        dest.Plz = source.Plz
        dest.Auslandskennzeichen = source.Auslandskennzeichen
    End Sub

    Public Sub Assign(ByVal dest As Mietinfo, ByVal source As ZvHfMietdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Strasse = source.Strasse
        dest.Ort = source.Ort
        dest.Plz = source.Plz
        dest.Auslandskennzeichen = source.Auslandskennzeichen
    End Sub

    Public Sub Assign(ByVal dest As Verbraucherkreditinfo, ByVal source As ZvHfVerbraucherkreditdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Vertragsdatum = source.Vertragsdatum
        dest.Zinssatz = CDec(source.Zinssatz)
    End Sub

    Public Sub Assign(ByVal dest As Vertraginfo, ByVal source As ZvHfVertragsdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Vertragsart = source.Vertragsart
    End Sub

    ''' <summary>
    ''' Loading maps the cycle back only through Zinsart, Enddatum and Werktag; Beginndatum is not
    ''' copied back, and a missing Werktag becomes its default value.
    ''' </summary>
    Public Sub Assign(ByVal dest As ClsFokoBuchung, ByVal source As ZvHfZyklusdetails)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Each cycle other than statisch puts its letter in front of the current Zinsart, so
        ' monatlich turns Nothing into "L" and "X" into "LX". Running this twice on one booking
        ' adds the letter twice. Values outside the enum throw NotImplementedException.
        Select Case CType(source.Zyklusart, ZvTypes.HfZyklusType)
            Case ZvTypes.HfZyklusType.täglich
                dest.Zinsart = "Z" & dest.Zinsart
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case ZvTypes.HfZyklusType.wöchentlich
                dest.Zinsart = "W" & dest.Zinsart
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case ZvTypes.HfZyklusType.monatlich
                dest.Zinsart = "L" & dest.Zinsart
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case ZvTypes.HfZyklusType.vierteljährlich
                dest.Zinsart = "V" & dest.Zinsart
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case ZvTypes.HfZyklusType.halbjährlich
                dest.Zinsart = "H" & dest.Zinsart
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case ZvTypes.HfZyklusType.jährlich
                dest.Zinsart = "J" & dest.Zinsart
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case ZvTypes.HfZyklusType.statisch
                dest.Enddatum = source.Enddatum
                dest.Werktag = source.Werktag.GetValueOrDefault
            Case Else
                Throw New NotImplementedException("Der HF-Zyklus wird noch nicht unterstützt")
        End Select
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoBuchung, ByVal source As ZvBuchungen)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Betrag.Value and Schuldnerzuordnung.Value throw InvalidOperationException when the row
        ' has no amount or debtor assignment.
        dest.Betrag = CDbl(source.Betrag.Value)
        dest.Buchungsart = CType(source.Buchungsart, ZvTypes.BuchungsartEnum)
        dest.Buchungsdatum = source.Buchungsdatum
        dest.Buchungstext = source.Buchungstext
        dest.EuroBuchung = source.Eurobuchung
        ' For non-euro rows the stored amount becomes DmBetrag, and Betrag is replaced with the
        ' euro figure computed by RAdEuro_aus_DM from it.
        If Not dest.EuroBuchung Then
            dest.DmBetrag = dest.Betrag
            dest.Betrag = CDec(galvolin.common.ramain.RARuntime.Instance.RAdEuro_aus_DM(dest.DmBetrag))
        End If
        dest.LaufendeNummer = source.LaufendeNummer
        dest.SchuldnerZuordnung = source.Schuldnerzuordnung.Value
        dest.Storniert = source.Storniert

        ' The detail rows are applied in a fixed order: fees, payments, interest, then main claim.
        ' Interest must come before the main-claim details because their cycle step builds on the
        ' Zinsart already set.
        If source.ZvGebuehrendetails IsNot Nothing Then
            Assign(dest, source.ZvGebuehrendetails)
        End If


        If source.ZvZahlungsdetails IsNot Nothing Then
            Assign(dest, source.ZvZahlungsdetails)
        End If


        If source.ZvZinsdetails IsNot Nothing Then
            Assign(dest, source.ZvZinsdetails)
        End If

        If source.ZvHfDetails IsNot Nothing Then
            Assign(dest, source.ZvHfDetails)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the file number from the four key columns; a null Unterakte becomes sub-file 0. An
    ''' explicit ArgumentNullException replaces ThrowIfNull here.
    ''' </summary>
    Public Function GetFokoNummer(entity As ZvForderungskonten) As ZvAktennummer
        If entity Is Nothing Then
            Throw New ArgumentNullException(NameOf(entity))
        End If

        Return New ZvAktennummer(entity.LaufendeAktennummer, entity.Jahrgang, If(entity.Unterakte, 0), entity.Unterkonto)
    End Function

    Public Sub Assign(ByVal dest As ZvForderungskonten, ByVal source As Forderungskonto)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.LetzteAenderung = source.LetzteÄnderung
        ' Jahrgang is stored expanded through DateUtils.GetFullYear, and Unteraktennummer must fit
        ' a Byte for CByte to succeed.
        dest.Jahrgang = CShort(DateUtils.GetFullYear(source.ZvAktennummer.Jahrgang))
        dest.LaufendeAktennummer = source.ZvAktennummer.LaufendeNummer
        dest.Unterakte = CByte(source.ZvAktennummer.Unteraktennummer)
        dest.Unterkonto = source.ZvAktennummer.Unterkonto
    End Sub

    Public Sub Assign(ByVal dest As Forderungskonto, ByVal source As ZvForderungskonten)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.LetzteÄnderung = source.LetzteAenderung
#Region "Nummer updaten"
        ' The number object is replaced only when one of the four parts differs from the row, so
        ' an unchanged account keeps its existing ZvAktennummer instance.
        With dest.ZvAktennummer
            If Not (.LaufendeNummer = source.LaufendeAktennummer AndAlso
                    .Jahrgang = source.Jahrgang AndAlso
                    (.Unteraktennummer = source.Unterakte) AndAlso
                    .Unterkonto = source.Unterkonto) Then
                dest.ZvAktennummer = New ZvAktennummer(source.LaufendeAktennummer, source.Jahrgang, If(source.Unterakte, 0),
                                                       source.Unterkonto)
            End If
        End With
#End Region
        ' Stammdaten is loaded before the bookings, and dest.Stammdaten must already exist because
        ' the called overload checks it for null.
        Assign(dest.Stammdaten, source.ZvFokoStammdaten)

        ' Bookings are cleared and rebuilt from scratch in LaufendeNummer order, so the list
        ' follows the sequence numbers, not the order the rows arrive in.
        dest.Buchungen.Clear()
        For Each zvBuchung As ZvBuchungen In source.ZvBuchungen.OrderBy(Function(b) b.LaufendeNummer)
            Dim buchung = New ClsFokoBuchung
            Assign(buchung, zvBuchung)
            dest.Buchungen.Add(buchung)
        Next
    End Sub

    Public Sub Assign(ByVal dest As ZvFokoStammdaten, ByVal source As ClsFokoStammdaten)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' Saves the master data. AnzahlGläubiger goes through CByte, so more than 255 creditors
        ' would overflow.
        dest.AnwaltVertrittSchuldner = source.AnwaltVertrittSchuldner
        dest.AnzahlGlaeubiger = CByte(source.AnzahlGläubiger)
        dest.Auslandsangelegenheit = source.Auslandsangelegenheit
        dest.EigeneAnsprueche = source.EigeneAnsprüche
        dest.ForderungTitel = source.TitelAsString
        dest.Gerichtskostenbefreiung = source.Gerichtskostenbefreiung
        dest.Gerichtsstandvereinbahrung = source.Gerichtsstandsvereinbarung
        dest.Kontozusatzbezeichnung = source.Zusatzbezeichnung
        dest.UeberzahlungNachBgb = source.ÜberzahlungNachBgb
        dest.Verbraucherdarlehen = source.Verbraucherdarlehen
        dest.Waehrung = source.Währung
    End Sub

    Public Sub Assign(ByVal dest As ClsFokoStammdaten, ByVal source As ZvFokoStammdaten)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.AnwaltVertrittSchuldner = source.AnwaltVertrittSchuldner
        dest.AnzahlGläubiger = source.AnzahlGlaeubiger
        dest.Auslandsangelegenheit = source.Auslandsangelegenheit
        dest.EigeneAnsprüche = source.EigeneAnsprueche
        dest.TitelAsString = source.ForderungTitel
        dest.Gerichtskostenbefreiung = source.Gerichtskostenbefreiung
        dest.Gerichtsstandsvereinbarung = source.Gerichtsstandvereinbahrung
        dest.Zusatzbezeichnung = source.Kontozusatzbezeichnung
        dest.ÜberzahlungNachBgb = source.UeberzahlungNachBgb
        dest.Verbraucherdarlehen = source.Verbraucherdarlehen
        dest.Währung = source.Waehrung
        ' Marks a foreign-currency account only when Waehrung is non-blank and not "EUR" in any
        ' letter case, so "usd" gives True while "eur" or whitespace gives False.
        dest.Fremdwährungskonto = Not source.Waehrung.IsNullOrWhiteSpace AndAlso
                                  Not source.Waehrung.Equals("EUR", StringComparison.InvariantCultureIgnoreCase)

        ' Creditors are the parties with the Gläubiger kind, taken in Reihenfolge order; parties
        ' of other kinds are skipped. Each creditor with a ZvPkaBeteiligte row overwrites
        ' PkaGläubiger, so with several such rows the last in Reihenfolge wins.
        dest.Gläubiger.Clear()
        For Each glaeubiger As ZvFokoBeteiligte In (
            From b As ZvFokoBeteiligte In source.ZvFokoBeteiligte Where b.Beteiligtenart = CByte(FokoBeteiligtenart.Gläubiger) Order By b.Reihenfolge
            Select b)

            If glaeubiger.ZvPkaBeteiligte IsNot Nothing Then
                Assign(dest.PkaGläubiger, glaeubiger.ZvPkaBeteiligte)
            End If

            ' A new ClsFokoBeteiligter is created for each row, so the rebuilt list shares no
            ' objects with any earlier contents.
            Dim cb As ClsFokoBeteiligter = New ClsFokoBeteiligter
            Assign(cb, glaeubiger)
            dest.Gläubiger.Add(cb)
        Next
        ' Debtors are loaded the same way, with the last ZvPkaBeteiligte in Reihenfolge order
        ' ending up in PkaSchuldner.
        dest.Schuldner.Clear()
        For Each schuldner As ZvFokoBeteiligte In (From b In source.ZvFokoBeteiligte Where b.Beteiligtenart = CByte(FokoBeteiligtenart.Schuldner) Order By b.Reihenfolge
                Select b)

            If schuldner.ZvPkaBeteiligte IsNot Nothing Then
                Assign(dest.PkaSchuldner, schuldner.ZvPkaBeteiligte)
            End If

            Dim sb As ClsFokoBeteiligter = New ClsFokoBeteiligter
            Assign(sb, schuldner)
            dest.Schuldner.Add(sb)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same party mapping as ZvFokoBeteiligte, with Beteiligtenart as the Byte value of
    ''' FokoBeteiligtenart.
    ''' </summary>
    Public Sub Assign(ByVal dest As ZvSaldenbeteiligte, ByVal source As ClsFokoBeteiligter)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        dest.Adressnummer = source.Adressnummer
        dest.Beteiligtenart = CByte(source.FokoBeteiligtenart)
    End Sub

    Public Sub Assign(ByVal dest As ZvSalden, ByVal source As Forderungskonto)
        source.ThrowIfNull(NameOf(source))
        dest.ThrowIfNull(NameOf(dest))

        ' A missing Berechnungsdatum falls back to today's date, while Berechnet always records
        ' the moment this snapshot was built.
        dest.Berechnungsdatum = If(source.Berechnungsdatum, Date.Today)
        dest.Berechnet = Date.Now

        ' Every total is read from source.Summe and converted with CDec, so it keeps the Double
        ' value without rounding it to cents.
        dest.OffeneHauptforderungen = CDec(source.Summe.SummeHauptforderungen)
        dest.Gesamtforderung = CDec(source.Summe.Gesamtforderung)
        dest.GezahlteHauptforderungen = CDec(source.Summe.SummeHauptforderungenGezahlt)
        dest.AnfaenglicheHauptforderungen = CDec(source.Summe.SummeHauptforderungAnfangswert)
        dest.OffeneHfZinsen = CDec(source.Summe.SummeHauptforderungszinsen)
        dest.GezahlteHfZinsen = CDec(source.Summe.SummeHauptforderungszinsenGezahlt)
        dest.AnfaenglicheHfZinsen = CDec(source.Summe.SummeHauptforderungszinsenAnfangswert)
        dest.OffeneGesamtkosten = CDec(source.Summe.SummeKosten)
        dest.GezahlteGesamtkosten = CDec(source.Summe.SummeKostenGezahlt)
        dest.AnfaenglicheGesamtkosten = CDec(source.Summe.SummeKostenAnfangswert)
        dest.OffeneUnverzKosten = CDec(source.Summe.SummeUnverzinslicheKosten)
        dest.GezahlteUnverzKosten = CDec(source.Summe.SummeUnverzinslicheKostenGezahlt)
        dest.AnfaenglicheUnverzKosten = CDec(source.Summe.SummeUnverzinslicheKostenAnfangswert)
        dest.OffeneVerzKosten = CDec(source.Summe.SummeVerzinslicheKosten)
        dest.GezahlteVerzKosten = CDec(source.Summe.SummeVerzinslicheKostenGezahlt)
        dest.AnfaenglicheVerzKosten = CDec(source.Summe.SummeVerzinslicheKostenAnfangswert)
        dest.OffeneKostenzinsen = CDec(source.Summe.SummeKostenzinsen)
        dest.GezahlteKostenzinsen = CDec(source.Summe.SummeKostenzinsenGezahlt)
        dest.AnfaenglicheKostenzinsen = CDec(source.Summe.SummeKostenzinsenAnfangswert)
        dest.SummeZahlungen = CDec(source.Summe.SummeZahlungen)
        dest.SummeRaKosten = CDec(source.Summe.SummeRaKosten)

        dest.Jahrgang = CShort(DateUtils.GetFullYear(source.ZvAktennummer.Jahrgang))
        ' Unlike the account overload, LaufendeAktennummer goes through CShort here, so file
        ' numbers above 32767 throw an OverflowException.
        dest.LaufendeAktennummer = CShort(source.ZvAktennummer.LaufendeNummer)
        dest.Unterakte = CByte(source.ZvAktennummer.Unteraktennummer)
        dest.Unterkonto = source.ZvAktennummer.Unterkonto
        dest.Titel = source.Stammdaten.TitelAsString

        ' Counts only bookings that have a Buchungsdatum and report IsBerechenbar; LongCount is
        ' narrowed to Integer with CInt.
        dest.AnzahlBuchungen = CInt(source.Buchungen.LongCount(Function(b) b.Buchungsdatum IsNot Nothing AndAlso b.IsBerechenbar))

        Dim aa = source.Akte
        Dim textV As New Text.StringBuilder
        ' Picks the client with the lowest lRangfolge and joins its up to three subject lines,
        ' skipping empty ones and ending each with a line break, so lines "A", "" and "C" give
        ' "A", newline, "C", newline. With no client the text is empty.
        Dim ab As clsAktenbeteiligter = (From b In aa.colAktenbeteiligte Where b.lBeteiligtenArt = [_lMandant]
                Order By b.lRangfolge Select b).FirstOrDefault

        If ab IsNot Nothing Then
            If Not String.IsNullOrEmpty(ab.sBetreffzeile1) Then
                textV.AppendLine(ab.sBetreffzeile1)
            End If
            If Not String.IsNullOrEmpty(ab.sBetreffzeile2) Then
                textV.AppendLine(ab.sBetreffzeile2)
            End If
            If Not String.IsNullOrEmpty(ab.sBetreffzeile3) Then
                textV.AppendLine(ab.sBetreffzeile3)
            End If
        End If
        dest.BetreffMandant = textV.ToString
        ' A fresh builder keeps the client's lines out of the opponent text, which is built the
        ' same way.
        textV = New Text.StringBuilder
        ab = (From b In aa.colAktenbeteiligte Where b.lBeteiligtenArt = [_lGegner]
                Order By b.lRangfolge Select b).FirstOrDefault
        If ab IsNot Nothing Then
            If Not String.IsNullOrEmpty(ab.sBetreffzeile1) Then
                textV.AppendLine(ab.sBetreffzeile1)
            End If
            If Not String.IsNullOrEmpty(ab.sBetreffzeile2) Then
                textV.AppendLine(ab.sBetreffzeile2)
            End If
            If Not String.IsNullOrEmpty(ab.sBetreffzeile3) Then
                textV.AppendLine(ab.sBetreffzeile3)
            End If
        End If
        dest.BetreffGegner = textV.ToString
        dest.Aktenkennzeichen = aa.sAktenkennzeichen
        dest.Aktenkurzbezeichnung = aa.sAktenkurzbezeichnung
        dest.Sachbearbeiter = aa.sAktensachbearbeiter
        ' lReferat must fit a Byte for CByte to succeed.
        dest.Referat = CByte(aa.lReferat)

        ' Only the last info entry supplies Akteninfo and its text; with no entries both fields
        ' keep whatever dest already held.
        Dim ai = aa.clsInfoDatei.colInfoDatei.LastOrDefault
        If ai IsNot Nothing Then
            dest.Akteninfo = CByte(ai.lInfoTyp)
            dest.AkteninfoText = galvolin.stm.PublicExtensionMethods.InfoText(ai, Nothing)
        End If
        dest.Sachstand = aa.clsInfoDatei.sBemerkung

        ' LetzteBuchung is written only when there is a last booking text, as the date in the
        ' current culture's short pattern, a space, then the text; otherwise dest keeps its
        ' earlier value.
        If Not String.IsNullOrEmpty(source.LetzterBuchungstext) Then
            dest.LetzteBuchung = $"{source.LetztesBuchungsdatum:d} {source.LetzterBuchungstext}"
        End If
    End Sub
End Module
End Namespace
