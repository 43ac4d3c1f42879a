' Holds the state of one Forderungskonto: its master data, its bookings, the HF-set collections
' split by period, a sum object and many display switches that other parts of the partial class
' read when they compute and render the account. The file record is loaded on demand from the ZV
' file number and the read mode, and it is kept until the read mode changes or the cached record
' no longer matches it. Several read-only properties derive their answers from master data,
' settings and that file record. The two functions at the end scan the booking list: one keeps
' MerkpostenEvGebühr bookings that no later matching payment or Erlass follows, the other tells
' whether an HF set's amount differs from the booking it points to.
Imports System.Runtime.CompilerServices
Imports log4net
Imports Selvolio.Data.Entity.Legacy.SqlClient
Imports Selvolio.Data.Legacy
Imports Selvolio.Data.Sql
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Definitions
Imports selvolio.zv.Foko.Buchungssaetze
Imports selvolio.zv.Foko.UI
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.Settings.Mahnverfahren
Imports selvolio.zv.ZwangsvollstreckungCAO
Imports galvolin.stm
Imports AufhebungsArt = selvolio.zv.Core.ZvTypes.AufhebungsArt
Imports BuchungsartEnum = selvolio.zv.Core.ZvTypes.BuchungsartEnum
Imports BuchungsstatusEnum = selvolio.zv.Core.ZvTypes.BuchungsstatusEnum
Imports Kostenrechnung = selvolio.zv.Core.ZvTypes.Kostenrechnung
Imports Landesgerichtsnummer = selvolio.zv.Core.ZvTypes.Landesgerichtsnummer
Imports Zinsen = Selvolio.ZV.Core.Zinsart
Imports System.Data.Linq

Namespace Foko
	Partial Public Class Forderungskonto
		Implements ICloneable
#Region "Felder"

		Private Const DefaultMaxZins As Double = 100

		Private ReadOnly _config as Configuration
		Private ReadOnly _raMain As galvolin.common.ramain.RARuntime
		''' <summary>
		''' The interest engine and the rounding service are ReadOnly, so they can only be assigned
		''' during construction and then serve every calculation of this instance.
		''' </summary>
		Private ReadOnly _zinsrechner As selvolio.math.Financial.IZinsengine
		Private ReadOnly _runder As selvolio.math.Financial.IRundung
		Private _formatter As IUiRowFormatter

