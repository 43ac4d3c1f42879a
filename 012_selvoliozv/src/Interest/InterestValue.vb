' Holds the inputs of a linear interest calculation (capital, rate, dates, interest kind, optional
' rate limit and direction), checks them in Validate and, in ReCalc, hands them to an interest
' engine obtained from Factory, keeping the engine's result in ZinsErgebnis. Every constructor
' runs Clear first through New(), so unset inputs start from known defaults. ReCalc calls Validate
' itself and stops at the first failing rule. Assign and Clone copy the inputs and deep-copy any
' stored result, so copies do not share it.
Imports selvolio.math
Imports selvolio.math.Financial
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions

Namespace Interest
Public Class InterestValue


	Enum GrenzwertIndex_Enum
		Ohne = 0
		''' <summary>
		''' NoLimit has the same value as Ohne, so a comparison with either one matches the other.
		''' </summary>
		NoLimit = Ohne
		Mindestens = 1
		Höchstens = 2
	End Enum

	Public Enum Berechnungsart
		None = 0
		Verzinsung = 1
		Abzinsung = 2
	End Enum

	''' <summary>
	''' Passed to ValidationResult so that a caller can tell which input made Validate fail.
	''' </summary>
	Enum PropertyInError
		None = 0
		Kapital
		Zinssatz
		Zinsmethode
		Zinszeitraum
		StartDatum
		Enddatum
		ZinssatzGrenzwert
		ArtDerBerechnung
	End Enum

#Region " Variables "

	Private _Zinsmethode As TZinsmethode
	Private _ErstenZinstagBerechnen As Boolean
	Private _StartDatum As Date?
	Private _EndDatum As Date?
	Private _Kapital As Decimal
	Private _Zinskennung As Selvolio.ZV.Core.Zinsart
	Private _Zinssatz As Decimal
	Private _ZinssatzGrenzwert As Decimal
	Private _GrenzwertIndex As GrenzwertIndex_Enum
	Private _ArtDerBerechnung As Berechnungsart
	Private _ZinszeitraeumeZusammenfassen As Boolean

	''' <summary>
	''' Written only by ReCalc and Assign; if ReCalc stops at validation, the result of an earlier
	''' calculation stays in place.
	''' </summary>
	Private _ZinsErgebnis As ZinsergebnisAlternative

#End Region

#Region " Properties "

	Public Property Zinsmethode As TZinsmethode
		Get
			Return _Zinsmethode
		End Get
		Set(ByVal value As TZinsmethode)
			_Zinsmethode = value
		End Set
	End Property

	Public Property ErstenZinstagBerechnen As Boolean
		Get
			Return _ErstenZinstagBerechnen
		End Get
		Set(ByVal value As Boolean)
			_ErstenZinstagBerechnen = value
		End Set
	End Property

	Public Property StartDatum As Date?
		Get
			Return _StartDatum
		End Get
		Set(ByVal value As Date?)
			_StartDatum = value
		End Set
	End Property

	Public Property EndDatum As Date?
		Get
			Return _EndDatum
		End Get
		Set(ByVal value As Date?)
			_EndDatum = value
		End Set
	End Property

	Public Property Kapital As Decimal
		Get
			Return _Kapital
		End Get
		Set(ByVal value As Decimal)
			_Kapital = value
		End Set
	End Property

	Public Property Zinskennung As Selvolio.ZV.Core.Zinsart
		Get
			Return _Zinskennung
		End Get
		Set(ByVal value As Selvolio.ZV.Core.Zinsart)
			_Zinskennung = value
		End Set
	End Property

	Public Property Zinssatz As Decimal
		Get
			Return _Zinssatz
		End Get
		Set(ByVal value As Decimal)
			_Zinssatz = value
		End Set
	End Property

	Public Property ZinssatzGrenzwert As Decimal
		Get
			Return _ZinssatzGrenzwert
		End Get
		Set(ByVal value As Decimal)
			_ZinssatzGrenzwert = value
		End Set
	End Property

	Public Property GrenzwertIndex As GrenzwertIndex_Enum
		Get
			Return _GrenzwertIndex
		End Get
		Set(ByVal value As GrenzwertIndex_Enum)
			_GrenzwertIndex = value
		End Set
	End Property

	Public Property ArtDerBerechnung As Berechnungsart
		Get
			Return _ArtDerBerechnung
		End Get
		Set(ByVal value As Berechnungsart)
			_ArtDerBerechnung = value
		End Set
	End Property

	Public Property ZinszeitraeumeZusammenfassen As Boolean
		Get
			Return _ZinszeitraeumeZusammenfassen
		End Get
		Set(ByVal value As Boolean)
			_ZinszeitraeumeZusammenfassen = value
		End Set
	End Property

	Public ReadOnly Property ZinsErgebnis As ZinsergebnisAlternative
		Get
			Return _ZinsErgebnis
		End Get
	End Property

