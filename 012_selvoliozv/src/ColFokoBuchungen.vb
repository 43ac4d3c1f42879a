Imports talrevik.Business.StammDaten
Imports galvolin.common.ramain
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.ZvTypes
Imports Selvolio.ZV.Core.Extensions

Public Class ColFokoBuchungen

	Inherits Core.BaseCollection (Of ClsFokoBuchung)



	Private ReadOnly _storno As ClsStorno
	Public Sub New(ByRef storno As ClsStorno)
		_storno = storno
	End Sub



	Public Function GetBuchung(lfdNummer As Integer) As ClsFokoBuchung
		Return Me.FirstOrDefault(Function(b) b.LaufendeNummer = lfdNummer)
	End Function

    Public Overloads Function Clone() As ColFokoBuchungen

        Dim newStorno = If(_storno IsNot Nothing, _storno.Clone(), Nothing)
		Dim result = New ColFokoBuchungen(newStorno)
		For Each itm In Me
			result.Add(CType(itm.Clone(), ClsFokoBuchung))
		Next
		Return result
	End Function


    Public Sub InsertBuchung(buchung As ClsFokoBuchung)

		If (buchung Is Nothing) Then
			Throw New ArgumentNullException("buchung")
		End If

		If (Not buchung.Buchungsdatum.HasValue) Then
			' Undated bookings keep the position given by their own number.
			Me.Insert(buchung, buchung.LaufendeNummer)
		Else

			Dim vorZZ As Boolean = False
			For i As Integer = 0 To Count - 1
				Dim pos = Me(i)

				Dim bInserted = False

				If (pos.Buchungsart = BuchungsartEnum.Textzeile) Then
					vorZZ = True
				Else

					If (pos.Buchungsdatum.HasValue) Then

						' A later-dated pos takes the new booking in front of it. On the same day
						' only the listed new bookings go in front; all others keep scanning and
						' end up after that day's bookings.
						Select Case _
							DateDiff("d", pos.Buchungsdatum.Value, buchung.Buchungsdatum)

							Case Is < 0
								' buchungsdatum größer als das eingesetzte
								bInserted = True

							Case 0 ' gleich!!!
								' ggf. Textzeile einsetzen
								' nur wenn Nueintrag
								If (buchung.Status = BuchungsstatusEnum.StatusBuchungNeu) Then

									' bei mehreren Hauptforderungen am gleichen Tag
									' nur die letzte Hauptforderung DES TAGES löschen
									If (buchung.Buchungsart = BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf OrElse
											buchung.Buchungsart = BuchungsartEnum.ReduzierungErhöhungTäglicheHf OrElse
											buchung.Buchungsart = BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf OrElse
											buchung.Buchungsart = BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf OrElse
											buchung.Buchungsart = BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf OrElse
											buchung.Buchungsart = BuchungsartEnum.ReduzierungErhöhungJährlicheHf OrElse
											buchung.Buchungsart = BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer) Then
										bInserted = True
										Exit Select
									End If

								End If

								' KOM-4323 Einfügen von "Neben" der FoKo-Gebühr
								'     wenn dies eine VKZA (KoriZa) ist UND der Buchungsbetrag der FoKoGebühr entspricht

								'     beim ersten Import von Buchungen aus einem Forderungskonto
								'     werden keine Storno-Informationen gesetzt
								Dim istNebeneinBuchungMzgl = (_storno IsNot Nothing) AndAlso
									(buchung.Status = BuchungsstatusEnum.StatusBuchungNeu) AndAlso
									(buchung.Betrag = _storno.FokoGebühr) AndAlso
									(buchung.Buchungsdatum = _storno.Datum)

								' Fix für KOM-4323
								' Eine FoKo-Gebührenbuchung selbst wird nicht "Neben" einer anderen VkZU/VkZa verbucht
								If istNebeneinBuchungMzgl AndAlso (buchung.Buchungsart = BuchungsartEnum.VorgerichtlicheKosten OrElse buchung.Buchungsart = BuchungsartEnum.Hauptforderung) Then
									bInserted = True
								End If

						End Select


						If (bInserted) Then

							' i is zero-based but Insert takes a one-based position, so i + 1
							' lands directly before pos and i lands before the text line preceding
							' it.
							If (vorZZ) Then	' Nur Hf und WZF vor die Zinszeile einsetzen, alles andere (also z.B. MK) dahinter!
								If (pos.Buchungsart = BuchungsartEnum.Hauptforderung OrElse pos.Buchungsart = BuchungsartEnum.WeitereZinsforderung) Then
									' vor Zinszeile einsetzen
									Me.Insert(buchung, i)
								Else
									' hinter Zinszeile einsetzen
									Me.Insert(buchung, i + 1)
								End If
							Else
								' einfach hinter gefundenen Eintrag einsetzen
								Me.Insert(buchung, i + 1)
							End If

							Return

						End If
					End If

					' vorZZ is true only while the entry directly before is a text line, so any
					' booking resets it. Text lines are never chosen as insertion points.
					vorZZ = False

				End If
			Next

			' No later-dated booking exists, so the booking goes last.
			Me.Add(buchung)

		End If

	End Sub

	Public Function GetMaxDate() As Date?
		' Returns Nothing when no undated-free, uncancelled booking exists.
		Return Me.Where(Function(b) b.Buchungsdatum.HasValue AndAlso Not b.Storniert AndAlso Not b.Stornodatum.HasValue) _
		 .Max(Function(b) b.Buchungsdatum)
	End Function

	''' <summary>
	''' index is the one-based LaufendeNummer position. A text line may not take position 0, and
	''' out-of-range positions append through Add, which renumbers. Later entries keep their old
	''' numbers until Sort renumbers them.
	''' </summary>
	Public Overrides Sub Insert(item As ClsFokoBuchung, index As Integer)

		If item.LaufendeNummer <> index Then
			item.LaufendeNummer = index
		End If

		Dim minimumIndex As Integer = If(item.Buchungsart = BuchungsartEnum.Textzeile, 1, 0)

		If index >= minimumIndex AndAlso index <= Count Then
			If (index < 1) Then
				index = 1
			End If

			MyBase.Insert(item, index - 1)
		Else
			Add(item)
		End If

	End Sub

	Public Overrides Sub Add(item As ClsFokoBuchung)

		item.LaufendeNummer = Count + 1

		MyBase.Add(item)
	End Sub

	Public Sub Sort()

		Dim lstTemp As New List(Of ClsFokoBuchung)(Me)

		Clear()

		' KOM-3365 Absturz bei der Ab-/Zuschreibung der Forderung:
		' Arbeitsfunktion mehrfach generieren: erste Buchung 05.01.2017, neue Funktion am 15.03: folgen
		' zweite Funktion am 16.03: führt direkt zu Absturz. Ohne ist die dritte Funktion das Problem.
		' Mit 1. und 2. Funktion keine Undnungsbuchungsbildung
		' ohne die 2. Funktion wird der Fehler erst mit 2. Änderung erzeugt. Bei nur einer Änderung kein Abbruch.
		' Lösung: 3. Buchung mit InsertBuchung einfügen. Hiermit wird die 2. Buchung zu Änderung markiert
		' und damit die Ordnungsbuchung nur bis zur 3. gebildet ==> Freigabe am 08.05.2024

		Dim ct1 As RARuntime = RARuntime.Instance
		Dim val = Core.ZvConsts.MinBuchungsdatum
		' The ascending run is appended. Out-of-order dated bookings are placed via InsertBuchung,
		' and undated ones stay in sequence.
		For Each itm In lstTemp
			With itm
				If (.Buchungsdatum.HasValue) Then
					If (DateDiff(DateInterval.Day, val, .Buchungsdatum.Value) >= 0) Then
						val = .Buchungsdatum.Value
						Add(itm)
					Else
						InsertBuchung(itm)
					End If
				Else
					Add(itm)
				End If
			End With
		Next


		' Renumbers 1..n because Insert leaves following numbers unchanged.
		Dim li As Integer = 1
		For Each itm In Me
			itm.LaufendeNummer = li
			li = li + 1
		Next

	End Sub


	Public Sub LöseAufHfTextzeilen()

		' Runs backwards so RemoveAt(i - 1) does not shift entries still to be visited. It stops
		' at 1 because a predecessor is needed.
		For i = Count - 1 To 1 Step -1

			Dim buchung = Me(i)
			If (buchung.Buchungsart = BuchungsartEnum.Hauptforderung) Then
				Dim vorgänger = Me(i - 1)
				If (vorgänger.Buchungsart = BuchungsartEnum.Textzeile) Then
					Dim teile = ClsForderungsbezeichnung.TrenneForderungsbezeichnungFürMb(vorgänger.Buchungstext)
					If (teile.Katalognummer > 0 AndAlso teile.Katalognummer < 100) Then
						buchung.Forderungsbezeichnung = vorgänger.Buchungstext
						Me.RemoveAt(i - 1)
					End If
				End If
			End If

		Next


	End Sub


	Public Function CountBuchungenSaldenliste() As Integer
		Return Me.AsEnumerable().Count(Function(b) Not b.Buchungsart.IsMerkposten() AndAlso Not b.Buchungsart = BuchungsartEnum.Textzeile)
	End Function

End Class
