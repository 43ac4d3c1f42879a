' Decides whether a numbered feature switch is on for the current installation by reading option
' text from RARuntime.Instance.RADat. Callers pass one of the public Integer ids to IsSet or
' IsSetEx. A few ids are answered inside IsSet from a fixed RADat setting or through
' CheckLizenznummer. Every other id goes through GetParameter, which maps it to a setting number
' and a code pattern, and IsSet searches that setting's text for the pattern. Separators in the
' pattern choose plain, all-of, present-but-none-of-the-rest, or code-or-date-reached matching,
' and no state is kept between calls, so each query calls RADat again.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports galvolin.common.ramain

Namespace Core
	''' <summary>
	''' Only Shared functions, constants and a nested enum and structure are declared, so callers
	''' use Parameter.IsSet(...) without creating an instance.
	''' </summary>
	Public Class Parameter

		''' <summary>
		''' Fee switches asked through IsSetEx that have no entry in GetParameter, so they are off.
		''' </summary>
		Public Enum GebuehrenParameter
			''' <summary>
			''' IsSet can only report this id as True once GetParameter maps 1004 to a non-zero
			''' setting number. Because Option Strict is Off, an enum value can be passed where an
			''' Integer id is expected.
			''' </summary>
			DezimalZahlFuerQuoteAusgeben = 1004
		End Enum

