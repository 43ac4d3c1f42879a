' Aggregates balance-list figures for one enforcement file number by summing the entries of its
' receivable accounts. An instance starts either from a single account number, which then stands
' for itself and is the only account, or as a copy of an existing entry filed under a new file
' number. That copy reuses Merge on a zero-valued instance, so both paths go through the same
' summing rules. Merge adds every amount and the booking count, appends the other entry's
' accounts, keeps the latest booking date with its text, and fills descriptive texts only while
' they are still blank.
Imports selvolio.zv.Akten

Namespace Salden
	Public Class SaldenlisteEntry

#Region "Contructors"
		''' <summary>
		''' Copies the three descriptive values directly and lets Merge take over everything else.
		''' Because the new instance still holds zeros, empty texts and no date, Merge ends up
		''' copying amounts, accounts, the last booking and the texts one to one. LaufendeNummer,
		''' IsAkteAbgelegt and ZahlungenLetztesJahr are neither copied here nor touched by Merge.
		''' </summary>
		Public Sub New(zvAktennummer As ZvAktennummer, entry As SaldenlisteEntry)
			If zvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(zvAktennummer))
			If entry Is Nothing Then Throw New ArgumentNullException(NameOf(entry))
			_ZvAktennummer = zvAktennummer
			Aktenart = entry.Aktenart
			Aktenkurzbezeichnung = entry.Aktenkurzbezeichnung
			Referat = entry.Referat

			Merge(entry)
		End Sub

		''' <summary>
		''' Starts with exactly one account and all amounts at zero; Aktenart, Referat and the texts
		''' stay unset until they are assigned or filled by Merge.
		''' </summary>
		Public Sub New(zvAktennummer As ZvAktennummer, foko As ZvAktennummer)
			If zvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(zvAktennummer))
			If foko Is Nothing Then Throw New ArgumentNullException(NameOf(foko))
			_ZvAktennummer = zvAktennummer
			_forderungskonten.Add(foko)
		End Sub


		Public Sub New(foko As ZvAktennummer)
			' The account number serves as its own file number, for an entry that covers a single
			' account.
			Me.New(foko, foko)
		End Sub

#End Region


#Region "Public Methods"
		Public Sub Merge(other As SaldenlisteEntry)
			If other Is Nothing Then Throw New ArgumentNullException(NameOf(other))

			' Accounts are appended without removing duplicates, so merging the same entry twice
			' counts its accounts twice in AnzahlKonten.
			_forderungskonten.AddRange(other.Forderungskonten)
			AnzahlBuchungen += other.AnzahlBuchungen

			' nur wenn das Buchungsdatum des anderen größer als das akutell gespeicherte ist!
			If (Not LetztesBuchungsDatum.HasValue OrElse LetztesBuchungsDatum < other.LetztesBuchungsDatum) Then
				LetztesBuchungsDatum = other.LetztesBuchungsDatum
				LetzterBuchungsText = other.LetzterBuchungsText
			End If

			' Every amount is summed, so merging an entry with Gesamtforderung 100 into one with
			' 250 gives 350; no total is recomputed from its parts.
			Gesamtforderung += other.Gesamtforderung
			Zahlungen += other.Zahlungen
			RAKosten += other.RAKosten
			AnfaenglicheHauptforderungen += other.AnfaenglicheHauptforderungen
			AnfaenglicheHauptforderungszinsen += other.AnfaenglicheHauptforderungszinsen
			AnfaenglicheKostenzinsen += other.AnfaenglicheKostenzinsen
			AnfaenglicheGesamtkosten += other.AnfaenglicheGesamtkosten
			AnfaenglicheUnverzinslicheKosten += other.AnfaenglicheUnverzinslicheKosten
			AnfaenglicheVerzinslicheKosten += other.AnfaenglicheVerzinslicheKosten
			GezahlteHauptforderungen += other.GezahlteHauptforderungen
			GezahlteHauptforderungszinsen += other.GezahlteHauptforderungszinsen
			GezahlteKostenzinsen += other.GezahlteKostenzinsen
			GezahlteGesamtkosten += other.GezahlteGesamtkosten
			GezahlteUnverzinslicheKosten += other.GezahlteUnverzinslicheKosten
			GezahlteVerzinslicheKosten += other.GezahlteVerzinslicheKosten
			ErlasseneHauptforderungen += other.ErlasseneHauptforderungen
			ErlasseneHauptforderungszinsen += other.ErlasseneHauptforderungszinsen
			OffeneHauptforderungen += other.OffeneHauptforderungen
			OffeneHauptforderungszinsen += other.OffeneHauptforderungszinsen
			OffeneKostenzinsen += other.OffeneKostenzinsen
			OffeneGesamtkosten += other.OffeneGesamtkosten
			OffeneUnverzinslicheKosten += other.OffeneUnverzinslicheKosten
			OffeneVerzinslicheKosten += other.OffeneVerzinslicheKosten

			' Descriptive texts follow first-non-blank-wins: a value already set is never
			' overwritten, and only null, empty or whitespace-only values are filled.
			If (String.IsNullOrWhiteSpace(Aktenlangbezeichnung)) Then
				Aktenlangbezeichnung = other.Aktenlangbezeichnung
			End If
			If (String.IsNullOrWhiteSpace(BetreffMandant)) Then
				BetreffMandant = other.BetreffMandant
			End If
			If (String.IsNullOrWhiteSpace(BetreffGegner)) Then
				BetreffGegner = other.BetreffGegner
			End If
			If (String.IsNullOrWhiteSpace(Kontozusatzbezeichnung)) Then
				Kontozusatzbezeichnung = other.Kontozusatzbezeichnung
			End If
			If (String.IsNullOrWhiteSpace(Me.Sachstand)) Then
				Me.Sachstand = other.Sachstand
			End If

		End Sub
