Imports System
Imports System.Text.RegularExpressions

Imports Selvolio.ZV.Settings

Imports galvolin.common.ramain

Namespace Core

	''' <summary>
	''' Splits a free-text claim description into catalogue number, label, invoice number and
	''' from/to dates, and rebuilds the text from them. A Fill followed by ToString round-trips. For
	''' example, "05 Miete Rg.Nr. 123 vom 01.02.2020" gives 5, "Miete", "123" and 1 Feb 2020 and
	''' back again. This holds if 5 is a valid catalogue number and the current culture uses "." as
	''' its date separator.
	''' </summary>
	Public Class ClsForderungsbezeichnung

		Public Const DEFAULT_BEZEICHNUNG As String = "Rechnung"
		Public Const DEFAULT_BEZEICHNUNG_MEHRZAHL As String = "Rechnungen"

		''' <summary>
		''' Das Muster, welches wir nach 'von' oder 'vom' parsen
		''' </summary>
		''' <remarks>
		''' 2.6.2008
		''' bugfix #4723 im to-string-Format wird bei altfälligen Kostennoten 'vom' statt 'seit' verwendet
		''' Als Option bei der @to-string wurde daher 'seit' beigefügt.
		''' Die Option macht im parser keinen Sinn und ist nur auswertbar, wenn gewünscht.
		''' </remarks>
		Private Const VonPattern As String = "(von|vom|seit)\s+(?<datum>\d{1,2}\.\d{1,2}\.(\d{4}|\d{2}))"

		''' <summary>
		''' Das Muster, welches wir nach 'bis' parsen
		''' </summary>
		Private Const BisPattern As String = "bis\s+(?<datum>\d{1,2}\.\d{1,2}\.(\d{4}|\d{2}))"

		''' <summary>
		''' Der Datenstore hinter dem Property [Katalognummer]
		''' </summary>
		Private _Katalognummer As Integer?

		''' <summary>
		''' Der Datenstore hinter der Property [Bezeichnung]
		''' </summary>
		Private _Bezeichnung As String

		''' <summary>
		''' Der Datenstore hinter der Property [Rechnungsnummer]
		''' </summary>
		Private _Rechnungsnummer As String

		''' <summary>
		''' Der Datenstore hinter der Property [VonDatum]
		''' </summary>
		Private _VonDatum As Date?

		''' <summary>
		''' Der Datenstore hinter der Property [BisDatum]
		''' </summary>
		Private _BisDatum As Date?

		''' <summary>
		''' Bugfix #2754: Mit 'von den Außenständen des Berechtigten' soll die Forderungsbezeichnung nicht erweitert werden
		''' </summary>
		Private _Erweitert As Boolean

		''' <summary>
		''' Regex für Formularmuster von
		''' </summary>
		Private Shared ReadOnly _regexVon As New Regex(VonPattern)

		''' <summary>
		''' Regex für Formularmuster bis
		''' </summary>
		Private Shared ReadOnly _regexBis As New Regex(BisPattern)

		''' <summary>
		''' Lazy Zugriff auf den KatalognummerManager
		''' </summary>
		Private Shared ReadOnly _katalognummerManager As New Lazy(Of KatalognummerManager)(Function() New KatalognummerManager())

		''' <summary>
		''' Liefert den Manager für die Katalognummern
		''' </summary>
		Private Shared ReadOnly Property KatalognummerManager As KatalognummerManager
			Get
				' Lazy(Of T) in its default mode builds the manager once, on first use, even under
				' concurrent access.
				Return _katalognummerManager.Value
			End Get
		End Property

		''' <summary>
		''' Katalognummer oder <c>Null</c>, falls keine Katalognummer oder unbekannte Katalognummer verwendet wurde.
		''' </summary>
		Public Property Katalognummer As Integer?
			Get
				Return _Katalognummer
			End Get
			Set(value As Integer?)
				_Katalognummer = value
			End Set
		End Property

		''' <summary>
		''' Die reine Forderungsbezeichnung (z.B. Vergleich, Verzicht etc.). Hat mit dem Auffüllen der Bezeichnung zu tun. Auch Aufgrund BK entdeckt.
		''' </summary>
		Public Property Bezeichnung As String
			Get
				' With a positive catalogue number, a blank stored label reads as "Rechnung". The
				' field itself stays blank.
				If Katalognummer.HasValue AndAlso Katalognummer.Value > 0 AndAlso String.IsNullOrWhiteSpace(_Bezeichnung) Then
					Return DEFAULT_BEZEICHNUNG
				Else
					Return _Bezeichnung
				End If
			End Get
			Set(value As String)
				_Bezeichnung = value
			End Set
		End Property

		''' <summary>
		''' Die nach 'Nr.' an den Betrag angehängte Nummer, bzw. bei anderer Schreibweise die Rechnungsnummer
		''' </summary>
		Public Property Rechnungsnummer As String
			Get
				Return _Rechnungsnummer
			End Get
			Set(value As String)
				_Rechnungsnummer = value
			End Set
		End Property

		''' <summary>
		''' Das Datum, vom-bis anhand des Vorkommens von 'vom' erkennbar
		''' </summary>
		Public Property VonDatum As Date?
			Get
				Return _VonDatum
			End Get
			Set(value As Date?)
				_VonDatum = value
			End Set
		End Property

		''' <summary>
		''' Das Datum nach 'bis'
		''' </summary>
		Public Property BisDatum As Date?
			Get
				Return _BisDatum
			End Get
			Set(value As Date?)
				_BisDatum = value
			End Set
		End Property

		''' <summary>
		''' Gibt an, ob die Forderungsbezeichnung erweitert werden soll. 
		''' </summary>
		Public Property Erweitert As Boolean
			Get
				Return _Erweitert
			End Get
			Set(value As Boolean)
				_Erweitert = value
			End Set
		End Property


		''' <summary>
		''' Creates a new instance of <see cref="ClsForderungsbezeichnung"/>.
		''' </summary>
		Public Sub New()
			' This goes through the Byte overload, so a new instance has Katalognummer 0, not
			' Nothing, and Erweitert True.
			Me.New(CByte(0), String.Empty, String.Empty, Nothing, Nothing)
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="ClsForderungsbezeichnung"/> and initializes the properties.
		''' </summary>
		''' <param name="katalognummer">Katalognummer</param>
		''' <param name="bezeichnung">Die reine Forderungsbezeichnung</param>
		''' <param name="rechnungsnummer">Die nach 'Nr.' an den Betrag angehängte Nummer, bzw. bei anderer Schreibweise die Rechnungsnummer</param>
		''' <param name="vonDatum">Das Datum, vom-bis anhand des Vorkommens von 'vom' erkennbar</param>
		''' <param name="bisDatum">Das Datum nach 'bis'</param>
		Public Sub New(katalognummer As Integer?,
					   bezeichnung As String,
					   rechnungsnummer As String,
					   vonDatum As Date?,
					   bisDatum As Date?)
			Me.Katalognummer = katalognummer
			Me.Bezeichnung = bezeichnung
			Me.Rechnungsnummer = rechnungsnummer
			Me.VonDatum = vonDatum
			Me.BisDatum = bisDatum
			' Only the constructors set this to True. Clear, and so every Fill, resets it to
			' False, which makes ToString write "Rg.Nr." instead of "lt. RG-Nr.".
			Me.Erweitert = True
		End Sub

		''' <summary>
		''' Creates a new instance of <see cref="ClsForderungsbezeichnung"/> and initializes the properties.
		''' </summary>
		''' <param name="katalognummer">Katalognummer</param>
		''' <param name="bezeichnung">Die reine Forderungsbezeichnung</param>
		''' <param name="rechnungsnummer">Die nach 'Nr.' an den Betrag angehängte Nummer, bzw. bei anderer Schreibweise die Rechnungsnummer</param>
		''' <param name="vonDatum">Das Datum, vom-bis anhand des Vorkommens von 'vom' erkennbar</param>
		''' <param name="bisDatum">Das Datum nach 'bis'</param>
		Public Sub New(katalognummer As Byte,
					   bezeichnung As String,
					   rechnungsnummer As String,
					   vonDatum As Date?,
					   bisDatum As Date?)
			Me.New(CType(katalognummer, Integer?), bezeichnung, rechnungsnummer, vonDatum, bisDatum)
		End Sub


		''' <summary>
		''' Löscht die Eigenschaften der Instanz.
		''' </summary>
		Public Sub Clear()
			Me.Katalognummer = Nothing
			Me.Bezeichnung = String.Empty
			Me.Rechnungsnummer = String.Empty
			Me.VonDatum = Nothing
			Me.BisDatum = Nothing
			Me.Erweitert = False
		End Sub

		''' <summary>
		''' Liefert die Bezeichnung der Forderungsbezeichnung (z.B. Vergleich, Verzicht etc.)
		''' </summary>
		''' <param name="forderungsbezeichnung">zu trennender String</param>
		''' <returns>getrennte Forderungsbezeichnung</returns>
		Public Shared Function TrenneForderungsbezeichnungFürMb(forderungsbezeichnung As String) As ClsForderungsbezeichnung
			Dim result As New ClsForderungsbezeichnung()
			result.Fill(forderungsbezeichnung)
			Return result
		End Function

		''' <summary>
		''' Die reine Forderungsbezeichnung
		''' 
		''' </summary>
		''' <param name="forderungsbezeichnung">Anspruchbezeichnung</param>
		''' <history>
		''' 24.1.2008
		''' Vorverarbeitung der Bezeichnungen für die Integration von Aster
		''' </history>
		Public Sub Fill(forderungsbezeichnung As String)

			' Fill starts from a cleared instance, so nothing from an earlier call survives and
			' Erweitert ends up False.
			Clear()

			' Blank or Nothing input yields only the default label, with no catalogue number.
			If String.IsNullOrWhiteSpace(forderungsbezeichnung) Then
				Bezeichnung = DEFAULT_BEZEICHNUNG
				Return
			End If

			' ToStringInternal puts non-breaking spaces inside the label. They turn back into
			' plain spaces here so the label splits into tokens again.
			forderungsbezeichnung = forderungsbezeichnung.Trim().Replace(CStr(Chr(160)), " ")
			forderungsbezeichnung = forderungsbezeichnung.Trim().Replace(CStr(Chr(255)), " ")
			' This is a single pass, so three spaces become two and Split can still return empty
			' tokens.
			forderungsbezeichnung = forderungsbezeichnung.Trim().Replace("  ", " ")

			Dim forderung() As String = forderungsbezeichnung.Split(" "c)
			If forderung Is Nothing OrElse forderung.Length = 0 Then
				Return
			End If

			Dim strVon As String = String.Empty
			Dim strBis As String = String.Empty
			Dim isKtNr As Boolean = False
			Dim iStart As Integer = 0
			Dim lKtNr As Integer = 0
			Dim rah As RARuntime = RARuntime.Instance

			' The first token counts as a catalogue number only if it parses as an Integer and
			' passes RABetween(…, 1, 99). Anything else leaves lKtNr at 0, and the token becomes
			' the label.
			If IsNumeric(forderung(0)) AndAlso Integer.TryParse(forderung(0), lKtNr) AndAlso Not rah.RABetween(lKtNr, 1, 99) Then lKtNr = 0
			If lKtNr > 0 Then
				' A number in range but unknown to the manager still consumes the token, while
				' Katalognummer stays Nothing.
				If KatalognummerManager.IsValid(lKtNr) Then
					Me.Katalognummer = lKtNr
					isKtNr = KatalognummerManager.IsKatalogisierbarerAnspruch(lKtNr)
				End If
				' Dann Bewegungstext
				If forderung(0).Length > 2 Then
					' A numeric token longer than two characters keeps everything after its first
					' two characters as the start of the label, e.g. "0012" leaves "12".
					forderung(0) = forderung(0).Substring(2)
					iStart = 0
				Else
					iStart = 1
				End If
			End If
			If forderung.Length > iStart Then
				' The first remaining token always starts the label, even if it contains "Nr." or
				' a date keyword.
				Me.Bezeichnung = forderung(iStart)

				Dim isNrTeil As Boolean = False
				Dim isBezTeil As Boolean = True
				For y As Integer = iStart + 1 To forderung.Length - 1
					' InStr tests substrings case-sensitively, so tokens such as "davon" or
					' "Rg.Nr." also switch state. "Nr." is checked before "von", and "von" before
					' "bis". After a date keyword both flags are off, so every later plain token
					' is dropped, including the date itself.
					If InStr(forderung(y), "Nr.") > 0 Then
						isBezTeil = False
						isNrTeil = True
					ElseIf InStr(forderung(y), "von") > 0 OrElse
						  InStr(forderung(y), "vom") > 0 OrElse
						InStr(forderung(y), "seit") > 0 Then
						' Von/Vom ist nun ein Begriff
						isBezTeil = False
						isNrTeil = False
						' Versuchen, das Datum direkt nach dem 'Von' oder 'Vom' zu matchen
						Dim m As Match = _regexVon.Match(forderungsbezeichnung)
						If m.Success Then
							strVon = m.Groups("datum").Value
						End If
					ElseIf InStr(forderung(y), "bis") > 0 Then
						' BIS ist nun ein Begriff
						isBezTeil = False
						isNrTeil = False
						' Versuchen, das Datum direkt nach dem 'Bis' zu matchen
						Dim m As Match = _regexBis.Match(forderungsbezeichnung)
						If m.Success Then
							strBis = m.Groups("datum").Value
						End If
					Else
						If isBezTeil Then
							Me.Bezeichnung = Trim(Me.Bezeichnung & " " & forderung(y))
						Else
							If isNrTeil Then
								' Tokens after "Nr." collect into the invoice number,
								' space-separated, until a date keyword appears.
								Me.Rechnungsnummer = Trim(Me.Rechnungsnummer & " " & forderung(y))
							End If
						End If
					End If
				Next

				If isKtNr Then
					' ToString writes "lt." before "RG-Nr." when Erweitert is True. The "lt."
					' token lands in the label because it precedes the "Nr." token, so for
					' catalogisable claims it is removed here.
					Me.Bezeichnung = Trim(Replace(Me.Bezeichnung, " lt.", Nothing))
				End If
			End If

			' Erstes Datum Von
			If rah.RAIsDatum(strVon) Then
				' CDate parses under the current culture, so the day/month order of "1.2.2020"
				' depends on it.
				Me.VonDatum = CDate(strVon)
			Else
				Me.VonDatum = Nothing
			End If

			' Zweites Datum Bis
			If rah.RAIsDatum(strBis) Then
				Me.BisDatum = CDate(strBis)
			Else
				Me.BisDatum = Nothing
			End If

		End Sub

		''' <summary>
		''' Erzeugt eine Forderungsbezeichnung anhand der Eigenschaften der Instanz.
		''' </summary>
		''' <returns>Forderungsbezeichnung oder <c>String.Empty</c>, falls die Forderungsbezeichnung nicht erstellt
		''' werden konnte.</returns>
		Public Overrides Function ToString() As String
			' Nothing is written when there is neither a label nor a positive catalogue number.
			' With a positive number, the Bezeichnung getter supplies "Rechnung", so bezText below
			' is never Nothing.
			If String.IsNullOrWhiteSpace(Bezeichnung) AndAlso (Not Katalognummer.HasValue OrElse Katalognummer.Value = 0) Then
				Return String.Empty
			End If

			Return ToStringInternal(True)
		End Function

		''' <summary>
		''' Erzeugt aus den Eigenschaften der Instanz die Überbschrift.
		''' </summary>
		''' <returns>Überschrift oder <c>String.Empty</c>, falls die Überschrift nicht erstellt werden konnte.</returns>
		Public Function ToTitleString() As String
			If String.IsNullOrWhiteSpace(Bezeichnung) AndAlso (Not Katalognummer.HasValue OrElse Katalognummer.Value = 0) Then
				Return String.Empty
			End If

			Return ToStringInternal(False)
		End Function

		''' <summary>
		''' Erzeugt aus den Eineigenschaften der Instanz (Katalognummer, Bezeichnung) eine Forderungsbezeichnung.
		''' </summary>
		''' <param name="mitKatalognummer">Gibt an, ob eine Forderungsbezeichnung (<c>True</c>) oder Überschrift (<c>False</c>) erstellt werden soll.</param>
		''' <returns>Forderungsbezeichnung oder -titel</returns>
		Private Function ToStringInternal(mitKatalognummer As Boolean) As String
			' Side effect: the instance's own Rechnungsnummer becomes a trimmed, non-null string.
			Me.Rechnungsnummer = If(Me.Rechnungsnummer, String.Empty)
			Me.Rechnungsnummer = Me.Rechnungsnummer.Trim()

			Dim bezText As String = If(Katalognummer.HasValue AndAlso Katalognummer.Value > 0 AndAlso String.IsNullOrWhiteSpace(Me.Bezeichnung), DEFAULT_BEZEICHNUNG, Me.Bezeichnung)

			' MB auftrennen
			bezText = bezText.Trim().Replace(" "c, Chr(160))

			Dim stb = New Text.StringBuilder()
			' With Katalognummer Nothing, the comparison yields Nothing, which If treats as False.
			' "{0:00}" pads to two digits, so 5 gives "05 ".
			If mitKatalognummer AndAlso [Katalognummer] > 0 Then
				stb.AppendFormat("{0:00} ", [Katalognummer])
			End If

			stb.Append(bezText)
			If Not String.IsNullOrEmpty(Rechnungsnummer) Then
				' A label that already contains "Nr." gets the number without a second prefix.
				If bezText.Contains("Nr.") Then
					stb.AppendFormat(" {0}", Rechnungsnummer)
				Else
					' Both prefixes contain "Nr.", which is what Fill keys on to read the number
					' back.
					stb.Append(String.Format(" {0} {1}", If(Me.Erweitert, "lt. RG-Nr.", "Rg.Nr."), Rechnungsnummer))
				End If
			End If

			' A BisDatum without a VonDatum is not written.
			If VonDatum.HasValue Then
				If BisDatum.HasValue Then
					' "/" in a custom date format is the culture's date separator, so a culture
					' using "." writes "01.02.2020", the form the parser's patterns expect.
					stb.AppendFormat(" vom {0:dd/MM/yyyy} bis {1:dd/MM/yyyy}", VonDatum.Value, BisDatum.Value)
				Else
					stb.AppendFormat(" vom {0:dd/MM/yyyy}", VonDatum.Value)
				End If
			End If

			Return stb.ToString()
		End Function

	End Class
End Namespace