#End Region

	''' <summary>
	''' Clear sets the defaults here; the other constructors chain to this one first and then
	''' overwrite selected values.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Me.Clear()
	End Sub

	''' <summary>
	''' Zinskennung stays Unknown and ArtDerBerechnung stays None, so ReCalc fails validation until
	''' ArtDerBerechnung is set.
	''' </summary>
	Public Sub New(kapital As Decimal, zinssatz As Decimal, zinsmethode As TZinsmethode, erstenZinstagBerechnen As Boolean, startdatum As Date, enddatum As Date)
		Me.New()

		Me.Kapital = kapital
		Me.Zinssatz = zinssatz
		Me.Zinsmethode = zinsmethode
		Me.ErstenZinstagBerechnen = erstenZinstagBerechnen
		Me.StartDatum = startdatum
		Me.EndDatum = enddatum
	End Sub

	Public Sub New(kapital As Decimal, zinssatz As Decimal, zinsmethode As TZinsmethode, erstenZinstagBerechnen As Boolean, startdatum As Date, enddatum As Date,
				   grenzwertindex As GrenzwertIndex_Enum, zinssatzgrenzwert As Decimal, berechnungsart As Berechnungsart)
		Me.New(kapital, zinssatz, zinsmethode, erstenZinstagBerechnen, startdatum, enddatum)

		Me.GrenzwertIndex = grenzwertindex
		Me.ZinssatzGrenzwert = zinssatzgrenzwert
		Me.ArtDerBerechnung = berechnungsart
	End Sub


	Public Sub Clear()

		Zinsmethode = TZinsmethode.Zinsjahr
		ErstenZinstagBerechnen = False
		StartDatum = Nothing
		EndDatum = Nothing
		' Assigning Nothing to a Decimal gives 0D, which Validate then reports as a missing amount
		' or rate; the dates become empty nullables.
		Kapital = Nothing
		Zinskennung = Selvolio.ZV.Core.Zinsart.Unknown
		Zinssatz = Nothing
		ZinssatzGrenzwert = Nothing
		GrenzwertIndex = GrenzwertIndex_Enum.Ohne
		ArtDerBerechnung = Berechnungsart.None

	End Sub

	''' <summary>
	''' Maps the interest kind to the interval handed to the engine; a kind not listed yields
	''' Nothing, which ReCalc turns into the enum's default value.
	''' </summary>
	Private Function GetZinszeitraum() As Zinsintervall?
		Select Case Me.Zinskennung
			Case Selvolio.ZV.Core.Zinsart.Unknown, Selvolio.ZV.Core.Zinsart.UsZJ, Selvolio.ZV.Core.Zinsart.HingeUes, Selvolio.ZV.Core.Zinsart.ZinssatzNT
				Return Zinsintervall.Jahr
			Case Selvolio.ZV.Core.Zinsart.UsERGV
				Return Zinsintervall.Monat
			Case Selvolio.ZV.Core.Zinsart.ZinssatzZPO
				Return Zinsintervall.Tag
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' A value is produced only in the Mindestens case and Maximalzins only in the Höchstens case,
	''' so at most one of the two limits reaches the engine.
	''' </summary>
	Private ReadOnly Property Minimalzins() As Decimal?
		Get
			If GrenzwertIndex = GrenzwertIndex_Enum.Mindestens Then
				Return ZinssatzGrenzwert
			Else
				Return Nothing
			End If

		End Get
	End Property

	Private ReadOnly Property Maximalzins() As Decimal?
		Get
			If GrenzwertIndex = GrenzwertIndex_Enum.Höchstens Then
				Return ZinssatzGrenzwert
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Returns the validation failure unchanged, or Good once the engine produced a result, or
	''' Error when the engine returned Nothing or threw.
	''' </summary>
	Public Function ReCalc() As Selvolio.ZV.Core.OperationResult
		Dim valResult = Me.Validate()
		If Not valResult.Good Then
			Return valResult.AsOperationResult()

		End If

		' GetValueOrDefault is needed because the engine takes a non-nullable interval.
		Dim zinszeitraum = GetZinszeitraum().GetValueOrDefault()
		' wenn es sich um einen Sonderzins handelt die Zinstabelle abrufen
		Dim zinstabelle As IList(Of SonderzinsEintrag) = Nothing
		Try
			Dim zinsengin = Factory.GetZinsberechnerAlternative()
			' Only special interest kinds pass a rate table from configuration; otherwise the
			' engine receives Nothing for it.
			If Me.Zinskennung.IsSonderzins Then
				zinstabelle = Configuration.Instance.GetZinstabelle(Me.Zinskennung)
			End If

			' For ZinssatzZPO the entered rate is scaled by 0.1 before it is passed on: an entry
			' of 50 becomes 5.0; every other kind passes the rate unchanged.
			Dim zinsAngabe As Decimal =
			If(Me.Zinskennung = Selvolio.ZV.Core.Zinsart.ZinssatzZPO,
			Me.Zinssatz * 0.1D,
			Me.Zinssatz)

			' None cannot arrive here because Validate rejects it. The last engine argument is
			' True for every kind except ZinssatzZPO.
			Select Case Me.ArtDerBerechnung
				Case Berechnungsart.Verzinsung
					' Verzinsung
					_ZinsErgebnis = zinsengin.BerechneLineareVerzinsung(Me.StartDatum.GetValueOrDefault(), Me.EndDatum.GetValueOrDefault(), Me.Kapital, zinsAngabe, Minimalzins, Maximalzins, Me.ErstenZinstagBerechnen, zinszeitraum, Me.Zinsmethode, zinstabelle, (Me.Zinskennung <> Selvolio.ZV.Core.Zinsart.ZinssatzZPO))
				Case Berechnungsart.Abzinsung
					_ZinsErgebnis = zinsengin.BerechneLineareAbzinsung(Me.StartDatum.GetValueOrDefault(), Me.EndDatum.GetValueOrDefault(), Me.Kapital, zinsAngabe, Minimalzins, Maximalzins, Me.ErstenZinstagBerechnen, zinszeitraum, Me.Zinsmethode, zinstabelle, (Me.Zinskennung <> Selvolio.ZV.Core.Zinsart.ZinssatzZPO))
			End Select

			If _ZinsErgebnis Is Nothing Then
				Return New Selvolio.ZV.Core.OperationResult(Selvolio.ZV.Core.ResultState.Error, "Zinsergebnis wurde unerwarteter Weise nicht bestimmt")
			Else
				Return New Selvolio.ZV.Core.OperationResult(Selvolio.ZV.Core.ResultState.Good, "")
			End If

		Catch ex As Exception
			' The exception is logged and turned into an Error result with its type and message,
			' so it never reaches the caller.
			LogException("Exception in Zinsberechnung", ex)
			Dim msg = String.Format("Die Zinsberechnung hat einen Ausnahme vom Typ {0} ({1}) verursacht. ", ex.GetType(), ex.Message)
			Return New Selvolio.ZV.Core.OperationResult(Selvolio.ZV.Core.ResultState.Error, msg)
		End Try

	End Function

	''' <summary>
	''' Clear runs first so that fields not copied below take their defaults rather than keeping old
	''' values.
	''' </summary>
	Public Sub Assign(value As InterestValue)
		Clear()

		Kapital = value.Kapital
		Zinssatz = value.Zinssatz
		Zinsmethode = value.Zinsmethode
		ErstenZinstagBerechnen = value.ErstenZinstagBerechnen
		StartDatum = value.StartDatum
		EndDatum = value.EndDatum
		GrenzwertIndex = value.GrenzwertIndex
		ZinssatzGrenzwert = value.ZinssatzGrenzwert

		If value.ZinsErgebnis IsNot Nothing Then
			' Clone(True) gives this instance its own copy of the result, so later changes on
			' either side do not affect the other.
			_ZinsErgebnis = value.ZinsErgebnis.Clone(True)
		Else
			_ZinsErgebnis = Nothing
		End If
		ArtDerBerechnung = value.ArtDerBerechnung

	End Sub

	Public Function Clone() As InterestValue
		Dim res = New InterestValue()
		res.Assign(Me)

		Return res

	End Function

	''' <summary>
	''' Checks run in a fixed order and only the first failure is returned. Capital must be above
	''' zero; a zero rate is accepted only for UsZJ and HingeUes; an end date equal to the start
	''' date passes; a limit mode other than Ohne needs a non-zero limit.
	''' </summary>
	Public Function Validate() As selvolio.zv.Core.ValidationResult

		If Me.Kapital <= 0.0 Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Betrag fehlt.", PropertyInError.Kapital)
		End If

		If Me.Zinssatz = 0D AndAlso
			Me.Zinskennung <> Selvolio.ZV.Core.Zinsart.UsZJ AndAlso
			Me.Zinskennung <> Selvolio.ZV.Core.Zinsart.HingeUes Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Zinssatz fehlt.", PropertyInError.Zinssatz)
		End If

		If Not Me.StartDatum.HasValue Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Startdatum fehlt.", PropertyInError.StartDatum)
		End If

		If Not Me.EndDatum.HasValue Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Enddatum fehlt.", PropertyInError.Enddatum)
		ElseIf Me.EndDatum < Me.StartDatum Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Enddatum liegt vor Startdatum.", PropertyInError.Enddatum)
		End If

		If Me.GrenzwertIndex <> GrenzwertIndex_Enum.Ohne _
			AndAlso Me.ZinssatzGrenzwert = 0.0 Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Zinssatzgrenzwert fehlt.", PropertyInError.ZinssatzGrenzwert)
		End If

		If Me.ArtDerBerechnung = Berechnungsart.None Then
			Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Error, "Berechnung fehlt.", PropertyInError.ArtDerBerechnung)
		End If

		Return New selvolio.zv.Core.ValidationResult(Selvolio.ZV.Core.ResultState.Good)
	End Function

	Public Overrides Function ToString() As String
		' Capital 1234.5 is written as "1,234.50" with the current culture's separators; missing
		' dates print as the default date, and the interest amount is appended only when a result
		' exists.
		Return String.Format("{0:#,##0.00}; {1}-{2}{3}", Kapital, StartDatum.GetValueOrDefault().ToShortDateString(), EndDatum.GetValueOrDefault().ToShortDateString(), If(Me.ZinsErgebnis Is Nothing, "", "; " & Me.ZinsErgebnis.Zinsbetrag.ToString("#,##0.00")))
	End Function

	Private Sub LogException(message As String, ex As System.Exception)
		' Errors go to the shared logger from LibFactory.
		LibFactory.GetLogger().Error(message, ex)
	End Sub


End Class
End Namespace
