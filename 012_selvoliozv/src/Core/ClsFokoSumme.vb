' Holds the totals of one claim account: open, initial and waived amounts for main claims,
' main-claim interest, cost interest, and costs with and without interest, plus per-day interest,
' payment totals and the Mb and Vb flags and dates. The read-only properties derive costs and paid
' amounts from these fields. They stay right only while the open, initial and waived sums are kept
' in step. DoErlass moves every open amount to the waived side, which leaves the paid figures as
' they were. Clear resets every settable property before the sums are filled again.
Namespace Core
    ''' <summary>
    ''' The running sums of a claim account, filled by Recalc. Paid amounts are the initial
    ''' amounts less what is still open and what was waived.
    ''' </summary>
    Public Class ClsFokoSumme
        Public Property Gesamtforderung As Double
        Public Property AnzahlHauptforderungen As Integer
        Public Property SummeHauptforderungen As Double
        Public Property SummeHauptforderungAnfangswert As Double
        Public Property SummeHauptforderungszinsen As Double
        Public Property SummeHauptforderungszinsenAnfangswert As Double
        Public Property SummeHauptforderungszinsenProTag As Double
        Public Property SummeKostenzinsen As Double
        Public Property SummeKostenzinsenAnfangswert As Double
        Public Property SummeKostenzinsenProTag As Double
        Public Property KostenzinsenGetilgt As Double
        Public Property SummeVerzinslicheKosten As Double
        Public Property SummeVerzinslicheKostenAnfangswert As Double
        Public Property SummeUnverzinslicheKosten As Double
        Public Property SummeUnverzinslicheKostenAnfangswert As Double
        Public Property SummeNebenforderungen As Double
        Public Property SummeRaKosten As Double
        Public Property SummeZahlungen As Double
        Public Property SummeMbZinsen As Double
        Public Property SummeZahlungMbBisVb As Double
        Public Property SummeErlassenerHf As Double
        Public Property SummeErlassenerHfZinsen As Double
        Public Property SummeErlassenerKostenzinsen As Double
        Public Property SummeErlassenerVerzinslicherKosten As Double
        Public Property SummeErlassenerUnverzinslicherKosten As Double
        Public Property StreitwertMahnbescheid As Double
        Public Property MbAuslagen As Double
        Public Property MbGebucht As Boolean
        Public Property MbGebuchtAm As Date?
        Public Property MbErhöht As Boolean
        Public Property MbGebührNachRvg As Boolean
        Public Property VbGebucht As Boolean
        Public Property VbGebuchtAm As Date?
        Public Property VbZahlungAm As Date?

        ''' <summary>
        ''' Open costs of both kinds. It has no setter, so Clear skips it, and it always follows the
        ''' two fields it adds.
        ''' </summary>
        Public ReadOnly Property SummeKosten As Double
            Get
                Return SummeVerzinslicheKosten + SummeUnverzinslicheKosten
            End Get
        End Property

        Public ReadOnly Property SummeKostenAnfangswert As Double
            Get
                Return SummeVerzinslicheKostenAnfangswert + SummeUnverzinslicheKostenAnfangswert
            End Get
        End Property

        Public ReadOnly Property SummeErlassenerKosten As Double
            Get
                Return SummeErlassenerVerzinslicherKosten + SummeErlassenerUnverzinslicherKosten
            End Get
        End Property

        ''' <summary>
        ''' Paid is derived, not stored: initial minus open minus waived. Example: initial 1000,
        ''' open 300 and waived 200 give 500 paid. The result is not clamped, so it turns negative
        ''' when open plus waived exceed the initial amount.
        ''' </summary>
        Public ReadOnly Property SummeHauptforderungenGezahlt As Double
            Get
                Return SummeHauptforderungAnfangswert - SummeHauptforderungen - SummeErlassenerHf
            End Get
        End Property

        Public ReadOnly Property SummeHauptforderungszinsenGezahlt As Double
            Get
                Return SummeHauptforderungszinsenAnfangswert - SummeHauptforderungszinsen - SummeErlassenerHfZinsen
            End Get
        End Property

        Public ReadOnly Property SummeKostenzinsenGezahlt As Double
            Get
                Return SummeKostenzinsenAnfangswert - SummeKostenzinsen - SummeErlassenerKostenzinsen
            End Get
        End Property

        Public ReadOnly Property SummeVerzinslicheKostenGezahlt As Double
            Get
                Return SummeVerzinslicheKostenAnfangswert - SummeVerzinslicheKosten - SummeErlassenerVerzinslicherKosten
            End Get
        End Property

        Public ReadOnly Property SummeUnverzinslicheKostenGezahlt As Double
            Get
                Return SummeUnverzinslicheKostenAnfangswert - SummeUnverzinslicheKosten - SummeErlassenerUnverzinslicherKosten
            End Get
        End Property

        ''' <summary>
        ''' Adds the two paid cost figures, each already derived as initial less open less waived.
        ''' </summary>
        Public ReadOnly Property SummeKostenGezahlt As Double
            Get
                Return SummeVerzinslicheKostenGezahlt + SummeUnverzinslicheKostenGezahlt
            End Get
        End Property

        ''' <summary>
        ''' Waives all that is still open: the open amounts move to the waived sums.
        ''' </summary>
        Public Sub DoErlass()
            ' The waived sums grow before the open sums are zeroed; in the reverse order the added
            ' amounts would be 0. A second call adds nothing, because the open sums are then 0.
            ' Paid figures do not move: with initial 1000 and open 300, waived rises by 300 and
            ' open falls by 300.
            SummeErlassenerHf += SummeHauptforderungen
            SummeErlassenerHfZinsen += SummeHauptforderungszinsen
            SummeErlassenerKostenzinsen += SummeKostenzinsen
            SummeErlassenerVerzinslicherKosten += SummeVerzinslicheKosten
            SummeErlassenerUnverzinslicherKosten += SummeUnverzinslicheKosten
            SummeHauptforderungen = 0
            SummeHauptforderungszinsen = 0
            SummeKostenzinsen = 0
            SummeVerzinslicheKosten = 0
            SummeUnverzinslicheKosten = 0
        End Sub

        ''' <summary>
        ''' Back to the state of a new account, before a recalculation.
        ''' </summary>
        Public Sub Clear()
            ' Uses reflection over the public properties and resets only writable ones, so the
            ' derived read-only sums are left alone.
            For Each p In GetType(ClsFokoSumme).GetProperties()
                ' Non-nullable value types get their default from Activator.CreateInstance (0,
                ' False, Date.MinValue). Nullable types such as the Date? fields get Nothing, as
                ' would any reference type.
                If p.CanWrite Then p.SetValue(Me, If(p.PropertyType.IsValueType AndAlso Nullable.GetUnderlyingType(p.PropertyType) Is Nothing, Activator.CreateInstance(p.PropertyType), Nothing))
            Next
        End Sub
    End Class
End Namespace