#End Region

#Region "Properties"
		Public ReadOnly Property ZvAktennummer As ZvAktennummer

		''' <summary>
		''' Backing list for Forderungskonten and AnzahlKonten; only the constructors and Merge add
		''' to it, and nothing removes from it.
		''' </summary>
		Private ReadOnly _forderungskonten As New List(Of ZvAktennummer)
		Public ReadOnly Property Forderungskonten As IEnumerable(Of ZvAktennummer)
			Get
				Return _forderungskonten
			End Get
		End Property


		Public Property LaufendeNummer As Integer
		Public Property Aktenart As String
		Public Property Referat As Integer
		Public Property Aktenkurzbezeichnung As String
		Public Property AnzahlBuchungen As Integer
		Public Property LetztesBuchungsDatum As Date?
		Public Property LetzterBuchungsText As String

		Public Property Gesamtforderung As Double
		Public Property Zahlungen As Double
		Public Property RAKosten As Double


		Public Property IsAkteAbgelegt As Boolean
		Public Property AnfaenglicheHauptforderungen As Double
		Public Property AnfaenglicheHauptforderungszinsen As Double
		Public Property AnfaenglicheKostenzinsen As Double
		Public Property AnfaenglicheGesamtkosten As Double
		Public Property AnfaenglicheUnverzinslicheKosten As Double
		Public Property AnfaenglicheVerzinslicheKosten As Double
		Public Property GezahlteHauptforderungen As Double
		Public Property GezahlteHauptforderungszinsen As Double
		Public Property GezahlteKostenzinsen As Double
		Public Property GezahlteGesamtkosten As Double
		Public Property GezahlteUnverzinslicheKosten As Double
		Public Property GezahlteVerzinslicheKosten As Double
		Public Property ErlasseneHauptforderungen As Double
		Public Property ErlasseneHauptforderungszinsen As Double
		Public Property OffeneHauptforderungen As Double
		Public Property OffeneHauptforderungszinsen As Double
		Public Property OffeneKostenzinsen As Double
		Public Property OffeneGesamtkosten As Double
		Public Property OffeneUnverzinslicheKosten As Double
		Public Property OffeneVerzinslicheKosten As Double
		Public Property ZahlungenLetztesJahr As Double


		Public Property Aktenlangbezeichnung As String
		Public Property BetreffMandant As String
		Public Property BetreffGegner As String
		Public Property Kontozusatzbezeichnung As String
		Public Property Sachstand As String

		''' <summary>
		''' Counts list entries, including duplicates, not distinct account numbers.
		''' </summary>
		Public ReadOnly Property AnzahlKonten As Integer
			Get
				Return _forderungskonten.Count
			End Get
		End Property

#End Region

	End Class
End Namespace
