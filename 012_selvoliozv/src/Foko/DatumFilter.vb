Option Strict On

Namespace Foko
''' <summary>
''' A time window for the claim account. Only the options that use Von or Bis need them, and
''' ThrowIfInvalidState enforces this before every check.
''' </summary>
Public Class DatumFilter
	Implements ICloneable

#Region "Public types"
	Public Enum Zeitoptionen
		Alle
		BisHeute
		BisDatum
		InBereich
	End Enum
#End Region

#Region "Property Zeitoption"
	Public Property Zeitoption As Zeitoptionen
#End Region

#Region "Property Von"
	Public Property Von As DateTime?
#End Region

#Region "Property Bis"
	Public Property Bis As DateTime?
#End Region

#Region "Property LastValidDate"
	''' <summary>
	''' LETZTMÖGLICHES GÜLTIGES DATUM
	''' </summary>
	Public ReadOnly Property LastValidDate As DateTime?
		Get
			' Alle has no upper limit, so the result is Nothing. This property does not validate
			' state, so Bis may still be Nothing for BisDatum or InBereich.
			Select Case Zeitoption
				Case Zeitoptionen.Alle
					Return Nothing
				Case Zeitoptionen.BisDatum
					Return _bis
				Case Zeitoptionen.InBereich
					Return _bis
				Case Zeitoptionen.BisHeute
					Return DateTime.Today
				Case Else
					Return _bis
			End Select
		End Get
	End Property
#End Region

#Region "Konstruktoren"
	Public Sub New()
		Me.Zeitoption = Zeitoptionen.Alle
		Me.Von = Nothing
		Me.Bis = Nothing
	End Sub
#End Region

#Region "Public method Assign()"
	''' <summary>
	''' KOPIERT DIE WERTE EINES ANDEREN DATUM-FILTERS
	''' </summary>
	''' <param name="source">DATUM-FILTER MIT QUELLWERTEN</param>
	Public Sub Assign(ByVal source As DatumFilter)
		Me.Zeitoption = source.Zeitoption
		Me.Von = source.Von
		Me.Bis = source.Bis
	End Sub
#End Region

#Region "Public method Clone()"
	''' <summary>
	''' ERZEUGT EINE EIGENE KOPIE DES EIGENEN DATUM-FILTERS
	''' </summary>
	Public Function Clone() As Object Implements ICloneable.Clone
		Dim c As New DatumFilter
		c.Assign(Me)
		Return c
	End Function
#End Region

#Region "override ToString()"
	''' <summary>
	''' GIBT DEN DATUM-FILTER ALS LESBAREN TEXT ZURÜCK
	''' </summary>
	Public Overrides Function ToString() As String
		Select Case Zeitoption
			Case Zeitoptionen.BisHeute
				Return "Datum bis heute"
			Case Zeitoptionen.BisDatum
				' If a required date is missing, the Select falls through to the invalid text
				' below.
				If Bis.HasValue Then Return String.Format("Datum bis {0:d}", Bis.Value)
			Case Zeitoptionen.InBereich
				' Von and Bis are printed in the full default format with time, unlike the short
				' date used for BisDatum.
				If Von.HasValue AndAlso Bis.HasValue Then Return String.Format("Datum von {0} bis {1}", Von.Value, Bis.Value)
			Case Zeitoptionen.Alle
				Return "Datum uneingeschränkt"
		End Select
		Return "Ungülltig"
	End Function
#End Region

#Region "Public method Check(ByVal datum As Nullable(Of DateTime)) As Boolean"
	''' <summary>
	''' PRÜFT, OB ein DATUM IN DEN FILTERKRITERIEN LIEGT.
	''' </summary>
	''' <param name="datum">DATUM</param>
	''' <returns>TRUE FALLS JA ODER FALSE WENN NEIN</returns>
	Public Function Check(ByVal datum As DateTime?) As Boolean
		' A missing date never passes, not even with Alle.
		If datum.HasValue Then
			Return Check(datum.Value)
		End If
		Return False
	End Function
#End Region

