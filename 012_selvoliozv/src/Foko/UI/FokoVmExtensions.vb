' Builds the rows of a Forderungskonto view model from an account, its bookings and its parties,
' through a shared row formatter. Init sets the title and header; the Add* extensions then append
' formatted booking, interest and payment rows as the recalculation walks the bookings. FillRubrum
' rebuilds the heading block: file number, creditor and debtor addresses with their representative
' chains, titles and principal claims. FillFokoende runs last and writes the summary blocks into
' Summen. All amount tests use the same half-cent threshold, and one settings object is read once
' and shared by every call.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Selvolio.ZV.Adressen
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Utils
Imports selvolio.zv.Foko.Core
Imports selvolio.zv.ClsFokoStammdaten
Imports selvolio.math.Financial
Imports Selvolio.ZV.UI
Imports Selvolio.ZV.UI.ViewModel
Imports Selvolio.Common.Settings
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports Config = selvolio.zv.Core.Configuration

Namespace Foko.UI

	Module FokoVmExtensions

		''' <summary>
		''' Depth limit for representative chains. AddAddressToRubrumRecursive stops once the level
		''' exceeds this value, so a chain can show at most ten levels below the starting address.
		''' </summary>
		Const MaxVertreterlevel = 10
		Private Const AbzüglichAufHauptforderunggszinsen_ As String =
				"abzüglich auf Hauptforderungszinsen und Hauptforderung verrechneter Zahlung in Höhe von "

		''' <summary>
		''' Non-breaking space used between amount and currency and as the text of blank info rows,
		''' so an amount never wraps away from its currency and a blank row is not treated as empty
		''' text.
		''' </summary>
		Private Const NonBreakingWS = ChrW(&HA0)

		''' <summary>
		''' Loaded once when the module is first used and shared by every call here. Later changes
		''' to the settings are only seen if the returned object reflects them.
		''' </summary>
		ReadOnly _settings As Settings.ZvSettings = Settings.Factory.LibFactory.GetZvSettings()

		<Extension()>
		Public Sub Init(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				foko As Forderungskonto,
				recalcDate As Date)

			' Call this before any Add* method so the header row is the first entry in Buchungen.
			' FillFokoende's Buchungen.Count > 1 test relies on this to tell a header-only list
			' from one with real rows.
			vm.Title = formatter.RenderTitle(foko, recalcDate)
			vm.Buchungen.Add(formatter.RenderHeader())
		End Sub

		<Extension()>
		Public Sub AddBuchung(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				recalcState As FokoRecalcState,
				lfdDatum As Boolean,
				einzelkostenSchuldner As ColFokoEinzelkostenSchuldner,
				buchung As ClsFokoBuchung)

			Dim row = formatter.RenderBuchung(recalcState, lfdDatum, einzelkostenSchuldner, buchung)
			' The formatter may return Nothing to suppress a booking. Such bookings simply leave
			' no row.
			If row IsNot Nothing Then vm.Buchungen.Add(row)
		End Sub

		<Extension()>
		Public Sub AddZeilenweiseZahlungsverrechnung(
				vm As FokoVm, 
				formatter As IUiRowFormatter, 
				betrag As Double, 
				schuldner As Integer, 
				verrechnung As String, 
				schuldnerAusgeben As Boolean)

			Dim row = formatter.RenderZeilenweiseZahlungsverrechnung(betrag, schuldner, verrechnung, schuldnerAusgeben)
			If row IsNot Nothing Then
				' The row goes into Zahlungspuffer rather than Buchungen, with any Tag the
				' formatter set cleared, so it carries no link back to a booking.
				row.Tag = Nothing
				vm.Zahlungspuffer.Add(row)
			End If
		End Sub

		<Extension()>
		Sub AddZinszeile(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				startDatum As Date?,
				endDatum As Date?,
				zinstage As Integer,
				hfBetrag As Double,
				hfZins As Double,
				zinsbetrag As Double,
				Optional zinsart As Zinsart = Nothing)

			Dim row = formatter.RenderZinszeile(
					startDatum, 
					endDatum, 
					zinstage, 
					hfBetrag, 
					hfZins, 
					zinsbetrag, 
					zinsart)

			If row IsNot Nothing Then
				' Interest rows are collected in Zinspuffer, separately from Buchungen, with the
				' Tag cleared like the payment-allocation rows.
				row.Tag = Nothing
				vm.Zinspuffer.Add(row)
			End If
		End Sub

		<Extension()>
		Public Sub AddTextzeile(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				recalcState As FokoRecalcState,
				buchung As ClsFokoBuchung)

			Dim row = formatter.RenderTextzeile(recalcState, buchung)
			If row IsNot Nothing Then vm.Buchungen.Add(row)
		End Sub

		<Extension()>
		Public Sub AddForderungsbezeichnung(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				recalcState As FokoRecalcState,
				forderungsbezeichnung As String)

			Dim row = formatter.RenderForderungsbezeichnung(recalcState, forderungsbezeichnung)
			If row IsNot Nothing Then vm.Buchungen.Add(row)
		End Sub

		<Extension()>
		Public Sub AddInfozeile(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				buchungstext As String)

			Dim row = formatter.RenderInfozeile(buchungstext)
			If row IsNot Nothing Then
				' Info rows carry no booking reference, so any Tag set by the formatter is
				' dropped.
				row.Tag = Nothing
				vm.Buchungen.Add(row)
			End If
		End Sub

		<Extension()>
		Public Sub AddZahlung(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				buchung As ClsFokoBuchung)

			' Buchungsdatum is read through .Value, so a booking without a date throws here. The
			' text looks like " - Zahlung vom 05.03.21", with a two-digit year.
			Dim text = $" - {buchung.Buchungstext} vom {buchung.Buchungsdatum.Value.ToString("dd.MM.yy")}"
			Dim row = formatter.RenderZahlungsinfo(text, buchung.Betrag.ToString("#,###,##0.00"))
			If row IsNot Nothing Then
				' Unlike the other rows, payment rows keep the booking in Tag so the view can map
				' the row back to its source booking.
				row.Tag = buchung
				vm.Buchungen.Add(row)
			End If
		End Sub

		<Extension()>
		Public Sub AddZahlungsinfo(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				buchungstext As String,
				betrag As Double)

			' The amount is formatted with the current culture's separators. For example, 1234.5
			' renders as "1.234,50" under German culture.
			Dim row = formatter.RenderZahlungsinfo(buchungstext, betrag.ToString("#,###,##0.00"))
			If row IsNot Nothing Then vm.Buchungen.Add(row)
		End Sub

		<Extension()>
		Public Sub AddZahlungssumme(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				buchungstext As String,
				betrag As Double,
				Optional addEmptyRow As Boolean = False)

			Dim row = formatter.RenderZahlungssumme(buchungstext, betrag.ToString("#,###,##0.00"))
			If row IsNot Nothing Then
				vm.Buchungen.Add(row)
				If addEmptyRow Then
					' The optional trailing row is an info row containing only a non-breaking
					' space, which acts as a visual separator after the sum.
					row = formatter.RenderInfozeile(NonBreakingWS)
					vm.Buchungen.Add(row)
				End If
			End If
		End Sub

		<Extension()>
		Public Sub AddKosten(
				vm As FokoVm,
				formatter As IUiRowFormatter,
				recalcState As FokoRecalcState,
				buchung As ClsFokoBuchung)

			Dim row = formatter.RenderKosten(recalcState, buchung)
			If row IsNot Nothing Then vm.Buchungen.Add(row)
		End Sub

		<Extension()>
		Public Sub FillRubrum(vm As FokoVm, foko As Forderungskonto, anzeigedatum As Date)
			Dim runtime = RARuntime.Instance
			Dim bevollmächtigtenAdressnummer = _settings.Values.BevollmaechtigterAdressnummer

			' Rubrum is rebuilt from scratch on every call, so calling FillRubrum again replaces
			' the previous heading rather than appending to it.
			vm.Rubrum.Clear()

			' Chooses between the structured file-number format with an optional Unterkonto and
			' the plain ToString form, depending on the runtime's conversion state.
			Dim nachKonvertierung = runtime.RAbWelcherKonvertierungsStand(Konvertierungsstand.Aktnr_2010)

			Dim sbAktennummer = New StringBuilder
			sbAktennummer.Append("F O R D E R U N G S K O N T O  Akte: ")

			If nachKonvertierung Then
				sbAktennummer.Append(foko.ZvAktennummer.AsAktennummer)
				If String.IsNullOrEmpty(foko.ZvAktennummer.Unterkonto) Then
					' nichts
				Else
					sbAktennummer.AppendFormat(" Unterkonto: {0}", foko.ZvAktennummer.Unterkonto)
				End If
			Else
				sbAktennummer.Append(foko.ZvAktennummer.ToString)
			End If

			' Trim is applied only for the emptiness test. A non-blank Zusatzbezeichnung is
			' appended untrimmed after " / ".
			If String.IsNullOrEmpty(Trim(foko.Stammdaten.Zusatzbezeichnung)) Then
				' nichts
			Else
				sbAktennummer.AppendFormat(" / {0}", foko.Stammdaten.Zusatzbezeichnung)
			End If

			sbAktennummer.AppendFormat(" Stand: {0:dd.MM.yyyy}", anzeigedatum)
			vm.Rubrum.Add(New UiRow(RowTypeFoko.RubrumAktennummer, RowType.Info1, sbAktennummer.ToString))
			vm.Rubrum.Add(UiRow.Leerzeile)

			Dim gläubigerText = ZvUtils.GetGläubigerüberschrift
			vm.Rubrum.Add(New UiRow(RowTypeFoko.RubrumGläubigerschuldnerHauptUeberschrift, RowType.RubrumGläubigerSchuldnerUeberschrift, gläubigerText))
			' Creditors and debtors go through the same address builder. The row type passed in
			' decides which PKA entry, main-address row type and debtor-specific address options
			' apply.
			FillRubrumAddresses(vm, foko, foko.Stammdaten.Gläubiger, RowType.RubrumGläubiger, bevollmächtigtenAdressnummer)

			vm.Rubrum.Add(New UiRow(RowTypeFoko.RubrumGläubigerschuldnerHauptUeberschrift, RowType.RubrumSchuldnerUeberschrift, "Schuldner:"))
			FillRubrumAddresses(vm, foko, foko.Stammdaten.Schuldner, RowType.RubrumSchuldner, bevollmächtigtenAdressnummer)

			' The title block appears when there is at least one title or the consumer-loan flag
			' is set. In the second case the flag adds its own line after the titles.
			If foko.Stammdaten.Titel.Count > 0 OrElse foko.Stammdaten.Verbraucherdarlehen Then
				vm.Rubrum.Add(New UiRow(RowTypeFoko.RubrumGläubigerschuldnerHauptUeberschrift, RowType.RubrumGlaeubigerschuldnerTitel, "Forderung / Titel:"))

				For Each item In foko.Stammdaten.Titel
					vm.Rubrum.Add(New UiRow(RowTypeFoko.RubrumGlaeubigerschuldnerTitelZeile, RowType.RubrumGlaeubigerschuldnerTitelZeile, item))
				Next

				If foko.Stammdaten.Verbraucherdarlehen Then vm.Rubrum.Add(New UiRow(RowTypeFoko.RubrumGlaeubigerschuldnerTitelZeile, RowType.RubrumGlaeubigerschuldnerTitelZeile, "Zinsen nach Verbraucherdarlehen"))
				vm.Rubrum.Add(UiRow.Leerzeile)
			End If

			' The principal-claim block comes last in the heading, after the blank line that
			' closes the title block.
			DarstellungHfEgalWie(vm, foko)
		End Sub

		Private Sub DarstellungHfEgalWie(fokoView As FokoVm, foko As Forderungskonto)
			' Nothing is written unless there are claim strings and at least one of the two layout
			' flags is set. If both flags are set, the side-by-side layout wins.
			If Not foko.ForderungsStringsFuerRubrum.Any Then Exit Sub
			Dim hfAnzeigen = foko.DarstellungHfNebeneinander OrElse foko.DarstellungHfUntereinander
			If Not hfAnzeigen Then Exit Sub

			fokoView.Rubrum.Add(New UiRow(RowTypeFoko.RubrumGläubigerschuldnerHauptUeberschrift, RowType.RubrumGlaeubigerschuldnerTitel, "Hauptforderung:"))

			Dim hauptforderungenNeu = foko.ForderungsStringsFuerRubrum
			' Payment information is merged into the claim list in one of two ways: individual
			' payment strings, or a single cumulative sentence. The cumulative sentence is used
			' only when the individual flag is off.
			If foko.ZahlungRubrumEinzel Then
				' Zahlungstext mit übernehmen
				hauptforderungenNeu = hauptforderungenNeu.Concat(foko.ZahlungsStringsFuerRubrum)
			Else
				' Summentext mit anhängen
				If foko.ZahlungRubrumKumuliert Then
					' Payments below half a cent are treated as zero. For example, 0.004 adds no
					' sentence, while 0.005 adds "abzüglich … Zahlung in Höhe von 0,01 EUR" under
					' German rounding and culture.
					If foko.ZahlungForRubrum > 0.004999999999999 Then
						hauptforderungenNeu = hauptforderungenNeu.Concat(
							Enumerable.Repeat($"{AbzüglichAufHauptforderunggszinsen_}{foko.ZahlungForRubrum.ToString("#,###,##0.00")} {foko.Stammdaten.Währung}", 1))
					End If
				End If
			End If

			If foko.DarstellungHfNebeneinander Then
				' Side by side: all claim and payment strings are joined with ", " into one row.
				fokoView.Rubrum.Add(New UiRow(
					RowTypeFoko.RubrumHauptforderungZeile, 
					RowType.Zugehoerigkeitsstern, 
					String.Join(", ", hauptforderungenNeu)))
			ElseIf foko.DarstellungHfUntereinander Then
				' One below the other: each string becomes its own row. The query is enumerated
				' here, once.
				fokoView.Rubrum.AddRange(
					hauptforderungenNeu.Select(Function(x)
							Return New UiRow(
							RowTypeFoko.RubrumHauptforderungZeile, 
							RowType.Zugehoerigkeitsstern, x)
						End Function))
			End If
			fokoView.Rubrum.Add(UiRow.Leerzeile)
		End Sub

		''' <summary>
		''' Writes one party side (creditor or debtor) into Rubrum. First comes an optional PKA
		''' block for the first address, then the numbered addresses with their representative
		''' chains, then an optional authorised-representative line and a closing blank row.
		''' </summary>
		Private Sub FillRubrumAddresses(
				fokoView As FokoVm,
				foko As Forderungskonto,
				adressen As ColFokoBeteiligte,
				zeilentyp As RowType,
				bevollmächtigtenAdressnummer As Integer)

			' Adressen, die keine natürlichen Personen sind, sind Firmen/Behörden
			' Werden Firmen/Behörden "als arbeitet..." gesetzt, dann existieren für die Firma/Behörde zwingend ein oder mehrere Vertreter
			' Der Text muss also sinngemäß heißen:
			' Testfirma GmBH 
			' als Schuldnerin arbeitet..

			If adressen.Count = 0 Then Exit Sub

			Dim fokoZeilentyp As RowTypeFoko

			Dim pka As ParteiKraftAmtes = Nothing
			' For any row type other than the creditor or debtor types, pka stays Nothing and
			' fokoZeilentyp keeps its default value.
			If zeilentyp = RowType.RubrumGläubiger Then
				fokoZeilentyp = RowTypeFoko.RubrumGläubigerInfo
				pka = foko.Stammdaten.PkaGläubiger
			ElseIf zeilentyp = RowType.RubrumSchuldner Then
				fokoZeilentyp = RowTypeFoko.RubrumSchuldnerInfo
				pka = foko.Stammdaten.PkaSchuldner
			End If

			Dim lfdBeginnMitZähler = 0

			If pka IsNot Nothing AndAlso pka.PkaTyp <> ZvTypes.PkaEnum.OhnePKA Then
				' With an active PKA, the first party address is shown as the main organisation.
				' When there are several parties it is prefixed "1. " so it matches the numbering
				' of the following addresses.
				Dim adresseParentOrganisation = AdressenUtils.LoadAdresse(adressen(0).Adressnummer)
				Dim sbParentOrganisation = New StringBuilder
				AdressenUtils.AppendAddressToStringBuilder(
					sbParentOrganisation, adresseParentOrganisation, False, False, False, False, False, False, foko.ErsteAdresszeileUebernehmen)
				If adressen.Count > 1 Then
					sbParentOrganisation.Insert(0, "1. ")
				End If

				If zeilentyp = RowType.RubrumGläubiger Then
					fokoView.Rubrum.Add(New UiRow(
										RowTypeFoko.RubrumHauptAdresse, 
										RowType.RubrumGläubigerHauptAdresse,
										$"{sbParentOrganisation.ToString}"))
				ElseIf zeilentyp = RowType.RubrumSchuldner Then
					fokoView.Rubrum.Add(New UiRow(
										RowTypeFoko.RubrumHauptAdresse, 
										RowType.RubrumSchuldnerHauptAdresse, 
										$"{sbParentOrganisation.ToString}"))
				End If

				Dim pkaHolderAdresse = AdressenUtils.LoadAdresse(pka.VertrittAdressnummer)
				sbParentOrganisation.Clear()
				' Builds "als <PKA-Typ> für <Bezeichnung> <Anschrift>". Replacing double spaces
				' removes the gap left when the PKA type text or Bezeichnung is empty.
				sbParentOrganisation.Append($"als {ZvUtils.PkaIndexToString(pka.PkaTyp)} für {pka.Bezeichnung} ".Replace("  ", " "))
				sbParentOrganisation.AppendFormat("{0}", AdressenUtils.AddressToString(pkaHolderAdresse, False, False, False, False, False, foko.ErsteAdresszeileUebernehmen, False))

				fokoView.Rubrum.Add(New UiRow(
									fokoZeilentyp,
									zeilentyp,
									sbParentOrganisation.ToString))

				Dim lfd = 0
				For Each vertreterId In pkaHolderAdresse.GetVertreterIds()
					lfd += 1
					' Each representative of the PKA holder starts at level MaxVertreterlevel. The
					' recursion therefore shows that representative with a "vertr. d." prefix, and
					' its own representatives at level 11 are cut off. Each call also gets a fresh
					' cycle set.
					AddAddressToRubrumRecursive(fokoView, foko, vertreterId, lfd, MaxVertreterlevel, zeilentyp, fokoZeilentyp, bevollmächtigtenAdressnummer, New HashSet(Of Integer))
				Next

				' Because the first address has already been shown, the numbered loop below starts
				' at index 1 and numbers the rest from 2.
				lfdBeginnMitZähler = 1
			End If

			' A single party without a PKA block gets number 0, meaning no "1. " prefix. Otherwise
			' parties are numbered lfd+1, for example 1., 2., 3., or 2., 3. after a PKA block.
			If adressen.Count = 1 AndAlso lfdBeginnMitZähler = 0 Then
				' Die einzige oder einzig relevante Adresse
				AddAddressToRubrum(fokoView, foko, adressen(0), 0, 0, zeilentyp, fokoZeilentyp, bevollmächtigtenAdressnummer)
			Else
				' mehrere Adressen aneinanderreihen      
				For lfd = lfdBeginnMitZähler To adressen.Count - 1
					AddAddressToRubrum(fokoView, foko, adressen(lfd), lfd + 1, 0, zeilentyp, fokoZeilentyp, bevollmächtigtenAdressnummer)
				Next
			End If

			Dim eigeneAnsprüche = foko.Stammdaten.EigeneAnsprüche
			' No representative line is added when the claims are the client's own, or when the
			' creditor side has a PKA entry and the authorised representative is the first
			' creditor address itself. Either way only the blank separator is added.
			If eigeneAnsprüche OrElse (pka IsNot Nothing AndAlso zeilentyp = RowType.RubrumGläubiger AndAlso foko.Stammdaten.Bevollmächtigter.Adressnummer = adressen(0).Adressnummer) Then
				'keine Ergänzung
				fokoView.Rubrum.Add(UiRow.Leerzeile)
			Else
				If foko.Stammdaten.Bevollmächtigter.Adressnummer <= 0 Then
					' kein Bev
				Else
					If zeilentyp = RowType.RubrumGläubiger OrElse zeilentyp = RowType.RubrumSchuldner Then
						' The representative is only shown if the address number is positive and
						' the address still exists. A dangling number silently produces no line.
						If AdressenUtils.ExistsAdresse(foko.Stammdaten.Bevollmächtigter.Adressnummer) Then
							Dim adrBev = AdressenUtils.LoadAdresse(foko.Stammdaten.Bevollmächtigter.Adressnummer)
							' When a free-text Bezeichnung is set, the salutation and first
							' address line are blanked before rendering, so the Bezeichnung stands
							' in for them after the prefix.
							If Not String.IsNullOrWhiteSpace(foko.Stammdaten.Bevollmächtigter.Bezeichnung) Then
								adrBev.Code = String.Empty
								adrBev.Adr1 = String.Empty
							End If

							Dim sb = New StringBuilder
							AdressenUtils.AppendAddressToStringBuilder(sb, adrBev, True, True, False, False, foko.TelefonBevollmächtigter, False, False)

							' Legal departments and collection agencies get the short prefix
							' "vertr. d. ". All others get "Bevollmächtigte(r): <Bezeichnung> ",
							' with the gendered label chosen by the address salutation.
							Dim bevText As String =
								If(_settings.Values.Rechtsabteilung OrElse _settings.Values.InkassoBuero,
									"vertr. d. ",
									$"{GetBevollmaechtigtenbezeichnung(adrBev)}: {foko.Stammdaten.Bevollmächtigter.Bezeichnung?.TrimStart} ")
							If sb.Length = 0 Then
								sb.Append(bevText)
							Else
								sb.Insert(0, bevText)
							End If

							' The line is only added on the side the representative belongs to, as
							' given by its Typ. On the other side this branch adds nothing except
							' the blank row below.
							If zeilentyp = RowType.RubrumGläubiger AndAlso foko.Stammdaten.Bevollmächtigter.Typ = ClsFokoStammdaten.BevollmächtigterInfo.BevollmächtigterEnum.Gläubiger Then
								fokoView.Rubrum.Add(New UiRow(RowTypeFoko.RubrumHauptAdresse, RowType.RubrumGläubigerHauptAdresse, $"{sb.ToString}"))
							ElseIf zeilentyp = RowType.RubrumSchuldner AndAlso foko.Stammdaten.Bevollmächtigter.Typ = ClsFokoStammdaten.BevollmächtigterInfo.BevollmächtigterEnum.Schuldner Then
								fokoView.Rubrum.Add(New UiRow(RowTypeFoko.RubrumHauptAdresse, RowType.RubrumSchuldnerHauptAdresse, $"{sb.ToString}"))
							End If
						End If
					End If
				End If
				fokoView.Rubrum.Add(UiRow.Leerzeile)
			End If
		End Sub

		Private Function GetBevollmaechtigtenbezeichnung(
				bevollmaechtigter As galvolin.stm.Adresse) As String

			' The salutation keys listed here, including company, law firm and the female forms,
			' take the grammatically feminine "Bevollmächtigte". Every other key, or no recognised
			' key, falls through to "Bevollmächtigter".
			Select Case AdressenUtils.GetAnredeschlüsselFromNumeric(bevollmaechtigter?.AnrSchl)
				Case AdressTypes.AnredeSchlüssel.Frau,
					AdressTypes.AnredeSchlüssel.Firma,
					AdressTypes.AnredeSchlüssel.Anwaltskanzlei,
					AdressTypes.AnredeSchlüssel.Rechtsanwältin,
					AdressTypes.AnredeSchlüssel.Notarin
					' erwartet: weibliche Bevollmächtigte
					Return "Bevollmächtigte"
				Case Else
			End Select
			Return "Bevollmächtigter"
		End Function

		Private Sub AddAddressToRubrum(
				fokoView As FokoVm,
				foko As Forderungskonto,
				beteiligter As ClsFokoBeteiligter,
				lfd As Integer,
				rang As Integer,
				zeilentyp As RowType,
				fokoZeilentyp As RowTypeFoko,
				bevollmächtigtenAdressnummer As Integer)

			' Parties flagged as N.N. are shown as a placeholder, numbered when lfd > 0 (for
			' example "2. N.N."), without loading any address.
			If beteiligter.NnFlag Then
				Dim lfdText As String = If(lfd = 0, "N.N.", $"{lfd}. N.N.")
				fokoView.Rubrum.Add(New UiRow(fokoZeilentyp, zeilentyp, lfdText))
			Else
				AddAddressToRubrumRecursive(fokoView, foko, beteiligter.Adressnummer, lfd, rang, zeilentyp, fokoZeilentyp, bevollmächtigtenAdressnummer, New HashSet(Of Integer))
			End If
		End Sub

		''' <summary>
		''' Renders one address and then, depth first, its representatives. verwendeteNummern holds
		''' the address numbers on the current path. It stops an address from recursing into itself
		''' through a loop, but the same representative can still appear under different branches.
		''' </summary>
		Private Sub AddAddressToRubrumRecursive(
				fokoView As FokoVm,
				foko As Forderungskonto,
				adressNummer As Integer,
				laufendeNummer As Integer,
				vertreterlevel As Integer,
				zeilentyp As RowType,
				fokoZeilentyp As RowTypeFoko,
				bevollmächtigtenAdressnummer As Integer,
				verwendeteNummern As ISet(Of Integer))

			If vertreterlevel > MaxVertreterlevel Then Exit Sub

			Dim address = AdressenUtils.LoadAdresse(adressNummer)

			' At the top level, when the first address line is taken over, "Herrn" in the
			' salutation becomes "Herr" (nominative form).
			If address IsNot Nothing AndAlso vertreterlevel = 0 AndAlso foko.ErsteAdresszeileUebernehmen Then address.Code = Replace(address.Code, "Herrn", "Herr")

			' A missing address, or one without a name, becomes an "N.N." row. No representatives
			' are followed from it.
			If address Is Nothing OrElse String.IsNullOrWhiteSpace(address.Nach_Vorname) Then
				Dim nameFile = "N.N."
				Dim lfdText = If(laufendeNummer = 0, $"{nameFile}", $"{laufendeNummer}. {nameFile}")

				fokoView.Rubrum.Add(New UiRow(fokoZeilentyp, zeilentyp, New String() {$"{lfdText}"}))
				Exit Sub
			End If

			Dim sb = New StringBuilder

			' Only a top-level debtor uses the account's debtor display flags (bank, birth date,
			' birth name/place, phone, e-mail). Representatives and creditors use fixed flag sets
			' below.
			If zeilentyp = RowType.RubrumSchuldner AndAlso vertreterlevel = 0 Then
				AdressenUtils.AppendAddressToStringBuilder(
					sb,
					address,
					False,
					foko.BankSchuldner,
					foko.GeburtsdatumSchuldner,
					foko.GeburtsNameOrtSchuldner,
					foko.TelefonSchuldner,
					foko.EMailDesSchuldners,
					foko.ErsteAdresszeileUebernehmen)
			Else
				' A top-level creditor that is the client's own party or the authorised
				' representative has the fourth option switched on. Other entries use it only in
				' the legal-department case described below.
				If (foko.Stammdaten.EigeneAnsprüche OrElse adressNummer = bevollmächtigtenAdressnummer) AndAlso vertreterlevel = 0 AndAlso zeilentyp = RowType.RubrumGläubiger Then
					AdressenUtils.AppendAddressToStringBuilder(sb, address, False, True, False, False, False, False, foko.ErsteAdresszeileUebernehmen)
				Else
					' Die Rechtsabteilung ist eine Sonderbehandlung. Die Info zum Bevollmächtigten wird in der rubrum Customization ausgelassen.
					' Das gehört da eigentlich auch nicht hin. Aber da das früher schon so gelöst wurde, hier so belassen
					Dim bevollmaechtigterCi As Boolean = _settings.Values.Rechtsabteilung AndAlso bevollmächtigtenAdressnummer = 0 AndAlso zeilentyp = RowType.RubrumGläubiger
					AdressenUtils.AppendAddressToStringBuilder(sb, address, False, bevollmaechtigterCi, False, False, False, False, foko.ErsteAdresszeileUebernehmen)
				End If
			End If

			' Top-level entries get "n. " when numbered. Representatives get "vertr. d. " for
			' number 0 or 1 and "und vertr. d. " from 2 on. For example, with two representatives
			' the lines read "vertr. d. …" and then "und vertr. d. …".
			If vertreterlevel = 0 Then
				If laufendeNummer > 0 Then sb.Insert(0, $"{laufendeNummer}. ")
			Else
				Dim vertrText = If(laufendeNummer < 2, "vertr. d. ", "und vertr. d. ")
				sb.Insert(0, vertrText)
			End If

			fokoView.Rubrum.Add(New UiRow(fokoZeilentyp, zeilentyp, New String() {sb.ToString}))

			' Only after the first top-level party of a side: a PKA entry with PkaTyp 0 but a
			' Bezeichnung adds that Bezeichnung as its own line.
			If laufendeNummer < 2 AndAlso vertreterlevel = 0 Then
				If zeilentyp = RowType.RubrumSchuldner Then
					If foko.Stammdaten.PkaSchuldner.PkaTyp = 0 AndAlso Not String.IsNullOrWhiteSpace(foko.Stammdaten.PkaSchuldner.Bezeichnung) Then
						fokoView.Rubrum.Add(New UiRow(fokoZeilentyp, zeilentyp, New String() {$"{foko.Stammdaten.PkaSchuldner.Bezeichnung}"}))
					End If
				ElseIf zeilentyp = RowType.RubrumGläubiger Then
					If foko.Stammdaten.PkaGläubiger.PkaTyp = 0 AndAlso Not String.IsNullOrWhiteSpace(foko.Stammdaten.PkaGläubiger.Bezeichnung) Then
						fokoView.Rubrum.Add(New UiRow(fokoZeilentyp, zeilentyp, New String() {$"{foko.Stammdaten.PkaGläubiger.Bezeichnung}"}))
					End If
				End If
			End If

			If Not verwendeteNummern.Contains(adressNummer) Then
				verwendeteNummern.Add(adressNummer)

				Dim vertreterIds = address.GetVertreterIds

				' With several representatives numbering starts at 1, giving "vertr. d.", "und
				' vertr. d.", and so on. A lone representative gets 0, which also yields "vertr.
				' d.".
				Dim lfd = If(vertreterIds.Count > 1, 1, 0)
				For Each id As Integer In vertreterIds
					AddAddressToRubrumRecursive(fokoView, foko, id, lfd, vertreterlevel + 1, zeilentyp, fokoZeilentyp, bevollmächtigtenAdressnummer, verwendeteNummern)
					lfd += 1
				Next

				' Removing the number after the children are done limits the cycle guard to the
				' current path, so siblings may share representatives.
				verwendeteNummern.Remove(adressNummer)
			End If
		End Sub

		<Extension()>
		Sub FillFokoende(
				fokoView As FokoVm,
				formatter As IUiRowFormatter,
				foko As Forderungskonto,
				anzeigeDatum As Date,
				fokostatus As ZvTypes.FokoStatusEnum)

			' Writes the closing sections in a fixed order: basis-rate info into Buchungen, then
			' cumulative amounts, per-debtor claims, total claim and current amounts into Summen.
			Dim zinstabelle = Config.Instance.GetZinstabelle(ZvTypes.SonderzinsEnum.Basiszins)

			' Nur wenn Basiszins betroffen ist, eine Info über den am Anzeigedatum geltenden Basiszins ausgeben
			If IsBasiszinsUsed(foko) AndAlso fokoView.Buchungen.Count > 1 AndAlso fokostatus <> ZvTypes.FokoStatusEnum.FokoExport Then
				AddInfozeile(fokoView, formatter, $"Basiszins am {anzeigeDatum:dd.MM.yy}: {ZinsHelper.GetZinssatz(zinstabelle, anzeigeDatum):0.00}%")
			End If

			' Kumulierte Beträge
			FillKumulierteBeträge(fokoView, foko)

			' Forderung gegen Einzelschuldner
			If foko.Stammdaten.Schuldner.Count > 1 Then FillForderungGegenEinzelschuldner(fokoView, foko)

			' Gesamtforderung
			FillGesamtforderung(fokoView, foko, anzeigeDatum)

			' Aktuelle Beträge
			FillAktuelleBeträge(fokoView, foko)
		End Sub

		Private Function IsBasiszinsUsed(
				foko As Forderungskonto) As Boolean

			For Each x In foko.Buchungen
				' Returns on the first booking whose interest kind is BaZn. With no bookings the
				' result is False.
				If x.GetZinskennungFromZinsart = Zinsart.BaZn Then Return True
			Next
			Return False
		End Function

		Private Sub FillKumulierteBeträge(fokoView As FokoVm, foko As Forderungskonto)
			If Not foko.KumulierteBetraegeAnzeigen Then Exit Sub

			Dim values = New List(Of Tuple(Of UiColumn, UiColumn))
			Dim currency = foko.Währung
			' Each total is listed only if it is at least half a cent. If all are below, the
			' method returns before writing the heading.
			If foko.Summe.SummeKostenAnfangswert > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Gesamtkosten:"), foko.Summe.SummeKostenAnfangswert.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeUnverzinslicheKostenAnfangswert > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Unverzinsliche Kosten:"), foko.Summe.SummeUnverzinslicheKostenAnfangswert.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeVerzinslicheKostenAnfangswert > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Verzinsliche Kosten:"), foko.Summe.SummeVerzinslicheKostenAnfangswert.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeKostenzinsenAnfangswert > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Kostenzinsen:"), foko.Summe.SummeKostenzinsenAnfangswert.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeHauptforderungAnfangswert > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Anfängliche HF:"), foko.Summe.SummeHauptforderungAnfangswert.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeErlassenerHf > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Erlassene HF:"), foko.Summe.SummeErlassenerHf.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeHauptforderungszinsenAnfangswert > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Hauptforderungszinsen:"), foko.Summe.SummeHauptforderungszinsenAnfangswert.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeErlassenerHfZinsen > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Erlassene HF-Zinsen:"), foko.Summe.SummeErlassenerHfZinsen.AsWaehrungCell(currency)))
			End If

			If foko.Summe.SummeZahlungen > 0.004999999999999 Then
				values.Add(Tuple.Create(New UiColumn($"Zahlungen:"), foko.Summe.SummeZahlungen.AsWaehrungCell(currency)))
			End If

			If values.Count = 0 Then Exit Sub

			Dim overschrift As UiRow = New UiRow(RowTypeFoko.SummenUeberschrift, RowType.Info1, $"Kumulierte Beträge:")
			fokoView.Summen.Add(overschrift)
			' One pair per row when stacking is chosen or there is only one value. Side by side
			' places two pairs per row, and an odd last pair gets a row of its own. For 5 values:
			' rows (0,1), (2,3), then (4) and exit. For 4: (0,1), (2,3).
			If foko.KumuliertUntereinander OrElse values.Count = 1 Then
				For Each w In values
					fokoView.Summen.Add(New UiRow(RowType.Normal, New UiColumn() {w.Item1, w.Item2}))
				Next

			ElseIf foko.KumuliertNebeneinander Then
				For i = 0 To values.Count - 1 Step 2
					Dim w1 = values.ElementAt(i)
					Dim w2 = values.ElementAt(i + 1)
					fokoView.Summen.Add(New UiRow(RowType.Normal, New UiColumn() {w1.Item1, w1.Item2, w2.Item1, w2.Item2}))

					If values.Count - (i + 2) = 1 Then
						Dim w3 = values.ElementAt(i + 2)
						fokoView.Summen.Add(New UiRow(RowType.Normal, New UiColumn() {w3.Item1, w3.Item2}))
						Exit For
					End If
				Next
			End If

			' If there are several values but neither layout flag is set, only the heading and
			' this blank row are written.
			fokoView.Summen.Add(UiRow.Leerzeile)
		End Sub

		<Extension()>
		Private Function AsWaehrung(value As Double, währung As String) As String
			' For example, 1234.5 with "EUR" gives "1.234,50", a non-breaking space and "EUR"
			' under German culture. Separators follow the current culture.
			Return $"{value.ToString("#,###,##0.00")}{NonBreakingWS}{währung}"
		End Function

		<Extension()>
		Private Function AsWaehrungCell(
				value As Double,
				waehrung As String) As UiColumn

			' Wraps the formatted amount in a right-aligned column so amounts line up in the
			' summary tables.
			Return New UiColumn(value.AsWaehrung(waehrung), HorizontalAlignment.Right)
		End Function

		Private Sub FillAktuelleBeträge(
				fokoView As FokoVm,
				foko As Forderungskonto)

			Dim recalcEnd = foko.Berechnungsdatum
			Dim unverzinsliche = 0.0
			Dim währung = foko.Währung
			' Only non-interest-bearing costs of at least half a cent are summed, so the non-zero
			' test below matches the threshold used everywhere else.
			unverzinsliche = foko.Kosten.Where(Function(x) Not x.IsVerzinslich AndAlso x.Betrag > 0.004999999999999).Sum(Function(x) x.Betrag)

			' The whole current-amounts table depends on this flag. Each entry is a triple: label,
			' amount, interest text.
			If foko.AktuelleBetraegeInSummery Then
				Dim columns = New List(Of Tuple(Of String, String, String))

				' unverzinslich
				If unverzinsliche <> 0 Then
					columns.Add(Tuple.Create(Of String, String, String)("Unverzinsliche Kosten:", unverzinsliche.AsWaehrung(währung), ""))
				End If

				' festverzinsliche und basisverzinsliche Kosten
				Dim gruppKostenBasis = foko.Kosten.Where(Function(x) x.IsBasisVerzinslich AndAlso x.Betrag > 0.004999999999999).GroupBy(Function(x) x.Zinssatz).OrderBy(Function(x) x.Key)
				Dim gruppKostenFest = foko.Kosten.Where(Function(x) x.IsFestverzinslich AndAlso x.Betrag > 0.004999999999999).GroupBy(Function(x) x.Zinssatz).OrderBy(Function(x) x.Key)
				Dim vtxt As String
				Dim summe As Double
				For Each grp In gruppKostenFest.Concat(gruppKostenBasis)
					vtxt = GetVerzinsung(grp.First)
					summe = grp.Sum(Function(x) x.Betrag)
					columns.Add(Tuple.Create(Of String, String, String)("Verzinsliche Kosten:", summe.AsWaehrung(währung), vtxt))
				Next

				' Hauptforderungen
				Dim HF_Count = foko.HfSätze.Count
				Dim ZvUeberKarenzAusweisen As Boolean = foko.ZahlungsverrechnungZeilenweiseAusweisen
				Dim zinstext = String.Empty
				If foko.Summe.SummeHauptforderungen > 0.004999999999999 Then
					' The disputed/undisputed suffix appears only if the setting makes disputed
					' claims relevant and either the registered-collection-agency setting is on or
					' at least one principal claim is disputed.
					Dim showBestritten =
						Config.Instance.GetIsBetritteneHauptforderungRelevant(_settings) AndAlso
						(CType(_settings.Allgemein.Allgemein.RegestriertesInkassounternehmen, Setting(Of Boolean)).Value OrElse foko.HfSätze.Any(Function(s) s.IsBestritten))
					For Each hf In foko.HfSätze
						If hf.Betrag < 0.004999999999999 Then Continue For
						zinstext = String.Empty
						' Interest text is shown only for claims with no end date, or with an end
						' date on or after the recalculation date. Claims whose interest ended
						' earlier show just the amount.
						If Not hf.EndDatum.HasValue OrElse hf.EndDatum.CompareTo(recalcEnd) >= 0 Then
							zinstext = GetVerzinsung(hf)
						End If
						Dim vz As String
						' Label rules: a single claim is "Hauptforderung". Booking text containing
						' "Hauptford" gives "Hauptforderung <n>". Otherwise the first three tokens
						' of the booking text are used, prefixed with "HF-Nr. <n>, " when row-wise
						' payment allocation is shown and there are several claims.
						If HF_Count = 1 Then
							vz = "Hauptforderung"
						ElseIf hf.FokoBuchungstext.Contains("Hauptford") Then
							vz = $"Hauptforderung {hf.LfdNummer}"
						Else
							Dim tex = Utils.GetFirstXTokenFromString(hf.FokoBuchungstext, 3)
							Dim lfdAusweis = If(ZvUeberKarenzAusweisen AndAlso HF_Count > 1, $"HF-Nr. {hf.LfdNummer}, ", String.Empty)
							vz = $"{lfdAusweis}{tex}"
						End If
						If showBestritten Then vz += If(hf.IsBestritten, " (bestritten)", " (unbestritten)")
						columns.Add(Tuple.Create(Of String, String, String)($"{vz}:", hf.Betrag.AsWaehrung(währung), zinstext))
					Next
				Else
					' If the principal total is below half a cent, one plain "Hauptforderung:" row
					' shows that small total instead of the per-claim rows.
					columns.Add(Tuple.Create(Of String, String, String)($"Hauptforderung:", foko.Summe.SummeHauptforderungen.AsWaehrung(währung), ""))
				End If

				' The sum without interest is principal plus all costs.
				columns.Add(Tuple.Create(Of String, String, String)($"Summe ohne Zinsen:", (foko.Summe.SummeHauptforderungen + foko.Summe.SummeKosten).AsWaehrung(währung), ""))

				Dim taeglich As Boolean

				' Zinsen auf Kosten
				If foko.Summe.SummeKostenzinsen > 0.004999999999999 OrElse foko.Summe.SummeKostenzinsenProTag > 0.004999999999999 Then
					taeglich = foko.Summe.SummeKostenzinsenProTag > 0.004999999999999
					' The daily-interest note is shown only when the per-day amount reaches half a
					' cent. A row with accumulated interest but no daily rate has empty
					' third-column text.
					zinstext = If(taeglich, "Tageszinsen: " & foko.FormatTageszins(foko.Summe.SummeKostenzinsenProTag), String.Empty)
					columns.Add(Tuple.Create(Of String, String, String)($"Zinsen auf Kosten:", foko.Summe.SummeKostenzinsen.AsWaehrung(währung), zinstext))
				End If

				' Zinsen auf Hauptforderungen
				If foko.Summe.SummeHauptforderungszinsen > 0.004999999999999 OrElse foko.Summe.SummeHauptforderungszinsenProTag > 0.004999999999999 Then
					taeglich = foko.Summe.SummeHauptforderungszinsenProTag > 0.004999999999999
					zinstext = If(taeglich, "Tageszinsen: " & foko.FormatTageszins(foko.Summe.SummeHauptforderungszinsenProTag), String.Empty)
					columns.Add(Tuple.Create(Of String, String, String)($"Zinsen auf Hauptforderungen:", foko.Summe.SummeHauptforderungszinsen.AsWaehrung(währung), zinstext))
				End If

				' Recurring principal amounts are listed as "Zuzüglich" rows grouped by period, in
				' the order daily, weekly, monthly, quarterly, half-yearly, yearly. Amounts below
				' half a cent are skipped.
				For Each hf In foko.HfTäglich
					If hf.Betrag < 0.004999999999999 Then Continue For
					zinstext = "weiter laufend täglich " & GetVerzinsung(hf)
					columns.Add(Tuple.Create(Of String, String, String)($"Zuzüglich", hf.Betrag.AsWaehrung(währung), zinstext))
				Next
				For Each hf In foko.HfWöchentlich
					If hf.Betrag < 0.004999999999999 Then Continue For
					zinstext = "weiter laufend wöchentlich " & GetVerzinsung(hf)
					columns.Add(Tuple.Create(Of String, String, String)($"Zuzüglich", hf.Betrag.AsWaehrung(währung), zinstext))
				Next
				For Each hf In foko.HfMonatlich
					If hf.Betrag < 0.004999999999999 Then Continue For
					zinstext = "weiter laufend monatlich " & GetVerzinsung(hf)
					columns.Add(Tuple.Create(Of String, String, String)($"Zuzüglich", hf.Betrag.AsWaehrung(währung), zinstext))
				Next
				For Each hf In foko.HfVierteljährlich
					If hf.Betrag < 0.004999999999999 Then Continue For
					zinstext = "weiter laufend vierteljährlich " & GetVerzinsung(hf)
					columns.Add(Tuple.Create(Of String, String, String)($"Zuzüglich", hf.Betrag.AsWaehrung(währung), zinstext))
				Next
				For Each hf In foko.HfHalbjährlich
					If hf.Betrag < 0.004999999999999 Then Continue For
					zinstext = "weiter laufend halbjährlich " & GetVerzinsung(hf)
					columns.Add(Tuple.Create(Of String, String, String)($"Zuzüglich", hf.Betrag.AsWaehrung(währung), zinstext))
				Next
				For Each hf In foko.HfJährlich
					If hf.Betrag < 0.004999999999999 Then Continue For
					zinstext = "weiter laufend jährlich " & GetVerzinsung(hf)
					columns.Add(Tuple.Create(Of String, String, String)($"Zuzüglich", hf.Betrag.AsWaehrung(währung), zinstext))
				Next

				For Each z In columns
					Dim c1 = New UiColumn(z.Item1, HorizontalAlignment.Left)
					Dim c2 = New UiColumn(z.Item2, HorizontalAlignment.Right)
					' A null interest text is turned into an empty column so every row has exactly
					' three columns.
					Dim c3 = New UiColumn(If(z.Item3, ""), HorizontalAlignment.Left)
					fokoView.Summen.Add(New UiRow(RowTypeFoko.AktuelleBetraege, RowType.Summe, c1, c2, c3))
				Next
			End If
		End Sub

		Private Function GetVerzinsung(hf As ClsFokoHfSatz) As String
			Dim vz = String.Empty
			' Interest kind Z0 yields an empty string. Any other kind yields "nebst Zinsen
			' <text>", or an empty string if the interest text itself is empty.
			Select Case hf.Zinskennung
				Case Zinsart.Z0
					' Keine nebst bzw. zzgl. bei Zinsart Null
				Case Else
					vz = ZvUtils.VerzinsungToString(hf)
					If String.IsNullOrEmpty(vz) Then
						Return String.Empty
					Else
						Return $"nebst Zinsen {vz}"
					End If
			End Select
			Return vz
		End Function

		Private Sub FillForderungGegenEinzelschuldner(
				fokoView As FokoVm,
				foko As Forderungskonto)

			Dim lfd As Integer
			Dim summeSchuldnerForderung = 0.0
			' Index 0 of the cost collections and EinzelkostenSchuldner holds the joint
			' (gesamtschuldnerisch) values. Indices 1..n hold each debtor's own costs, matching
			' the loop counter below.
			Dim summeUnverzinslicheSchuldner = foko.BerechneSummeUnverzinslicheKosten(0)
			Dim summeVerzinslicheSchuldner = foko.BerechneSummeVerzinslicheKosten(0)
			Dim summeVerzinslicheGesamtschuldnerischeKostenzinsen = foko.Stammdaten.EinzelkostenSchuldner(0).VerzinslicheKostenzinsen
			Dim summeVerzinslicheEinzelschuldnerischeKosten = 0.0
			Dim summeUnverzinslicheEinzelschuldnerischeKosten = 0.0
			Dim summeBasisVerzinslicherEinzelschuldnerischeKosten = 0.0
			Dim währung = foko.Währung

			For lfdSchuldner = 1 To foko.Stammdaten.Schuldner.Count
				' Überschrift
				Dim c = New UiColumn($"Forderung gegen Schuldner {lfdSchuldner}:", HorizontalAlignment.Left)
				c.ColumnSpan = 3
				Dim list = New List(Of Tuple(Of String, String))
				fokoView.Summen.Add(New UiRow(RowTypeFoko.SummenUeberschrift, RowType.Info1, c))

				' Gesamtschuld Hauptforderung(en)
				summeSchuldnerForderung = foko._recalcState.Hauptforderung
				If foko._recalcState.Hauptforderung < 0.004999999999999 Then summeSchuldnerForderung = 0
				list.Add(Tuple.Create(Of String, String)("Gesamtschuld Hauptforderung" & If(foko.HfSätze.Count > 1, "en:", ":"), AsWaehrung(summeSchuldnerForderung, währung)))
				summeSchuldnerForderung += foko.Summe.SummeHauptforderungszinsen
				list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ Zinsen:", AsWaehrung(foko.Summe.SummeHauptforderungszinsen, währung)))

				' Unverzinsliche Kosten
				If summeUnverzinslicheSchuldner > 0.004999999999999 Then
					list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ gesamtschuldnerische unverzinsliche Kosten:", AsWaehrung(summeUnverzinslicheSchuldner, währung)))
					summeSchuldnerForderung += summeUnverzinslicheSchuldner
				End If

				' verzinsliche Kosten
				If summeVerzinslicheSchuldner > 0.004999999999999 Then
					list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ gesamtschuldnerische verzinsliche Kosten:", AsWaehrung(summeVerzinslicheSchuldner, währung)))
					summeSchuldnerForderung += summeVerzinslicheSchuldner
				End If

				' verzinsliche Kostenzinsen
				If summeVerzinslicheGesamtschuldnerischeKostenzinsen > 0.004999999999999 Then
					list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ gesamtschuldnerische Kostenzinsen:", AsWaehrung(summeVerzinslicheGesamtschuldnerischeKostenzinsen, währung)))
					summeSchuldnerForderung += summeVerzinslicheGesamtschuldnerischeKostenzinsen
				End If

				' verzinsliche Einzelschuldner-Kosten
				'N.B.: da es auch bestrittene hf gibt, in Konsequenz teilbetrag der Zahlung abziehen müssen
				summeVerzinslicheEinzelschuldnerischeKosten = foko.BerechneSummeFestVerzinslicherKosten(lfdSchuldner)
				' Hebungen are used up in order: fixed-rate costs, then basis-rate costs, then
				' cost interest, with the remainder written back each time. Example: Hebungen 30
				' and fixed costs 20 give -10, so Hebungen becomes 10 and fixed 0. Then basis
				' costs 50 minus 10 give 40, and Hebungen becomes 0.
				If summeVerzinslicheEinzelschuldnerischeKosten > 0.004999999999999 Then
					If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen > 0.004999999999999 Then
						summeVerzinslicheEinzelschuldnerischeKosten -= foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen
						If summeVerzinslicheEinzelschuldnerischeKosten < 0 Then
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen = -summeVerzinslicheEinzelschuldnerischeKosten
							summeVerzinslicheEinzelschuldnerischeKosten = 0
						Else
							' Hebung ist aufgebraucht
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen = 0
						End If
					End If

					If summeVerzinslicheEinzelschuldnerischeKosten > 0.004999999999999 Then summeSchuldnerForderung += summeVerzinslicheEinzelschuldnerischeKosten
				End If

				' basisverzinsliche Einzelschuldner-Kosten
				'N.B.: da es auch bestrittene hf gibt, in Konsequenz teilbetrag der Zahlung abziehen müssen
				summeBasisVerzinslicherEinzelschuldnerischeKosten = foko.BerechneSummeBasiszinskosten(lfdSchuldner)
				If summeBasisVerzinslicherEinzelschuldnerischeKosten > 0.004999999999999 Then
					If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen > 0.004999999999999 Then
						summeBasisVerzinslicherEinzelschuldnerischeKosten -= foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen
						If summeBasisVerzinslicherEinzelschuldnerischeKosten < 0 Then
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen = -summeBasisVerzinslicherEinzelschuldnerischeKosten
							summeBasisVerzinslicherEinzelschuldnerischeKosten = 0
						Else
							' Hebung ist aufgebraucht
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen = 0
						End If
					End If

					If summeBasisVerzinslicherEinzelschuldnerischeKosten > 0.004999999999999 Then summeSchuldnerForderung += summeBasisVerzinslicherEinzelschuldnerischeKosten
				End If

				If summeVerzinslicheEinzelschuldnerischeKosten + summeBasisVerzinslicherEinzelschuldnerischeKosten > 0.004999999999999 Then
					list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ verzinsliche Einzelkosten:", AsWaehrung(summeVerzinslicheEinzelschuldnerischeKosten + summeBasisVerzinslicherEinzelschuldnerischeKosten, währung)))
				End If

				' basisverzinsliche Einzelkostenzinsen
				If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen > 0.004999999999999 Then
					If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen > 0.004999999999999 Then

						' Unlike the cost sums above, this writes the reduced cost interest back
						' into the account data. A second run over the same account therefore
						' starts from the reduced values.
						foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen =
									foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen - foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen

						If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen < 0 Then
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen = -foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen = 0
						Else
							foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen = 0
						End If
					End If

					If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen > 0.004999999999999 Then
						summeSchuldnerForderung += foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen
						list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ Einzel-Kostenzinsen:", AsWaehrung(foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).VerzinslicheKostenzinsen, währung)))
					End If
				End If

				' unverzinsliche Einzelschuldner-Kosten
				summeUnverzinslicheEinzelschuldnerischeKosten = foko.BerechneSummeUnverzinslicheKosten(lfdSchuldner)
				' Any Hebungen left after the interest-bearing items reduce the
				' non-interest-bearing costs as well, but the remainder is not written back here.
				If foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen > 0.004999999999999 Then

					summeUnverzinslicheEinzelschuldnerischeKosten = summeUnverzinslicheEinzelschuldnerischeKosten - foko.Stammdaten.EinzelkostenSchuldner(lfdSchuldner).Hebungen
				End If

				If summeUnverzinslicheEinzelschuldnerischeKosten > 0.004999999999999 Then
					summeSchuldnerForderung += summeUnverzinslicheEinzelschuldnerischeKosten
					list.Add(Tuple.Create(Of String, String)($"{NonBreakingWS}+ unverzinsliche Einzelkosten:", AsWaehrung(summeUnverzinslicheEinzelschuldnerischeKosten, währung)))
				End If

				For Each w In list
					Dim c1 = New UiColumn(w.Item1, HorizontalAlignment.Left)
					Dim c2 = New UiColumn(w.Item2, HorizontalAlignment.Right)
					fokoView.Summen.Add(New UiRow(RowTypeFoko.EinzelschuldnerPosition, RowType.Einzelposition, c1, c2))
				Next

				' The amount is always shown as a positive value. Its sign instead picks the row
				' type: a normal sum row for a claim, or a credit-balance row for a negative
				' total.
				Dim strSummeSchuldnerForderung As String = AsWaehrung(If(summeSchuldnerForderung >= 0, summeSchuldnerForderung, -summeSchuldnerForderung), währung)
				Dim summeSchuldner = New UiColumn(strSummeSchuldnerForderung, HorizontalAlignment.Right)

				If summeSchuldnerForderung >= 0 Then
					Dim summe = New UiColumn("Summe:", HorizontalAlignment.Left)
					fokoView.Summen.Add(New UiRow(RowTypeFoko.EinzelschuldnerSumme, RowType.RubrumTrennstrich, summe, summeSchuldner))
				Else
					Dim summe = New UiColumn($"Summe:", HorizontalAlignment.Left)
					fokoView.Summen.Add(New UiRow(RowTypeFoko.EinzelschuldnerGuthaben, RowType.RubrumGuthaben, summe, summeSchuldner))
				End If

				fokoView.Summen.Add(UiRow.Leerzeile)
			Next
		End Sub

		Private Sub FillGesamtforderung(
				fokoView As FokoVm,
				foko As Forderungskonto,
				anzeigeDatum As Date)

			' A negative total is shown as a positive amount labelled "Guthaben:" with no
			' daily-interest note. Otherwise it is labelled "Gesamtforderung:", with the "per"
			' date.
			Dim gesamtforderung = foko.Summe.Gesamtforderung
			Dim summenbezeichnung = "Gesamtforderung:"
			Dim gesamtforderungstext = "per " & anzeigeDatum.ToString("dd.MM.yyyy")
			Dim summeTageszinsen = foko.Summe.SummeHauptforderungszinsenProTag + foko.Summe.SummeKostenzinsenProTag
			Dim strSummeTextAusweis As String

			If gesamtforderung >= 0 Then
				' With the FokoZinstagZusaetzlich setting, daily interest is said to run from the
				' day after the display date. Without it, it runs from the display date itself.
				Dim tagZusaetzlich = If(_settings.Values.FokoZinstagZusaetzlich, 1, 0)
				' The daily-interest suffix needs combined principal and cost interest per day of
				' at least half a cent, and the account's Tageszinsausweisen flag.
				If summeTageszinsen > 0.004999999999999 AndAlso foko.Tageszinsausweisen Then
					gesamtforderungstext &= " zzgl. Tageszinsen " & foko.FormatTageszins(summeTageszinsen) & " ab dem " & DateAdd(DateInterval.Day, tagZusaetzlich, anzeigeDatum).ToString("dd.MM.yyyy")
				End If
			Else
				summenbezeichnung = "Guthaben:"
				gesamtforderung = -gesamtforderung
			End If

			strSummeTextAusweis = gesamtforderung.AsWaehrung(foko.Währung)

			fokoView.Summen.Add(New UiRow(
				RowTypeFoko.RubrumSummenInfo,
				RowType.Gesamtforderung,
				summenbezeichnung,
				strSummeTextAusweis,
				gesamtforderungstext))
			fokoView.Summen.Add(UiRow.Leerzeile)
		End Sub

	End Module
End Namespace