#Region "Konstanten"
		' ACHTUNG: wenn die Parameter wie 100 oder 104 sind, bedeutet dass die RI Parameter 100 oder 104.
		'          Wenn die Zahlen in Anführungszeichen stehen, bedeutet das RE Parameter
		' Eintrage muessen alphabetisch sortiert werden!
		Public Const EDA_FOLGEANTRAG_KEIN_MB As Integer = 1
		''' <summary>
		''' Each value is the id that IsSet and GetParameter's Select Case dispatch on, so values
		''' must stay distinct. Select Case runs only the first matching Case, and a second constant
		''' with the same value would silently get the earlier entry's setting.
		''' </summary>
		Public Const EDA_MB_TEST As Integer = 2
		Public Const ZV_PFÜB_VIA_ACROBAT As Integer = 3 ' (JB) 01'28
		Public Const EDA_CHECK_GERICHTE_INI_CONTENT As Integer = 8

		Public Const EDA_PARTEIVERTRETERDATEN_BEI_ALLEN_KENNZIFFERARTEN As Integer = 12 ' (PS) 01'34

		Public Const ZV_KEIN_MULTISELECT_FUER_SCHULDNER As Integer = 14 ' (JG) 05'07
		Public Const AKT_AUTOMATISCHE_AKTENSCHILDERERFASSUNG As Integer = 15 ' (AA) 01'41
		Public Const ZV_BRIEFDATEI_IN_MASSNAHME As Integer = 16 ' (AA) 02'04

		Public Const IMP_SHOW_ALL As Integer = 17 ' (MU) 01'12
		Public Const EDA_KEIN_TEST_AUSLAGENBEZEICHNUNG As Integer = 18 ' (JG) 04'40

		Public Const ZV_OPTION_INKASSOKOSTEN_RVG_ANZEIGEN As Integer = 19 ' (PS) 02'00

		Public Const ZV_FOKOENDE_ALTERNATIV As Integer = 20 'RMF

		Public Const ZV_AUSWAHL_STREITGERICHT As Integer = 21 ' (SP) 01'14
		Public Const ZV_DRITTSCHULDNER_GEBUEHR_STREITWERT_WAEHLBAR As Integer = 22 ' (JG) 05'00
		Public Const ZV_MERKPOSTEN_BEI_BEARBEITEN_SICHTBAR As Integer = 23 ' (CK) 03'10
		''' <summary>
		''' Its code is the single letter Z, searched as a substring of setting 261. If that setting
		''' holds only "Z21P", the code of ZV_PFÜB_IN_DOT_NET_DRUCKEN, both switches report True.
		''' </summary>
		Public Const EDA_ERLEDIGUNG_MIT_Z As Integer = 24 ' (BR) 06_51 DMS.EDA
		Public Const EDA_KEINE_ABTRETUNGSMASKE_BEI_EINER_HF As Integer = 25 ' (BR) 06_48 DMS.EDA

		Public Const IMP_KEINE_ADRESSSMASKE_BEI_ÜBEREINSTIMMUNG As Integer = 26 ' (JG) 06_59
		Public Const IMP_ADRESSE_SPEICHERN_OBWOHL_NICHTSPEICHERN_GEWÄHLT As Integer = 27 ' (JG) 06_59

		''' <summary>
		''' Its code "?" is searched for as a literal question mark, because InStr does no wildcard
		''' matching.
		''' </summary>
		Public Const IMP_ERWEITERTE_AKTENKURZBEZEICHNUNG As Integer = 28
		Public Const IMP_MEDAS As Integer = 29 ' (JG) 20-07-2010
		Public Const ZV_MB_ERSTE_SEITE_BEI_EIGENEN_ANSPRÜCHEN_NICHT_ÜBERSPRINGEN As Integer = 30 ' (JG) 06_63
		Public Const ZV_ZINSEN_NICHT_RUNDEN As Integer = 31 ' (JG) 06.65

		Public Const EDA_ALTE_DATEISTRUKTUR_FUER_NACHRICHT_XML As Integer = 32 ' (BR) 28.11.2016 (unbedingt löschen!!!)
		''' <summary>
		''' Needs both rm1 and rm8 in setting 659. With the default Text comparison they match in
		''' any letter case, so "RM1 RM8" also turns it on.
		''' </summary>
		Public Const SELVOLIO_1 As Integer = 33 ' (BR) 28.11.2016 (unbedingt löschen!!!)
		Public Const SELVOLIO_8 As Integer = 34 ' (BR) 28.11.2016 (unbedingt löschen!!!)

		Public Const EDA_PRÜFE_DATUM_FÜR_EINGELESENE_NACHRICHTEN As Integer = 35 ' (BR) 28.11.2016 (unbedingt löschen, alter EGVP-Kram)
		Public Const ZV_AMTSGERICHT_WENN_NUR_MIETFORDERUNGEN As Integer = 36 ' (AL) 17.01.2017
		Public Const ZV_GEGNERBEVOLLMÄCHTIGTEN_IGNORIEREN As Integer = 37 ' (SP) 09.01.2018
		Public Const ZV_PKA_ALLE_VERTRETER As Integer = 38 ' (AA) 24.04.2018
		Public Const ZV_ADRESSZUSATZ_IM_BRIEFKOPF_UNTERDRÜCKEN As Integer = 39 ' (JG) 07.08.2018
		Public Const IMP_SMART_UPDATE As Integer = 40 ' (JG) 18.09.2018
		Public Const IMP_REPAIR_MODE As Integer = 41 ' (JG) 18.09.2018
		Public Const ZV_ZAHLUNG_SPLITTEN As Integer = 44 ' (JG) 05.06.2019
		Public Const INI_ALTERNATIV_LESEN As Integer = 46 ' (AL) 14.01.2020
		Public Const ZV_PFÜB_IN_DOT_NET_DRUCKEN As Integer = 47 ' (JG) 22.01.2020

		Public Const ZV_DROPBOX_VISIBLE As Integer = 48 ' (AA) 04.02.2020

		Public Const ZV_ALLES_WIE_FRÜHER As Integer = 49 ' (AL) 22.09.2020

		Public Const ZV_KRM_TEST As Integer = 51 ' (CK) 21.01.2021
		Public Const ZV_FORDERUNGSBEZEICHNUNG_NICHT_ÄNDERN As Integer = 52 ' (CK) 25.01.2021
		Public Const IMP_NEUE_AKTE_PRÜFEN As Integer = 53 ' (CK) 25.01.2021
		Public Const ZV_NEUEN_AG_MB_ANZEIGEN As Integer = 54 ' (CK) 03.02.2021; Kap1 - 25
		Public Const SELVOLIO_JAHR_VIERSTELLIG As Integer = 55 ' (SP) 17.02.2021
		Public Const SELVOLIO_DATUM_YYMMDD As Integer = 56 ' (SP) 17.02.2021

		''' <summary>
		''' Has no GetParameter entry. IsSet turns it on when setting 670 contains no K, the reverse
		''' of the usual presence test, so any text in that setting without K reports True.
		''' </summary>
		Public Const PRINT_AKTENRETENT As Integer = 57 ' (SP) 05.04.2021

		''' <summary>
		''' On when the licence check for "872/15" passes. Otherwise it is still on when code M is
		''' present in setting 672.
		''' </summary>
		Public Const ZV_CHECK_BUCHUNGSTEXT_SONSTIGE_KOSTEN As Integer = 58 ' (CK) 15.04.2021
		Public Const ZV_FORDERUNGSBEZEICHNUNG_EINZEILIG As Integer = 59 ' (CK) 04.05.2021

		Public Const ZV_MAHNSCHREIBEN_VERSANDOPTIONEN_VISIBLE As Integer = 60 ' (CK) 25.05.2021

		Public Const ZV_ABSCHLUSS_OHNE_ICONS As Integer = 61 ' (CK) 14.07.2021

		Public Const ZV_E_MANDANTENPOSTWEG As Integer = 62 ' (AL) 10.06.2021
		Public Const AKTE_MIT_SB_UND_REFERAT As Integer = 63 ' (AA) 17.08.2021

		Public Const POSTVERSAND_AUSDRUCK_E_VERSAND As Integer = 64 ' (SP) 02.11.2021
		Public Const SELVOLIO_BEDIENELEMENTE_MIT_SCHRIFT As Integer = 65 ' (SP) 02.11.2021

		Public Const EDA_ANDERE_NEBENFORDERUNGEN_EXTRAHIEREN As Integer = 66 ' (CK) 11.11.2021, Kap 52-22

		Public Const ZV_E_VERSAND_KEINE_PRÜFUNG_WEBAKTE As Integer = 67 ' (SP) 10.02.2022
		Public Const ZV_E_VERSANDWEG_ANZEIGEN As Integer = 68 ' (SP) 10.02.2022
		Public Const ZVA_AUSWAHL_BRIEFDATEI_ANZEIGEN As Integer = 69 ' (SP) 10.02.2022

		Public Const ZVA_DRUCKEINSTELLUNGEN_ANZEIGEN As Integer = 71 ' (SP) 14.09.2022
		Public Const SELVOLIO_AKTENNUMMER_MIT_SB_REF As Integer = 72 ' (SP) 08.11.2022
		Public Const ZVA_ANLAGEAUSWAHL_ANZEIGEN As Integer = 73 ' (SP) 08.11.2022

		<Obsolete("Auswahl zur alten struktur abbauen (im rahmen von 21785)")>
		Public Const ZV_KUMULIERTE_BETRAEGE_OPTION As Integer = 74 ' (SP) 21.03.2023 (unbedingt löschen!!!)

		Public Const ZV_ALTER_FOKO_DRUCK As Integer = 75 ' (JB|AA) 03.05.2023
		''' <summary>
		''' Searches plain "Q" in setting 680, so it is also True whenever Q1, Q2 or Q3 is present
		''' there.
		''' </summary>
		Public Const UI_NEW_DESIGN_ACTIVE As Integer = 76 ' (NG) 07.06.2023
		Public Const UI_NEW_DESIGN_1 As Integer = 77 ' (NG) 07.06.2023
		Public Const UI_NEW_DESIGN_2 As Integer = 78 ' (NG) 07.06.2023
		Public Const UI_NEW_DESIGN_3 As Integer = 79 ' (NG) 07.06.2023
		Public Const UI_NEW_DESIGN_4 As Integer = 80 ' (NG) 07.06.2023

		Public Const ZV_ERWEITERTES_ZFILE_LOCK As Integer = 81 ' (NG) 06.07.2023
		Public Const ZV_FOKO_LOCK As Integer = 82 ' (NG) 06.07.2023
		''' <summary>
		''' The three IO switches and both VB6 menu ids all read setting 648, each with its own
		''' letter or code.
		''' </summary>
		Public Const ZV_IO_ZVTNEU As Integer = 83 ' (NG) 18.08.2023
		Public Const ZV_IO_DOT_NET As Integer = 84 ' (NG) 18.08.2023
		Public Const ZV_IO_SQL As Integer = 85 ' (NG) 18.08.2023

		<Obsolete("da nur Versand per beA oder EGVP => benutzt für 'bei E-Versand ZVA die Schuldnerdaten in Bodytext übernehmen'")>
		Public Const ZVA_EMAIL_VERSAND_ANZEIGEN As Integer = 86

		Public Const ZVA_TEXTVORSCHAU_ANZEIGEN As Integer = 87 ' (NG) 26.09.2023
		Public Const SELVOLIO_BEA_ENABLED As Integer = 88

		Public Const ZV_FORCE_DEBUG_OUTPUT As Integer = 89

		''' <summary>
		''' The only id whose lookup uses the private _PARAMETER_AN setting.
		''' </summary>
		<Obsolete("Nur verwenden, wenn der Druck über Selvolio.ZV.Printing.DocumentPrinter.Printer fehlschlägt")>
		Public Const ZV_DOKUMENTENDRUCK_TEST As Integer = 90 ' workaround (SP) 25.09.2023

		Public Const ZV_NO_DATE_CHECK As Integer = 91 ' (JB) 29.09.2023

		Public Const ZVA_XML_210 As Integer = 92 ' (JB) 05.02.2024
		Public Const ZVA_XML_KONTAKTDATEN_GLÄUBIGER As Integer = 93 ' (JB) 03.01.2024
		Public Const AKTENKENNZEICHEN_5_STELLIG As Integer = 94
		Public Const IMPORT_USE_JET_DRIVER As Integer = 95
		''' <summary>
		''' Its code Q3 is looked up in setting 675 (_PARAMETER_ZV_ZENTRAL). The UI_NEW_DESIGN_4
		''' code Q3 lives in setting 680, so the two do not affect each other.
		''' </summary>
		Public Const ZVA_GEBÜHR_DRITTAUSKÜNFTE_ENABLED As Integer = 96
		Public Const ZV_BANKENMETHODE_VERSCHIEBE_31 As Integer = 97

		''' <summary>
		''' Has no GetParameter entry. IsSet answers it from the letter B in setting 173.
		''' </summary>
		Public Const SCHRIFTVERKEHR_WORD_KTV As Integer = 98

		Public Const ZV_TEILERLASS As Integer = 99

		''' <summary>
		''' Besides being an id with no GetParameter entry, its value 100 is the Mod divisor in
		''' CheckLizenznummer, so changing it changes how licence sub-numbers are compared.
		''' </summary>
		<Obsolete("Ausbauen")>
		Public Const KOSTRÄG_2021 As Integer = 100

		Public Const ZV_FORMULARDRUCK_MB As Integer = 101
		Public Const ZV_GESAMTFORDERUNG_INKLUSIVE_KATALOG_NR_50 As Integer = 102 ' Kap1_38

		' FOKO Buchungen müssen alt-bekannte Buchungsart 3 und 4 haben
		Public Const ZV_FOKO_BUCHUNGSART_3_4_TAUSCH As Integer = 103
		Public Const ZVA_GIROCODE_ANZEIGEN As Integer = 104
		Public Const ZVA_XJustiz_321 As Integer = 105
		Public Const EDA_INKASSO_VB_KOSTEN_INKLUSIVE_MB As Integer = 106

		Public Const EDA_BARCODE_RA_2022 As Integer = 107 ' EDMA BARCODES nicht/ raKT nicht sichtbar

		Public Const TITELEDITOR_STAMMDATEN As Integer = 108 ' Inkassogeschaeft 

		Public Const ZVA_XJustiz_331 As Integer = 109

		''' <summary>
		''' Both VB6 menu ids need VB6 and their own letter in setting 648, so a setting holding
		''' VB6, Q and W turns both on.
		''' </summary>
		Public Const EDA_VB6_MENUE_EXTRA As Integer = 110 ' EDMA VB6 COM Pool anbinden
		Public Const EDA_VB6_MENUE_NEU As Integer = 111 ' EDMA VB6 COM Pool anbinden

		Public Const AKTENKONTO_BUCHEN_AUF_ABGELEGTE_AKTEN As Integer = 112
		''' <summary>
		''' Looked up as code F in setting 601. It is a separate id from
		''' GebuehrenParameter.DezimalZahlFuerQuoteAusgeben (1004), which has no GetParameter entry.
		''' </summary>
		Public Const QUOTE_ALS_DECIMAL As Integer = 113
		Public Const ARTDERANLAGE As Integer = 114 
		Public Const ADRESSEN_ANWALTSKANZLEI_STATT_RECHTSANWAELTE As Integer = 115 ' Kap 43-6

#Region "Deprecated - veraltet"
		' ACHTUNG
		' ACHTUNG
		' ACHTUNG: Diese Konstanten werden nicht mehr erweitert oder verändert!!! Sie DÜRFEN IN NEUEM Code NICHT verwendet werden
		' ACHTUNG
		' ACHTUNG
		Private Const _PARAMETER_RK As Integer = 257
		''' <summary>
		''' These private values are RADat setting numbers, used only as Number in GetParameter and
		''' never as switch ids.
		''' </summary>
		Private Const _PARAMETER_ML As Integer = 261
		Private Const _PARAMETER_AN As Integer = 681
		Private Const _PARAMETER_ZV_ZENTRAL As Integer = 675
#End Region

#End Region

#Region "Hilfsfunktionen"
		''' <summary>
		''' Returns True when the "customer/sub" numbers in sLizenznummer match those RAErzeuge_KdNr
		''' derives from RADat(199), with sub-numbers compared modulo 100. Example: "872/15" gives
		''' customer 872 and sub 15. A derived sub-number of 115 becomes 115 Mod 100 = 15, so the
		''' result is True if the derived customer is also 872.
		''' </summary>
		Private Shared Function CheckLizenznummer(ByVal sLizenznummer As String) As Boolean
			Dim liKundennummer As Integer
			Dim liUnternummer As Integer
			Dim litmpKundennummer As Integer
			Dim litmpUnternummer As Integer
			Dim lArray() As String
			Dim sKundennummerOrig As String
			Dim sKundennummer As String

			' The False default is what every early exit below returns.
			CheckLizenznummer = False

			' Len and Val act as Booleans here. Empty text, text whose leading number is 0 or
			' missing (such as "/15" or "0/15"), or text without "/" leaves the result False.
			If Len(sLizenznummer) Then
				If Val(sLizenznummer) Then
					If InStr(sLizenznummer, "/") Then
						lArray = Split(sLizenznummer, "/")
						liKundennummer = CInt(Val(lArray(0)))
						' lArray(1) is a String, and Option Strict Off lets Mod convert it to a
						' number first, so "15" and "115" both give 15. A non-numeric sub part
						' makes that conversion throw, and text after a second "/" is ignored.
						liUnternummer = CInt(Val(lArray(1) Mod 100))
						' RADat(199) is handed over with the four locals. The numeric pair
						' compared below is what this call leaves in litmpKundennummer and
						' litmpUnternummer.
						RARuntime.Instance.RAErzeuge_KdNr(RARuntime.Instance.RADat(199), sKundennummerOrig, sKundennummer, litmpKundennummer, litmpUnternummer)

						' KOSTRÄG_2021 is 100, so the derived sub-number is reduced the same way
						' the given one was.
						litmpUnternummer = litmpUnternummer Mod KOSTRÄG_2021

						' And evaluates both comparisons, and a mismatch in either gives False.
						CheckLizenznummer = ((liKundennummer = litmpKundennummer) And (liUnternummer = litmpUnternummer))
					End If
				End If
			End If
		End Function
#End Region

#Region "Abfrage Lizenzierung"
		''' <summary>
		''' Always compares case-insensitively, so IsSetEx(x) gives the same result as IsSet(x) with
		''' its default.
		''' </summary>
		Public Shared Function IsSetEx(paramId As Integer) As Boolean
			Return IsSet(paramId, CompareMethod.Text)
		End Function

		''' <summary>
		''' compMethod applies to the plain search, to each all-of item, and to the first item of
		''' the "!" and "&gt;" patterns. Exclusions after "!" always compare as Text, and the
		''' special-cased ids at the top ignore compMethod.
		''' </summary>
		Public Shared Function IsSet(
				paramId As Integer,
				Optional compMethod As CompareMethod = CompareMethod.Text
		) As Boolean
			Dim bIsSet As Boolean
			Dim bTmpIsSet As Boolean
			Dim lValueArray() As String
			Dim i As Integer

			' These ids are decided before GetParameter. Their InStr calls take no compare
			' argument, so compMethod does not affect them.
			If paramId = SELVOLIO_BEDIENELEMENTE_MIT_SCHRIFT Then
				Return InStr(RARuntime.Instance.RADat(249), "I") > 0

			ElseIf paramId = PRINT_AKTENRETENT Then
				Return InStr(RARuntime.Instance.RADat(670), "K") = 0

			ElseIf paramId = POSTVERSAND_AUSDRUCK_E_VERSAND Then
				Return InStr(RARuntime.Instance.RADat(673), "B") > 0

			ElseIf paramId = ZV_CHECK_BUCHUNGSTEXT_SONSTIGE_KOSTEN Then
				' A licence match returns True at once. Otherwise execution falls past End If to
				' the lookup below, so the switch can still be on through its own code.
				If CheckLizenznummer("872/15") Then
					Return True
				End If
			ElseIf paramId = ZV_FOKO_BUCHUNGSART_3_4_TAUSCH Then
				' Same fall-through: without the licence match, code 3443 in the RK setting
				' decides.
				If CheckLizenznummer("649/04") Then
					Return True
				End If

			ElseIf paramId = SCHRIFTVERKEHR_WORD_KTV Then
				Return (InStr(RARuntime.Instance.RADat(173), "B") > 0)
			End If

			' Every id not answered above is looked up here, including the two licence-checked ids
			' when their check failed.
			Dim par As TParameter = GetParameter(paramId)
			If par.Number = 0 Then
				bIsSet = False
			ElseIf InStr(par.Value, ",") > 0 Then
				' try to find >>all<< of the given items.
				bTmpIsSet = True

				' All-of match: every comma item, trimmed, must occur in the setting. For example,
				' "VB6,Q" is True for "Q VB6" and False for "VB6W". Because this test comes first,
				' a pattern holding both "," and "!" is handled here.
				lValueArray = Split(par.Value, ",")
				For i = 0 To UBound(lValueArray)
					' Items are substrings, not whole tokens, so an item "Q" is also found inside
					' "Q3".
					bTmpIsSet = bTmpIsSet And (InStr(1, RARuntime.Instance.RADat(par.Number), Trim(lValueArray(i)), compMethod) > 0)
				Next i

				bIsSet = bTmpIsSet
			ElseIf InStr(par.Value, "!") > 0 Then
				' try to find >>none<< of the given items.
				lValueArray = Split(par.Value, "!")
				' The first item must be present and every later item absent, and the loop stops
				' at the first failure. "Q!Q1!Q2!Q3" on setting text "Q" gives True. On "QQ2" the
				' Q1 test passes and the Q2 test fails, giving False.
				For i = 0 To UBound(lValueArray)
					If (i = 0) Then
						bTmpIsSet = (InStr(1, RARuntime.Instance.RADat(par.Number), Trim(lValueArray(i)), compMethod) > 0)
					Else
						' Exclusions use CompareMethod.Text whatever compMethod is, so even with
						' Binary, "rm8!rm1" rejects the text "rm8 RM1".
						bTmpIsSet = bTmpIsSet And (InStr(1, RARuntime.Instance.RADat(par.Number), Trim(lValueArray(i)), CompareMethod.Text) = 0)
					End If

					If bTmpIsSet = False Then
						Exit For
					End If
				Next i

				bIsSet = bTmpIsSet
			ElseIf InStr(par.Value, ">") > 0 Then
				' Split stops at two parts, so only the first ">" separates. Everything after it
				' is the date text.
				lValueArray = Split(par.Value, ">", 2)
				For i = 0 To UBound(lValueArray)
					If (i = 0) Then
						bTmpIsSet = (InStr(1, RARuntime.Instance.RADat(par.Number), Trim(lValueArray(i)), compMethod) > 0)
					Else
						' On when the code is present, or when the date has been reached.
						' DateDiff("d", date, Now) is 0 on that day and positive afterwards, so >
						' -1 means that day onward. The date part is not trimmed, and text CDate
						' cannot read raises an exception.
						bTmpIsSet = bTmpIsSet Or (DateDiff("d", CDate(lValueArray(1)), Now) > -1)
					End If
				Next i

				bIsSet = bTmpIsSet
			Else
				' Plain match: the whole value must appear somewhere in the setting, so "AZU" is
				' found in "XAZUY".
				bIsSet = (InStr(1, RARuntime.Instance.RADat(par.Number), par.Value, compMethod) > 0)
			End If

			Return bIsSet
		End Function

		''' <summary>
		''' Result of GetParameter: which RADat setting to read and the pattern IsSet searches in
		''' its text.
		''' </summary>
		Private Structure TParameter
			''' <summary>
			''' 0 marks an id GetParameter does not know, and IsSet then reports False without
			''' reading RADat.
			''' </summary>
			Dim Number As Integer
			Dim Value As String ' should be something like "AZU" for AKZ usage
		End Structure

		''' <summary>
		''' Pure lookup from id to setting number and pattern; it reads nothing from RADat itself.
		''' </summary>
		Private Shared Function GetParameter(ByVal paramId As Integer) As TParameter
			Dim parameter As TParameter

			' Every Case below sets both fields of this fresh structure.
			parameter = New TParameter

			Select Case paramId
				Case EDA_FOLGEANTRAG_KEIN_MB
					parameter.Number = _PARAMETER_ML
					parameter.Value = "KV"
				Case EDA_MB_TEST
					parameter.Number = _PARAMETER_RK
					parameter.Value = "MBT"
				Case ZV_PFÜB_VIA_ACROBAT  ' (JB) 01'28
					parameter.Number = _PARAMETER_ML
					parameter.Value = "PVA"
				Case EDA_CHECK_GERICHTE_INI_CONTENT
					parameter.Number = _PARAMETER_ML
					parameter.Value = "CG"
				Case EDA_PARTEIVERTRETERDATEN_BEI_ALLEN_KENNZIFFERARTEN ' (PS) 01'34
					parameter.Number = _PARAMETER_RK
					parameter.Value = "PVD"
				Case ZV_KEIN_MULTISELECT_FUER_SCHULDNER  ' (JG) 05'07
					parameter.Number = _PARAMETER_RK
					parameter.Value = "KMS"
				Case ZV_BRIEFDATEI_IN_MASSNAHME  ' (AA) 02'04
					parameter.Number = _PARAMETER_RK
					parameter.Value = "BM"
				Case AKT_AUTOMATISCHE_AKTENSCHILDERERFASSUNG ' (AA) 01'41
					' Literal setting numbers such as 156 are passed to RADat as they stand,
					' alongside the named private ones.
					parameter.Number = 156
					parameter.Value = "P"
				Case IMP_SHOW_ALL
					parameter.Number = _PARAMETER_ML
					parameter.Value = "IMP"
				Case EDA_KEIN_TEST_AUSLAGENBEZEICHNUNG ' (JG) 04'40
					parameter.Number = _PARAMETER_RK
					parameter.Value = "KTA"
				Case ZV_OPTION_INKASSOKOSTEN_RVG_ANZEIGEN  ' (PS) 02'00
					parameter.Number = 656
					parameter.Value = "D"
				Case ZV_FOKOENDE_ALTERNATIV ' (RMF)
					parameter.Number = _PARAMETER_RK
                    parameter.Value = "FEA"
                Case ZV_AUSWAHL_STREITGERICHT  ' (SP) 01'14
					parameter.Number = _PARAMETER_RK
					parameter.Value = "MBAS"
				Case ZV_DRITTSCHULDNER_GEBUEHR_STREITWERT_WAEHLBAR  ' (JG) 05'00
					parameter.Number = _PARAMETER_RK
					parameter.Value = "DSGS"
				Case ZV_MERKPOSTEN_BEI_BEARBEITEN_SICHTBAR  ' (CK) 03'10
					parameter.Number = _PARAMETER_RK
					parameter.Value = "MPS"
				Case EDA_ERLEDIGUNG_MIT_Z
					parameter.Number = _PARAMETER_ML
					parameter.Value = "Z"
				Case EDA_KEINE_ABTRETUNGSMASKE_BEI_EINER_HF
					parameter.Number = _PARAMETER_ML
					parameter.Value = "AM1"
				Case IMP_KEINE_ADRESSSMASKE_BEI_ÜBEREINSTIMMUNG
					parameter.Number = _PARAMETER_ML
					parameter.Value = "NAD"
				Case IMP_ADRESSE_SPEICHERN_OBWOHL_NICHTSPEICHERN_GEWÄHLT  ' (JG) 19-07-2010
					parameter.Number = _PARAMETER_RK
					parameter.Value = "ADS"
				Case IMP_ERWEITERTE_AKTENKURZBEZEICHNUNG ' (JG) 19-07-2010
					parameter.Number = _PARAMETER_ML
					parameter.Value = "?"
				Case IMP_MEDAS ' (JG) 20-07-2010
					parameter.Number = _PARAMETER_ML
					parameter.Value = "MEDAS"
				Case ZV_MB_ERSTE_SEITE_BEI_EIGENEN_ANSPRÜCHEN_NICHT_ÜBERSPRINGEN ' (JG) 06_63
					parameter.Number = _PARAMETER_RK
					parameter.Value = "MB1"
				Case ZV_ZINSEN_NICHT_RUNDEN ' (JG) 06.65
					parameter.Number = _PARAMETER_RK
					parameter.Value = "ZNR"
				Case EDA_ALTE_DATEISTRUKTUR_FUER_NACHRICHT_XML ' (BR) 28.11.2016 (unbedingt löschen!!!)
					parameter.Number = _PARAMETER_RK
					parameter.Value = "ANX"
				Case SELVOLIO_1 ' (BR) 28.11.2016 (unbedingt löschen!!!)
					parameter.Number = 659
					' The comma makes IsSet require both codes in setting 659.
					parameter.Value = "rm1,rm8"
				Case SELVOLIO_8 ' (BR) 28.11.2016 (unbedingt löschen!!!)
					parameter.Number = 659
					' Requires rm8 without rm1, so SELVOLIO_1 and SELVOLIO_8 are never on together.
					parameter.Value = "rm8!rm1"
				Case EDA_PRÜFE_DATUM_FÜR_EINGELESENE_NACHRICHTEN ' (BR) 28.11.2016 (unbedingt löschen, alter EGVP-Kram)
					parameter.Number = _PARAMETER_RK
					parameter.Value = "PND"
				Case ZV_AMTSGERICHT_WENN_NUR_MIETFORDERUNGEN ' (AL) 17.01.2017
					parameter.Number = _PARAMETER_RK
					parameter.Value = "NMF"
				Case ZV_GEGNERBEVOLLMÄCHTIGTEN_IGNORIEREN  ' (SP) 09.01.2018
					parameter.Number = _PARAMETER_RK
					parameter.Value = "GBI"
				Case ZV_PKA_ALLE_VERTRETER ' (AA) 24.04.2018
					parameter.Number = _PARAMETER_RK
					parameter.Value = "PAV"
				Case ZV_ADRESSZUSATZ_IM_BRIEFKOPF_UNTERDRÜCKEN ' (JG) 07.08.2018
					parameter.Number = _PARAMETER_RK
					parameter.Value = "AZU"
				Case IMP_SMART_UPDATE ' (JG) 18.09.2018
					parameter.Number = _PARAMETER_ML
					parameter.Value = "SU"
				Case IMP_REPAIR_MODE ' (JG) 18.09.2018
					parameter.Number = _PARAMETER_ML
					parameter.Value = "RM"
				Case ZV_ZAHLUNG_SPLITTEN  ' (JG) 05.06.2019
					parameter.Number = _PARAMETER_RK
					parameter.Value = "ZSP"
				Case INI_ALTERNATIV_LESEN  ' (AL) 14.01.2020
					parameter.Number = _PARAMETER_RK
					parameter.Value = "INI"
				Case ZV_PFÜB_IN_DOT_NET_DRUCKEN  ' (JG) 22.01.2020
					parameter.Number = _PARAMETER_ML
					parameter.Value = "Z21P"
				Case ZV_DROPBOX_VISIBLE  ' (AA) 04.02.2020
					parameter.Number = _PARAMETER_RK
					parameter.Value = "DV"
				Case ZV_ALLES_WIE_FRÜHER  ' (AL) 22.09.2020
					parameter.Number = _PARAMETER_RK
					parameter.Value = "AWF"
				Case ZV_KRM_TEST  ' (CK) 21.01.2021
					parameter.Number = _PARAMETER_RK
					parameter.Value = "KRM"
				Case ZV_FORDERUNGSBEZEICHNUNG_NICHT_ÄNDERN  ' (CK) 25.01.2021
					parameter.Number = 670
					parameter.Value = "F"
				Case IMP_NEUE_AKTE_PRÜFEN  ' (CK) 25.01.2021
					parameter.Number = 670
					parameter.Value = "G"
				Case ZV_NEUEN_AG_MB_ANZEIGEN  ' (CK) 03.02.2021 ; Kap1 - 25
					parameter.Number = 670
					parameter.Value = "H"
				' Literal 67 and 68 are the values of ZV_E_VERSAND_KEINE_PRÜFUNG_WEBAKTE and
				' ZV_E_VERSANDWEG_ANZEIGEN. Renumbering those constants without changing these
				' Cases would detach them from their settings.
				Case 67 ' Freischaltung KI Prüfung bei WEbakten Versand
					parameter.Number = _PARAMETER_RK
					parameter.Value = "KPWA"
				Case 68 ' Kleiner Webakten/E-Versand anzeigen
					parameter.Number = _PARAMETER_RK
					parameter.Value = "VWA"
				Case SELVOLIO_JAHR_VIERSTELLIG  ' (SP) 17.02.2021
					parameter.Number = 185
					' "100" is a plain substring pattern, so it is also found in setting text such
					' as "1000".
					parameter.Value = "100"
				Case SELVOLIO_DATUM_YYMMDD  ' (SP) 17.02.2021
					parameter.Number = 9
					parameter.Value = "i"
				Case ZV_CHECK_BUCHUNGSTEXT_SONSTIGE_KOSTEN  ' (CK) 15.04.2021
					parameter.Number = 672
					parameter.Value = "M"
				Case ZV_FORDERUNGSBEZEICHNUNG_EINZEILIG ' (CK) 04.05.2021, Kap 1-17
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "EF"
				Case ZV_MAHNSCHREIBEN_VERSANDOPTIONEN_VISIBLE ' (CK) 25.05.2021, Kap 44-24
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "VO"
				Case ZV_ABSCHLUSS_OHNE_ICONS ' (CK) 14.07.2021
					parameter.Number = 283
					parameter.Value = "AB"
				Case ZV_E_MANDANTENPOSTWEG ' (AL) 10.06.2021
					parameter.Number = 672
					parameter.Value = "Q"
				Case AKTE_MIT_SB_UND_REFERAT  ' (AA) 17.08.2021
					' The same setting and code as SELVOLIO_AKTENNUMMER_MIT_SB_REF, so the two
					' switches always agree.
					parameter.Number = 249
					parameter.Value = "Q"
				Case EDA_ANDERE_NEBENFORDERUNGEN_EXTRAHIEREN ' (CK) 11.11.2021, Kap 52-22
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "AN"
				Case ZVA_AUSWAHL_BRIEFDATEI_ANZEIGEN  ' (CK) 18.11.2021
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "BD"
				Case ZVA_DRUCKEINSTELLUNGEN_ANZEIGEN ' (SP) 14.09.2022
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "DE"
				Case SELVOLIO_AKTENNUMMER_MIT_SB_REF ' (SP) 08.11.2022
					parameter.Number = 249
					parameter.Value = "Q"
				Case ZVA_ANLAGEAUSWAHL_ANZEIGEN ' (SP) 08.11.2022
					parameter.Number = _PARAMETER_RK
					parameter.Value = "AAA"
				Case ZVA_EMAIL_VERSAND_ANZEIGEN ' (JB) 03.01.2023
					parameter.Number = _PARAMETER_RK
					parameter.Value = "EMV"
				Case ZV_KUMULIERTE_BETRAEGE_OPTION ' (SP) 21.03.2023 (unbedingt löschen!!!)
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "KB"
				Case ZV_ALTER_FOKO_DRUCK
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "AFD"		
				Case UI_NEW_DESIGN_ACTIVE ' (NG) 07.06.2023
					parameter.Number = 680
					parameter.Value = "Q"
				Case UI_NEW_DESIGN_1 ' (NG) 07.06.2023
					parameter.Number = 680
					' Only Q without any of Q1, Q2 or Q3 counts, so this id turns off as soon as a
					' numbered variant is set. UI_NEW_DESIGN_2 to UI_NEW_DESIGN_4 use plain codes
					' and can be on together, for example with "Q1Q2".
					parameter.Value = "Q!Q1!Q2!Q3"
				Case UI_NEW_DESIGN_2 ' (NG) 07.06.2023
					parameter.Number = 680
					parameter.Value = "Q1"
				Case UI_NEW_DESIGN_3 ' (NG) 07.06.2023
					parameter.Number = 680
					parameter.Value = "Q2"
				Case UI_NEW_DESIGN_4 ' (NG) 07.06.2023
					parameter.Number = 680
					parameter.Value = "Q3"
				Case ZV_ERWEITERTES_ZFILE_LOCK ' (NG) 06.07.2023
					parameter.Number = _PARAMETER_ML
					parameter.Value = "EZL"
				Case ZV_FOKO_LOCK ' (NG) 06.07.2023
					parameter.Number = _PARAMETER_ML
					parameter.Value = "FL"
				Case ZV_IO_ZVTNEU ' (JG) 17.08.2023
					parameter.Number = 147
					parameter.Value = "zvt"
				Case ZV_IO_DOT_NET '(NG)
					parameter.Number = 648
					parameter.Value = "N"
				Case ZV_IO_SQL ' (NG) 18.08.2023
					parameter.Number = 648
					parameter.Value = "S"
				Case EDA_VB6_MENUE_EXTRA
					parameter.Number = 648
					parameter.Value = "VB6,Q"
				Case EDA_VB6_MENUE_NEU
					parameter.Number = 648
					parameter.Value = "VB6,W"
				Case ZVA_TEXTVORSCHAU_ANZEIGEN  ' (NG) 26.09.2023
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "TV"
				Case ZV_NO_DATE_CHECK ' (JB) 29.09.2023
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "NDC"
				Case ZV_GESAMTFORDERUNG_INKLUSIVE_KATALOG_NR_50 ' Kap 1-38
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "K50"
				Case SELVOLIO_BEA_ENABLED
					parameter.Number = 689
					parameter.Value = "L" ' Lizenziertes Produkt "L" = Lizenziert (RATLM)
				Case ZV_FORCE_DEBUG_OUTPUT
					parameter.Number = 333
					parameter.Value = "N"
				Case ZV_DOKUMENTENDRUCK_TEST ' workaround (SP) 25.09.2023
					parameter.Number = _PARAMETER_AN
					parameter.Value = "DD"
				Case ZVA_XML_210 ' (JB) 05.02.2024
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "X1"
				Case ZVA_XML_KONTAKTDATEN_GLÄUBIGER ' (JB) 03.01.2024
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "KGL"
				Case AKTENKENNZEICHEN_5_STELLIG
					parameter.Number = 607
					parameter.Value = "A"
				Case IMPORT_USE_JET_DRIVER
					parameter.Number = _PARAMETER_ML
					parameter.Value = "JET"
				Case ZVA_GEBÜHR_DRITTAUSKÜNFTE_ENABLED
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					' Same code as UI_NEW_DESIGN_4 but a different setting number, so the two are
					' independent.
					parameter.Value = "Q3"               'Pauschale für Drittauskünfte bei Zwangsvollstreckung
				Case ZV_BANKENMETHODE_VERSCHIEBE_31
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "BM31"    'umschalten auf neue Bankenmethode
				Case ZV_TEILERLASS
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "TE"
				Case ZV_FORMULARDRUCK_MB
					parameter.Number = _PARAMETER_ZV_ZENTRAL    ' Kap1-
					parameter.Value = "MBF"
				Case ZV_FOKO_BUCHUNGSART_3_4_TAUSCH
					parameter.Number = _PARAMETER_RK
					' Reached only when IsSet's CheckLizenznummer("649/04") did not already return
					' True.
					parameter.Value = "3443"
				Case ZVA_GIROCODE_ANZEIGEN
					parameter.Number = _PARAMETER_ML
					parameter.Value = "GC"
				Case ZVA_XJustiz_321
					parameter.Number = _PARAMETER_ML
					parameter.Value = "X321"
				Case EDA_INKASSO_VB_KOSTEN_INKLUSIVE_MB
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "VBKMB"
				Case EDA_BARCODE_RA_2022
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "BC22"
				Case TITELEDITOR_STAMMDATEN
					parameter.Number = _PARAMETER_ZV_ZENTRAL
					parameter.Value = "TES"
				Case ZVA_XJustiz_331
					parameter.Number = _PARAMETER_ML
					parameter.Value = "X331"
				Case AKTENKONTO_BUCHEN_AUF_ABGELEGTE_AKTEN
					parameter.Number = 9
					parameter.Value = "AA"
				Case QUOTE_ALS_DECIMAL
					parameter.Number = 601
					parameter.Value = "F"
				Case ARTDERANLAGE
					parameter.Number = _PARAMETER_ML
					parameter.Value = "ADA"
				Case ADRESSEN_ANWALTSKANZLEI_STATT_RECHTSANWAELTE
					parameter.Number = 145
					parameter.Value = "B"
				Case Else
					' IsSet tests only Number 0 to report an unknown id as off, so this Value text
					' is never searched.
					parameter.Number = 0
					parameter.Value = "Parameter unbekannt"
			End Select

			Return parameter
		End Function

#End Region

	End Class

End Namespace