#Region "Private Fields"

		Private _vorgängerbuchung As ClsFokoBuchung

		Private _zinsenBisDatum As Boolean
		Private _VorsteuerabzugErsterGläubiger As Boolean?
		Friend _recalcState As FokoRecalcState
		Private ReadOnly _MahnverfahrenSettings as MahnverfahrenSettings
		Private ReadOnly _ZvSettings as ZvSettings
		Private _dmBeträgeAusweisenInternal As Boolean
		''' <summary>
		''' Code point 160 is the no-break space, so text built with it, such as _ProzentPunkte,
		''' keeps the percent sign on the same line as the number in front of it.
		''' </summary>
		Private Const NonBreakingWS As Char = ChrW(160)
		Private Const NonBreakingHyphen As Char = ChrW(8722)
		Private ReadOnly _BuchungsartenGeschäftsgebühren As List(Of BuchungsartEnum)

		''' <summary>
		''' Booking types that change the interest type or the interest rate, either for all HF or
		''' for single HF; the four are kept together in one shared array.
		''' </summary>
		Private Shared ReadOnly Zinsberechnungstrigger As BuchungsartEnum() = New BuchungsartEnum() {BuchungsartEnum.ZinsartänderungAlleHf, BuchungsartEnum.ZinsartänderungEinzelneHf, BuchungsartEnum.ZinssatzänderungAlleHf, BuchungsartEnum.ZinssatzänderungEinzelneHf}

		Private Shared ReadOnly Sonderzinsarten As Core.Zinsart() = {Zinsen.SchriftsatzMedia, Zinsen.SchriftsatzRA}
		Private Shared ReadOnly Verzugszinssätze As Double() = New Double() {5, 8, 9}

		''' <summary>
		''' Mit dem 1.7.2004 wurden die KFB abgeschafft. Der Wegfall der Kostenfestsetzung spiegelt sich in den Kostenhaltungen wieder.
		''' Die Kostenhaltungen werden seitdem mit 5% verzinst, was Einfluß auf das Programm hat.
		''' </summary>
		Private Shared ReadOnly RvgEinführung As New DateTime(2004, 7, 1)

		Private Shared ReadOnly RvgIIEinführung As New DateTime(2013, 9, 1)
		Private Shared ReadOnly Rvg2021Einführung As New DateTime(2021, 1, 1)
		Private Shared ReadOnly MaxHfDate As New DateTime(2040, 1, 1)
		Private Shared ReadOnly MinOneDayDate As New DateTime(2010, 2, 28)

		''' <summary>
		''' New BuchungsstatusEnum(0) {} gives an upper bound of 0, so this is a one-element array
		''' that holds the enum's default value, not an empty array.
		''' </summary>
		Private Shared ReadOnly ZinsStatusSuchDefault As BuchungsstatusEnum() = New BuchungsstatusEnum(0) {}
		''' <summary>
		''' Default set of booking types for a search: the ordinary interest calculation and the
		''' virtual interest calculation.
		''' </summary>
		Private Shared ReadOnly BuchungsartSuchDefault As BuchungsartEnum() = New BuchungsartEnum() {BuchungsartEnum.Zinsberechnung, BuchungsartEnum.VirtuelleZinsberechnung}
		Private Shared _ProzentPunkte As String = (NonBreakingWS & "%" & NonBreakingHyphen & "Punkte")

		Private _zahlung As Double
		Private _forderungsStringsFuerRubrum As New List(Of String)
		Private _zahlungsStringsFuerRubrum As New List(Of String)
		''' <summary>
		''' The Where query is deferred and runs over the live list, so each enumeration reflects
		''' the list's current contents; entries that fail the IsNullOrWhiteSpace test are left out
		''' and are never removed from the list itself.
		''' </summary>
		Friend ReadOnly Property ForderungsStringsFuerRubrum As IEnumerable(Of String)
			Get
				Return _forderungsStringsFuerRubrum.Where(Function(s As String) Not s.IsNullOrWhiteSpace())
			End Get
		End Property

		''' <summary>
		''' Same deferred filtering as ForderungsStringsFuerRubrum, applied to the payment strings.
		''' </summary>
		Friend ReadOnly Property ZahlungsStringsFuerRubrum As IEnumerable(Of String)
			Get
				Return _zahlungsStringsFuerRubrum.Where(Function(s As String) Not s.IsNullOrWhiteSpace())
			End Get
		End Property

		Friend ReadOnly Property ZahlungForRubrum() As Double
			Get
				Return _zahlung
			End Get
		End Property

		Private _Id As Integer

#End Region 'Private Fields

#End Region 'Felder

#Region "Konstruktoren"

#End Region 'Konstruktoren

