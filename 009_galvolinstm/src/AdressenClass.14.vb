' Reads one address record from a line-based address file and fills an Adresse structure from it.
' GetAdresse_Alt first trims and parses the address number. Unless the file content is passed in,
' it builds the address file's folder and file name from the number range and the temporary and
' notary flags, and reads that file. It then finds the record line "<number>*", copies the lines
' that follow into adrteil and, for marked records, decodes them. Tagged fields are cut off the
' end of each line into the working copy dt, and dt is handed to the caller's AdrStruktur only
' when the record was found. Class-level state such as gbTemporäreAdr,
' bAdressstrukturInternBestückt and sAdresszeile1Merker is set along the way, so later code in the
' class sees the result of the last call.
Imports System.IO
Imports Selvolio.Adressen.Shared
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.data
Imports galvolin.interfaces
Imports galvolin.routines

Partial Public Class AdressenClass

	''' <summary>
	''' Erzeugt aus einem sog. ADR-String (siehe PDF) Adressdaten und liefert diese in einer transmittierten <see cref="Adresse">Adresse</see>-Struktur.
	''' Beachte: Häufiger wird alternativ die Funktion <see cref="AdressenClass.LieferAdresseNEU2(String, Adresse, ExceptionHandling, String)" /> 
	''' (mit etwas abweichendem Funktionsverhalten) verwendet.
	''' </summary>
	''' <param name="adressnummer">eindeutige Nummer der Adresse.</param>
	''' <param name="AdrStruktur">Adress-Struktur, in die die Daten eingetragen werden sollen.</param>
	''' <param name="Path">Verzeichnis der Adresse-Datei, standardmäßig wird der Pfad der globalen Adressdatei verwendet.</param>
	''' <param name="datei">Inhalt der Adressdatei; ist er leer, wird die Adressdatei gelesen.</param>
	''' <param name="SonderfunktionAus">Schaltet die Verwendung der Postfachadresse als Anschrift ab.</param>
	''' <param name="ExceptionHandling">Steuerung, wie mit Fehlern umzugehen ist. Standardmäßig wird eine Fehlermeldung angezeigt.</param>
    Private Sub GetAdresse_Alt(ByVal adressnummer As String, ByRef AdrStruktur As Adresse, Optional ByVal Path As String = "", Optional ByVal datei As String = "", Optional ByVal SonderfunktionAus As Boolean = False, Optional ByVal ExceptionHandling As Enums.ExceptionHandling = Enums.ExceptionHandling.CatchWithDisplayingErrorMsg)

        ' lFehler serves as a general scratch position throughout the parser: first the space
        ' position in the number, then the search start and record offset, then the position of
        ' each tag. Its value at any point depends on the step just before it.
        Dim lNrVorNam, zzFehler, lFehler As Integer
        Dim lAdrNr, lUSTIDPos2, lAnrSchl As Integer
        Dim weiter As String = String.Empty
        Dim sTeil As String = String.Empty
        Dim temp As String = String.Empty
        Dim sIndAnrede As String = String.Empty
        ' adrteil holds the record's lines. Index 0 is the key line "<number>*", 1 to 7 are the
        ' seven lines after it, and 8 is filled only for notary records. Index 9 is never written
        ' here.
        Dim adrteil(9) As String
        Dim lPos, EndPos, lZsz As Integer
        Dim hilf_, zzf_, zzf, s1 As String
        Dim lLeerDF As Char
        Dim zusatz As String = String.Empty
        Dim p2 As String
        Dim lBuBpos, lBuEpos As Integer
        Dim dateiname As String = String.Empty
        ' dt is the working structure. It reaches the caller only through the final assignment, so
        ' every early Exit Sub leaves AdrStruktur as adresseleer left it, plus the flag set just
        ' below.
        Dim dt As New Adresse
        Dim sOrtPLZ As String = String.Empty
        Dim sOrtName As String = String.Empty
        Dim sOrtLand As String = String.Empty
        Dim p3 As String = String.Empty
        Dim i, i_ As Integer
        Dim bAnredeKollege As Boolean
        Dim sZielverzapfung As String
        Dim oCdy As cdy
        Dim zzAdrAktiv As String = String.Empty
        Dim s2 As String = String.Empty

        Try

            ' AdrStruktur goes through adresseleer before any check, so the early exits further
            ' down return it in that state and not with the caller's earlier contents.
            adresseleer(AdrStruktur)

			' The flag is set on both structures because dt later replaces AdrStruktur as a whole,
			' so dt must carry it as well.
			AdrStruktur.bAdresseLesenSQLAdressenAbschalten = mbLesenSQLAdressenAbschalten
			dt.bAdresseLesenSQLAdressenAbschalten = mbLesenSQLAdressenAbschalten

            ' gbTemporäreAdr is class-level state that is reset on every call. A trailing "Z" or
            ' "z" on a number of at least two characters marks a temporary address, for example
            ' "1234z". A lone "Z" does not count.
            gbTemporäreAdr = False

            If Len(adressnummer) > 1 Then
                If Right(UCase(adressnummer), 1) = "Z" Then
                    gbTemporäreAdr = True
                End If
            End If

            ' Numbers longer than six characters are cut at their first space, or else to seven
            ' characters. For example, "1234567 x" becomes "1234567" and "12345678" becomes
            ' "1234567". Shorter inputs keep any suffix, which Val below ignores.
            If Len(adressnummer) > 6 Then
                ' This leaves lFehler at the space position, or 0. That value is reused as the
                ' search start when the record is looked up further down.
                lFehler = InStr(adressnummer, " ")

                If lFehler > 0 Then
                    adressnummer = Mid(adressnummer, 1, lFehler - 1)
                Else
                    adressnummer = Mid(adressnummer, 1, 7)
                End If
            End If

            ' Val reads only the leading digits, so "1234z" gives 1234. An input without leading
            ' digits gives 0, and the method returns with the reset structure.
            lAdrNr = Val(adressnummer)

            If lAdrNr = 0 Then
                Exit Sub
            End If

            lLeerDF = Chr(255)

            If lAdrNr = 0 Then
                Exit Sub
            End If

			' A path is built only when no file content is passed in. When content is passed, only
			' the alternative data pool is recorded, in the ElseIf branch further down.
			If datei.Length = 0 Then
				' weiter is the file name suffix: the last two digits of the number padded to five
				' places, plus "a". For example, 12345 gives "45a", 7 gives "00007" and then
				' "07a", and 123456 gives "56a".
				weiter = Right(Format(lAdrNr, "00000"), 2) + "a"

				' Numbers below 89001 or from 200000 upward use the pool folder, or
				' msNeuerDatenPath when one is set, which is also stored in dt. Numbers from 89001
				' to 199999 use the dat folder. Temporary addresses take sPoolPath or sDatPath
				' instead of the Working variants.
				If lAdrNr < 89001 Or lAdrNr >= 200000 Then
					If Len(msNeuerDatenPath) > 0 Then
						temp = msNeuerDatenPath
						dt.sAlternativerDatenpool = msNeuerDatenPath
					Else
						If gbTemporäreAdr Then
							temp = RAPLATZ.sPoolPath
						Else
							temp = RAPLATZ.WorkingPoolPath
						End If

					End If
				Else
					If gbTemporäreAdr Then
						temp = RAPLATZ.sDatPath
					Else
						temp = RAPLATZ.WorkingDatPath
					End If
				End If

				' A Path whose second character is ":" counts as a full drive path and replaces
				' temp. Any other non-empty Path is inserted between temp and the subfolder
				' without a separator of its own. For example, Path "Sub\" gives temp\Sub\ADR\.
				If lAdrNr < 89001 Or lAdrNr >= 200000 Then
					If Mid(Path.Trim, 2, 1) <> ":" Then 'dann kein Laufwerksverzeichnis übersteuert
						If Path.Trim.Length > 0 Then
							dateiname = temp + "\" & Path.Trim + "ADR\"
						Else
							dateiname = temp & "\ADR\"
						End If
					Else    'dann alternative Laufwerk mit Restpfad relativ zum Hauptverz überschreiben
						dateiname = Path.Trim & "\ADR\"

						' Dir returns an empty string when nothing is found under the overriding
						' path. In that case the default folder below temp is used instead.
						If Len(Dir(dateiname)) = 0 Then
							dateiname = temp & "\ADR\"
						End If

					End If
				Else
					' In the 89001 to 199999 band the default subfolder is GOADR. With a drive
					' path, ADR below that drive path is tried first, and otherwise ADR below
					' temp.
					If Mid(Path.Trim, 2, 1) <> ":" Then    'dann kein Laufwerksverzeichnis übersteuert
						If Path.Trim.Length > 0 Then
							dateiname = temp + "\" & Path.Trim + "GOADR\"
						Else
							dateiname = temp & "\GOADR\"
						End If
					Else    'dann alternative Laufwerk mit Restpfad relativ zum Hauptverz überschreiben
						dateiname = Path.Trim & "\ADR\"

						If Len(Dir(dateiname)) = 0 Then
							dateiname = temp & "\ADR\"
						End If

					End If

				End If

				' Numbers from 100000 to 199999 lie inside the dat band. This block overrides the
				' GOADR choice above with RAMICADR, using the same drive-path and fallback rules.
				If lAdrNr >= 100000 And lAdrNr < 200000 Then
					If Mid(Path.Trim, 2, 1) <> ":" Then    'dann kein Laufwerksverzeichnis übersteuert
						If Path.Trim.Length > 0 Then
							dateiname = temp + "\" & Path.Trim + "RAMICADR\"
						Else
							dateiname = temp & "\RAMICADR\"
						End If
					Else    'dann alternative Laufwerk mit Restpfad relativ zum Hauptverz überschreiben
						dateiname = Path.Trim & "\RAMICADR\"

						If Len(Dir(dateiname)) = 0 Then
							dateiname = temp & "\RAMICADR\"
						End If

					End If
				End If

				'--------------Notar-----------------
				If mbNotaradresseLesen Then
					If datei.Length = 0 Then
						If Path.Length > 0 Then
							' Notary addresses use one file per thousand numbers:
							' NOTAR<mlNotarnummer>\NADR\NADR<number \ 1000>. For example, notary 2
							' and address 12345 give NOTAR2\NADR\NADR12. The range-based dateiname
							' and weiter built above are not used on this path.
							dateiname = IO.Path.Combine(Path, "NOTAR" + mlNotarnummer.ToString + "\NADR\" + "NADR" + CStr(CInt(Val(adressnummer)) \ 1000))
						Else
							dateiname = IO.Path.Combine(RAPLATZ.sPoolPath, "NOTAR" + mlNotarnummer.ToString + "\NADR\" + "NADR" + CStr(CInt(Val(adressnummer)) \ 1000))
						End If

						' A missing notary file ends the call quietly with the reset structure.
						' The same holds for an empty read result just below.
						If Not File.Exists(dateiname) Then
							Exit Sub
						End If
						If datei = String.Empty Then
							datei = LiefereAdrDateiWithRetry(dateiname)
							If datei.Length = 0 Then
								Exit Sub
							End If
						End If
					End If
				Else

					' Temporary addresses are read from the Z-prefixed folder. The path is
					' uppercased first so that Replace finds the folder name whatever its original
					' case.
					If gbTemporäreAdr Then
						dateiname = Replace(UCase(dateiname), "ADR", "ZADR")
						dateiname = Replace(UCase(dateiname), "GOADR", "ZADR")
						dateiname = Replace(UCase(dateiname), "RAMICADR", "ZADR")
					End If

					' The file read is the folder plus weiter, for example ...\ADR\45a. If it does
					' not exist, or reading it gives no text, the method returns without a record.
					If Not File.Exists(dateiname & weiter) Then
                        Exit Sub
                    End If

					If datei = String.Empty Then
						datei = LiefereAdrDateiWithRetry(dateiname & weiter)

						If Len(datei) = 0 Then
                            Exit Sub
                        End If
                    End If
				End If
			ElseIf Len(msNeuerDatenPath) > 0 And (lAdrNr < 89001 Or lAdrNr > 199999) Then
                dt.sAlternativerDatenpool = msNeuerDatenPath
            End If

            ' Suchstring aufbauen **************************************************************************
            s1 = CStr(lAdrNr) + "*"

            'Nachladen der Adressnummern über sAdresszusatznummern verhindern
            bAdressstrukturInternBestückt = True
            ' InStr needs a start of at least 1. lFehler may still be 0 from the number trimming,
            ' or hold the space position found there.
            If lFehler < 1 Then
                lFehler = 1
            End If
            ' vbCrLf is put in front of the content so that a record on the very first line also
            ' matches. vbCrLf after "number*" stops "12*" from matching "123*". Both the haystack
            ' and the pattern begin with the same two characters, so the returned position is
            ' exactly where the record line starts in datei. For example, content beginning "45*"
            ' plus vbCrLf gives 1.
            lFehler = InStr(lFehler, vbCrLf & datei, vbCrLf & s1 & vbCrLf)

            If lFehler > 0 Then
                ' sTeil takes the key line up to its line break. The exact comparison below
                ' confirms it holds nothing but "number*".
                sTeil = Mid(datei, lFehler, InStr(lFehler, datei, vbCrLf) - lFehler)
                lFehler = lFehler + 1
                If sTeil = s1 Then
                    For i = 0 To 8
                        adrteil(i) = String.Empty
                    Next i

                    adrteil(0) = sTeil
                    ' The last two digits of the number are appended to the folder path. The
                    ' result is used later to look for the "<digits>k.raw" telephone profile file,
                    ' for example ...\ADR\45k.raw.
                    dateiname = dateiname + Right("000000" & CStr(lAdrNr), 2)
                    ' Each step moves past the previous line break and takes the text up to the
                    ' next one. A line is stored only if a vbCrLf follows it, so a line that lacks
                    ' one leaves its slot in adrteil empty.
                    lFehler = InStr(lFehler, datei, vbCrLf) + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(1) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    lFehler = lBuBpos + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(2) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    lFehler = lBuBpos + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(3) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    lFehler = lBuBpos + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(4) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    lFehler = lBuBpos + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(5) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    lFehler = lBuBpos + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(6) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    lFehler = lBuBpos + 2
                    lBuBpos = InStr(lFehler, datei, vbCrLf)

                    If lBuBpos > 0 Then
                        adrteil(7) = Mid(datei, lFehler, lBuBpos - lFehler)
                    End If

                    'um von der Telefonanlage Daten zu holen die Nummer des Anrufers beipacken
					'ACHTUNG: Dies funktioniert nur mit Adressdateien welche mindestens  9 Zeilen lang sind.
					'Ist dies nicht der Fall muß die Adressdatei im Skript Editor entsprechend bearbeitet werden (Refresh).
					'Werden TAPS Adresslabels verwendet, welche weniger als 8 Zeilen haben, muß das entsprechende Label mit mindestens 8 Zeilen
					'angepasst oder ein alternatives Label erstellt und in der Adressformatdef eingetragen werden

					If mbNotaradresseLesen Then
                        ' Only notary records read a ninth line. It feeds lOrginalAdrnummer below.
                        ' For all other records adrteil(8) stays empty, and Val turns that into 0.
                        lFehler = lBuBpos + 2
                        lBuBpos = InStr(lFehler, datei, vbCrLf)

                        If lBuBpos > 0 Then
                            adrteil(8) = Mid(datei, lFehler, lBuBpos - lFehler)
                        End If
                    End If

                    If InStr(adrteil(1), "<CN>") = 1 And Not gbTemporäreAdr And Not mbNotaradresseLesen And (lAdrNr < 89001 Or lAdrNr > 199999) Then
                        dt.bAddressAlreadyUnreadable = True
                        adrteil(1) = Mid(adrteil(1), 5)

						RARuntime.Instance.RASplitABC(adrteil(7), " ", "</CN>")

						oCdy = New cdy

						For i = 1 To 7
							adrteil(i) = oCdy.abc(adrteil(i), "DECRYPTION_KEY_PLACEHOLDER")
							If mbFehlerBeimEntschluesselnMelden Then
								s2 = oCdy.RAErrorText
								If Len(s2) > 0 Then
									s2 = s2 & vbCr & vbCr & "Die Adresse kann nicht oder nicht vollständig gelesen werden."
									MsgBox(s2, vbSystemModal + vbCritical + vbQuestion, "Funktion: GetAdresse_Alt")
									Exit For
								End If
							End If
						Next
					End If

                    With dt
                        .Nr = Val(adrteil(0))
						' lOrginalAdrnummer is non-zero only for notary records, because only they
						' fill adrteil(8).
						.lOrginalAdrnummer = Val(adrteil(8))

                        lFehler = InStr(adrteil(1), "#")

                        If lFehler > 0 Then
                            .Code = Val(Mid$(adrteil(1), 1, lFehler - 1)).ToString
                        Else
                            .Code = Mid$(adrteil(1), 1)
                        End If

                        ' "#&" is tested first because a plain search for "#" would also find it
                        ' and would then leave the "&" at the start of IAnr.
                        lUSTIDPos2 = InStr(adrteil(1), "#&")

                        If lUSTIDPos2 > 0 Then
                            .IAnr = RARuntime.Instance.RAToAnsi(Mid$(adrteil(1), lUSTIDPos2 + 2)).Trim
                        Else
                            lUSTIDPos2 = InStr(adrteil(1), "#")
                            If lUSTIDPos2 > 0 Then .IAnr = RARuntime.Instance.RAToAnsi(Mid$(adrteil(1), lUSTIDPos2 + 1)).Trim
                        End If

                        lFehler = InStr(UCase(adrteil(2)), "<VZ>")
                        If lFehler > 0 Then
                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(2)), "</VZ>")

                            If lBuEpos > 0 Then
								.sVermerkeZusaetze = Mid$(adrteil(2), lBuBpos, lBuEpos - lBuBpos).Trim
							End If

							' With mbVermerkezusaetzeOhneSteuerzeichen set, the characters Chr(1),
							' Chr(2) and Chr(3) are removed from the note text.
							If mbVermerkezusaetzeOhneSteuerzeichen Then
								.sVermerkeZusaetze = Replace(.sVermerkeZusaetze, Chr(&H1), String.Empty)
								.sVermerkeZusaetze = Replace(.sVermerkeZusaetze, Chr(&H2), String.Empty)
								.sVermerkeZusaetze = Replace(.sVermerkeZusaetze, Chr(&H3), String.Empty)
							End If
                            ' For <VZ> and <SN> the line is cut even when the closing tag is
                            ' missing, so an unclosed tag throws away the rest of the line without
                            ' storing a value.
                            adrteil(2) = Left(adrteil(2), lFehler - 1)
                        End If

                        lFehler = InStr(UCase(adrteil(2)), "<SN>")
                        If lFehler > 0 Then
                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(2)), "</SN>")

                            If lBuEpos > 0 Then
                                .sSteuernummer = Mid(adrteil(2), lBuBpos, lBuEpos - lBuBpos).Trim
                            End If
                            adrteil(2) = Left(adrteil(2), lFehler - 1)
						End If

						lFehler = InStr(UCase(adrteil(2)), "<VO>")
						If lFehler > 0 Then
							lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</VO>")
							If lBuEpos > 0 Then
								' Only a value of 1 between the tags sets bVorsteuerabzug. Any
								' other number, or an empty value, gives False. With no <VO> tag
								' at all, the field is set to False explicitly.
								.bVorsteuerabzug = Val(Trim$(Mid(adrteil(2), lFehler + Len("<VO>"), lBuEpos - lFehler - Len("<VO>")))) = 1

                                ' A tag at position 1 leaves nothing in front of it, so the line
                                ' becomes empty. The same pattern is repeated for every tag below.
                                If lFehler - 1 <= 0 Then
                                    adrteil(2) = String.Empty
                                Else
                                    adrteil(2) = Left(adrteil(2), lFehler - 1)
                                End If
                            End If
                        Else
                            .bVorsteuerabzug = False
                        End If

                        lFehler = InStr(UCase(adrteil(2)), "<UB>")
                        If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</UB>")
                            If lBuEpos > 0 Then
                                ' As with <VO>, only the value 1 switches the VAT-ID use on. A
                                ' missing tag resets bUSt_ID_NummerVerwenden to False.
                                Dim zbUstIdInRG_ANR1 As Boolean = Val(Trim$(Mid(adrteil(2), lFehler + Len("<UB>"), lBuEpos - lFehler - Len("<UB>")))) = 1

                                If zbUstIdInRG_ANR1 Then
                                    .bUSt_ID_NummerVerwenden = True
                                Else
                                    .bUSt_ID_NummerVerwenden = False
                                End If

                                If lFehler - 1 <= 0 Then
                                    adrteil(2) = String.Empty
                                Else
                                    adrteil(2) = Left(adrteil(2), lFehler - 1)
                                End If
                            End If
                        Else
                            .bUSt_ID_NummerVerwenden = False
                        End If

                        lFehler = InStr(UCase(adrteil(2)), "<UM>")
                        If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</UM>")
                            If lBuEpos > 0 Then
                                .sUSt_ID_Nummer = Trim(Mid(adrteil(2), lFehler + Len("<UM>"), lBuEpos - lFehler - Len("<UM>")))

                                If lFehler - 1 <= 0 Then
                                    adrteil(2) = String.Empty
                                Else
                                    adrteil(2) = Left(adrteil(2), lFehler - 1)
                                End If
                            End If
                        Else
                            .sUSt_ID_Nummer = String.Empty
                        End If

                        ' Both user numbers and both dates start from neutral values. The long tag
                        ' form, such as <EDITBENUTZER>, is read first, and the short form, such as
                        ' <EB>, only when the long one is absent, so a line with both keeps the
                        ' long value.
                        .lÄnderungsBenutzerNr = 0
                        lFehler = InStr(UCase(adrteil(2)), "<EDITBENUTZER>")
                        If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</EDITBENUTZER>")
                            If lBuEpos > 0 Then
                                .lÄnderungsBenutzerNr = Val(Trim(Mid(adrteil(2), lFehler + Len("<EDITBENUTZER>"), lBuEpos - lFehler - Len("<EDITBENUTZER>"))))

                                If lFehler - 1 <= 0 Then
                                    adrteil(2) = String.Empty
                                Else
                                    adrteil(2) = Left(adrteil(2), lFehler - 1)
                                End If
                            End If
                        Else
                            lFehler = InStr(UCase(adrteil(2)), "<EB>")
                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</EB>")
                                If lBuEpos > 0 Then
                                    .lÄnderungsBenutzerNr = Val(Trim(Mid(adrteil(2), lFehler + Len("<EB>"), lBuEpos - lFehler - Len("<EB>"))))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(2) = String.Empty
                                    Else
                                        adrteil(2) = Left(adrteil(2), lFehler - 1)
                                    End If
                                End If
                            End If
                        End If

						' Dates are stored as OLE Automation day numbers and read through Val and
						' Date.FromOADate. Day 0 serves as the "no date" value when no tag is
						' present.
						.dtÄnderungsdatum = Date.FromOADate(0)
						lFehler = InStr(UCase(adrteil(2)), "<EDITADR>")
						If lFehler > 0 Then
							lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</EDITADR>")
							If lBuEpos > 0 Then
                                .dtÄnderungsdatum = Date.FromOADate(Val(Trim$(Mid$(adrteil(2), lFehler + Len("<EDITADR>"), lBuEpos - lFehler - Len("<EDITADR>")))))

                                If lFehler - 1 <= 0 Then
									adrteil(2) = String.Empty
								Else
									adrteil(2) = Left(adrteil(2), lFehler - 1)
								End If
							End If

						Else
							lFehler = InStr(UCase(adrteil(2)), "<ED>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</ED>")
								If lBuEpos > 0 Then
									.dtÄnderungsdatum = Date.FromOADate(Val(Trim$(Mid$(adrteil(2), lFehler + Len("<ED>"), lBuEpos - lFehler - Len("<ED>")))))

									If lFehler - 1 <= 0 Then
										adrteil(2) = String.Empty
									Else
										adrteil(2) = Left(adrteil(2), lFehler - 1)
									End If
								End If
                            End If
						End If

						.lAnlegeBenutzerNr = 0
                        lFehler = InStr(UCase(adrteil(2)), "<ANBENUTZER>")
                        If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</ANBENUTZER>")
                            If lBuEpos > 0 Then
                                .lAnlegeBenutzerNr = Val(Trim(Mid(adrteil(2), lFehler + Len("<ANBENUTZER>"), lBuEpos - lFehler - Len("<ANBENUTZER>"))))

                                If lFehler - 1 <= 0 Then
                                    adrteil(2) = String.Empty
                                Else
                                    adrteil(2) = Left(adrteil(2), lFehler - 1)
                                End If
                            End If
                        Else
                            lFehler = InStr(UCase(adrteil(2)), "<AB>")
                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</AB>")
                                If lBuEpos > 0 Then
                                    .lAnlegeBenutzerNr = Val(Trim(Mid(adrteil(2), lFehler + Len("<AB>"), lBuEpos - lFehler - Len("<AB>"))))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(2) = String.Empty
                                    Else
                                        adrteil(2) = Left(adrteil(2), lFehler - 1)
                                    End If
                                End If
                            End If
                        End If

						.dtAnlagedatum = Date.FromOADate(0)
						lFehler = InStr(UCase(adrteil(2)), "<ANLAGE>")
						If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</ANLAGE>")
                            If lBuEpos > 0 Then
                                .dtAnlagedatum = Date.FromOADate(Val(Trim$(Mid$(adrteil(2), lFehler + Len("<ANLAGE>"), lBuEpos - lFehler - Len("<ANLAGE>")))))

                                If lFehler - 1 <= 0 Then
                                    adrteil(2) = String.Empty
                                Else
                                    adrteil(2) = Left(adrteil(2), lFehler - 1)
                                End If
                            End If
                        Else
                            lFehler = InStr(UCase(adrteil(2)), "<AD>")
                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(2)), "</AD>")
                                If lBuEpos > 0 Then
                                    .dtAnlagedatum = Date.FromOADate(Val(Trim$(Mid$(adrteil(2), lFehler + Len("<AD>"), lBuEpos - lFehler - Len("<AD>")))))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(2) = String.Empty
                                    Else
                                        adrteil(2) = Left(adrteil(2), lFehler - 1)
                                    End If
                                End If
                            End If
                        End If

                        .Registergericht = String.Empty
                        .HandelRegisterNr = String.Empty
                        ' After the tags, the text after the last Chr(252) becomes Registergericht
                        ' and the text after the last Chr(251) becomes HandelRegisterNr, each then
                        ' cut off. The Chr(252) part is taken first, so it must stand after the
                        ' Chr(251) part. An example layout is "Vor#Adr1" Chr(251) "number"
                        ' Chr(252) "court".
                        lFehler = InStrRev(adrteil(2), Chr(252))

                        If lFehler > 0 Then
                            .Registergericht = RARuntime.Instance.RAToAnsi(Mid(adrteil(2), lFehler + 1))
                            adrteil(2) = Mid(adrteil(2), 1, lFehler - 1)
                        End If

                        lFehler = InStrRev(adrteil(2), Chr(251))

                        If lFehler > 0 Then
                            ' The position is found in the raw text but applied to the RAToAnsi
                            ' form of the whole line. This relies on the conversion keeping the
                            ' string length.
                            .HandelRegisterNr = Mid(RARuntime.Instance.RAToAnsi(adrteil(2)), lFehler + 1)
                            adrteil(2) = Mid(adrteil(2), 1, lFehler - 1)
                        End If

                        ' The first name is the text before the first "#" of what remains. Adding
                        ' a "#" makes a line without one yield the whole line. Adr1 below takes
                        ' the text after that "#", for example "Hans#c/o X" gives Vor "Hans" and
                        ' Adr1 "c/o X".
                        .Vor = Trim$(Left(adrteil(2), InStr(adrteil(2) & "#", "#") - 1))
                        ' The positions of the first two Chr(193) and the first two Chr(180)
                        ' markers are taken from the raw first name before conversion. They are
                        ' used below to overwrite those characters in the converted text.
                        lPos = InStr(.Vor, Chr(193))

                        If lPos > 0 Then
                            lNrVorNam = InStr(lPos + 1, .Vor, Chr(193))
                        End If

                        lZsz = InStr(.Vor, Chr(180))
                        If lZsz > 0 Then zzFehler = InStr(lZsz + 1, .Vor, Chr(180))

						.Vor = (RARuntime.Instance.RAToAnsi(.Vor)).Trim
                        temp = dt.Vor
                        .Vor = temp

						' With notarprgflag the marker positions get Chr(193), Chr(229) and
						' Chr(180). With rufnameflag alone they are blanked with spaces. Either
						' way the marked characters stay at the same positions in temp.
						If notarprgflag Or rufnameflag Then
							If notarprgflag Then
								zzf_ = Chr(193)
								zzf = Chr(229)
								hilf_ = Chr(180)
							Else
								zzf_ = " "
								zzf = " "
								hilf_ = " "
                            End If

                            If lPos > 0 Then
                                Mid(temp, lPos, 1) = zzf_
                            End If

                            If lNrVorNam > 0 Then
                                Mid(temp, lNrVorNam, 1) = zzf
                            End If

                            If lZsz > 0 Then
                                Mid(temp, lZsz, 1) = hilf_  ' wandle das Trennzeichen zum Vornamen in ein Zeichen um
                            End If

                            If zzFehler > 0 Then
                                Mid(temp, zzFehler, 1) = hilf_  ' wandle das Trennzeichen zum Vornamen in ein Zeichen um
                            End If

                            ' Inside this branch the flag test always holds, so each Chr(183)
                            ' becomes Chr(193), and the next Chr(193) after it becomes the
                            ' RAToAnsi form of Chr(229). .Vor is refreshed on each pass, so the
                            ' loop ends once no Chr(183) is left.
                            lNrVorNam = InStr(.Vor, Chr(183))
                            Do While lNrVorNam > 0
                                If lNrVorNam > 0 Then
                                    If notarprgflag Or rufnameflag Then
                                        zzf_ = Chr(193)
                                        zzf = Chr(229)
                                    Else
                                        zzf_ = " "
                                        zzf = " "
                                    End If

                                    Mid$(temp, lNrVorNam, 1) = zzf_
                                    EndPos = InStr(lNrVorNam + 1, temp, Chr(193))

                                    If EndPos > 0 Then
                                        Mid(temp, EndPos, 1) = RARuntime.Instance.RAToAnsi(zzf)
                                    End If
                                    .Vor = temp
                                    lNrVorNam = InStr(.Vor, Chr(183))
                                End If
                            Loop

                        Else
                            ' Without the flags, and unless mbKeineAustausch is set, a first name
                            ' holding two Chr(183) markers is reduced to the trimmed text between
                            ' them. For example, "A" Chr(183) "B" Chr(183) gives "B". With fewer
                            ' than two markers the name stays unchanged.
                            If Not mbKeineAustausch Then
                                lFehler = InStr(temp, Chr(183))
                                If lFehler > 0 Then
                                    lBuEpos = InStr(lFehler + 1, temp, Chr(183))
                                    If lBuEpos > 0 Then
                                        p2 = Mid$(temp, lFehler + 1, lBuEpos - lFehler - 1)
                                        temp = p2.Trim
                                    End If
                                End If
                            End If
                        End If


                        .Vor = temp
                        .Adr1 = RARuntime.Instance.RAToAnsi(Mid(adrteil(2), InStr(adrteil(2) & "#", "#") + 1)).Trim

						lFehler = InStr(UCase(adrteil(3)), "<ST>")
						If lFehler > 0 Then
							lBuEpos = InStr(lFehler, UCase(adrteil(3)), "</ST>")
							If lBuEpos > 0 Then
                                .sStaatangehörigkeit = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(3), lFehler + Len("<ST>"), lBuEpos - lFehler - Len("<ST>"))))

                                If lFehler - 1 > 0 Then
                                    adrteil(3) = Left(adrteil(3), lFehler - 1)
                                End If
                            End If
                        End If

                        lFehler = InStr(UCase(adrteil(3)), "<GORT>")
                        If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(3)), "</GORT>")
                            If lBuEpos > 0 Then
                                .sGeburtsOrt = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(3), lFehler + Len("<GORT>"), lBuEpos - lFehler - Len("<GORT>"))))
                                ' The place of birth is removed in place with Replace, not by
                                ' cutting, so text after it survives. This relies on RAToOem
                                ' turning the converted value back into its raw form. If it does
                                ' not, the tag stays in the line.
                                adrteil(3) = Replace(adrteil(3), "<GORT>" & RARuntime.Instance.RAToOem(.sGeburtsOrt) & "</GORT>", String.Empty)
                            End If
                        End If

                        lFehler = InStr(UCase(adrteil(3)), "<RE>")
                        If lFehler > 0 Then
                            lBuEpos = InStr(lFehler, UCase(adrteil(3)), "</RE>")
                            If lBuEpos > 0 Then
                                .sRechtsform = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(3), lFehler + Len("<RE>"), lBuEpos - lFehler - Len("<RE>"))))

                                If lFehler - 1 > 0 Then
                                    adrteil(3) = Left(adrteil(3), lFehler - 1)
                                End If
                            End If

                        End If

						lFehler = InStr(UCase(adrteil(3)), "<AD>")
						If lFehler > 0 Then
							lBuEpos = InStr(lFehler, UCase(adrteil(3)), "</AD>")
							If lBuEpos > 0 Then
								.sAdelsprädikat = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(3), lFehler + Len("<AD>"), lBuEpos - lFehler - Len("<AD>"))))

								If lFehler - 1 > 0 Then
									adrteil(3) = Left(adrteil(3), lFehler - 1)
								End If
							End If
						End If

						lFehler = InStr(UCase(adrteil(3)), "<AK>")
						If lFehler > 0 Then
							lBuEpos = InStr(lFehler, UCase(adrteil(3)), "</AK>")
							If lBuEpos > 0 Then
								.sAkademischerTitel = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(3), lFehler + Len("<AK>"), lBuEpos - lFehler - Len("<AK>"))))

								If lFehler - 1 > 0 Then
									adrteil(3) = Left(adrteil(3), lFehler - 1)
								End If
							End If
						End If

						'Optionale Informationen in einem eigenen Rechtsformbereich. Der Bereich wird durch # abgeschlossen
						lFehler = InStr(adrteil(3), "#")

                        ' The text after the first "#" is stored as Zus. Chr(251), Chr(252) and
                        ' Chr(253) in it are each expanded to the word ending written next to
                        ' them. Only the part before the "#" goes on to the star-delimited fields
                        ' below.
                        If lFehler > 0 Then       'falls etwas kommt; Stelle immer überlesen, da schon Registergericht ausgewertet
                            temp = Mid(adrteil(3), lFehler + 1)

                            temp = Replace(temp, Chr(251), "mtsgericht")       'mtsgericht
                            temp = Replace(temp, Chr(252), "andgericht")
                            temp = Replace(temp, Chr(253), "inanzamt")
                            .Zus = RARuntime.Instance.RAToAnsi(temp) 'Sonstige Info

                            sTeil = Left(adrteil(3), lFehler - 1)
                        Else
                            sTeil = adrteil(3)
                        End If

                        '*****Bereich schließen
                        lFehler = InStrRev(sTeil, "***")

                        ' "***" is taken off before "**" is searched for, because a later "**"
                        ' search would otherwise match inside "***" and split the area text
                        ' wrongly.
                        If lFehler > 0 Then
                            .Ber = RARuntime.Instance.RAToAnsi(Mid(sTeil, lFehler + 3)).Trim
                            sTeil = Left(sTeil, lFehler - 1)
                        End If

                        '**Steht hier und kann je nach Ausgabe Information oder Titelzeile sein
                        lFehler = InStrRev(sTeil, "**")

                        If lFehler > 0 Then
                            .GDat = Trim(Mid(sTeil, lFehler + 2))

                            ' Right(.GDat, 2) plus a null character gives a first character that
                            ' is the second-to-last character of the date, or the null for an
                            ' empty value. If that character is not a digit, the date is dropped.
                            ' For example, "12.03.85" keeps "8", while "12.03.8" finds "." and is
                            ' cleared.
                            If (Asc(Right(.GDat, 2) + vbNullChar) < &H30) Or (Asc(Right(.GDat, 2) + vbNullChar) > &H39) Then
                                .GDat = String.Empty
                            End If


                            ' A date not already ten characters long is read as dd.mm.yy through
                            ' DateSerial. If its year comes out after the current year, it is
                            ' moved back a century. A result whose text is shorter than ten
                            ' characters is rebuilt as the day and month plus "19" plus the
                            ' two-digit year.
                            If Not Len(.GDat) = 10 And Len(.GDat) > 0 Then
                                .GDat = DateSerial(Val(Right(.GDat, 2)), Val(Mid(.GDat, 4, 2)), Val(Left(.GDat, 2)))

                                If Year(.GDat) > Year(Now) Then
                                    .GDat = DateAdd(DateInterval.Year, -100, DateSerial(Val(Right(.GDat, 2)), Val(Mid(.GDat, 4, 2)), Val(Left(.GDat, 2))))
                                End If

                                If IsDate(.GDat) And Len(.GDat) < 10 Then
                                    .GDat = Format(CDate(.GDat), "dd.MM.yy")
                                    .GDat = Mid(.GDat, 1, 6) & "19" & Right(.GDat, 2)
                                End If
                            End If

                            temp = .GDat

							' Whatever came out is checked last: characters 1–2 must give a day
							' from 1 to 31 and characters 4–5 a month from 1 to 12. Otherwise GDat
							' is cleared, so "31.13.1980" is dropped.
							If Not (Val(Left(temp, 2)) > 0 And Val(Left(temp, 2)) < 32 And (Val(Mid(temp, 4, 2)) > 0 And Val(Mid(temp, 4, 2)) < 13)) Then
                                .GDat = String.Empty
                            End If

                            sTeil = Left(sTeil, lFehler - 1)
                        End If

                        .GNam = String.Empty
                        .Ver = String.Empty

                        ' The tagged form <GN>/<VA> is used when either tag exists. Otherwise the
                        ' text after the last "*" is split into Ver and GNam, either at Chr(254)
                        ' or at the position returned by FindeGeburtsname.
                        If InStr(UCase(sTeil), "<GN>") > 0 Or InStr(UCase(sTeil), "<VA>") > 0 Then
                            lFehler = InStr(UCase(sTeil), "<GN>")

                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(sTeil), "</GN>")

                                If lBuEpos > 0 Then
                                    .GNam = RARuntime.Instance.RAToAnsi(Trim(Mid(sTeil, lFehler + Len("<GN>"), lBuEpos - lFehler - Len("<GN>"))))

                                    If lFehler - 1 <= 0 Then
                                        sTeil = String.Empty
                                    Else
                                        sTeil = Left(sTeil, lFehler - 1)
                                    End If
                                End If
                            End If

                            lFehler = InStr(UCase(sTeil), "<VA>")

                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(sTeil), "</VA>")

                                If lBuEpos > 0 Then
                                    .Ver = Trim(Mid(sTeil, lFehler + Len("<VA>"), lBuEpos - lFehler - Len("<VA>")))
                                    ' ",," is collapsed once. Replace works left to right without
                                    ' overlap, so ",,," becomes ",," and not ",".
                                    .Ver = Replace(.Ver, ",,", ",")

                                    If lFehler - 1 <= 0 Then
                                        sTeil = String.Empty
                                    Else
                                        sTeil = Left(sTeil, lFehler - 1)
                                    End If
                                End If
                            End If
                        Else
                            '*Bereich schließen
                            lFehler = InStrRev(sTeil, "*")

                            If lFehler > 0 Then
                                temp = Mid(sTeil, lFehler + 1)

                                lBuBpos = InStr(temp, Chr(254))
                                ' A Chr(254) in the text splits it directly: the part before it is
                                ' Ver and the part after it, converted with RAToAnsi, is GNam.
                                If lBuBpos > 0 Then     'Codierung neue Version mit Feld 3a, Graz
                                    .Ver = Mid(temp, 1, lBuBpos - 1).Trim
                                    .GNam = RARuntime.Instance.RAToAnsi(Mid(temp, lBuBpos + 1)).Trim
                                ElseIf Left(temp, 1) = "A" And Val(Mid(temp, 2)) > 0 Then
                                    temp = Mid(temp, 2)
                                    lBuBpos = FindeGeburtsname(temp, 2)

                                    If lBuBpos > 0 Then
                                        .Ver = RARuntime.Instance.RAToAnsi(Mid(temp, 1, lBuBpos - 1)).Trim
                                        .GNam = RARuntime.Instance.RAToAnsi(Mid(temp, lBuBpos)).Trim
                                    Else
                                        .Ver = CStr(Val(Mid(temp, 2))).Trim
                                        .GNam = RARuntime.Instance.RAToAnsi(Mid(temp, Len(.Ver) + 1)).Trim
                                    End If
                                Else
                                    lBuBpos = FindeGeburtsname(temp, 1)
                                    If lBuBpos > 0 Then

                                        .Ver = Mid(temp, 1, lBuBpos - 1).Trim
                                        .GNam = RARuntime.Instance.RAToAnsi(Mid(temp, lBuBpos)).Trim
                                    Else
                                        .Ver = Mid(temp, 1).Trim
                                        .GNam = RARuntime.Instance.RAToAnsi(Mid(temp, Len(.Ver) + 1)).Trim
                                    End If
                                End If

                                sTeil = Left(sTeil, lFehler - 1)
                            End If
                        End If

                        ' A trailing "*" left over after the fields are removed is dropped so that
                        ' it does not end up in the surname.
                        If Right(sTeil, 1) = "*" Then
                            sTeil = Left(sTeil, Len(sTeil) - 1)
                        End If

                        ' The rest of the line is the surname. Chr(251) is always expanded.
                        ' Chr(252) and Chr(253) are expanded only if some occurrence follows an
                        ' "l" or "f" in any case, but then every occurrence in the text is
                        ' replaced.
                        If Len(sTeil) > 0 Then
                            sTeil = Replace(sTeil, Chr(251), "mtsgericht")
                            If InStr(LCase(sTeil), "l" & Chr(252)) > 0 Then
                                sTeil = Replace(sTeil, Chr(252), "andgericht")
                            End If
                            If InStr(LCase(sTeil), "f" & Chr(253)) > 0 Then
                                sTeil = Replace(sTeil, Chr(253), "inanzamt")
                            End If

                            .Nam = RARuntime.Instance.RAToAnsi(sTeil).Trim
                        End If


                        'Konfiguration bestimmt, ob vorne stehende Adelsprädikat und akademischer Titel zum Vor-  oder Nachnamen kommt
                        '(für VO's mit Vorname nach Nachname, für USA)


                        .bNichtZusammenFassen = Not mbAkaAdelUndNachnameVor

                        ' When mbAkaAdelUndNachnameVor is False, the nobility prefix is put in
                        ' front of the surname and the academic title in front of the first name.
                        ' bNichtZusammenFassen records the same choice on dt.
                        If Not mbAkaAdelUndNachnameVor Then


                            If Len(.sAdelsprädikat) > 0 Then
                                .Nam = CStr(.sAdelsprädikat + " " + .Nam).Trim
                            End If
                            If Len(.sAkademischerTitel) > 0 Then
                                .Vor = CStr(.sAkademischerTitel + " " + .Vor).Trim
                            End If

                        End If

                        ' Both name orders are built. For example, Nam "X" and Vor "Y" give "X, Y"
                        ' and "Y X". Without a first name both are just the surname, and without a
                        ' surname both are the first name.
                        If dt.Nam.Trim.Length > 0 Then
                            'Wenn vorhanden Vorname vor Nachname zusammen
                            If dt.Vor.Trim.Length > 0 Then
                                .Nach_Vorname = (.Nam + ", " + .Vor).Trim
                                .Vor_Nachname = (.Vor + " " + .Nam).Trim
                            Else
                                .Nach_Vorname = .Nam
                                .Vor_Nachname = .Nam
                            End If
                        Else
                            .Nach_Vorname = .Vor
                            .Vor_Nachname = .Vor
                        End If

                        '--------------------------------------------Einarbeitung Anrede

                        If (dt.sAdelsprädikat.Trim.Length > 0 Or dt.sAkademischerTitel.Trim.Length > 0) And dt.IAnr.Trim.Length = 0 Then
                            ' p3 is the surname used in salutations. It is the form with title and
                            ' prefix only when one of them exists and no individual salutation is
                            ' set. In every other case it is the plain surname, and sIndAnrede
                            ' takes the individual text.
                            p3 = dt.sNachnameMitAkadUndAdel
                        Else
                            p3 = dt.Nam
                            sIndAnrede = Trim(dt.IAnr)
                        End If
                        ' The salutation key is the numeric Code. Non-numeric codes give 0, and
                        ' keys above 10 match no Case, so they keep Code and IAnr as read.
                        dt.AnrSchl = Val(dt.Code).ToString
                        lAnrSchl = Val(dt.Code)
                        ' AndAlso binds more tightly than OrElse. The flag is True when RADat(23)
                        ' starts with "RA", or when RADat(696) contains "K" and RADat(23) starts
                        ' with "BA".
                        bAnredeKollege = RARuntime.Instance.RADat(23).IndexOf("RA") = 0 OrElse RARuntime.Instance.RADat(696).Contains("K") AndAlso RARuntime.Instance.RADat(23).IndexOf("BA") = 0

                        Select Case lAnrSchl
                            Case 0
                                dt.Code = String.Empty
                                s1 = RARuntime.Instance.RAToAnsi(adrteil(1))

                                lFehler = InStr(s1, "#")
                                If lFehler > 0 Then
                                    s1 = Mid(s1, lFehler + 1).Trim
                                    If Not s1 = String.Empty Then
                                        If Left(s1, 1) = "&" Then
                                            dt.IAnr = Mid(s1, 2)
                                        Else
                                            dt.IAnr = "Sehr geehrte " + s1
                                        End If
                                    End If
                                Else
                                    dt.IAnr = "Sehr geehrte Damen und Herren, "
                                End If

                            ' Keys 1 and 2 build "Sehr geehrter Herr <p3>," or "Sehr geehrte Frau
                            ' <p3>,". An individual salutation replaces the generated text
                            ' entirely.
                            Case 1
                                dt.Code = "Herrn"
                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrter Herr"
                                    If Len(dt.IAnr) > 0 Then
                                        dt.IAnr = dt.IAnr + " " + p3 + ","
                                    End If
                                Else
                                    dt.IAnr = sIndAnrede.Trim
                                End If

                            Case 2
                                dt.Code = "Frau"
                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrte Frau"
                                    If Len(dt.IAnr) > 0 Then
                                        dt.IAnr = dt.IAnr + " " + p3 + ","
                                    End If
                                Else
                                    dt.IAnr = sIndAnrede.Trim
                                End If
2464:

                            ' For key 3, RADat(189) containing "K" chooses the colleague form. No
                            ' comma is added here, because the steps after the Select append the
                            ' final punctuation.
                            Case 3
                                dt.Code = "Herrn Notar"
                                If Len(sIndAnrede) = 0 Then
                                    If InStr(RARuntime.Instance.RADat(189), "K") > 0 Then
                                        dt.IAnr = "Sehr geehrter Kollege"
                                    Else
                                        dt.IAnr = "Sehr geehrter Herr Notar"
                                    End If

                                    dt.IAnr = dt.IAnr + " " + p3
                                End If

                            ' A company gets no date of birth or birth name, so both are cleared
                            ' even if the record held them.
                            Case 4
                                dt.GDat = String.Empty
                                dt.GNam = String.Empty
                                dt.Code = "Firma"
                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrte Damen und Herren"
                                End If

                            ' For keys 5, 6 and 7, an RADat(193) entry starting with "*" supplies
                            ' its own Code text without the star. bAnredeKollege chooses between
                            ' the colleague and the professional-title wording.
                            Case 5
                                If Left(RARuntime.Instance.RADat(193), 1) = "*" Then
                                    dt.Code = RARuntime.Instance.RAToAnsi(Mid(RARuntime.Instance.RADat(193), 2).Trim)
                                Else
                                    dt.Code = "Herrn Rechtsanwalt"
                                End If

                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrter Herr " + If(bAnredeKollege, "Kollege", "Rechtsanwalt") + " " + p3
                                End If

                            Case 6
                                If Left(RARuntime.Instance.RADat(193), 1) = "*" Then
                                    dt.Code = RARuntime.Instance.RAToAnsi(Mid(RARuntime.Instance.RADat(193), 2).Trim)
                                Else
                                    If InStr(RARuntime.Instance.RADat(145), "B") > 0 Then
                                        dt.Code = "Anwaltskanzlei"
                                    Else
                                        dt.Code = "Rechtsanwälte"
                                    End If
                                End If
                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrte " + If(bAnredeKollege, "Kolleginnen und Kollegen", "Rechtsanwältinnen und Rechtsanwälte")
                                End If

                            Case 7
                                If Left(RARuntime.Instance.RADat(193), 1) = "*" Then
                                    dt.Code = RARuntime.Instance.RAToAnsi(Mid(RARuntime.Instance.RADat(193), 2).Trim)
                                Else
                                    dt.Code = "Frau Rechtsanwältin"
                                End If
                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrte Frau " + If(bAnredeKollege, "Kollegin", "Rechtsanwältin") + " " + p3
                                End If

                            ' Key 8 writes a "<Nachname>" placeholder that the code after the
                            ' Select replaces with p3. Its Code text can be overridden through
                            ' RADat(197).
                            Case 8
                                If Left(RARuntime.Instance.RADat(197), 1) = "*" Then
                                    dt.Code = RARuntime.Instance.RAToAnsi(Mid(RARuntime.Instance.RADat(197), 2).Trim)
                                Else
                                    dt.Code = "Eheleute"
                                End If

                                If Len(sIndAnrede) = 0 Then
                                    dt.IAnr = "Sehr geehrte Frau <Nachname>, " + "sehr geehrter Herr <Nachname>"
                                End If

                            ' Key 9 gives the general greeting only for numbers below 90000.
                            ' Higher numbers get an empty Code and an empty salutation.
                            Case 9
                                If 90000 > lAdrNr Then
                                    dt.Code = String.Empty

                                    If Len(sIndAnrede) = 0 Then dt.IAnr = "Sehr geehrte Damen und Herren"
                                Else
                                    dt.Code = String.Empty
                                    If Len(sIndAnrede) = 0 Then dt.IAnr = String.Empty
                                End If

                            Case 10
                                dt.Code = "Frau Notarin"

                                If Len(sIndAnrede) = 0 Then
                                    If InStr(RARuntime.Instance.RADat(189), "K") > 0 Then
                                        dt.IAnr = "Sehr geehrte Kollegin"
                                    Else
                                        dt.IAnr = "Sehr geehrte Frau Notarin"
                                    End If

                                    dt.IAnr = dt.IAnr + " " + p3
                                End If
                        End Select


						' This finishing is done only for keys 1 to 10. Key 0 and unknown keys
						' keep the salutation exactly as built above.
						If lAnrSchl > 0 And lAnrSchl < 11 Then

							' The placeholder is replaced case-sensitively, because of
							' vbBinaryCompare, and only when no individual salutation exists. Keys
							' 4, 6 and 9 are left out.
							If Not lAnrSchl = 4 And Not lAnrSchl = 6 And Not lAnrSchl = 9 AndAlso Len(sIndAnrede) = 0 Then
                                dt.IAnr = Replace(dt.IAnr, "<Nachname>", p3.Trim, , , vbBinaryCompare).Trim
                            End If

                            'merken, ob ein zusätzlicher Anredezusatz einer neuen Anrede hinzugefügt wird
							lBuEpos = InStr(adrteil(1), "#&")

							If Len(sIndAnrede) > 0 And lBuEpos = 0 Then

								If InStr(sIndAnrede, "??") = 0 Then
									' Wenn im Anredetext des _IA Eintrags nicht ?? enthalten ist, so ist davon auszugehen, dass dieser
									' Eintrag nicht mit EDV erfasst wurde, sondern über einen externen Editor, sodass in diesem Fall die manuell
									' editierten Anredetexte genutzt werden müssen.
									' Früher wurde bei Eintrag in das IA Feld mit ?? diese mit einem Leerzeichen eingeleitet, hier werden diese wieder berücksichtigt.
									If Mid(sIndAnrede, 2, 1) = " " Then
										dt.IAnr = "Sehr geehrte" + sIndAnrede.Trim
									Else
										dt.IAnr = "Sehr geehrte " + sIndAnrede.Trim
									End If
								Else
									dt.IAnr = "Sehr geehrte" + sIndAnrede.Trim
								End If

							ElseIf lBuEpos = 0 And Len(sIndAnrede) = 0 Then

								dt.IAnr = dt.IAnr + ","   'Komma nach Anrede wird auf Wunsch ergänzt oder wenn keine Zusatzinfos dafür sprechen

							ElseIf lAnrSchl = 9 And Len(sIndAnrede) = 0 Then    'Komma ist bei Namensfeldinhalt aber nicht gefordert.

								If Len(dt.IAnr) > 0 Then
									dt.IAnr = dt.IAnr + ","
								End If
							Else

                                If Len(dt.IAnr) > 0 Then
                                    zusatz = Right(dt.IAnr.Trim, 1)
                                    If zusatz <> "," And zusatz <> "!" Then
                                        dt.IAnr = dt.IAnr + ","
                                    End If
                                End If
                            End If

							' Every trailing "," and "!" is stripped, with trims in between. Then
							' "!" is appended if RADat(146) contains "100", and "," otherwise. For
							' example, "Sehr geehrter Herr X,," becomes "Sehr geehrter Herr X,".
							' An empty salutation stays empty.
							If Len(dt.IAnr) > 0 Then
                                zusatz = dt.IAnr.Trim
                                i_ = Len(zusatz)
                                Do While i_ <> 0
                                    If Mid(zusatz, i_, 1) <> "," And Mid(zusatz, i_, 1) <> "!" Then
                                        Exit Do
                                    End If
                                    zusatz = Mid(zusatz, 1, i_ - 1).Trim
                                    i_ = Len(zusatz)
                                Loop

                                If InStr(RARuntime.Instance.RADat(146), "100") > 0 Then
                                    zusatz = zusatz + "!"
                                    dt.IAnr = zusatz
                                Else
                                    dt.IAnr = zusatz + ","
                                End If
                            End If
						End If

						' p3 is cleared here because it is reused below to carry the e-mail value.
						p3 = String.Empty

						'weitere Kommunikation und Zustellung aktualisieren
						zusatz = adrteil(4)

                        lFehler = InStr(zusatz, Chr(250))
                        If lFehler > 0 Then
                            dt.Selektion2 = RARuntime.Instance.RAToAnsi(Mid(zusatz, lFehler + 1)).Trim
                            zusatz = Mid(zusatz, 1, lFehler - 1)
                        End If

                        lFehler = InStr(zusatz, Chr(254))
                        If lFehler > 0 Then
                            dt.Tel_2 = RARuntime.Instance.RAToAnsi(Mid(zusatz, lFehler + 1)).Trim
                            zusatz = Mid(zusatz, 1, lFehler - 1)
                        Else
                            ' Without a Chr(254) part, the second phone is read as entry "T1"
                            ' under the address number from the "<digits>k.raw" profile next to
                            ' the address file, if that file exists.
                            If File.Exists(dateiname & "k.raw") Then
                                dt.Tel_2 = RARuntime.Instance.RAGetProfile(CStr(lAdrNr), "T1", String.Empty, dateiname & "k.raw")  'Aus dem RW-Pass für Telefonanlagen T1 auslesen
                            End If
                        End If

                        lFehler = InStr(zusatz, Chr(253))
                        If lFehler > 0 Then
                            dt.Postfach_Nr = RARuntime.Instance.RAToAnsi(Mid(zusatz, lFehler + 1)).Trim
                            zusatz = Mid(zusatz, 1, lFehler - 1)
                        End If

                        lFehler = InStr(zusatz, Chr(252))
                        If lFehler > 0 Then
                            dt.Postfach_Ort = RARuntime.Instance.RAToAnsi(Mid(zusatz, lFehler + 1)).Trim
                            zusatz = Mid(zusatz, 1, lFehler - 1)
                        End If

                        lFehler = InStr(zusatz, Chr(251))
                        If lFehler > 0 Then
                            dt.Postfach_PLZ = RARuntime.Instance.RAToAnsi(Mid(zusatz, lFehler + 1)).Trim
                            zusatz = Mid(zusatz, 1, lFehler - 1)
                        End If
                        dt.Stra = RARuntime.Instance.RAToAnsi(zusatz).Trim

                        dt.sMobilTelefon = String.Empty

						lFehler = InStr(UCase(adrteil(5)), "<HANDY>")
						If lFehler > 0 Then
							lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</HANDY>")
							If lBuEpos > 0 Then
								dt.sMobilTelefon = Trim(Mid(adrteil(5), lFehler + Len("<HANDY>"), lBuEpos - lFehler - Len("<HANDY>")))

								If lFehler - 1 <= 0 Then
									adrteil(5) = String.Empty
								Else
									adrteil(5) = Left(adrteil(5), lFehler - 1)
								End If
							End If
                        Else
                            lFehler = InStr(UCase(adrteil(5)), "<HY>")
                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</HY>")
                                If lBuEpos > 0 Then
                                    dt.sMobilTelefon = Trim(Mid(adrteil(5), lFehler + Len("<HY>"), lBuEpos - lFehler - Len("<HY>")))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(5) = String.Empty
                                    Else
                                        adrteil(5) = Left(adrteil(5), lFehler - 1)
                                    End If
                                End If
                            End If
                        End If

                        ' The tagged form <RV>/<RA> is used when either tag is present. Otherwise
                        ' the older "#" layout further down applies.
                        If InStr(UCase(adrteil(5)), "<RV>") > 0 Or InStr(UCase(adrteil(5)), "<RA>") > 0 Then
                            lFehler = InStr(UCase(adrteil(5)), "<RV>")

							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</RV>")

								If lBuEpos > 0 Then
									dt.RSV = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(5), lFehler + Len("<RV>"), lBuEpos - lFehler - Len("<RV>"))))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(5) = String.Empty
                                    Else
                                        adrteil(5) = Left(adrteil(5), lFehler - 1)
                                    End If
                                End If
                            End If

                            lFehler = InStr(UCase(adrteil(5)), "<RA>")

                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</RA>")

                                If lBuEpos > 0 Then
                                    dt.lRechtsschutzAdrNr = Val(Mid(adrteil(5), lFehler + Len("<RA>"), lBuEpos - lFehler - Len("<RA>")))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(5) = String.Empty
                                    Else
                                        adrteil(5) = Left(adrteil(5), lFehler - 1)
                                    End If
                                End If
                            End If
                        Else
                            ' alte Verwendung
                            If InStr(adrteil(5), "#") > 0 Then
                                dt.RSV = RARuntime.Instance.RAToAnsi(Mid(adrteil(5), InStr(adrteil(5), "#") + 1, 68)).Trim

                                If InStr(adrteil(5), "#") < 2 Then
                                    adrteil(5) = String.Empty
                                Else
                                    adrteil(5) = Mid(adrteil(5), 1, InStr(adrteil(5), "#") - 1)
                                End If
                            End If

                            ' A leading number in RSV, up to the first space or within the first
                            ' six characters, is read through RAEVal into lRechtsschutzAdrNr and
                            ' then taken off the text. For example, "12345 Muster" gives 12345 and
                            ' "Muster".
                            If InStr(dt.RSV, " ") = 0 Then
                                sZielverzapfung = Trim(Mid(dt.RSV, 1, 6))
                            Else
                                sZielverzapfung = Trim(Mid(dt.RSV, 1, InStr(dt.RSV, " ")))
                            End If
                            If Val(sZielverzapfung) > 0 Then
                                dt.lRechtsschutzAdrNr = RARuntime.Instance.RAEVal(sZielverzapfung)

                            End If
                            If dt.lRechtsschutzAdrNr > 0 Then
								If InStr(dt.RSV, CStr(dt.lRechtsschutzAdrNr)) = 1 Then
									dt.RSV = Trim(Mid(dt.RSV, Len(CStr(dt.lRechtsschutzAdrNr)) + 1))
								End If
							Else
								If InStr(adrteil(5), "#") > 0 Then
                                    dt.RSV = RARuntime.Instance.RAToAnsi(Mid(adrteil(5), InStr(adrteil(5), "#") + 1, 68)).Trim
                                End If
                                sZielverzapfung = Trim(Mid(dt.RSV, 1, 6))
                                If Val(sZielverzapfung) > 0 Then
                                    dt.lRechtsschutzAdrNr = RARuntime.Instance.RAEVal(sZielverzapfung)
                                End If
                            End If

                        End If


                        ' The place fields start empty, so only values found in this record
                        ' appear. The tagged form is chosen when <OR>, <PL> or <LA> occurs.
                        dt.OrtNam = String.Empty
                        dt.PLZ = String.Empty
                        dt.Alkz = String.Empty

                        If InStr(adrteil(5), "<OR>") > 0 Or InStr(UCase(adrteil(5)), "<PL>") > 0 Or InStr(UCase(adrteil(5)), "<LA>") > 0 Then
                            lFehler = InStr(UCase(adrteil(5)), "<OR>")

                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</OR>")

                                If lBuEpos > 0 Then
                                    dt.OrtNam = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(5), lFehler + Len("<OR>"), lBuEpos - lFehler - Len("<OR>"))))

                                    ' Chr(192) is removed from the place name wherever it occurs.
                                    If InStr(dt.OrtNam, Chr(192)) > 0 Then
                                        dt.OrtNam = Replace(dt.OrtNam, Chr(192), String.Empty)
                                    End If

                                    If lFehler - 1 <= 0 Then
                                        adrteil(5) = String.Empty
                                    Else
                                        adrteil(5) = Left(adrteil(5), lFehler - 1)
                                    End If
                                End If
                            End If

                            lFehler = InStr(UCase(adrteil(5)), "<PL>")

                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</PL>")

                                If lBuEpos > 0 Then
                                    dt.PLZ = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(5), lFehler + Len("<PL>"), lBuEpos - lFehler - Len("<PL>"))))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(5) = String.Empty
                                    Else
                                        adrteil(5) = Left(adrteil(5), lFehler - 1)
                                    End If
                                End If
                            End If


                            lFehler = InStr(UCase(adrteil(5)), "<FL>")

							If lFehler > 0 Then
								lBuBpos = lFehler + 4
								lBuEpos = InStr(lBuBpos, UCase(adrteil(5)), "</FL>")

								If lBuEpos > 0 Then
									zzAdrAktiv = Trim(Mid(adrteil(5), lBuBpos, lBuEpos - lBuBpos))

									' A <FL> value of "0" clears bstandardanrede. For an empty or
									' "D" country code the check further down sets it back to
									' True.
									If zzAdrAktiv = "0" Then
										dt.bstandardanrede = False
									End If
								End If
								adrteil(5) = Left(adrteil(5), lFehler - 1)
							End If

                            lFehler = InStr(UCase(adrteil(5)), "<LA>")

                            If lFehler > 0 Then
                                lBuEpos = InStr(lFehler, UCase(adrteil(5)), "</LA>")

                                If lBuEpos > 0 Then
                                    dt.Alkz = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(5), lFehler + Len("<LA>"), lBuEpos - lFehler - Len("<LA>"))))

                                    If lFehler - 1 <= 0 Then
                                        adrteil(5) = String.Empty
                                    Else
                                        adrteil(5) = Left(adrteil(5), lFehler - 1)
                                    End If
                                End If
                            End If

                            ' Ort is assembled from the parts. For example, country "CC" with
                            ' postcode "12345" and town "T" gives "CC-12345 T", and a country
                            ' without postcode gives "CC- T". A country and postcode without a
                            ' town leave Ort empty.
                            dt.Ort = String.Empty

                            If Len(dt.Alkz) > 0 Then

                                If Len(dt.PLZ) > 0 Then
                                    If Len(dt.OrtNam) > 0 Then
                                        dt.Ort = Trim(dt.Alkz + "-" + dt.PLZ + " " + dt.OrtNam)
                                    End If
                                Else
                                    If dt.Alkz.Trim.Length > 0 Then
                                        dt.Ort = (dt.Alkz + "- " + dt.OrtNam).Trim
                                    Else
                                        dt.Ort = dt.OrtNam.Trim
                                    End If
                                End If
                            Else
                                If Len(dt.OrtNam) > 0 Then
                                    dt.Ort = Trim(dt.PLZ + " " + dt.OrtNam)
                                End If
                            End If

                        Else
                            ' In the older form without "*", Ort is the text before "#", or else
                            ' before the last Chr(250), or else the whole line. Text with "*", or
                            ' with a place part in parentheses, is converted through
                            ' AlteInNeuePLZ.
                            lFehler = InStr(adrteil(5), "*")

                            If lFehler = 0 Then     'Alte Form oder Standardformat

                                If InStr(adrteil(5), "#") > 0 Then
                                    s1 = Mid(adrteil(5), 1, InStr(adrteil(5), "#") - 1)
                                    dt.Ort = RARuntime.Instance.RAToAnsi(s1).Trim
                                ElseIf InStrRev(adrteil(5), Chr(250)) > 0 Then
                                    dt.Ort = RARuntime.Instance.RAToAnsi(Mid(adrteil(5), 1, InStrRev(adrteil(5), Chr(250)) - 1)).Trim
                                Else
                                    dt.Ort = RARuntime.Instance.RAToAnsi(adrteil(5)).Trim
                                End If

                                'Falls ein Ortsteil in Klammern vorkommt
                                If InStr(adrteil(5), "(") > 0 And InStr(adrteil(5), ")") > 0 Then dt.Ort = RARuntime.Instance.RAToAnsi(AlteInNeuePLZ(adrteil(5))).Trim
                            Else
                                dt.Ort = RARuntime.Instance.RAToAnsi(AlteInNeuePLZ(adrteil(5))).Trim
                                lFehler = InStr(adrteil(5), "#")
                            End If

                            ' OrtSplit splits Ort into postcode, town and country. A non-zero
                            ' return clears all three parts. If no postcode is found, the whole
                            ' Ort becomes the town name.
                            If OrtSplit(dt.Ort, sOrtPLZ, sOrtName, sOrtLand) <> 0 Then
                                .PLZ = String.Empty
                                .OrtNam = String.Empty
                                .Alkz = String.Empty
                            ElseIf sOrtPLZ.Length > 0 Then
                                .PLZ = sOrtPLZ
                                .OrtNam = sOrtName
                                .Alkz = sOrtLand
                            Else
                                .OrtNam = .Ort
                            End If
                        End If


                        ' For an empty or "D" country code the register number is normalised with
                        ' ErstelleHRNummer. This happens when there is no legal form, or when the
                        ' legal form is found in mclsMaskData with a non-empty seventh tab column
                        ' other than "PR".
                        If Len(dt.Alkz) = 0 Or dt.Alkz = "D" Then
                            If Not dt.bstandardanrede Then dt.bstandardanrede = True
                            ' Schauen ob es sich um eine natürliche Person oder eine Rechtsperson handelt
                            If Len(dt.sRechtsform) > 0 Then
                                Dim bNatrEinstufen As Boolean = False
                                Dim lVoFound As Integer
                                lVoFound = mclsMaskData.FindStringCol(-1, dt.sRechtsform, 0)
                                If lVoFound > -1 Then
                                    Dim sRo() As String = Split(mclsMaskData.List(lVoFound), Chr(9))
                                    If UBound(sRo) > 5 Then
                                        sRo(6) = Trim(sRo(6))
                                        If Len(sRo(6)) > 0 And Not sRo(6) = "PR" Then
                                            bNatrEinstufen = True
                                        End If
                                    End If
                                End If

                                If bNatrEinstufen Then

                                    dt.HandelRegisterNr = ErstelleHRNummer(dt.HandelRegisterNr)

                                End If
                            Else
                                dt.HandelRegisterNr = ErstelleHRNummer(dt.HandelRegisterNr)

                            End If

                        End If


                        ' Text after the first Chr(250) is read as the hourly rate. This happens
                        ' only when the last Chr(250) stands after the first "#", or when there is
                        ' no "#" at all. Val takes "." as the decimal point, so "85.5" gives 85.5.
                        If InStrRev(adrteil(5), Chr(250)) > InStr(adrteil(5), "#") Then
                            zusatz = Mid(adrteil(5), InStr(adrteil(5), Chr(250)) + 1)
                            dt.cStundensatz = Val(zusatz)
                            adrteil(5) = Mid(adrteil(5), 1, InStr(adrteil(5), Chr(250)) - 1)
                        Else
                            dt.cStundensatz = 0
                        End If


						lFehler = InStr(UCase(adrteil(6)), "<ZV>")
						If lFehler > 0 Then
							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</ZV>")

							If lBuEpos > 0 Then
								' The tag text is surrounded with MCSHEXID and "&" before Val
								' reads it as a number. <ZU> further down is read the same way.
								dt.Zustellungsverschluesselung = Val(MCSHEXID & Trim(Mid$(adrteil(6), lBuBpos, lBuEpos - lBuBpos)) & "&")
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						lFehler = InStr(UCase(adrteil(6)), "<BU>")
						If lFehler > 0 Then
							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</BU>")

							If lBuEpos > 0 Then
								dt.BeaUser = RARuntime.Instance.RAToAnsi(Trim$(Mid$(adrteil(6), lBuBpos, lBuEpos - lBuBpos)))
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						lFehler = InStr(UCase(adrteil(6)), "<BE>")
						If lFehler > 0 Then
							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</BE>")

							If lBuEpos > 0 Then
								dt.BeaId = RARuntime.Instance.RAToAnsi(Trim$(Mid$(adrteil(6), lBuBpos, lBuEpos - lBuBpos)))
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						'E-Mail Anfragen Autorisierung
						lFehler = InStr(UCase(adrteil(6)), "<AA>")
						If lFehler > 0 Then

							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</AA>")

							If lBuEpos > 0 Then
								zzAdrAktiv = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))

								If zzAdrAktiv = "1" Then
									' These properties are set by name through SetProperty, and
									' only when the tag value is "1". Without the tag, dt keeps
									' whatever value it already had.
									dt.SetProperty("bEMailAnfragenAutorisierung", True)
								End If
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						lFehler = InStr(UCase(adrteil(6)), "<ZD>")
						If lFehler > 0 Then

							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</ZD>")

							If lBuEpos > 0 Then
								zzAdrAktiv = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))

                                ' The change date is taken only if RAIsDatum accepts it, and
                                ' DateValue then reads it under the current culture.
                                If RARuntime.Instance.RAIsDatum(zzAdrAktiv) Then
                                    dt.SetProperty("dtZustellungGeaendert", DateValue(zzAdrAktiv))
                                End If
                            End If

                            adrteil(6) = Left(adrteil(6), lFehler - 1)
                        End If

                        lFehler = InStr(UCase(adrteil(6)), "<ZB>")
                        If lFehler > 0 Then

                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</ZB>")

                            If lBuEpos > 0 Then
                                Dim lZustellBenuNr As Integer = RARuntime.Instance.RAEVal(Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos)))
                                dt.SetProperty("lBenutzerNrZustellungGeaendert", lZustellBenuNr)
                            End If

                            adrteil(6) = Left(adrteil(6), lFehler - 1)
                        End If

                        ' Unlike the other tags, <DE> is found with a zero-based, case-sensitive
                        ' IndexOf. So only an uppercase opening tag is seen, and Substring(0,
                        ' lFehler) keeps the text before it.
                        lFehler = adrteil(6).IndexOf("<DE>")
                        If lFehler >= 0 Then

                            lBuBpos = lFehler + 4
                            lBuEpos = adrteil(6).ToUpper.IndexOf("</DE>", lBuBpos)

                            If lBuEpos >= 0 Then
                                zzAdrAktiv = adrteil(6).Substring(lBuBpos, lBuEpos - lBuBpos).Trim

                                If zzAdrAktiv = "1" Then
                                    dt.SetProperty("bDeSyncEBriefVersand", True)
                                End If
                            End If

                            adrteil(6) = adrteil(6).Substring(0, lFehler)
                        End If

                        lFehler = InStr(UCase(adrteil(6)), "<CC>")
                        If lFehler > 0 Then

                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</CC>")

                            If lBuEpos > 0 Then
                                zzAdrAktiv = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))

                                If zzAdrAktiv = "1" Then
                                    dt.SetProperty("bNotifyCloudChanged", True)
                                End If
                            End If

                            adrteil(6) = Left(adrteil(6), lFehler - 1)
                        End If

                        lFehler = InStr(UCase(adrteil(6)), "<CS>")
                        If lFehler > 0 Then

                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</CS>")

                            If lBuEpos > 0 Then
                                dt.SetProperty("sCloudService", Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos)))
                            End If

                            adrteil(6) = Left(adrteil(6), lFehler - 1)
                        End If

                        lFehler = InStr(UCase(adrteil(6)), "<CA>")
                        If lFehler > 0 Then

                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</CA>")

                            If lBuEpos > 0 Then
                                dt.SetProperty("sCloudAccount", Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos)))
                            End If

                            adrteil(6) = Left(adrteil(6), lFehler - 1)
                        End If

						lFehler = InStr(UCase(adrteil(6)), "<LS>")
						If lFehler > 0 Then

							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</LS>")

							If lBuEpos > 0 Then
								zzAdrAktiv = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))

								If zzAdrAktiv = "1" Then
									dt.bLoeschSchutz = True
								End If
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If


						lFehler = InStr(UCase(adrteil(6)), "<ZU>")
						If lFehler > 0 Then
							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</ZU>")

							If lBuEpos > 0 Then
								dt.Zustellung = Val(MCSHEXID & Trim$(Mid$(adrteil(6), lBuBpos, lBuEpos - lBuBpos)) & "&")
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						lFehler = InStr(UCase(adrteil(6)), "<EP>")
						If lFehler > 0 Then
							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</EP>")

							If lBuEpos > 0 Then
								zzAdrAktiv = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))

								If zzAdrAktiv = "1" Then
									dt.bEBriefkasten = True
								End If
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						' <EN> is read only when <EP> was "1". Otherwise the <EN> text stays in
						' the line and passes on to the home page, note and contact parsing below.
						If dt.bEBriefkasten Then
							lFehler = InStr(UCase(adrteil(6)), "<EN>")
							If lFehler > 0 Then
								lBuBpos = lFehler + 4
								lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</EN>")

								If lBuEpos > 0 Then
									dt.sEBriefkastenNummer = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))
								End If

								adrteil(6) = Left(adrteil(6), lFehler - 1)
							End If
						End If


						lFehler = InStr(UCase(adrteil(6)), "<IT>")
						If lFehler > 0 Then
							lBuBpos = lFehler + 4
							lBuEpos = InStr(lBuBpos, UCase(adrteil(6)), "</IT>")

							If lBuEpos > 0 Then
								dt.sInternetTelefon = Trim(Mid(adrteil(6), lBuBpos, lBuEpos - lBuBpos))
							End If

							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

						' Text after the marker "#1#" is the home page. It is cut off before the
						' "*" and "#" splits that follow.
						lFehler = InStr(adrteil(6), "#1#")
						If lFehler > 0 Then
							lBuBpos = lFehler + 3
							dt.HomePage = RARuntime.Instance.RAToAnsi(Trim(Mid$(adrteil(6), lBuBpos)))
							adrteil(6) = Left(adrteil(6), lFehler - 1)
						End If

                        lFehler = InStr(adrteil(6), "*")

                        If lFehler > 0 Then
                            zusatz = Mid$(adrteil(6), lFehler + 1)

							If Len(zusatz) > 0 Then
								' Text after the first "*" is the note. Chr(2) becomes a line
								' break, and the result goes through GBKIDOderSAFEIDVerwenden
								' together with the address number.
								dt.Notiz = GBKIDOderSAFEIDVerwenden(dt.Nr, RARuntime.Instance.RAToAnsi(Trim(Replace(zusatz, Chr(2), vbCrLf))))
							End If

                            sTeil = Left(adrteil(6), lFehler - 1)
                        Else
                            sTeil = adrteil(6)
                        End If

                        lFehler = InStr(sTeil, "#")

                        If lFehler > 0 Then
                            ' The text after the first "#" of the rest is Bem. What remains in
                            ' sTeil holds the e-mail, telephone and fax.
                            dt.Bem = RARuntime.Instance.RAToAnsi(Mid(sTeil, lFehler + 1)).Trim
                            sTeil = Left(sTeil, lFehler - 1)

                        End If

                        ' The identifier is everything after "MB-KeZi:" to the end of Bem, and it
                        ' is kept only if IsNumeric accepts it. So "MB-KeZi:12345" gives "12345",
                        ' while "MB-KeZi:123 x" gives an empty string.
                        If (InStr(dt.Bem, "MB-KeZi:") > 0) Then
                            lFehler = InStr(dt.Bem, "MB-KeZi:") + 8
                            dt.sKennzifferMahnbescheid = Mid(dt.Bem, lFehler)

                            If Not IsNumeric(dt.sKennzifferMahnbescheid) Then
                                dt.sKennzifferMahnbescheid = String.Empty
                            End If
                        End If

                        If (InStr(dt.Bem, "MB-PB-KeZi:") > 0) Then
                            lFehler = InStr(dt.Bem, "MB-PB-KeZi:") + 11
                            dt.sKennzifferPBMahnbescheid = Mid(dt.Bem, lFehler)

                            If Not IsNumeric(dt.sKennzifferPBMahnbescheid) Then
                                dt.sKennzifferPBMahnbescheid = String.Empty
                            End If
                        End If

						'Postfachadresse einfügen
						PostfachadresseHolen(dt)

						'Postfachadresse einfügen wenn richtiger Typ Mandant
						If Not SonderfunktionAus Then
							' Unless SonderfunktionAus is set, a PO box replaces the delivery
							' address. This applies to numbers 89001 to 99999 when RADat(145)
							' contains "P", and to pool-range numbers when RADat(173) contains
							' "K". Both the PO box postcode and town must be present.
							If Not String.IsNullOrEmpty(dt.Nr) Then
								Dim lNrTemp As Integer = 0
								If Not Integer.TryParse(dt.Nr, lNrTemp) Then
									lNrTemp = 0
								End If

								If lNrTemp > 0 Then
									If (RARuntime.Instance.RADat(145).Contains("P") AndAlso lNrTemp > 89000 AndAlso lNrTemp < 100000) OrElse
										(RARuntime.Instance.RADat(173).Contains("K") AndAlso (lNrTemp < 89001 OrElse lNrTemp > 199999)) Then

										If Not String.IsNullOrEmpty(dt.Postfach_PLZ) AndAlso
											Not String.IsNullOrEmpty(dt.Postfach_Ort) Then
											dt.PLZ = dt.Postfach_PLZ
											dt.OrtNam = dt.Postfach_Ort

											dt.Stra = String.Empty
											If Not String.IsNullOrEmpty(dt.Postfach_Nr) Then
												' Stra becomes "Postfach <number>" unless the PO box
												' number starts with "G", in which case the street
												' stays empty. Ort is rebuilt as
												' "<country>-<postcode> <town>", or without the
												' country code when there is none.
												If dt.Postfach_Nr.Substring(0, 1) <> "G" Then
													dt.Stra = "Postfach " + dt.Postfach_Nr
												End If
											End If

											Dim sAltOrt As String = dt.Postfach_PLZ + " " + dt.Postfach_Ort
											If Not String.IsNullOrEmpty(dt.Alkz) Then
												sAltOrt = dt.Alkz + "-" + sAltOrt
											End If
											dt.Ort = sAltOrt
										End If
									End If
								End If
							End If
						End If


						'E-Mail Adresse und Telefon holen
						p3 = dt.MAIL
						' sTeil and p3, which starts as the current MAIL value, are passed to
						' RASplitABC with a doubled Chr(255) separator. Whatever p3 holds
						' afterwards, minus every Chr(255), becomes MAIL.
						RARuntime.Instance.RASplitABC(sTeil, p3, New String(Chr(255), 2))
						dt.MAIL = RARuntime.Instance.RAToAnsi(p3.Replace(CStr(Chr(255)), String.Empty))

                        ' The rest is split at the first Chr(255): the text before it is the
                        ' telephone and the text after it is the fax. Without the separator,
                        ' everything is the telephone.
                        lFehler = InStr(sTeil, lLeerDF)

                        If lFehler > 0 Then
                            dt.Tel = RARuntime.Instance.RAToAnsi(Left(sTeil, lFehler - 1)).Trim
                            dt.fax = RARuntime.Instance.RAToAnsi(Mid(sTeil, lFehler + 1)).Trim
                        Else
                            dt.Tel = RARuntime.Instance.RAToAnsi(sTeil).Trim

                        End If

                        lFehler = InStr(UCase(adrteil(7)), "<K3>")
                        If lFehler > 0 Then
                            lBuBpos = lFehler + 4
                            lBuEpos = InStr(lBuBpos, UCase(adrteil(7)), "</K3>")

                            If lBuEpos > 0 Then
                                dt.sKennzeichen3 = Trim(Mid(adrteil(7), lBuBpos, lBuEpos - lBuBpos))
                            End If

                            adrteil(7) = Left(adrteil(7), lFehler - 1)
                        End If

                        lFehler = InStr(adrteil(7), "#")

                        If lFehler > 0 Then
                            dt.Sel = RARuntime.Instance.RAToAnsi(Mid(adrteil(7), lFehler + 1)).Trim
                            sTeil = Left(adrteil(7), lFehler - 1)
                            adrteil(7) = sTeil
                        Else
                            sTeil = adrteil(7)
                        End If

                        ' ***** Bankdaten
                        If (InStr(adrteil(7), "<BN>") > 0 And InStr(adrteil(7), "</BN>") > 0) Or InStr(UCase(adrteil(7)), "<KT>") > 0 Or InStr(UCase(adrteil(7)), "<BZ>") > 0 Or InStr(UCase(adrteil(7)), "<BO>") > 0 Or InStr(UCase(adrteil(7)), "<KI>") > 0 _
						Or InStr(UCase(adrteil(7)), "<BIC>") > 0 Or InStr(UCase(adrteil(7)), "<IBAN>") > 0 Then
							' The bank tags are cut from the back like the others. IBAN is read
							' first and BN last, so in the stored line BN must come first and IBAN
							' last. German IBANs have their spaces removed.
							lFehler = InStr(UCase(adrteil(7)), "<IBAN>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</IBAN>")
								If lBuEpos > 0 Then
									dt.sIBAN = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<IBAN>"), lBuEpos - lFehler - Len("<IBAN>"))))
									If dt.sIBAN.RASubString(0, 2) = "DE" Then dt.sIBAN = dt.sIBAN.Replace(" ", "")
									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If
								End If
							End If

							lFehler = InStr(UCase(adrteil(7)), "<BIC>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</BIC>")
								If lBuEpos > 0 Then
									dt.sBIC = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<BIC>"), lBuEpos - lFehler - Len("<BIC>"))))
									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If
								End If
							End If


							lFehler = InStr(UCase(adrteil(7)), "<KI>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</KI>")
								If lBuEpos > 0 Then
									dt.sKontoinhaber = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<KI>"), lBuEpos - lFehler - Len("<KI>"))))

									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If
								End If
							End If

							lFehler = InStr(UCase(adrteil(7)), "<KT>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</KT>")
								If lBuEpos > 0 Then
									dt.Kto = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<KT>"), lBuEpos - lFehler - Len("<KT>"))))

									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If
								End If
							End If


							lFehler = InStr(UCase(adrteil(7)), "<BZ>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</BZ>")
								If lBuEpos > 0 Then
									dt.BLZ = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<BZ>"), lBuEpos - lFehler - Len("<BZ>"))))

									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If
								End If
							End If

							lFehler = InStr(UCase(adrteil(7)), "<BO>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</BO>")
								If lBuEpos > 0 Then
									dt.BOrt = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<BO>"), lBuEpos - lFehler - Len("<BO>"))))

									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If

								End If
							End If

							lFehler = InStr(UCase(adrteil(7)), "<BN>")
							If lFehler > 0 Then
								lBuEpos = InStr(lFehler, UCase(adrteil(7)), "</BN>")
								If lBuEpos > 0 Then
									dt.BNam = RARuntime.Instance.RAToAnsi(Trim(Mid(adrteil(7), lFehler + Len("<BN>"), lBuEpos - lFehler - Len("<BN>"))))

									If lFehler - 1 <= 0 Then
										adrteil(7) = String.Empty
									Else
										adrteil(7) = Left(adrteil(7), lFehler - 1)
									End If
								End If
							End If
						Else        'Zeichenkette wird jetzt ordnungsgemäß ausgewertet
							' The older bank block is the text before the first Chr(255), in fixed
							' columns after conversion: 1–20 bank name, 21–30 place, 31–40 bank
							' code and 41–50 account.
							s1 = Left(sTeil, InStr(sTeil & lLeerDF, lLeerDF) - 1)
							sTeil = Mid(sTeil, InStr(sTeil & lLeerDF, lLeerDF) + 1)
							If Len(s1) > 0 Then
								s1 = RARuntime.Instance.RAToAnsi(s1)

                                dt.BNam = Trim(Mid(s1, 1, 20))
                                dt.BOrt = Trim(Mid(s1, 21, 10))
                                dt.BLZ = Trim(Mid(s1, 31, 10))
                                dt.Kto = Trim(Mid(s1, 41, 10))
                            End If
                        End If


                        If lAnrSchl = 3 And InStr(RARuntime.Instance.RADat(194), "S") = 0 And dt.Adr1 = "Fräulein" Then
                            'Wenn keine Unterscheidung Frau/Fräulein im System erfolgen soll
                            dt.Code = dt.Adr1
                        End If

                    End With


                Else
                    ' If the key line is not exactly "number*", nothing is parsed, and AdrStruktur
                    ' is still given the nearly empty dt below.
                    lFehler = lFehler + 1
                End If

                ' The flag set before the search is cleared only on this path. When the record
                ' line is not found or an exception occurs, it keeps the value True.
                bAdressstrukturInternBestückt = False

                ' sErsteAdressZeile keeps the original first address line. If that line equals the
                ' salutation Code, such as "Firma", it is moved to sAdresszeile1Merker and removed
                ' from Adr1, so the same word does not appear twice in the address.
                dt.sErsteAdressZeile = dt.Adr1
                If dt.Adr1 = dt.Code Then
                    sAdresszeile1Merker = dt.Adr1
                    dt.Adr1 = String.Empty
                Else
                    sAdresszeile1Merker = String.Empty
                End If
                ' The caller's AdrStruktur receives dt only here. A failure before this point
                ' leaves it as adresseleer set it at the start.
                AdrStruktur = dt
            End If

        Catch ex As Exception
            ' ThrowException and any unknown setting rethrow the exception with its stack intact.
            ' CatchWithDisplayingErrorMsg shows the message together with the parsed number and
            ' returns normally, with AdrStruktur left as it was when the error occurred.
            Select Case ExceptionHandling
                Case Enums.ExceptionHandling.ThrowException
                    Throw
                Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                    MsgBox(ex.Message, , "Function getadresse_alt Adressnummer: " & dt.Nr)
                Case Else
                    Throw
            End Select
        End Try

2873:
    End Sub

End Class
