' Books individual postings of a claim account during recalculation: a partial interest waiver on
' one main-claim entry, a payment spread over cost interest, non-interest-bearing costs,
' interest-bearing costs, the main claim and its interest, a remainder spread over the main-claim
' entries, and the settling of cost entries. VerbucheZahlung drives the payment path. It calls the
' category helpers in an order that depends on the consumer-loan flags, and retries with debtor 0
' or with each debtor in turn while money is left. Every step reads and updates the shared
' _recalcState balances and the _summe totals, and amounts at or below 0.004999999999999, just
' under half a cent, count as settled throughout. A negative _recalcState.Hauptforderung carries
' an overpayment into the sweep that follows it.
Option Compare Text

#Region "Imports"

#End Region

Namespace Foko

	Partial Public Class Forderungskonto
		Implements ICloneable

#Region "Ereignisse"

#End Region

#Region "Klassenvariablen und Properties"

#End Region

#Region "Verbuchung"

		''' <summary>
		''' Applies a waiver booking to the main-claim entry whose one-based number is
		''' buchung.HfNummer; an out-of-range number leaves all sums untouched and only appends a
		''' note to the state text.
		''' </summary>
		Private Sub VerbucheHfZinsErlassTeilbetrag(buchung As ClsFokoBuchung, forderungen As ColFokoHfSatz)
			Dim zusatzText As String = String.Empty
			Dim erlassenerZins As Double = 0
			Dim hfSatz As ClsFokoHfSatz
			Dim teilbetrag As Double?

			If buchung.HfNummer < 1 OrElse buchung.HfNummer > forderungen.Count Then
				zusatzText = " (Zinserlass konnte nicht verrechnet werden)"
			Else
				hfSatz = forderungen(buchung.HfNummer - 1)
				' A positive amount is passed as the part to waive; a zero or sub-half-cent amount
				' passes Nothing to ErlasseZinsen.
				teilbetrag = Nothing
				If buchung.Betrag > 0.004999999999999 Then
					teilbetrag = buchung.Betrag
				End If
				' The waived interest is measured as the drop in MbZinsbetrag across the
				' ErlasseZinsen call, e.g. 120 before and 80 after gives 40, which is then taken
				' off both the running HF interest and the interest total.
				erlassenerZins = hfSatz.MbZinsbetrag
				Dim ergebnis As Core.OperationResult = ErlasseZinsen(hfSatz, teilbetrag)
				erlassenerZins -= hfSatz.MbZinsbetrag
				zusatzText = ergebnis.Message
			End If

			' Runs on both paths, so the state text always gets the booking text followed by
			' either the failure note or the message from ErlasseZinsen.
			_recalcState.Text = String.Format("{0}{1}", buchung.Buchungstext, zusatzText)
			_recalcState.HfZinsen -= erlassenerZins
			_summe.SummeHauptforderungszinsen -= erlassenerZins
		End Sub

		''' <summary>
		''' Distributes one dated payment over the account; an undated booking changes nothing, and
		''' aktuelleHfZyklisch is handed ByRef through to the main-claim helpers.
		''' </summary>
		Private Sub VerbucheZahlung(fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, buchung As ClsFokoBuchung, ByRef aktuelleHfZyklisch As Integer)
			Dim nachverteilung As Boolean
			Dim hfGetilgt As Boolean
			Dim schuldnerIndex As Integer
			Dim hfVortrag As Double
			Dim zahlung As ClsFokoBuchung
			Dim verteilung As Core.Zahlungsverteilung
			Dim vorgabeVerteilung As Core.Zahlungsverteilung
			Dim restbetrag As Double
			Dim zahlungsdatum As Date
			Dim schuldnerZuordnung As Integer
			Dim verrechnungsSchuldner As Integer

			If buchung.Buchungsdatum.HasValue Then
				' Works on a clone of the booking; restbetrag holds the still unallocated part and
				' is tested after each helper call before the next category is tried.
				zahlung = CType(buchung.Clone(), ClsFokoBuchung)
				verteilung = zahlung.Zahlungsverteilung
				' vorgabeVerteilung keeps the preset target of the payment while verteilung is
				' what the helpers receive; the fallback checks below compare the two.
				vorgabeVerteilung = verteilung
				restbetrag = zahlung.Betrag
				zahlungsdatum = zahlung.Buchungsdatum.Value
				schuldnerZuordnung = zahlung.SchuldnerZuordnung
				verrechnungsSchuldner = schuldnerZuordnung

				' The body runs once unless a Continue Do restarts it; each restart first moves
				' vorgabeVerteilung from one specific target to Standard, so every restart
				' condition can fire at most once and the loop ends.
				Do
					' Without the consumer-loan cost rule the order is cost interest, then
					' non-interest-bearing costs, then interest-bearing costs; the Else branch
					' moves cost interest to the end.
					If Not _stammdaten.Verbraucherdarlehen OrElse Not _config.VerbraucherkreditKosten Then
						VerbucheZahlungAufKostenzinsen(fokoView, restbetrag, verteilung, verrechnungsSchuldner, schuldnerZuordnung)
						' With several debtors and a payment tied to one of them, money left while
						' cost interest is still open is tried again with debtor 0, then the
						' debtor assignment is restored.
						If _stammdaten.Schuldner.Count > 1 AndAlso schuldnerZuordnung > 0 AndAlso restbetrag > 0.004999999999999 AndAlso _recalcState.Kostenzinsen > 0.004999999999999 Then
							verrechnungsSchuldner = 0
							VerbucheZahlungAufKostenzinsen(fokoView, restbetrag, verteilung, verrechnungsSchuldner, schuldnerZuordnung)
						End If
						verrechnungsSchuldner = schuldnerZuordnung

						If restbetrag > 0.004999999999999 Then
							VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
						End If
						' The retry with debtor 0 runs for a single debtor, or for a
						' debtor-assigned payment with several debtors, only while costs remain
						' and the preset target ranks below Hauptforderung in the enum order.
						If (_stammdaten.Schuldner.Count > 1 AndAlso schuldnerZuordnung > 0) OrElse _stammdaten.Schuldner.Count = 1 Then
							If restbetrag > 0.004999999999999 AndAlso _recalcState.Kosten > 0.004999999999999 AndAlso vorgabeVerteilung < Core.Zahlungsverteilung.Hauptforderung Then
								verrechnungsSchuldner = 0
								VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
							End If
						End If
						verrechnungsSchuldner = schuldnerZuordnung

						' A payment aimed at non-interest-bearing costs that still has money left
						' falls back to Standard; with ÜberzahlungNachBgb the whole order restarts
						' from the top, otherwise it simply moves on to the next category.
						If verteilung = Core.Zahlungsverteilung.Standard AndAlso vorgabeVerteilung = Core.Zahlungsverteilung.UnverzinslicheKosten AndAlso restbetrag > 0.004999999999999 Then
							vorgabeVerteilung = Core.Zahlungsverteilung.Standard
							If _stammdaten.ÜberzahlungNachBgb Then
								Continue Do
							End If
						End If

						If restbetrag > 0.004999999999999 Then
							VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
						End If
						If (_stammdaten.Schuldner.Count > 1 AndAlso schuldnerZuordnung > 0) OrElse _stammdaten.Schuldner.Count = 1 Then
							If restbetrag > 0.004999999999999 AndAlso _recalcState.Kosten > 0.004999999999999 AndAlso vorgabeVerteilung < Core.Zahlungsverteilung.Hauptforderung Then
								verrechnungsSchuldner = 0
								VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
							End If
						End If
						verrechnungsSchuldner = schuldnerZuordnung

						If verteilung = Core.Zahlungsverteilung.Standard AndAlso vorgabeVerteilung = Core.Zahlungsverteilung.VerzinslicheKosten AndAlso restbetrag > 0.004999999999999 Then
							vorgabeVerteilung = Core.Zahlungsverteilung.Standard
							If _stammdaten.ÜberzahlungNachBgb Then
								Continue Do
							End If
						End If
					Else
						' Consumer-loan cost order: non-interest-bearing, then interest-bearing
						' costs, each with the same debtor-0 retry, and cost interest last.
						VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
						If (_stammdaten.Schuldner.Count > 1 AndAlso schuldnerZuordnung > 0) OrElse _stammdaten.Schuldner.Count = 1 Then
							If restbetrag > 0.004999999999999 AndAlso _recalcState.Kosten > 0.004999999999999 AndAlso vorgabeVerteilung < Core.Zahlungsverteilung.Hauptforderung Then
								verrechnungsSchuldner = 0
								VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
							End If
						End If
						verrechnungsSchuldner = schuldnerZuordnung

						If verteilung = Core.Zahlungsverteilung.Standard AndAlso vorgabeVerteilung = Core.Zahlungsverteilung.UnverzinslicheKosten AndAlso restbetrag > 0.004999999999999 Then
							vorgabeVerteilung = Core.Zahlungsverteilung.Standard
							If _stammdaten.ÜberzahlungNachBgb Then
								Continue Do
							End If
						End If

						If restbetrag > 0.004999999999999 Then
							VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
						End If
						If (_stammdaten.Schuldner.Count > 1 AndAlso schuldnerZuordnung > 0) OrElse _stammdaten.Schuldner.Count = 1 Then
							If restbetrag > 0.004999999999999 AndAlso _recalcState.Kosten > 0.004999999999999 AndAlso vorgabeVerteilung < Core.Zahlungsverteilung.Hauptforderung Then
								verrechnungsSchuldner = 0
								VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
							End If
						End If
						verrechnungsSchuldner = schuldnerZuordnung

						If verteilung = Core.Zahlungsverteilung.Standard AndAlso vorgabeVerteilung = Core.Zahlungsverteilung.VerzinslicheKosten AndAlso restbetrag > 0.004999999999999 Then
							vorgabeVerteilung = Core.Zahlungsverteilung.Standard
							If _stammdaten.ÜberzahlungNachBgb Then
								Continue Do
							End If
						End If

						If restbetrag > 0.004999999999999 Then
							VerbucheZahlungAufKostenzinsen(fokoView, restbetrag, verteilung, verrechnungsSchuldner, schuldnerZuordnung)
						End If
						If _stammdaten.Schuldner.Count > 1 AndAlso schuldnerZuordnung > 0 AndAlso restbetrag > 0.004999999999999 AndAlso _recalcState.Kostenzinsen > 0.004999999999999 Then
							verrechnungsSchuldner = 0
							VerbucheZahlungAufKostenzinsen(fokoView, restbetrag, verteilung, verrechnungsSchuldner, schuldnerZuordnung)
						End If
						verrechnungsSchuldner = schuldnerZuordnung
					End If

					' Above the NVIndex the main claim is booked via the BGB helper and the method
					' returns from inside this block, so the post-loop sweep below does not run in
					' this case.
					If _ZvAktennummer.AsAktenindex > _config.NVIndex Then
						' A main claim already below half a cent, such as an earlier credit, is
						' kept as hfVortrag and added back when the new credit is written.
						If _recalcState.Hauptforderung < 0.004999999999999 Then
							hfVortrag = _recalcState.Hauptforderung
						Else
							hfVortrag = 0
						End If

						' A preset target in the range 1 to 3 as checked by RABetween is dropped
						' to Standard before the main claim is booked.
						If _raMain.RABetween(vorgabeVerteilung, 1, 3) Then
							verteilung = Core.Zahlungsverteilung.Standard
							vorgabeVerteilung = Core.Zahlungsverteilung.Standard
						End If

						If restbetrag > 0.004999999999999 Then
							VerbucheZahlungAufHfNachBgb(fokoView, restbetrag, verteilung, aktuelleHfZyklisch)
						End If

						If verteilung = Core.Zahlungsverteilung.Standard AndAlso vorgabeVerteilung = Core.Zahlungsverteilung.Hauptforderung AndAlso restbetrag > 0.004999999999999 Then
							vorgabeVerteilung = Core.Zahlungsverteilung.Standard
							If _stammdaten.ÜberzahlungNachBgb Then
								Continue Do
							End If
							VerbucheZahlungAufHfNachBgb(fokoView, restbetrag, verteilung, aktuelleHfZyklisch)
						End If

						' Overpayment: with the main claim at or below zero, the leftover is
						' parked as a negative main claim, then offered to cost interest, to costs
						' with debtor 0 and then debtor by debtor, and finally to HF interest.
						If _recalcState.Hauptforderung <= 0 AndAlso restbetrag > 0.004999999999999 Then
							verteilung = Core.Zahlungsverteilung.Standard
							_recalcState.Hauptforderung = -restbetrag
							verrechnungsSchuldner = -1
							If _recalcState.Kostenzinsen > 0.004999999999999 Then
								VerbucheZahlungAufKostenzinsen(fokoView, restbetrag, verteilung, verrechnungsSchuldner, schuldnerZuordnung)
							End If
							If _recalcState.Kosten > 0.004999999999999 AndAlso restbetrag > 0.004999999999999 Then
								verrechnungsSchuldner = 0
								VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
								If restbetrag > 0.004999999999999 Then
									If _stammdaten.Schuldner.Count > 1 Then
										For schuldnerIndex = 1 To _stammdaten.Schuldner.Count
											verrechnungsSchuldner = schuldnerIndex
											VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
											If restbetrag < 0.004999999999999 Then
												Exit For
											End If
										Next
									End If
									If restbetrag > 0.004999999999999 Then
										verrechnungsSchuldner = 0
										VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
										If _stammdaten.Schuldner.Count > 1 Then
											For schuldnerIndex = 1 To _stammdaten.Schuldner.Count
												verrechnungsSchuldner = schuldnerIndex
												VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
												If restbetrag < 0.004999999999999 Then
													Exit For
												End If
											Next
										End If
									End If
								End If
							End If
							verrechnungsSchuldner = -1
							If _recalcState.HfZinsen > 0.004999999999999 AndAlso restbetrag > 0.004999999999999 Then
								VerbucheZahlungAufHfNachBgb(fokoView, restbetrag, verteilung, aktuelleHfZyklisch)
							End If
							' Example: a leftover of 30 after the sweeps and an earlier credit of
							' -10 gives a main claim of -40.
							_recalcState.Hauptforderung = -restbetrag + hfVortrag
						End If
						Exit Sub
					End If

					' Outside the NV path the main claim and its interest are booked together,
					' with one fallback booking after the preset target is reset; hfGetilgt and
					' nachverteilung start False as VB locals and only change through that helper.
					If _raMain.RABetween(vorgabeVerteilung, 1, 3) Then
						verteilung = Core.Zahlungsverteilung.Standard
						vorgabeVerteilung = Core.Zahlungsverteilung.Standard
					End If

					If restbetrag > 0.004999999999999 Then
						VerbucheZahlungAufHfUndHfZinsen(fokoView, zahlung, restbetrag, verteilung, vorgabeVerteilung, nachverteilung, hfGetilgt, aktuelleHfZyklisch)
					End If

					If verteilung = Core.Zahlungsverteilung.Standard AndAlso vorgabeVerteilung = Core.Zahlungsverteilung.Hauptforderung AndAlso restbetrag > 0.004999999999999 Then
						vorgabeVerteilung = Core.Zahlungsverteilung.Standard
						If _stammdaten.ÜberzahlungNachBgb Then
							Continue Do
						End If
						VerbucheZahlungAufHfUndHfZinsen(fokoView, zahlung, restbetrag, verteilung, vorgabeVerteilung, nachverteilung, hfGetilgt, aktuelleHfZyklisch)
					End If

					Exit Do
				Loop

				' A negative main claim, or a repaid consumer loan with money left, triggers the
				' overpayment sweep. For consumer loans restbetrag is kept and nachverteilung set;
				' otherwise the credit becomes restbetrag, e.g. a main claim of -50 is swept as
				' 50, and a leftover of 30 is written back as -30.
				If _recalcState.Hauptforderung < 0 OrElse (hfGetilgt AndAlso _stammdaten.Verbraucherdarlehen AndAlso restbetrag > 0.004999999999999) Then
					verteilung = Core.Zahlungsverteilung.Standard
					If _stammdaten.Verbraucherdarlehen Then
						nachverteilung = True
					Else
						restbetrag = -_recalcState.Hauptforderung
					End If
					verrechnungsSchuldner = -1
					If _recalcState.Kostenzinsen > 0.004999999999999 Then
						VerbucheZahlungAufKostenzinsen(fokoView, restbetrag, verteilung, verrechnungsSchuldner, schuldnerZuordnung)
					End If
					If _recalcState.Kosten > 0.004999999999999 AndAlso restbetrag > 0.004999999999999 Then
						verrechnungsSchuldner = 0
						VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
						If restbetrag > 0.004999999999999 Then
							If _stammdaten.Schuldner.Count > 1 Then
								For schuldnerIndex = 1 To _stammdaten.Schuldner.Count
									verrechnungsSchuldner = schuldnerIndex
									VerbucheZahlungAufUnverzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
									If restbetrag < 0.004999999999999 Then
										Exit For
									End If
								Next
							End If
							If restbetrag > 0.004999999999999 Then
								verrechnungsSchuldner = 0
								VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
								If _stammdaten.Schuldner.Count > 1 Then
									For schuldnerIndex = 1 To _stammdaten.Schuldner.Count
										verrechnungsSchuldner = schuldnerIndex
										VerbucheZahlungAufVerzinslicheKosten(fokoView, zahlungsdatum, restbetrag, verteilung, verrechnungsSchuldner)
										If restbetrag < 0.004999999999999 Then
											Exit For
										End If
									Next
								End If
							End If
						End If
					End If
					verrechnungsSchuldner = -1
					If _recalcState.HfZinsen > 0.004999999999999 AndAlso restbetrag > 0.004999999999999 Then
						VerbucheZahlungAufHfUndHfZinsen(fokoView, zahlung, restbetrag, verteilung, vorgabeVerteilung, nachverteilung, hfGetilgt, aktuelleHfZyklisch)
					End If
					_recalcState.Hauptforderung = -restbetrag
				End If
			End If
		End Sub

		''' <summary>
		''' Pays restbetrag (ByRef, left holding what remains) into the main-claim entries. With
		''' aktuelleHfZyklisch 0 it walks _hfSätze front to back over every entry and records each
		''' settled part as a line; otherwise it walks back to front over entries whose Zinsart
		''' contains L, case-insensitive under Option Compare Text, and records no lines. An empty
		''' list changes nothing.
		''' </summary>
		Private Sub VerteileRestzahlung(fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, buchung As ClsFokoBuchung, ByRef restbetrag As Double, aktuelleHfZyklisch As Integer)
			Dim index As Integer
			Dim startIndex As Integer
			Dim endIndex As Integer
			Dim schritt As Integer
			Dim offenerBetrag As Double

			If aktuelleHfZyklisch = 0 Then
				startIndex = 0
				endIndex = _hfSätze.Count - 1
				schritt = 1
			Else
				startIndex = _hfSätze.Count - 1
				endIndex = 0
				schritt = -1
			End If

			For index = startIndex To endIndex Step schritt
				If aktuelleHfZyklisch = 0 Then
					offenerBetrag = _hfSätze(index).Betrag
					If offenerBetrag > 0.004999999999999 Then
						' Example: entries 100 and 50 with 120 paid: the first drops to -20, so it
						' is zeroed, 100 is recorded and 20 carries on; the second drops to 30, 20
						' is recorded and restbetrag becomes 0.
						_hfSätze(index).Betrag = _hfSätze(index).Betrag - restbetrag
						If _hfSätze(index).Betrag <= 0.004999999999999 Then
							restbetrag = -_hfSätze(index).Betrag
							_hfSätze(index).Betrag = 0
							' Paying off an entry completely resets the booking's distribution to
							' Standard.
							buchung.Zahlungsverteilung = Core.Zahlungsverteilung.Standard
							AddZeilenweiseZahlungsverrechnung(fokoView, offenerBetrag, 0, "HF-Nr. " & CStr(_hfSätze(index).LfdNummer), False)
						Else
							AddZeilenweiseZahlungsverrechnung(fokoView, restbetrag, 0, "HF-Nr. " & CStr(_hfSätze(index).LfdNummer), False)
							restbetrag = 0
						End If
					End If
				ElseIf InStr(1, _hfSätze(index).Zinsart, "L") > 0 Then
					offenerBetrag = _hfSätze(index).Betrag
					If offenerBetrag > 0.004999999999999 Then
						_hfSätze(index).Betrag -= restbetrag
						If _hfSätze(index).Betrag <= 0.004999999999999 Then
							restbetrag = -_hfSätze(index).Betrag
							' The backward pass clamps an overshoot below zero to zero, so the
							' exact-zero test below can end the loop.
							If restbetrag < 0 Then
								restbetrag = 0
							End If
							_hfSätze(index).Betrag = 0
							buchung.Zahlungsverteilung = Core.Zahlungsverteilung.Standard
						Else
							restbetrag = 0
						End If
					End If
				End If

				' The loop stops only on an exact zero; an exact payoff yields -0, which compares
				' equal.
				If restbetrag = 0 Then
					Exit For
				End If
			Next
		End Sub

		''' <summary>
		''' Settles betrag against the dated _kosten entries due on or before zahlungsdatum, in list
		''' order, and returns the unused part; a betrag at or below half a cent returns 0. A
		''' negative verrechnungsSchuldner matches every entry, otherwise only entries with that
		''' SchuldnerZuordnung.
		''' </summary>
		Private Function VerbucheZahlungAufKosten(zahlungsdatum As Date, betrag As Double, aufUnverzinslicheKosten As Boolean, verrechnungsSchuldner As Integer, basiskosten As Boolean) As Double
			If betrag <= 0.004999999999999 Then
				Return 0
			End If

			For Each kostenSatz As ClsFokoHfSatz In _kosten
				Dim verzinslich As Boolean
				Dim basiszins As Boolean
				Dim offen As Double

				With kostenSatz
					offen = .Betrag
					If offen > 0.004999999999999 Then
						If .Datum.HasValue Then
							If .Datum <= zahlungsdatum Then
								If verrechnungsSchuldner < 0 OrElse .SchuldnerZuordnung = verrechnungsSchuldner Then
									' Entries with LfdHfNummer 7 and Pauschal interest are settled
									' on the non-interest-bearing pass regardless of what
									' IsVerzinslich says.
									Dim istSonderposten As Boolean = .LfdHfNummer = 7
									verzinslich = .IsVerzinslich()
									basiszins = .Zinskennung = Core.Zinsart.Basiszins

									If istSonderposten AndAlso aufUnverzinslicheKosten = True AndAlso kostenSatz.Zinskennung = Core.Zinsart.Pauschal Then
										' Example: open 30 and betrag 50 gives offen -20, so the
										' total drops by 30 (50 + -20), 20 carries on and the
										' entry is zeroed; with betrag 10 the entry keeps 20 and
										' betrag becomes 0.
										offen -= betrag
										If offen < 0 Then
											_summe.SummeUnverzinslicheKosten -= betrag + offen
											betrag = -offen
											offen = 0
										Else
											_summe.SummeUnverzinslicheKosten -= betrag
											betrag = 0
										End If
									ElseIf aufUnverzinslicheKosten AndAlso Not verzinslich Then
										offen -= betrag
										If offen < 0 Then
											_summe.SummeUnverzinslicheKosten -= betrag + offen
											betrag = -offen
											offen = 0
										Else
											_summe.SummeUnverzinslicheKosten -= betrag
											betrag = 0
										End If
									ElseIf Not aufUnverzinslicheKosten Then
										' Interest-bearing costs are only taken when their
										' base-rate flag matches basiskosten, so base-rate and
										' other interest-bearing costs are settled in separate
										' calls.
										If verzinslich AndAlso basiskosten = basiszins Then
											offen -= betrag
											If offen < 0 Then
												_summe.SummeVerzinslicheKosten -= betrag + offen
												betrag = -offen
												offen = 0
											Else
												_summe.SummeVerzinslicheKosten -= betrag
												betrag = 0
											End If
										End If
									End If
								End If
								' Written back for every due entry of a matching debtor, also when
								' no branch applied and offen is unchanged.
								.Betrag = offen
							End If
						End If
					End If

					' Ends as soon as the payment is used up.
					If betrag <= 0 Then
						Exit For
					End If
				End With
			Next

			Return betrag
		End Function

#End Region

	End Class

End Namespace