#Region "Public method Check(ByVal year As Integer) As Boolean"
	''' <summary>
	''' PRÜFT, OB EIN JAHR IN DEN FILTERKRITERIEN LIEGT.
	''' </summary>
	''' <param name="year">JAHR</param>
	''' <returns>TRUE FALLS JA ODER FALSE WENN NEIN</returns>
	Public Function Check(ByVal year As Integer) As Boolean
		' Only years are compared. A Bis in March still admits every date of that year, and a Von
		' in November admits the whole of its year.
		ThrowIfInvalidState()

		Select Case Zeitoption
			Case Zeitoptionen.InBereich
				Return year >= Von.Value.Year AndAlso year <= Bis.Value.Year
			Case Zeitoptionen.BisDatum
				Return year <= Bis.Value.Year
			Case Zeitoptionen.BisHeute
				Return year <= DateTime.Today.Year
			Case Zeitoptionen.Alle
				Return True
			Case Else
				Return False
		End Select
	End Function
#End Region

#Region "Public method Check(ByVal dat As DateTime) As Boolean"
	''' <summary>
	''' PRÜFT, OB EIN DATUM IN DEN FILTERKRITERIEN LIEGT.
	''' </summary>
	''' <param name="datum">DATUM</param>
	''' <returns>TRUE FALLS JA ODER FALSE WENN NEIN</returns>
	Public Function Check(ByVal datum As DateTime) As Boolean
		ThrowIfInvalidState()

		Select Case Zeitoption
			Case Zeitoptionen.InBereich
				' The time of day is cut off on both sides, so a booking late on the Bis day still
				' passes.
				Return datum.Date >= Von.Value.Date AndAlso datum.Date <= Bis.Value.Date
			Case Zeitoptionen.BisDatum
				Return datum <= Bis.Value.Date
			Case Zeitoptionen.BisHeute
				Return datum.Date <= DateTime.Today
			Case Zeitoptionen.Alle
				Return True
			Case Else
				Return False
		End Select
	End Function
#End Region

#Region "Public method GetBerechnungsdatum(foko as [Foko]) As Datetime"
	''' <summary>
	''' BERECHNUNGSDATUM FÜR ZINSEN
	''' </summary>
	''' <param name="foko">FORDERUNGSKONTO</param>
	''' <returns>BERECHNUNGSDATUM</returns>
	Public Function GetBerechnungsdatum(ByVal foko As Forderungskonto) As DateTime
		If (foko Is Nothing) Then Throw New ArgumentNullException("foko")
		ThrowIfInvalidState()

		Select Case Zeitoption
			Case Zeitoptionen.BisHeute
				Return DateTime.Today
			Case Zeitoptionen.BisDatum
				Return Bis.Value
			Case Zeitoptionen.InBereich
				Return Bis.Value
			Case Zeitoptionen.Alle
                ' Interest runs to today, or to the latest booking if that lies in the future. A
                ' booking dated one month ahead moves the date there, while older bookings leave
                ' it at today.
                Dim maxDate = foko.Buchungen.GetMaxDate
				If maxDate.HasValue _
				  AndAlso DateTime.Compare(maxDate.Value, DateTime.Today) > 0 _
				  Then Return maxDate.Value

				Return DateTime.Today
			Case Else
				Throw New NotImplementedException
		End Select
	End Function
#End Region

#Region "Private methods"

	''' <summary>
	''' WIRD EINE EXCEPTION GEFEUERT WENN DER DATUM-FILTER IN EINEM UNGÜLTIGEN ZUSTAND IST
	''' </summary>
	Private Sub ThrowIfInvalidState()
		' Only BisDatum and InBereich need dates. Alle and BisHeute pass even when Von or Bis is
		' set, and those values are then ignored. Von later than Bis is not rejected, and the date
		' check then matches nothing.
		Select Case Zeitoption
			Case Zeitoptionen.BisDatum
				If Not Bis.HasValue Then
					Throw New InvalidOperationException(String.Format("Wenn {0} gesetzt ist, muss auch {1} gesetzt sein.",
																	  Zeitoption, NameOf(Bis)))
				End If
			Case Zeitoptionen.InBereich
				If Not Von.HasValue Then
					Throw New InvalidOperationException(String.Format("Wenn {0} gesetzt ist, muss auch {1} gesetzt sein.",
																	  Zeitoption, NameOf(Von)))
				End If
				If Not Bis.HasValue Then
					Throw New InvalidOperationException(String.Format("Wenn {0} gesetzt ist, muss auch {1} gesetzt sein.",
																	  Zeitoption, NameOf(Bis)))
				End If
		End Select
	End Sub
#End Region

End Class
End Namespace
