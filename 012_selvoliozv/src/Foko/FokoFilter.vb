' Decides whether a case file (Akte) and a claim account (Forderungskonto) match a set of
' selection criteria. FokoFilter holds the criteria, and its two Check overloads test them one by
' one, returning False at the first test that fails. Check on an account also trims the account's
' bookings through FilterBuchungen and recalculates it, so the account passed in is changed.
' Assign and Clone copy criteria from one filter to another. FokoSaldenFilter presets the criteria
' for a balance list, and SaldenResult carries an outcome with a count.
Imports galvolin
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.ZvTypes

Namespace Foko

''' <summary>
''' Most criteria are switched off by their empty value: an empty collection, a Nothing Integer?, a
''' blank string or a zero count. AbgelegteAkte, the Schuldnervertreter flags,
''' MitFremdwährungskonten and MitUnterkonten always take part in the tests.
''' </summary>
Public Class FokoFilter
    Implements ICloneable


#Region "Cancel Processing Event"


    ''' <summary>
    ''' Abbruch vom Benutzer angefordert
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete("We prefer the methods with CancelationToken", True)>
    Public Event OnCancelProcessing As Action(Of Object, EventArgs)

    ''' <summary>
    ''' Status ermittlen, ob Verarbeitungsabbruch gewünscht ist
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("We prefer the methods with CancelationToken", True)>
    ReadOnly Property CancellationPending() As Boolean
        Get
            Return _cancelPending
        End Get
    End Property
    Private _cancelPending As Boolean = False

    ''' <summary>
    ''' Verarbeitungsabbruch anfordern
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    <Obsolete()>
    Public Sub Cancel(ByVal sender As Object)
        ' The flag is set before the event is raised. Nothing in this class ever resets it.
        _cancelPending = True
        RaiseEvent OnCancelProcessing(sender, EventArgs.Empty)
    End Sub

#End Region

    ''' <summary>
    ''' Kriterien zum Aktenbereich von Akte und Jahr
    ''' </summary>
    Public Property AkteVon As ZvAktennummer = ZvAktennummer.GetFromAktennummer("1/70")
    ''' <summary>
    ''' Default upper bound: number 1 of next year's two-digit year. For example, if next year ends
    ''' in 26, the bound is "1/26". The constructor overwrites both defaults when init is True.
    ''' </summary>
    Public Property AkteBis As ZvAktennummer =
        ZvAktennummer.GetFromAktennummer(String.Format("1/{0:yy}", Date.Today.AddYears(1)))
    ''' <summary>
    ''' These collections are read-only properties, so Assign has to fill them in place instead of
    ''' replacing them.
    ''' </summary>
    Public ReadOnly Property Aktenarten As ICollection(Of stm.clsAkte.EnumAktentyp) = New List(Of stm.clsAkte.EnumAktentyp)
    Public ReadOnly Property Aktensachbearbeiter As ICollection(Of String) = New List(Of String)
    Public ReadOnly Property Referate As ICollection(Of Integer) = New List(Of Integer)
    Public ReadOnly Property Aktenkennzeichen As ICollection(Of String) = New List(Of String)
    Public ReadOnly Property Akteninfos As ICollection(Of Integer) = New List(Of Integer)
    Public Property Name As String

    ''' <summary>
    ''' Address number of a file participant. When AktenbeteiligterIstMandant is set, that
    ''' participant must also be entered as Mandant.
    ''' </summary>
    Public Property Aktenbeteiligter As Integer?
    Public Property AktenbeteiligterIstMandant As Boolean

    ''' <summary>
    ''' Fokobeteiligter matches either side of the account, while Gläubiger and Schuldner each match
    ''' only their own side. All three compare against Adressnummer.
    ''' </summary>
    Public Property Fokobeteiligter As Integer?
    Public Property Gläubiger As Integer?
    Public Property Schuldner As Integer?
    ''' <summary>
    ''' Minimum age in days of the last Vb booking. A value of 0 or less disables this test.
    ''' </summary>
    Public Property TageAbVbBuchung As Integer

    Public Enum ZeitraumOhneBuchungTyp
        Tage
        Wochen
        Monate
    End Enum

    ''' <summary>
    ''' Together these three properties say how long an account must have gone without bookings
    ''' before it is kept. KontoOhneBuchung decides whether an account left with no bookings after
    ''' filtering still passes.
    ''' </summary>
    Public Property KontoOhneBuchungZeitraum As ZeitraumOhneBuchungTyp
    Public Property KontoOhneBuchungZeit As Integer
    Public Property KontoOhneBuchung As Boolean

    ''' <summary>
    ''' Sortierung absteigend oder aufsteigend (neuester zu erstes)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SortierungAsc As Boolean

    ''' <summary>
    ''' Ausschließlich keeps only accounts where a lawyer represents the debtor, and Einschließlich
    ''' allows them. With both set to False, only accounts without such representation pass.
    ''' </summary>
    Public Property SchuldnervertreterEinschließlich As Boolean
    Public Property SchuldnervertreterAusschließlich As Boolean


    ''' <summary>
    ''' bei Datenpflege muss die Protokollierung einen anderen Text bekommen 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Datenpflege As Boolean

    ''' <summary>
    ''' Filterung nach ZA - Sachstand
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SachstandKey As String

    ''' <summary>
    ''' Filterung von Konto-Buchungen
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Buchungsfilter As DatumFilter
        Get
            Return _buchungsfilter
        End Get
    End Property
    Private _buchungsfilter As DatumFilter

    ''' <summary>
    ''' Ohne drops foreign-currency accounts, Ausschließlich keeps only those, and Einschließlich
    ''' keeps both kinds.
    ''' </summary>
    Public Enum FremdwährungskontenFilter
        Ohne
        Einschließlich
        Ausschließlich
    End Enum

    Public Property MitFremdwährungskonten As FremdwährungskontenFilter

    ''' <summary>
    ''' Unterkonto darf sein / muss sein
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MitUnterkonten As Boolean

    ''' <summary>
    ''' Vertrauensstellungsakten auswerten
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MitVertrauensstellungsAkten As Boolean

    ''' <summary>
    ''' nur abgelegte, nur nicht abgelegte, beide
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum AbgelegteAkten
        ''' <summary>
        ''' Einschließlich shows all files, Ausschließlich only archived ones, and Aktiv only files
        ''' that are not archived.
        ''' </summary>
        Einschließlich
        Ausschließlich
        Aktiv
    End Enum
    Public Property AbgelegteAkte As AbgelegteAkten

    ''' <summary>
    ''' Property initializers have already run before this body, so with init False the range stays
    ''' at the defaults set above. With init True, InitAktenbereich replaces that range.
    ''' </summary>
    Public Sub New(init As Boolean)
        Name = String.Empty
        Aktenbeteiligter = Nothing
        Gläubiger = Nothing
        Schuldner = Nothing
        AktenbeteiligterIstMandant = False
        Fokobeteiligter = Nothing
        _buchungsfilter = New DatumFilter
        MitUnterkonten = False
        MitVertrauensstellungsAkten = False
        AbgelegteAkte = AbgelegteAkten.Aktiv
        SortierungAsc = True
        Datenpflege = False
        KontoOhneBuchung = True
        SchuldnervertreterAusschließlich = False
        SchuldnervertreterEinschließlich = True
        MitFremdwährungskonten = FremdwährungskontenFilter.Einschließlich
        If init Then
            InitAktenbereich()
        End If
    End Sub

    ''' <summary>
    ''' Passes two empty strings to AktenUtils.GetSelektionsbereichFürAkten, then parses whatever
    ''' the locals hold afterwards into the range bounds.
    ''' </summary>
    Private Sub InitAktenbereich()
        Dim akteVon = String.Empty
        Dim akteBis = String.Empty

        Akten.AktenUtils.GetSelektionsbereichFürAkten(akteVon, akteBis, True)
        Me.AkteVon = ZvAktennummer.GetFromAktennummer(akteVon)
        Me.AkteBis = ZvAktennummer.GetFromAktennummer(akteBis)
    End Sub

    ''' <summary>
    ''' Describes only the file range and the participant. The Mandant flag is appended without a
    ''' separator, for example "Aktenbeteiligter: 4711True".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim work As New System.Text.StringBuilder
        If AkteVon IsNot Nothing AndAlso
            AkteBis IsNot Nothing Then
            work.AppendFormat("Akte({0}-{1})", AkteVon, AkteBis)
        End If
        If Aktenbeteiligter.HasValue Then
            work.AppendFormat("Aktenbeteiligter: {0}{1}", Aktenbeteiligter, AktenbeteiligterIstMandant)
        End If
        Return work.ToString()
    End Function


    ''' <summary>
    ''' Scalar properties are overwritten, while the collections and Buchungsfilter are filled
    ''' through FillFrom and Assign. This way the target keeps its own instances.
    ''' </summary>
    Public Sub Assign(source As FokoFilter)
        AkteVon = source.AkteVon
        AkteBis = source.AkteBis
        Me.Aktenarten.FillFrom(source.Aktenarten)
        Me.Aktensachbearbeiter.FillFrom(source.Aktensachbearbeiter)
        Me.Referate.FillFrom(source.Referate)
        Me.Aktenkennzeichen.FillFrom(source.Aktenkennzeichen)
        Me.Akteninfos.FillFrom(source.Akteninfos)

        Name = source.Name
        Aktenbeteiligter = source.Aktenbeteiligter
        AktenbeteiligterIstMandant = source.AktenbeteiligterIstMandant
        Fokobeteiligter = source.Fokobeteiligter
        Gläubiger = source.Gläubiger
        Schuldner = source.Schuldner
        KontoOhneBuchungZeitraum = source.KontoOhneBuchungZeitraum
        KontoOhneBuchungZeit = source.KontoOhneBuchungZeit
        KontoOhneBuchung = source.KontoOhneBuchung
        SortierungAsc = source.SortierungAsc
        SchuldnervertreterEinschließlich = source.SchuldnervertreterEinschließlich
        SchuldnervertreterAusschließlich = source.SchuldnervertreterAusschließlich
        Datenpflege = source.Datenpflege
        SachstandKey = source.SachstandKey
        Buchungsfilter.Assign(source.Buchungsfilter)
        MitFremdwährungskonten = source.MitFremdwährungskonten
        MitUnterkonten = source.MitUnterkonten
        MitVertrauensstellungsAkten = source.MitVertrauensstellungsAkten
        AbgelegteAkte = source.AbgelegteAkte
    End Sub
    ''' <summary>
    ''' Passes False to the constructor, which skips the range lookup that Assign would overwrite
    ''' anyway.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim result = New FokoFilter(False)
        result.Assign(Me)
        Return result
    End Function

    ''' <summary>
    ''' Kriterien für die Akten zuerst durchchecken
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Check(akte As stm.clsAkte) As Boolean

        ' Each option rejects only the opposite kind of file. Case Else, Einschließlich, lets
        ' every file through.
        Select Case AbgelegteAkte
            Case AbgelegteAkten.Ausschließlich
                If Not akte.bAkteIstAbgelegt Then
                    Return False
                End If
            Case AbgelegteAkten.Aktiv
                If akte.bAkteIstAbgelegt Then
                    Return False
                End If
            Case Else
                ' alles anzeigen
        End Select

        ' A file type equal to the default value counts as unset, so such a file passes even when
        ' Aktenarten is not empty.
        If Me.Aktenarten.Any AndAlso
            akte.lAktenTyp <> Nothing AndAlso
            Not Me.Aktenarten.Contains(akte.lAktenTyp) Then
            Return False
        End If

        ' Both bounds are inclusive. A file is rejected only if its number is strictly below
        ' AkteVon or strictly above AkteBis.
        Dim akteCheck = New ZvAktennummer(akte.lLaufendenummer, akte.lAktenJahrgang, 0, Nothing)
        If akteCheck < Me.AkteVon OrElse
             Me.AkteBis < akteCheck Then
            Return False
        End If
        ' Substring match on the short title, using String.Contains, which compares ordinally and
        ' therefore case-sensitively.
        If Not String.IsNullOrWhiteSpace(Me.Name) AndAlso
             Not akte.sAktenkurzbezeichnung.Contains(Me.Name) Then
            Return False
        End If
        If Me.Referate.Any AndAlso
            Not Me.Referate.Contains(akte.lReferat) Then
            Return False
        End If

        ' An entry "Alle" in the list disables the clerk test, even when other names are listed
        ' with it.
        If Aktensachbearbeiter.Any AndAlso
          Not Aktensachbearbeiter.Contains("Alle") AndAlso
          Not Aktensachbearbeiter.Contains(akte.sAktensachbearbeiter) Then
            Return False
        End If
        If Aktenkennzeichen.Any AndAlso
            Not Aktenkennzeichen.Contains(akte.sAktenArt) Then
            Return False
        End If


        ' The file passes if at least one of its info entries has a type contained in Akteninfos.
        If Akteninfos.Any AndAlso
            Not akte.clsInfoDatei.colInfoDatei.Any(Function(info) Akteninfos.Contains(info.lInfoTyp)) Then
            Return False
        End If

        ' The participant must appear among the file's participants. With
        ' AktenbeteiligterIstMandant set, at least one of the matching entries must also have the
        ' Mandant role.
        If Me.Aktenbeteiligter.HasValue Then
            Dim isBeteiligtCandidate =
                From b In akte.colAktenbeteiligte
                Where b.lAdressnummer = Me.Aktenbeteiligter.Value

            If isBeteiligtCandidate.Any Then
                If Not Me.AktenbeteiligterIstMandant OrElse
                     isBeteiligtCandidate.Any(Function(b) b.lBeteiligtenArt = stm.RABeteiligtenArt.Mandant) Then
                    ' weiter
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

        If Not String.IsNullOrWhiteSpace(SachstandKey) Then
            ' s. clsAktenDb.GetAktenSachstand für die Entstehung der Werte
            Dim brkPos = akte.clsInfoDatei.sBemerkung.IndexOf(vbTab)
            ' The key is the text before the first tab in the remark. For "Offen<Tab>Rest" it is
            ' "Offen", and the whole remark is used when there is no tab. The comparison ignores
            ' case.
            Dim sachstandText = If(brkPos >= 0, akte.clsInfoDatei.sBemerkung.Substring(0, brkPos), akte.clsInfoDatei.sBemerkung)
            If Not String.Equals(SachstandKey, sachstandText, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Kriterien für die Fokos durchchecken
    ''' </summary>
    ''' <param name="foko">wird in Teilen verändert (Buchungen entfernt)</param>
    ''' <returns></returns>
    Public Function Check(ByVal foko As Forderungskonto) As Boolean
        Dim intervall As Long

        ' Both Schuldnervertreter tests come first, followed by the currency tests. These only
        ' read master data, and no bookings are touched yet.
        If SchuldnervertreterAusschließlich AndAlso Not foko.Stammdaten.AnwaltVertrittSchuldner Then
            Return False
        End If

        If foko.Stammdaten.AnwaltVertrittSchuldner AndAlso Not SchuldnervertreterEinschließlich Then
            Return False
        End If

        If MitFremdwährungskonten = FremdwährungskontenFilter.Ohne AndAlso
            foko.Stammdaten.Fremdwährungskonto Then
            Return False
        End If
        If MitFremdwährungskonten = FremdwährungskontenFilter.Ausschließlich AndAlso
            Not foko.Stammdaten.Fremdwährungskonto Then
            Return False
        End If

        If TageAbVbBuchung > 0 Then
            Dim raiseFehler = False
            Dim vbBuchung = foko.GetLastVbBuchung(raiseFehler)
            If vbBuchung Is Nothing Then
                Return False
            End If
            ' The last Vb booking must be at least TageAbVbBuchung days old. With 30 configured, a
            ' booking 20 days ago gives 20 < 30, and the account is dropped.
            If (Today - vbBuchung.Buchungsdatum.Value).Days < TageAbVbBuchung Then
                Return False
            End If
            ' hier berücksichtigen wir die eventuelle Zahlungsbuchungen
            ' zwecks Abschlagszahlungen
            Dim zahlungsbuchung = foko.GetZahlungsbuchungNachBuchung(vbBuchung)
            If zahlungsbuchung IsNot Nothing Then
                ' A payment made no more than TageAbVbBuchung days after the Vb booking also
                ' rejects the account. With 30 configured, a payment 30 days later still rejects
                ' it, and one 31 days later does not.
                If (zahlungsbuchung.Buchungsdatum.Value - vbBuchung.Buchungsdatum.Value).Days <= TageAbVbBuchung Then
                    Return False
                End If
            End If
        End If


        If Me.Gläubiger.HasValue AndAlso
             Not foko.Stammdaten.Gläubiger.Any(Function(bet) bet.Adressnummer = Me.Gläubiger.Value) Then
            Return False
        End If
        If Me.Schuldner.HasValue AndAlso
             Not foko.Stammdaten.Schuldner.Any(Function(bet) bet.Adressnummer = Me.Schuldner.Value) Then
            Return False
        End If
        ' Searches creditors and debtors together for the address number.
        If Me.Fokobeteiligter.HasValue AndAlso
                Not foko.Stammdaten.Gläubiger.Concat(foko.Stammdaten.Schuldner).Any(Function(bet) bet.Adressnummer = Me.Fokobeteiligter.Value) Then
            Return False
        End If
        ' Without MitUnterkonten, any account whose number carries a sub-account is rejected.
        If Not MitUnterkonten AndAlso
             Not String.IsNullOrEmpty(foko.ZvAktennummer.Unterkonto) Then
            Return False
        End If

        ' intervall keeps its initial 0 if KontoOhneBuchungZeitraum matches none of the three
        ' branches. In that case the comparison below always rejects the account.
        If KontoOhneBuchungZeit > 0 Then
            Dim heute = Date.Today

            If KontoOhneBuchungZeitraum = ZeitraumOhneBuchungTyp.Tage Then
                intervall = DateDiff(DateInterval.Day, foko.LetztesBuchungsdatum, heute)
            ElseIf KontoOhneBuchungZeitraum = ZeitraumOhneBuchungTyp.Wochen Then
                ' Weeks are whole weeks counted by integer division. For example, 34 days gives 34
                ' \ 7 = 4.
                intervall = DateDiff(DateInterval.Day, foko.LetztesBuchungsdatum, heute) \ 7
            ElseIf KontoOhneBuchungZeitraum = ZeitraumOhneBuchungTyp.Monate Then
                ' DateDiff with Month counts calendar-month boundaries crossed, not elapsed 30-day
                ' periods.
                intervall = DateDiff(DateInterval.Month, foko.LetztesBuchungsdatum, heute)
            End If

            ' The account is kept only if the gap is strictly larger than the limit. With Wochen
            ' and a limit of 4, a gap of 34 days (4 weeks) is rejected, and 35 days (5 weeks) is
            ' kept.
            If intervall <= KontoOhneBuchungZeit Then
                Return False
            End If
        End If

        ' Booking removal and recalculation run last, so accounts rejected by an earlier test are
        ' never changed.
        foko = Me.FilterBuchungen(foko)
        If foko.Buchungen.Count = 0 AndAlso Not Me.KontoOhneBuchung Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Buchungen nach dem Buchungsfilter löschen.
    ''' </summary>
    ''' <param name="foko"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FilterBuchungen(foko As Forderungskonto) As Forderungskonto
        ' With Zeitoption Alle, the account is returned untouched, and no recalculation happens
        ' either.
        If Buchungsfilter.Zeitoption = DatumFilter.Zeitoptionen.Alle Then
            Return foko
        End If
        Dim i = 0
        ' The index advances only when a booking is kept. After RemoveAt, the next booking moves
        ' into position i and is checked next.
        While i < foko.Buchungen.Count
            ' A Hauptforderung booking without a date is always kept and never passed to
            ' Buchungsfilter.Check.
            If foko.Buchungen(i).Buchungsart = BuchungsartEnum.Hauptforderung Then
                If Not foko.Buchungen(i).Buchungsdatum.HasValue Then
                    i += 1
                    Continue While
                End If
            End If

            If Not Buchungsfilter.Check(foko.Buchungen(i).Buchungsdatum) Then
                ' Buchung entfernen
                foko.Buchungen.RemoveAt(i)
            Else
                ' Buchung behalten
                i += 1
            End If
        End While

        ' Abrechnen mit Berechnungsdatum
        Dim dummy = ""
        ' Balances are recalculated for the date that the filter derives from the account. The
        ' string passed as dummy is not read afterwards.
        Dim berechnungsdatum = Buchungsfilter.GetBerechnungsdatum(foko)
        foko.Recalc(FokoStatusEnum.FokoSaldenliste, berechnungsdatum, dummy, Nothing)

        Return foko
    End Function

End Class

Public Class FokoSaldenFilter
    Inherits FokoFilter

    ''' <summary>
    ''' Builds on the range lookup done by MyBase.New(True), then narrows it. Foreign-currency
    ''' accounts, accounts left without bookings and accounts with debtor representation are all
    ''' excluded. AkteVon comes from ersteAkte when one is given. BisHeute means FilterBuchungen
    ''' always trims bookings and recalculates.
    ''' </summary>
    Public Sub New(ersteAkte As Selvolio.ZV.Akten.Aktennummer)
        MyBase.New(True)
        MitFremdwährungskonten = FremdwährungskontenFilter.Ohne
        ' Kriterien initialisieren
        KontoOhneBuchung = False
        If ersteAkte IsNot Nothing Then
            AkteVon = New ZvAktennummer(ersteAkte)
        End If
        SchuldnervertreterEinschließlich = False
        SchuldnervertreterAusschließlich = False
        Buchungsfilter.Zeitoption = DatumFilter.Zeitoptionen.BisHeute
    End Sub

    ''' <summary>
    ''' sind sie noch gefuellt seit 2001 ??
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SaldierungAktenbezogen As Boolean

    Public Property ZusatzfeldExport As Selvolio.ZV.Core.Exportzusatzfelder
    <Obsolete("Use Selvolio.ZV.Core.AktennummernFormat (Selvolio.Zv.Definitions.dll)instead.", True)>
    Public Enum FormatAkte
        yynnnn
        nnnnyy
    End Enum
    Public Property FormatAkteExport As Selvolio.ZV.Core.AktennummernFormat
    <Obsolete("Use Selvolio.ZV.Core.Exportzusatzfeld (Selvolio.Zv.Definitions.dll)instead.", True)>
    Public Enum Zusatzfeld
        ohne
        Aktenkurzbezeichnung
        BetreffMandant
        BetreffGegner
        Kontozusatzbezeichung
        Sachstand
    End Enum
    Public Property EAkteAktualisieren As Boolean

End Class

Public Class SaldenResult
    ''' <summary>
    ''' Until it is set, the result reads EmptyCancel with a count of 0, so ToString gives
    ''' "EmptyCancel Count: 0".
    ''' </summary>
    Public Property Result As Selvolio.ZV.Core.FunctionResultType = Selvolio.ZV.Core.FunctionResultType.EmptyCancel
    Public Property FokoCount As Integer = 0
    Public Overrides Function ToString() As String
        Return $"{Result} Count: {FokoCount}"
    End Function
End Class

End Namespace