#Region "Eigenschaften"

		Friend Property Id() As Integer
			Get
				Return _Id
			End Get
			Set(ByVal Value As Integer)
				_Id = Value
			End Set
		End Property

		''' <summary>
		''' Returns the field itself as ICollection, so callers work on the live list. The field
		''' reference is ReadOnly, but its contents can still be changed through this property.
		''' </summary>
		Public ReadOnly Property Sachstaende As ICollection(Of Sachstand)
			Get
				Return _sachstaende
			End Get
		End Property

		Private ReadOnly _sachstaende As IList(Of Sachstand)

		Private _ZvAktennummer As ZvAktennummer

		Private _anrechnungsInfo As ClsStorno
		''' <summary>
		''' Diese Eigenschaft liegt üblicherweise in der <c>ClsFokoAkte</c>, wird hier aber aus Bequemlichkeit
		''' als Eigenschaft des Kontos gespeichert (<see cref="clsAktenroutinen.raEnumlleseart.ZVData"/>.
		''' Dadurch wird aber erstmal verhindert, daß die aktive Akte über diese Eigenschaft ausgelesen wird!
		''' </summary>
		Private _aktenLesart As clsAktenroutinen.raEnumlleseart

		Private _akte As clsAkte

		Private ReadOnly _stammdaten As ClsFokoStammdaten

		Private _buchungen As ColFokoBuchungen

		Private ReadOnly _dynamischeZinsforderungen As ColFokoHfSatz
		Private ReadOnly _hfSätze As ColFokoHfSatz
		Private ReadOnly _kosten As ColFokoHfSatz

		''' <summary>
		''' Unlike the three ReadOnly collections above, the periodic HF collections can be
		''' reassigned after construction. Their getters hand out whichever instance is current at
		''' the moment of the call.
		''' </summary>
		Private _hfTäglich As ColFokoHfSatz
		Private _hfWöchentlich As ColFokoHfSatz
		Private _hfMonatlich As ColFokoHfSatz
		Private _hfVierteljährlich As ColFokoHfSatz
		Private _hfHalbjährlich As ColFokoHfSatz
		Private _hfJährlich As ColFokoHfSatz

		''' <remarks>Bei Programmstart kann es bei einem Saldo von Null passieren, daß ein falsches Datum übernommen wird</remarks>
		Private _letztesBuchungsdatum As Date

		''' <summary>
		''' Nullable; the Berechnungsdatum property returns Nothing until a date is assigned here.
		''' </summary>
		Private _berechnungsdatum As DateTime?

		Private ReadOnly _summe As ClsFokoSumme

		Private _anzahlOffeneForderungen As Integer

		Private _anzahlWohnraumMietforderungen As Integer

		Private _anzahlGewerbeMietforderungen As Integer

		Private _anzahlUnterhaltsforderungen As Integer

		Private ReadOnly _katalognummernWohnraumMiete As Integer()

		Private ReadOnly _katalognummernGewerbeMiete As Integer()

		Private ReadOnly _katalognummernUnterhalt As Integer()

		Private _katalognummernFürStreitgerichtUntersucht As Boolean

		''' <remarks>Die Berechnung läuft im Moment noch so, daß sie ständig wieder aufgerufen wird.</remarks>
		Private _wasCalculated As Boolean

		Private _ZinsenNichtRunden As Boolean

		Private _LetzterBuchungstext As String
		Private _LetzterBuchungstextOhneDatum As String
		Private _LetzteÄnderung As Date
		Private _AlternativeDarstellung As Boolean
		Private _ErsteAdresszeileUebernehmen As Boolean
		Private _BankSchuldner As Boolean
		Private _GeburtsdatumSchuldner As Boolean
		Private _GeburtsNameOrtSchuldner As Boolean
		Private _TelefonBevollmächtigter As Boolean
		Private _TelefonSchuldner As Boolean
		Private _EMailDesSchuldners As Boolean
		Private _GegenstandswertAusweisen As Boolean
		Private _Tageszinsausweisen As Boolean
		Private _KumuliertNebeneinander As Boolean
		Private _KumuliertUntereinander As Boolean
		Private _KumulierteBetraegeAnzeigen As Boolean
		Private _SollstellungMonatlich As Boolean
		Private _ZinsberechnungVorGutschrift As Boolean
		Private _ZinsberechnungZeilenweiseAusweisen As Boolean
		Private _ZahlungsverrechnungZeilenweiseAusweisen As Boolean
		Private _AktuelleBetraegeInSummery As Boolean
		Private _DarstellungHfNebeneinander As Boolean
		Private _DarstellungHfUntereinander As Boolean
		Private _ZahlungRubrumEinzel As Boolean
		Private _ZahlungRubrumKumuliert As Boolean
		Private _KostenGetrennt As Boolean
		Private _ZinsdatumVon As DateTime?
		Private _ZinsdatumBis As DateTime?
		Private _StornierungMöglich As Boolean
		Private _AktuelleMaßnahme As String

		''' <summary>
		''' Prüfung, ob ein HF-Satz vorliegt; bei wohnraummiete ergibt sich aus der Differenz Miete - Nebenkosten der Feldwert der Forderung
		''' </summary>
		Private ReadOnly _isBestritteneHfRelevant As Lazy(Of Boolean)

		Public ReadOnly Property Berechnungsdatum As DateTime?
			Get
				Return _berechnungsdatum
			End Get
		End Property

		''' <summary>
		''' The master-data flag decides on its own when it is True. Only when it is False does the
		''' configured address number of the Bevollmächtigter get a chance to turn the result True.
		''' </summary>
		Public ReadOnly Property EigeneAnsprüche As Boolean
			Get
				Dim result As Boolean = Stammdaten.EigeneAnsprüche
				Dim bevollmächtigterAdressnummer As Integer = _ZvSettings.Values.BevollmaechtigterAdressnummer
				If Not result AndAlso bevollmächtigterAdressnummer > 0 Then
					' Example: the setting is 4711 and there is exactly one Gläubiger with address
					' number 4711, so the result is True. With two Gläubiger the result stays
					' False, even if one of them matches. A Nothing collection makes the ?.
					' comparison Nothing, which the If treats as False.
					If Stammdaten.Gläubiger?.Count = 1 AndAlso Stammdaten.Gläubiger.FirstOrDefault().Adressnummer = bevollmächtigterAdressnummer Then
						result = True
					End If
				End If
				Return result
			End Get
		End Property

		Public ReadOnly Property WasCalculated As Boolean
			Get
				Return _wasCalculated
			End Get
		End Property

		Public ReadOnly Property Stammdaten As ClsFokoStammdaten
			Get
				Return _stammdaten
			End Get
		End Property

		Public Property ZvAktennummer As ZvAktennummer
			Get
				Return _ZvAktennummer
			End Get
			Set(ByVal value As ZvAktennummer)
				_ZvAktennummer = value
			End Set
		End Property

		Public Property AktenLesart As clsAktenroutinen.raEnumlleseart
			Get
				Return _aktenLesart
			End Get
			Set(ByVal value As clsAktenroutinen.raEnumlleseart)
				' The cached record is dropped only when the read mode really changes. Assigning
				' the current value again keeps the loaded record.
				If value <> _aktenLesart Then
					_aktenLesart = value
					_akte = Nothing
				End If
			End Set
		End Property

		Public ReadOnly Property Akte As clsAkte
			Get
				' Reloads when nothing is cached yet or when the cached record reports a LeseArt
				' other than the current AktenLesart. Otherwise the same record is returned on
				' every read.
				If _akte Is Nothing OrElse _akte.LeseArt <> AktenLesart Then
					_akte = AktenUtils.LoadAkte(ZvAktennummer.Aktennummer, AktenLesart)
				End If
				Return _akte
			End Get
		End Property

		Public ReadOnly Property Buchungen As ColFokoBuchungen
			Get
				Return _buchungen
			End Get
		End Property

		Public ReadOnly Property Summe As ClsFokoSumme
			Get
				Return _summe
			End Get
		End Property

		Public ReadOnly Property DynamischeZinsforderungen As ColFokoHfSatz
			Get
				Return _dynamischeZinsforderungen
			End Get
		End Property

		Public ReadOnly Property Kosten As ColFokoHfSatz
			Get
				Return _kosten
			End Get
		End Property

		Public ReadOnly Property HfSätze As ColFokoHfSatz
			Get
				Return _hfSätze
			End Get
		End Property

		Public ReadOnly Property HfTäglich As ColFokoHfSatz
			Get
				Return _hfTäglich
			End Get
		End Property

		Public ReadOnly Property HfWöchentlich As ColFokoHfSatz
			Get
				Return _hfWöchentlich
			End Get
		End Property

		Public ReadOnly Property HfMonatlich As ColFokoHfSatz
			Get
				Return _hfMonatlich
			End Get
		End Property

		Public ReadOnly Property HfVierteljährlich As ColFokoHfSatz
			Get
				Return _hfVierteljährlich
			End Get
		End Property

		Public ReadOnly Property HfHalbjährlich As ColFokoHfSatz
			Get
				Return _hfHalbjährlich
			End Get
		End Property

		Public ReadOnly Property HfJährlich As ColFokoHfSatz
			Get
				Return _hfJährlich
			End Get
		End Property

		Public ReadOnly Property Währung As String
			Get
				Return _stammdaten.Währung.Trim()
			End Get
		End Property

		Public ReadOnly Property LetztesBuchungsdatum As Date
			Get
				Return _letztesBuchungsdatum
			End Get
		End Property

		Public ReadOnly Property LetzterBuchungstext As String
			Get
				Return _LetzterBuchungstext
			End Get
		End Property

		Public ReadOnly Property LetzterBuchungstextOhneDatum As String
			Get
				Return _LetzterBuchungstextOhneDatum
			End Get
		End Property

		Public Property LetzteÄnderung As Date
			Get
				Return _LetzteÄnderung
			End Get
			Set(ByVal value As Date)
				_LetzteÄnderung = value
			End Set
		End Property

		Public Property AlternativeDarstellung As Boolean
			Get
				Return _AlternativeDarstellung
			End Get
			Set(ByVal value As Boolean)
				_AlternativeDarstellung = value
			End Set
		End Property

		Public Property ErsteAdresszeileUebernehmen As Boolean
			Get
				Return _ErsteAdresszeileUebernehmen
			End Get
			Set(ByVal value As Boolean)
				_ErsteAdresszeileUebernehmen = value
			End Set
		End Property

		Public Property BankSchuldner As Boolean
			Get
				Return _BankSchuldner
			End Get
			Set(ByVal value As Boolean)
				_BankSchuldner = value
			End Set
		End Property

		Public Property GeburtsdatumSchuldner As Boolean
			Get
				Return _GeburtsdatumSchuldner
			End Get
			Set(ByVal value As Boolean)
				_GeburtsdatumSchuldner = value
			End Set
		End Property

		Public Property GeburtsNameOrtSchuldner As Boolean
			Get
				Return _GeburtsNameOrtSchuldner
			End Get
			Set(ByVal value As Boolean)
				_GeburtsNameOrtSchuldner = value
			End Set
		End Property

		Public Property TelefonBevollmächtigter As Boolean
			Get
				Return _TelefonBevollmächtigter
			End Get
			Set(ByVal value As Boolean)
				_TelefonBevollmächtigter = value
			End Set
		End Property

		Public Property TelefonSchuldner As Boolean
			Get
				Return _TelefonSchuldner
			End Get
			Set(ByVal value As Boolean)
				_TelefonSchuldner = value
			End Set
		End Property

		Public Property EMailDesSchuldners As Boolean
			Get
				Return _EMailDesSchuldners
			End Get
			Set(ByVal value As Boolean)
				_EMailDesSchuldners = value
			End Set
		End Property

		Public Property GegenstandswertAusweisen As Boolean
			Get
				Return _GegenstandswertAusweisen
			End Get
			Set(ByVal value As Boolean)
				_GegenstandswertAusweisen = value
			End Set
		End Property

		Public Property Tageszinsausweisen As Boolean
			Get
				Return _Tageszinsausweisen
			End Get
			Set(ByVal value As Boolean)
				_Tageszinsausweisen = value
			End Set
		End Property

		Public Property KumuliertNebeneinander As Boolean
			Get
				Return _KumuliertNebeneinander
			End Get
			Set(ByVal value As Boolean)
				_KumuliertNebeneinander = value
			End Set
		End Property

		Public Property KumuliertUntereinander As Boolean
			Get
				Return _KumuliertUntereinander
			End Get
			Set(ByVal value As Boolean)
				_KumuliertUntereinander = value
			End Set
		End Property

		Public Property KumulierteBetraegeAnzeigen As Boolean
			Get
				Return _KumulierteBetraegeAnzeigen
			End Get
			Set(ByVal value As Boolean)
				_KumulierteBetraegeAnzeigen = value
			End Set
		End Property

		Public Property SollstellungMonatlich As Boolean
			Get
				Return _SollstellungMonatlich
			End Get
			Set(ByVal value As Boolean)
				_SollstellungMonatlich = value
			End Set
		End Property

		Public Property ZinsberechnungVorGutschrift As Boolean
			Get
				Return _ZinsberechnungVorGutschrift
			End Get
			Set(ByVal value As Boolean)
				_ZinsberechnungVorGutschrift = value
			End Set
		End Property

		Public Property ZinsberechnungZeilenweiseAusweisen As Boolean
			Get
				Return _ZinsberechnungZeilenweiseAusweisen
			End Get
			Set(ByVal value As Boolean)
				_ZinsberechnungZeilenweiseAusweisen = value
			End Set
		End Property

		Public Property ZahlungsverrechnungZeilenweiseAusweisen As Boolean
			Get
				Return _ZahlungsverrechnungZeilenweiseAusweisen
			End Get
			Set(ByVal value As Boolean)
				_ZahlungsverrechnungZeilenweiseAusweisen = value
			End Set
		End Property

		Public Property AktuelleBetraegeInSummery As Boolean
			Get
				Return _AktuelleBetraegeInSummery
			End Get
			Set(ByVal value As Boolean)
				_AktuelleBetraegeInSummery = value
			End Set
		End Property

		Public Property DarstellungHfNebeneinander As Boolean
			Get
				Return _DarstellungHfNebeneinander
			End Get
			Set(ByVal value As Boolean)
				_DarstellungHfNebeneinander = value
			End Set
		End Property

		Public Property DarstellungHfUntereinander As Boolean
			Get
				Return _DarstellungHfUntereinander
			End Get
			Set(ByVal value As Boolean)
				_DarstellungHfUntereinander = value
			End Set
		End Property

		Public Property ZahlungRubrumEinzel As Boolean
			Get
				Return _ZahlungRubrumEinzel
			End Get
			Set(ByVal value As Boolean)
				_ZahlungRubrumEinzel = value
			End Set
		End Property

		Public Property ZahlungRubrumKumuliert As Boolean
			Get
				Return _ZahlungRubrumKumuliert
			End Get
			Set(ByVal value As Boolean)
				_ZahlungRubrumKumuliert = value
			End Set
		End Property

		Public Property KostenGetrennt As Boolean
			Get
				Return _KostenGetrennt
			End Get
			Set(ByVal value As Boolean)
				_KostenGetrennt = value
			End Set
		End Property

		Public Property ZinsdatumVon As DateTime?
			Get
				Return _ZinsdatumVon
			End Get
			Set(ByVal value As DateTime?)
				_ZinsdatumVon = value
			End Set
		End Property

		Public Property ZinsdatumBis As DateTime?
			Get
				Return _ZinsdatumBis
			End Get
			Set(ByVal value As DateTime?)
				_ZinsdatumBis = value
			End Set
		End Property

		Public Property StornierungMöglich As Boolean
			Get
				Return _StornierungMöglich
			End Get
			Set(ByVal value As Boolean)
				_StornierungMöglich = value
			End Set
		End Property

		Public Property AktuelleMaßnahme As String
			Get
				Return _AktuelleMaßnahme
			End Get
			Set(ByVal value As String)
				_AktuelleMaßnahme = value
			End Set
		End Property

		Public ReadOnly Property AntragProzesskostenhilfe As Boolean
			Get
				' Reading Akte can trigger a load. The result is True for file type "P" after
				' trimming, or when the remark contains "PKH"; CompareMethod.Binary makes that
				' search case-sensitive, so "pkh" does not match.
				Return Trim(Akte.sAktenArt) = "P" OrElse InStr(Akte.sAktenBemerkung, "PKH", CompareMethod.Binary) > 0
			End Get
		End Property

		Public ReadOnly Property Storno As ClsStorno
			Get
				Return _anrechnungsInfo
			End Get
		End Property

		Public ReadOnly Property Geschäftszeichen As String
			Get
				' Geschäftszeichen and Verwendungszweck differ only in the first argument passed
				' to GetGeschäftszeichen (True here, False there); the second argument is False
				' for both.
				Return GetGeschäftszeichen(True, False)
			End Get
		End Property

		Public ReadOnly Property Verwendungszweck As String
			Get
				Return GetGeschäftszeichen(False, False)
			End Get
		End Property

		''' <summary>
		''' Lazy computes the value on first access and then caches it, so later reads return the
		''' same result even if the data it was computed from has changed since.
		''' </summary>
		Private ReadOnly Property IsBestritteneHfRelevant As Boolean
			Get
				Return _isBestritteneHfRelevant.Value
			End Get
		End Property

