' Holds a list of ClsFokoHfSatz entries and offers filtering, summing, resetting and three
' orderings over them. Each Sort overload builds one of three private IComparer classes and hands
' it to the base collection's StableSort. LästigkeitsComparer orders by effective interest rate,
' then Datum, then Betrag. FälligkeitsComparer orders by where Datum falls inside a cycle, and
' SollstellungsComparer does the same after moving a clone of each entry to its next due date.
' IstVerzinsungInZvaDarstellbar reports whether all interest-bearing entries share one interest
' setting, checked only when some entry still has an open amount.
Imports selvolio.math.Financial
Imports Selvolio.ZV.Settings

Public Class ColFokoHfSatz
    Inherits zv.Core.BaseCollection(Of ClsFokoHfSatz)

    ''' <summary>
    ''' Only read in this class: when True, Sort(referenzbuchung) leaves the order unchanged.
    ''' </summary>
    Public Property HfSortiert As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Recomputed on every read, because it calls HasEinheitlicheVerzinsung without caching the
    ''' result.
    ''' </summary>
    Public ReadOnly Property IstVerzinsungInZvaDarstellbar As Boolean
        Get
            Return HasEinheitlicheVerzinsung()
        End Get
    End Property


    ''' <summary>
    ''' Sets both amounts of every entry to 0 in place; the entries themselves stay in the
    ''' collection.
    ''' </summary>
    Public Sub ResetBeträge()
        For Each hf In Me
            hf.Betrag = 0
            hf.MbZinsbetrag = 0
        Next
    End Sub

    ''' <summary>
    ''' returns a copy of this without empty hf
    ''' </summary>
    <Obsolete("Use enumerable.where in conjunction with clsFokoHfSatz.Isempty", True)>
    Public Function RemoveEmptyHfs() As ColFokoHfSatz
        ' The Obsolete attribute has its error flag set, so any call fails to compile. An entry is
        ' kept when either amount is strictly above 0.004999999999999: Betrag 0.005 with
        ' MbZinsbetrag 0 is kept, while 0.004 with 0 is dropped.
        Dim coll As New ColFokoHfSatz
        For Each hf As ClsFokoHfSatz In Me
            If hf.Betrag > 0.004999999999999 OrElse hf.MbZinsbetrag > 0.004999999999999 Then
                coll.Add(hf)
            End If
        Next
        Return coll
    End Function

    Public Function GetOffeneZyklischeHf(d As Date, nullZulässig As Boolean) As ColFokoHfSatz
        ' Returns a new collection with the same entry objects for which
        ' IsOffeneZyklischeForderung(d, nullZulässig) is True, in their current order. An empty
        ' source gives an empty result.
        Dim coll As New ColFokoHfSatz
        For Each hf As ClsFokoHfSatz In Me
            If hf.IsOffeneZyklischeForderung(d, nullZulässig) Then
                coll.Add(hf)
            End If
        Next
        Return coll
    End Function

    Public Sub Sort(referenzbuchung As ClsFokoBuchung)
        ' Does nothing when HfSortiert is True. The Sonderzins table lookup uses the booking's
        ' Buchungsdatum, or today if it has none. referenzbuchung itself must not be Nothing,
        ' since its property is read.
        If Not HfSortiert Then
            Dim d As Date = Date.Today
            If referenzbuchung.Buchungsdatum.HasValue Then
                d = referenzbuchung.Buchungsdatum.Value
            End If
            Dim p As New LästigkeitsComparer(d)
            Me.StableSort(p)
        End If
    End Sub

    Public Sub Sort(hfzyklus As zv.Core.ZvTypes.HfZyklusType)
        ' Orders by the position of Datum inside the given cycle, not by the full date.
        Dim p As New FälligkeitsComparer(hfzyklus)
        Me.StableSort(p)
    End Sub

    Public Sub SortByNextDate(hfzyklus As zv.Core.ZvTypes.HfZyklusType)
        ' TALREVIK5-217
        Dim p As New SollstellungsComparer(hfzyklus)
        Me.StableSort(p)
    End Sub

    Public Function GetSumme() As Double
        ' Sums Betrag only; MbZinsbetrag is not included. An empty collection gives 0.
        Dim dRet As Double = 0
        For Each hf As ClsFokoHfSatz In Me
            dRet += hf.Betrag
        Next
        Return dRet
    End Function

    Private ReadOnly Property HasOffeneBetraege() As Boolean
        Get
            ' Uses the same threshold as the obsolete helpers. HasEinheitlicheVerzinsung relies on
            ' this property to return True early.
            Return Me.Any(Function(hf) hf.Betrag > 0.004999999999999 OrElse hf.MbZinsbetrag > 0.004999999999999)
        End Get
    End Property
    <Obsolete("Use linq in conjunction with clsFokoHfSatz.HasOffenenBetra", True)>
    Public Function AnzahlOffenerBeträge() As Integer
        ' Counts entries by the same threshold as HasOffeneBetraege. The Obsolete error flag means
        ' compiled code cannot call it.
        Dim anz As Integer = 0
        For Each hf As ClsFokoHfSatz In Me
            If hf.Betrag > 0.004999999999999 OrElse hf.MbZinsbetrag > 0.004999999999999 Then
                anz += 1
            End If
        Next
        Return anz
    End Function

    ''' <summary>
    ''' Denn meistens hat eine Forderung ja auch eine Verzinsung...
    ''' </summary>
    Private Function HasEinheitlicheVerzinsung() As Boolean
        ' With no open amounts there is nothing to compare, so the interest is treated as uniform.
        If Not HasOffeneBetraege Then Return True
        ' These flags record which Sonderzins rate kinds have appeared so far, so that a mix of
        ' kinds across entries can be detected.
        Dim isAirak As Boolean = False
        Dim isBasispunktvariabel As Boolean = False
        Dim isEUR3M As Boolean = False
        Dim isEUR6M As Boolean = False
        Dim isEUR12M As Boolean = False
        ' These three variables store the first rate seen in their group. The value 0 also means
        ' "not yet set", so a first rate of exactly 0 is replaced by the next one.
        Dim airakZins As Double = 0.0
        Dim eur6MZins As Double = 0.0
        Dim SatzZins As Double = 0.0
        Dim isDifferent As Boolean = False
        Dim isDifferentMBZins As Boolean = False
        ' Only entries with IsVerzinslich() take part. A flag set while handling one entry makes
        ' the next pass return False before anything else is checked.
        For Each hfSatz In Me.Where(Function(satz) satz.IsVerzinslich())
            If isDifferent Then Return False
            If isDifferentMBZins Then Return False
            ' An entry that is interest-bearing in general but not on today's date rules out a
            ' uniform setting.
            If Not hfSatz.IsVerzinslich(Date.Today) Then Return False
            Select Case hfSatz.Zinskennung
                Case zv.Core.Zinsart.Satzzins
                    ' All Satzzins entries must share the rate from ZvUtils.GetHfZinssatz. A
                    ' mismatch sets isDifferentMBZins.
                    If airakZins = 0 Then
                        airakZins = zv.Core.ZvUtils.GetHfZinssatz(hfSatz, False)
                    Else
                        If airakZins <> zv.Core.ZvUtils.GetHfZinssatz(hfSatz, False) Then
                            isDifferentMBZins = True
                        End If
                    End If
                Case zv.Core.Zinsart.Sonderzins
                    ' Any Sonderzins rate that differs from the first one sets isDifferent. The
                    ' kind branch below then reassigns isDifferent from the kind flags. Example:
                    ' rates 5 then 9 set isDifferent to True on 9, and it stays True because
                    ' isAirak is set. Rates 5 then 5 leave it False.
                    If SatzZins = 0 Then
                        SatzZins = hfSatz.Zinssatz
                    End If
                    If hfSatz.Zinssatz <> SatzZins Then
                        isDifferent = True
                    End If
                    ' Rates 5, 9, 8 and 2.5 each mark their own kind. Any other rate marks
                    ' isBasispunktvariabel and must also equal the first such rate, stored in
                    ' eur6MZins.
                    If hfSatz.Zinssatz = 5 Then
                        isAirak = True
                        isDifferent = isEUR3M OrElse isEUR12M OrElse isEUR6M OrElse isBasispunktvariabel
                    ElseIf hfSatz.Zinssatz = 9 Then
                        isEUR3M = True
                        isDifferent = isEUR12M OrElse isAirak OrElse isEUR6M OrElse isBasispunktvariabel
                    ElseIf hfSatz.Zinssatz = 8 Then
                        isEUR12M = True
                        isDifferent = isEUR3M OrElse isAirak OrElse isEUR6M OrElse isBasispunktvariabel
                    ElseIf hfSatz.Zinssatz = 2.5 Then
                        isEUR6M = True
                        isDifferent = isEUR3M OrElse isEUR12M OrElse isAirak OrElse isBasispunktvariabel
                    Else
                        isBasispunktvariabel = True
                        If eur6MZins = 0 Then
                            eur6MZins = hfSatz.Zinssatz
                        End If
                        isDifferent = eur6MZins <> hfSatz.Zinssatz OrElse isEUR3M OrElse isEUR12M OrElse isEUR6M OrElse isAirak
                    End If
                ' Any other Zinskennung, for example Verzugszins or Monatszins, means the interest
                ' is reported as not uniform.
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' sorts hf by their proximity to their respective value date. 
    ''' 
    ''' Senkt die "Lästigkeit", zB. durch Sortierung absteigend nach Basispunkt:
    ''' Sonderzins = Basispunkt vs Satzzins 
    ''' TALREVIK-3637 Kriterien: 1. Lästigkeit (zB. Sonderzins ja/nein), 
    ''' 2. Wert (Zinssatz bzw. Zinssatz aufgrund Sonderzinstabelle) , 
    ''' 3. Fälligkeit, 
    ''' 4. Restbetrag
    ''' </summary>
    ''' <remarks>
    ''' Logik-Sprung "3600 Git Verzinsung > 0" in frmSachstand_ra3XZV_GZ16A_WE.ra3XZV_GZ16A_WE_Load 
    ''' bedeutet aber für 3090, dass auch defaultverzinsliche Satzverzinsliche zusammengefasst werden: 
    ''' "Satzzinsverzinsliche mit default-Verzinsung werden als Satzverzinsliche behandelt. 
    ''' 3090 verzinst nur eine Forderungsart in einer ZV." 
    ''' </remarks>
    Private Class LästigkeitsComparer
        Implements IComparer(Of ClsFokoHfSatz)

        ''' <summary>
        ''' Supplies the Zinstabelle used for Sonderzins and Verzugszins entries.
        ''' </summary>
        Private ReadOnly _config As zv.Core.Configuration = zv.Core.Configuration.Instance
        ''' <summary>
        ''' Fixed per comparer, so every comparison in one sort picks the table entry for the same
        ''' date.
        ''' </summary>
        Private ReadOnly _referenzdatum As Date

        ''' <summary>
        ''' Read from the ZV settings once per comparer, on first use, and only when a Monatszins
        ''' entry is compared.
        ''' </summary>
        Private _isBankenmethode As New Lazy(Of Boolean)(Function() Factory.LibFactory.GetZvSettings().Values.FokoZinsenBankenmethode)
        Private ReadOnly Property IsBankenmethode As Boolean
            Get
                Return _isBankenmethode.Value
            End Get
        End Property


        Public Sub New(referenzdatum As Date)
            _referenzdatum = referenzdatum
        End Sub

        Private Function FindSonderzinseintragIndex(testDate As Date, sonderzinsTabelle As IList(Of SonderzinsEintrag)) As Integer
            ' Returns -1 only for an empty table. Otherwise it scans from the end for the highest
            ' index whose ErsterTag is before testDate plus one day, so an entry starting on
            ' testDate itself qualifies. If none qualifies it returns 0, not -1. Example: entries
            ' starting on days D1 < D2 give 1 for testDate D2 and 0 for a testDate before D1.
            If sonderzinsTabelle.Count = 0 Then
                Return -1
            End If

            Dim checkDate As Date = testDate.AddDays(1)
            For idx = sonderzinsTabelle.Count - 1 To 0 Step -1
                If sonderzinsTabelle.Item(idx).ErsterTag < checkDate Then
                    Return idx
                End If
            Next
            Return 0
        End Function

        Private Function GetZinssatz(hf As ClsFokoHfSatz) As Double
            ' Turns rates of different kinds into one number that can be compared.
            Dim zinssatz As Double = hf.Zinssatz
            Select Case hf.Zinskennung
                Case zv.Core.Zinsart.Sonderzins, zv.Core.Zinsart.Verzugszins
                    ' Für Forderungen mit Sondertabelle: ggf. aktuellen Zinssatz aus der Sondertabelle ermitteln
                    Dim zinsTabelle = _config.GetZinstabelle(hf.Zinskennung)
                    Dim testIdx = FindSonderzinseintragIndex(_referenzdatum, zinsTabelle)
                    If testIdx > -1 Then
                        zinssatz += zinsTabelle.Item(testIdx).Zinssatz
                    End If
                    zinssatz = Math.Min(zinssatz, hf.Maximalzins)
                    zinssatz = Math.Max(zinssatz, hf.Mindestzins)
                Case zv.Core.Zinsart.Monatszins
                    ' Monatszins is multiplied by 36 or 36.5, depending on
                    ' FokoZinsenBankenmethode. A monthly rate of 0.5 gives 18 or 18.25.
                    If IsBankenmethode Then
                        zinssatz = zinssatz * 36
                    Else
                        zinssatz = zinssatz * 36.5
                    End If
                Case zv.Core.Zinsart.Jahreszins
                    ' Jahreszins is multiplied by 12. Any other kind, Satzzins included, keeps its
                    ' raw Zinssatz.
                    zinssatz = zinssatz * 12
            End Select
            Return zinssatz
        End Function

        Public Function Compare(x As ClsFokoHfSatz, y As ClsFokoHfSatz) As Integer Implements IComparer(Of ClsFokoHfSatz).Compare
            ' Nothing sorts before any entry, and two Nothing values compare as equal.
            If x Is Nothing AndAlso y Is Nothing Then
                Return 0
            ElseIf x Is Nothing AndAlso y IsNot Nothing Then
                Return -1
            ElseIf x IsNot Nothing AndAlso y Is Nothing Then
                Return 1
            End If

            ' Both rates, table lookup included, are recomputed on every comparison.
            Dim zinssatzX As Double = GetZinssatz(x)
            Dim zinssatzY As Double = GetZinssatz(y)

            ' zinssatz: X kleiner Y dann hat X die höhere Lästigkeit
            If zinssatzX < zinssatzY Then
                ' The higher effective rate sorts first: x at 3 and y at 5 returns 1, which puts y
                ' ahead.
                Return 1
            ElseIf zinssatzX > zinssatzY Then
                Return -1
            End If

            ' bei gleichem Zinssaz entscheidet das Datum
            If zinssatzX = zinssatzY Then
                ' Equal rates fall back to SystemExtensions.CompareTo on Datum. If that ties too,
                ' Betrag is compared ascending, so the smaller remaining amount comes first.
                Dim result As Integer = zv.Core.SystemExtensions.CompareTo(x.Datum, y.Datum)
                If result <> 0 Then
                    Return result
                End If

                ' und zuletzt der Restbetrag
                If x.Betrag < y.Betrag Then
                    Return -1
                ElseIf x.Betrag > y.Betrag Then
                    Return 1
                End If
            End If

            Return 0 ' beides gleich alt
        End Function
    End Class


    Private Class FälligkeitsComparer
        Implements IComparer(Of ClsFokoHfSatz)

        ''' <summary>
        ''' Decides which part of Datum forms the sort key.
        ''' </summary>
        Private ReadOnly _hfZyklus As zv.Core.ZvTypes.HfZyklusType

        Public Sub New(hfzyklus As zv.Core.ZvTypes.HfZyklusType)
            _hfZyklus = hfzyklus
        End Sub

        Public Function Compare(x As ClsFokoHfSatz, y As ClsFokoHfSatz) As Integer Implements IComparer(Of ClsFokoHfSatz).Compare
            ' Entries without Datum keep key 0, so they sort before dated entries with positive
            ' keys. The daily and weekly cycles compare DayOfWeek, where Sunday is 0.
            Dim dayX As Integer = 0
            Dim dayY As Integer = 0

            Select Case _hfZyklus
                Case zv.Core.ZvTypes.HfZyklusType.täglich,
                        zv.Core.ZvTypes.HfZyklusType.wöchentlich

                    If x.Datum IsNot Nothing Then dayX = CInt(CDate(x.Datum).DayOfWeek)
                    If y.Datum IsNot Nothing Then dayY = CInt(CDate(y.Datum).DayOfWeek)

                Case zv.Core.ZvTypes.HfZyklusType.monatlich

                    ' Werktag is used only when both entries have it above 0; otherwise each
                    ' entry's day of month is used.
                    If x.Werktag > 0 AndAlso y.Werktag > 0 Then
                        dayX = CInt(x.Werktag)
                        dayY = CInt(y.Werktag)
                    Else
                        If x.Datum IsNot Nothing Then dayX = CDate(x.Datum).Day
                        If y.Datum IsNot Nothing Then dayY = CDate(y.Datum).Day
                    End If

                Case zv.Core.ZvTypes.HfZyklusType.vierteljährlich

                    ' Month Mod 3 plus 1 gives 1 for months 3, 6, 9 and 12, 2 for months 1, 4, 7
                    ' and 10, and 3 for months 2, 5, 8 and 11. Only a tie on this key falls
                    ' through to Werktag or the day of month.
                    If x.Datum IsNot Nothing Then dayX = (CDate(x.Datum).Month Mod 3) + 1
                    If y.Datum IsNot Nothing Then dayY = (CDate(y.Datum).Month Mod 3) + 1

                    If dayX = dayY Then

                        If x.Werktag > 0 AndAlso y.Werktag > 0 Then
                            dayX = CInt(x.Werktag)
                            dayY = CInt(y.Werktag)
                        Else
                            If x.Datum IsNot Nothing Then dayX = CDate(x.Datum).Day
                            If y.Datum IsNot Nothing Then dayY = CDate(y.Datum).Day
                        End If

                    End If

                Case zv.Core.ZvTypes.HfZyklusType.halbjährlich

                    ' Month Mod 6 plus 1 gives 1 for months 6 and 12, rising to 6 for months 5 and
                    ' 11. Ties fall through in the same way as in the quarterly case.
                    If x.Datum IsNot Nothing Then dayX = (CDate(x.Datum).Month Mod 6) + 1
                    If y.Datum IsNot Nothing Then dayY = (CDate(y.Datum).Month Mod 6) + 1

                    If dayX = dayY Then

                        If x.Werktag > 0 AndAlso y.Werktag > 0 Then
                            dayX = CInt(x.Werktag)
                            dayY = CInt(y.Werktag)
                        Else
                            If x.Datum IsNot Nothing Then dayX = CDate(x.Datum).Day
                            If y.Datum IsNot Nothing Then dayY = CDate(y.Datum).Day
                        End If

                    End If

                Case zv.Core.ZvTypes.HfZyklusType.jährlich

                    ' The yearly cycle compares DayOfYear, a value from 1 to 366.
                    If x.Datum IsNot Nothing Then dayX = CDate(x.Datum).DayOfYear
                    If y.Datum IsNot Nothing Then dayY = CDate(y.Datum).DayOfYear

            End Select
            ' A cycle value not listed above leaves both keys at 0, so the entries compare as
            ' equal.
            Return dayX.CompareTo(dayY)
        End Function

    End Class


    ''' <summary>
    ''' TALREVIK5-217
    ''' Folgesollstellungen müssen immer erst nach den Ursprungs-HF kommen.
    ''' Dazu wird hier wird als Sortierkriterium der kalenderarithmetisch nächste 
    ''' Fälligkeitstermin ermittelt, also incrementLfdHfSollstellung(hf.Fälligkeit).
    ''' </summary>
    ''' <remarks>
    ''' Die Werktagsreglung bleibt bei aus, als Objektzustand bei Eintritt.
    ''' In AnalysisBearbeitungsstand.GetLustigkeit bitte aufpassen, dort wird mit NeueLeseHF vorher ganz offensichtlich 
    ''' Werktagsregelung eingeschaltet. 
    ''' </remarks>
    Private Class SollstellungsComparer
        Implements IComparer(Of ClsFokoHfSatz)

        ''' <summary>
        ''' Selects both the date advance step and the key computation.
        ''' </summary>
        Private ReadOnly _hfZyklus As zv.Core.ZvTypes.HfZyklusType

        Public Sub New(hfzyklus As zv.Core.ZvTypes.HfZyklusType)
            _hfZyklus = hfzyklus
        End Sub

        Public Function Compare(hf1 As ClsFokoHfSatz, hf2 As ClsFokoHfSatz) As Integer Implements IComparer(Of ClsFokoHfSatz).Compare
            Dim day1 As Integer = 0
            Dim day2 As Integer = 0

            ' Datum is reassigned on these clones, not on hf1 and hf2.
            Dim x1 As ClsFokoHfSatz = CType(hf1.Clone, ClsFokoHfSatz)
            Dim x2 As ClsFokoHfSatz = CType(hf2.Clone, ClsFokoHfSatz)

            ' For the monthly to yearly cycles, Datum becomes the next due date from DateUtils. It
            ' is computed from the full-year form of Datum, Werktag and LfdHfSollstellung with
            ' incrementLfdHfSollstellung. These cases convert Datum with CDate and no Nothing
            ' check, so both entries need a Datum.
            Select Case _hfZyklus
                Case zv.Core.ZvTypes.HfZyklusType.monatlich
                    Dim t1 = zv.Core.DateUtils.GetFullYear(CDate(x1.Datum))
                    Dim u1 = CDate(zv.Core.DateUtils.GetNextDateMonthly(t1, x1.Werktag, x1.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    Dim t2 = zv.Core.DateUtils.GetFullYear(CDate(x2.Datum))
                    Dim u2 = CDate(zv.Core.DateUtils.GetNextDateMonthly(t2, x2.Werktag, x2.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    x1.Datum = u1
                    x2.Datum = u2

                Case zv.Core.ZvTypes.HfZyklusType.vierteljährlich
                    Dim t1 = zv.Core.DateUtils.GetFullYear(CDate(x1.Datum))
                    Dim u1 = CDate(zv.Core.DateUtils.GetNextDateQuarter(t1, x1.Werktag, x1.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    Dim t2 = zv.Core.DateUtils.GetFullYear(CDate(x2.Datum))
                    Dim u2 = CDate(zv.Core.DateUtils.GetNextDateQuarter(t2, x2.Werktag, x2.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    x1.Datum = u1
                    x2.Datum = u2

                Case zv.Core.ZvTypes.HfZyklusType.halbjährlich
                    Dim t1 = zv.Core.DateUtils.GetFullYear(CDate(x1.Datum))
                    Dim u1 = CDate(zv.Core.DateUtils.GetNextDateHalfYearly(t1, x1.Werktag, x1.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    Dim t2 = zv.Core.DateUtils.GetFullYear(CDate(x2.Datum))
                    Dim u2 = CDate(zv.Core.DateUtils.GetNextDateHalfYearly(t2, x2.Werktag, x2.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    x1.Datum = u1
                    x2.Datum = u2

                Case zv.Core.ZvTypes.HfZyklusType.jährlich
                    Dim t1 = zv.Core.DateUtils.GetFullYear(CDate(x1.Datum))
                    Dim u1 = CDate(zv.Core.DateUtils.GetNextDateYearly(t1, x1.Werktag, x1.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    Dim t2 = zv.Core.DateUtils.GetFullYear(CDate(x2.Datum))
                    Dim u2 = CDate(zv.Core.DateUtils.GetNextDateYearly(t2, x2.Werktag, x2.LfdHfSollstellung, zv.Core.DateUtils.GetNextDateEnum.incrementLfdHfSollstellung, DateInterval.Month))
                    x1.Datum = u1
                    x2.Datum = u2

                ' Daily and weekly cycles keep Datum unchanged.
                Case zv.Core.ZvTypes.HfZyklusType.täglich, zv.Core.ZvTypes.HfZyklusType.wöchentlich
            End Select
            ' The key is built here exactly as in FälligkeitsComparer, but from the advanced
            ' dates.
            Select Case _hfZyklus

                Case zv.Core.ZvTypes.HfZyklusType.täglich,
                        zv.Core.ZvTypes.HfZyklusType.wöchentlich
                    If x1.Datum IsNot Nothing Then day1 = CInt(CDate(x1.Datum).DayOfWeek)
                    If x2.Datum IsNot Nothing Then day2 = CInt(CDate(x2.Datum).DayOfWeek)

                Case zv.Core.ZvTypes.HfZyklusType.monatlich
                    If x1.Werktag > 0 AndAlso x2.Werktag > 0 Then
                        day1 = CInt(x1.Werktag)
                        day2 = CInt(x2.Werktag)
                    Else
                        If x1.Datum IsNot Nothing Then day1 = CDate(x1.Datum).Day
                        If x2.Datum IsNot Nothing Then day2 = CDate(x2.Datum).Day
                    End If

                Case zv.Core.ZvTypes.HfZyklusType.vierteljährlich
                    If x1.Datum IsNot Nothing Then day1 = (CDate(x1.Datum).Month Mod 3) + 1
                    If x2.Datum IsNot Nothing Then day2 = (CDate(x2.Datum).Month Mod 3) + 1
                    If day1 = day2 Then

                        If x1.Werktag > 0 AndAlso x2.Werktag > 0 Then
                            day1 = CInt(x1.Werktag)
                            day2 = CInt(x2.Werktag)
                        Else
                            If x1.Datum IsNot Nothing Then day1 = CDate(x1.Datum).Day
                            If x2.Datum IsNot Nothing Then day2 = CDate(x2.Datum).Day
                        End If

                    End If

                Case zv.Core.ZvTypes.HfZyklusType.halbjährlich
                    If x1.Datum IsNot Nothing Then day1 = (CDate(x1.Datum).Month Mod 6) + 1
                    If x2.Datum IsNot Nothing Then day2 = (CDate(x2.Datum).Month Mod 6) + 1
                    If day1 = day2 Then

                        If x1.Werktag > 0 AndAlso x2.Werktag > 0 Then
                            day1 = CInt(x1.Werktag)
                            day2 = CInt(x2.Werktag)
                        Else
                            If x1.Datum IsNot Nothing Then day1 = CDate(x1.Datum).Day
                            If x2.Datum IsNot Nothing Then day2 = CDate(x2.Datum).Day
                        End If

                    End If

                Case zv.Core.ZvTypes.HfZyklusType.jährlich
                    If x1.Datum IsNot Nothing Then day1 = CDate(x1.Datum).DayOfYear
                    If x2.Datum IsNot Nothing Then day2 = CDate(x2.Datum).DayOfYear

            End Select
            ' Missing dates and unlisted cycles give key 0, as in FälligkeitsComparer.
            Return day1.CompareTo(day2)
        End Function

    End Class


End Class