#End Region 'Eigenschaften

#Region "Methoden"

#Region "Konstruktoren und Initialisierung"

#End Region 'Konstruktoren und Initialisierung

		''' <summary>
		''' Returns the non-cancelled MerkpostenEvGebühr bookings that no matching payment or Erlass
		''' follows. When there are no memo bookings, or no matching payments at all, every memo
		''' booking is returned unchanged, as a new list.
		''' </summary>
		Public Function VaGebührMerkposten() As IList(Of ClsFokoBuchung)
			Dim merkposten As IEnumerable(Of ClsFokoBuchung) = _buchungen.Where(Function(x As ClsFokoBuchung) Not x.Storniert AndAlso x.Buchungsart = BuchungsartEnum.MerkpostenEvGebühr)
			If merkposten.Count() = 0 Then
				Return merkposten.ToList()
			End If

			' AndAlso binds tighter than OrElse, so a booking matches when it is a
			' ZahlungAllgemein with the distribution AufEvGebühr, or when it is an Erlass of any
			' distribution. Cancelled bookings are excluded in both cases.
			Dim zahlungen As IEnumerable(Of ClsFokoBuchung) = _buchungen.Where(Function(x As ClsFokoBuchung) Not x.Storniert AndAlso (x.Buchungsart = BuchungsartEnum.ZahlungAllgemein AndAlso x.Zahlungsverteilung = Zahlungsverteilung.AufEvGebühr OrElse x.Buchungsart = BuchungsartEnum.Erlass))
			Dim result As List(Of ClsFokoBuchung) = merkposten.ToList()
			If zahlungen.Count() = 0 Then
				Return result
			End If

			' Walking backwards lets RemoveAt drop an entry without shifting the indices of
			' entries that are still to be checked.
			For index As Integer = result.Count - 1 To 0 Step -1
				Dim merkpostenBuchung As ClsFokoBuchung = result(index)
				For Each zahlungBuchung As ClsFokoBuchung In zahlungen
					' A memo booking is dropped as soon as one matching payment has a higher
					' sequential number. Example: memo bookings 3 and 8 with a payment 5 leaves
					' only booking 8. The zahlungen query is deferred and is run again for each
					' memo booking.
					If merkpostenBuchung.LaufendeNummer < zahlungBuchung.LaufendeNummer Then
						result.RemoveAt(index)
						Exit For
					End If
				Next
			Next
			Return result
		End Function

		''' <summary>
		''' Returns False when the HF set or the booking list is missing, or when the HF set's
		''' booking number falls outside the list. Otherwise it returns True when the amounts
		''' differ.
		''' </summary>
		Public Function HfIstRestbetrag(ByVal hfsatz As ClsFokoHfSatz) As Boolean
			Dim result As Boolean = False
			If hfsatz Is Nothing Then
				Return result
			End If
			If _buchungen Is Nothing Then
				Return result
			End If
			' Booking numbers count from 1 and list positions from 0, so the number n is looked up
			' at position n - 1. This works only if the list position matches the sequential
			' number.
			Dim index As Integer = hfsatz.LfdBuchungsnummer - 1
			If index < 0 OrElse index > _buchungen.Count - 1 Then
				Return result
			End If
			' Differences up to 0.004999999999999 count as equal. Example: a booking of 100.00
			' against an HF set of 60.00 differs by 40 and gives True, while 100.00 against
			' 100.004 gives False.
			result = Math.Abs(_buchungen(index).Betrag - hfsatz.Betrag) > 0.004999999999999
			Return result
		End Function

#End Region 'Methoden
	End Class
End Namespace
