' Builds the recipient block for a letter: it collects name, extra-name line, contact persons,
' street or PO box, town and country lines, then joins them into one placeholder string with
' either CRLF or RTF paragraph breaks. Callers fill the public fields and may supply an Adresse
' and a clsAkte through the write-only properties, then call WerteAus. WerteAus reads the supplied
' Adresse when one was given, and otherwise loads an XAdresse by sAdressnummer. Private helpers
' format the town and country lines and compare against the home country code of address 1.
Imports galvolin.stm


Public Class xBriefdateiPH

    ''' <summary>
    ''' Bit flags that callers combine with Or into bdphSchalter; WerteAus tests each bit with And,
    ''' so any mix is allowed. For example, 5 turns on RTF output and the PO box, and leaves
    ''' representatives in use.
    ''' </summary>
    Public Enum bdphParameter As Integer
        bdphDINalsRTF = 1
        bdphKeinVertreter = 2
        bdphNimmPostfach = 4
        bdphAlleVornamen = 8
    End Enum
    '  System.NewObject Variables (Private)
    Private mo_Adresse As Adresse
    ''' <summary>
    ''' Case file, used only when no contact person index was resolved, to supply the file number
    ''' for the contact lookup.
    ''' </summary>
    Private mo_Akte As clsAkte

    ' normale Variables
    Private mb_AkteUebergeben As Boolean
    ''' <summary>
    ''' Tells WerteAus which source to use: True takes the simple path over mo_Adresse, False loads
    ''' an XAdresse from sAdressnummer.
    ''' </summary>
    Private mb_AdresseUebergeben As Boolean

    Public sAktenNummer As String
    Public sAdressnummer As String
    ''' <summary>
    ''' A value above 0 selects a contact person, and 255 means several listed in
    ''' sIndexeAnsprechpartner. -2 inserts a fixed line, any other negative value turns contacts
    ''' off, and 0 lets NeueBet decide.
    ''' </summary>
    Public lIndexAnsprechpartner As Integer
    ''' <summary>
    ''' Semicolon-separated contact indices, read only when lIndexAnsprechpartner is 255; element 0
    ''' of the split is never read.
    ''' </summary>
    Public sIndexeAnsprechpartner As String
    Public bdphSchalter As bdphParameter
    ''' <summary>
    ''' These three are derived again from bdphSchalter at the start of each WerteAus call, so
    ''' values set earlier do not carry over.
    ''' </summary>
    Private bDINalsRTF As Boolean
    Private bKeinVertreter As Boolean
    Private bNimmPostfach As Boolean
    ''' <summary>
    ''' Result object, replaced by a new instance on every WerteAus call and returned to the caller.
    ''' </summary>
    Private mo_BriefdateiDaten As xBriefData

    ''' <summary>
    ''' Setting this makes WerteAus take the simple path over the given address instead of loading
    ''' one by sAdressnummer.
    ''' </summary>
    Public WriteOnly Property bdoAdresse() As Adresse
        Set(ByVal Value As Adresse)
            Try
                mo_Adresse = Value
                mb_AdresseUebergeben = True

            Catch ex As Exception
                mb_AdresseUebergeben = False
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Once set, the case file's own non-empty file number overrides sAktenNummer during the
    ''' contact lookup.
    ''' </summary>
    Public WriteOnly Property bdoAkte() As clsAkte
        Set(ByVal Value As clsAkte)
            Try
                mo_Akte = Value
                mb_AkteUebergeben = True

            Catch ex As Exception
                mb_AkteUebergeben = False
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Fills AdrZeilen from index 1 upward, with i always pointing at the next free slot, so empty
    ''' parts leave no gaps. The finished lines plus an optional salutation line and the
    ''' Vermerk/Zusätze prefix go into sDINPlatzhalter. On any exception the error is passed to
    ''' GenerateError, and the function result stays Nothing unless that call raises.
    ''' </summary>
    Public Function WerteAus() As xBriefData
        Dim aktzeile As String
        Dim vz As String
        Dim lComma, iLaenge As Integer
        Dim rtfumbruch As String
        Dim AdrZeilen(10) As String
        Dim LoopTill As Integer
        Dim Z0 As String
        Dim IntBest() As Integer
        Dim Best As String
        Dim x4strich As String
        Dim i As Integer
        Dim j As Integer
        Dim zeile0 As String
        Dim x70, x71 As String
        Dim lAdressnummer As Integer
        Dim AdrExt As XAdresse

        ' Aufgaben der Funktion:
        ' Daten des Empfängers werden formatiert

        x70 = String.Empty
        x71 = String.Empty
        x4strich = String.Empty
        zeile0 = String.Empty

        Try
            bDINalsRTF = (bdphSchalter And bdphParameter.bdphDINalsRTF) = bdphParameter.bdphDINalsRTF
            bKeinVertreter = (bdphSchalter And bdphParameter.bdphKeinVertreter) = bdphParameter.bdphKeinVertreter
            bNimmPostfach = (bdphSchalter And bdphParameter.bdphNimmPostfach) = bdphParameter.bdphNimmPostfach

            ' Line separator used after every output line: an RTF paragraph mark when RTF output
            ' is requested, otherwise CR LF.
            If (bDINalsRTF) Then rtfumbruch = "\par " Else rtfumbruch = Chr(13) & Chr(10)

            ' Initialisierung
            i = 1

            mo_BriefdateiDaten = New xBriefData

            If (mb_AdresseUebergeben) Then

                ' Adreßliste eingelesen
                lAdressnummer = Val(mo_Adresse.Nr)
                ' vz starts with the formatted notes and additions and is the prefix to which
                ' every later line is appended.
                vz = BE_Lib.FormatVermerkZusaetze(mo_Adresse.sVermerkeZusaetze)
                ' 2005-09-10
                ' Geänderte Zusatzbehandlung
                ' Name1
                AdrZeilen(i) = Trim$(mo_Adresse.Vor_Nachname)

                ' Len is used as a Boolean here, so any non-empty text counts as True. If the
                ' combined name is empty, the line falls back to first name plus surname.
                If Len(AdrZeilen(i)) Then
                    i = i + 1
                Else
                    AdrZeilen(i) = Trim$(mo_Adresse.Vor & " " & mo_Adresse.Nam)
                    If Len(AdrZeilen(i)) Then
                        i = i + 1
                    End If
                End If
                ' Zusatz
                AdrZeilen(i) = Trim$(mo_Adresse.Zus)
                If Len(AdrZeilen(i)) Then
                    i = i + 1
                End If
                ' Straße
                aktzeile = Trim$(mo_Adresse.Stra)
                ' Fills x70 with the full town line, and x71 and x4strich with the town and
                ' country lines from mo_Adresse; see GibOrtLand for how home and foreign addresses
                ' differ.
                GibOrtLand(x70, x71, x4strich)
                AdrZeilen(i) = aktzeile
                If Len(AdrZeilen(i)) Then
                    i = i + 1
                End If
                ' Ortsname
                AdrZeilen(i) = x71
                If Len(AdrZeilen(i)) Then
                    i = i + 1
                End If
                ' Land
                AdrZeilen(i) = x4strich
                If Len(AdrZeilen(i)) Then
                    i = i + 1
                End If

                ' 2005-07-01
                ' Houston, wir haben ein strukturelles Problem
                ' here goes nothing
                ' Ersatz für Code
                If i < 7 Then
                    ' i below 7 means at most five lines were filled, so there is room for a
                    ' leading line. It comes from Adr1; if that is empty, it comes from Code when
                    ' runtime setting 642 contains "P", and from sErsteAdressZeile otherwise.
                    zeile0 = Trim(mo_Adresse.Adr1)
                    If Len(zeile0) = 0 Then
                        If InStr(galvolin.common.ramain.RARuntime.Instance.RADat(642), "P") <> 0 Then
                            zeile0 = Trim(mo_Adresse.Code)
                        Else
                            Try
                                zeile0 = mo_Adresse.sErsteAdressZeile
                            Catch ex As Exception
                                zeile0 = String.Empty
                            End Try
                        End If
                    End If
                End If
                ' On the simple path, name, salutation, mail and fax are copied straight from the
                ' address, with no contact person handling.
                With mo_BriefdateiDaten
                    .sDollar4 = x70
                    .sDollar4a = x71
                    .sDollar4b = x4strich
                    .sAnredeName = mo_Adresse.Zus
                    .sBriefanrede = mo_Adresse.IAnr
                    .sEMail = mo_Adresse.MAIL
                    .sFax = mo_Adresse.fax
                End With
            Else

                ' erweiterte Funktion
                AdrExt = New XAdresse
                ' The all-first-names bit is tested here directly rather than cached in a field
                ' like the other flags.
                If (bdphSchalter And bdphParameter.bdphAlleVornamen) = bdphParameter.bdphAlleVornamen Then
                    AdrExt.UseAlleVornamen = True
                End If

                AdrExt.UseVertreter = Not bKeinVertreter
                ' Example: 3 forces contacts on and -1 forces them off, while 0 leaves the choice
                ' to NeueBet.fbNeueBeteiligtenverwaltung.
                If lIndexAnsprechpartner > 0 Then
                    AdrExt.UseAnsprechpartner = True
                ElseIf lIndexAnsprechpartner <= -1 Then
                    AdrExt.UseAnsprechpartner = False
                Else
                    AdrExt.UseAnsprechpartner = NeueBet.fbNeueBeteiligtenverwaltung()
                End If
                AdrExt.AdressID = sAdressnummer
                vz = AdrExt.sVermerkeZusaetze
                ' Adnr prüfen
                lAdressnummer = Val(AdrExt.nummer)
                ' A number of 0 after Val means the address could not be loaded, and then no
                ' address lines are produced at all.
                If lAdressnummer <> 0 Then
                    ' Name1
                    AdrZeilen(i) = Trim$(AdrExt.VorNachName)
                    If Len(AdrZeilen(i)) Then
                        If bDINalsRTF Then
                            ' 2008-06-02
                            ' Problemfall: "- .... -": liefert den Position des 2. Minus
                            iLaenge = InStr(AdrZeilen(i), Chr(183))
                            If iLaenge Then
                                AdrZeilen(i) = Left(AdrZeilen(i), iLaenge - 1) & "\ul " & Mid(AdrZeilen(i), iLaenge + 1)
                                iLaenge = InStr(AdrZeilen(i), Chr(183))
                                If iLaenge Then
                                    AdrZeilen(i) = Left(AdrZeilen(i), iLaenge - 1) & "\ulnone " & Mid(AdrZeilen(i), iLaenge + 1)
                                Else
                                    AdrZeilen(i) = Replace(AdrZeilen(i), "\ul ", "")
                                End If
                            End If
                        End If
                        i = i + 1
                    End If
                    ' Zusatz
                    AdrZeilen(i) = Trim$(AdrExt.AdressZusatz)
                    If Len(AdrZeilen(i)) Then
                        i = i + 1
                    End If

                    ' Ansprechpartner einsetzen !!!
                    If lAdressnummer = Val(sAdressnummer) Then
                        ' Contact lines are added only when the loaded address number equals the
                        ' requested one numerically.
                        If lIndexAnsprechpartner > 0 Then
                            ' Index 255 stands for several contacts. Example: "x;3;7" splits into
                            ' three elements, UBound is 2, and only indices 3 and 7 are mapped to
                            ' internal indices, giving LoopTill 2.
                            If lIndexAnsprechpartner = 255 Then    ' 2007-01-24 von 99 auf 255
                                ' mehrere
                                If Len(sIndexeAnsprechpartner) Then
                                    Dim pstrArray() As String
                                    pstrArray = Split(sIndexeAnsprechpartner, ";")
                                    ' den letzten Wert umsetzen
                                    LoopTill = UBound(pstrArray)
                                    ' With a single element and no separator, UBound is 0 and
                                    ' LoopTill stays 0, so the case file lookup below takes over.
                                    ReDim IntBest(LoopTill)
                                    For j = 1 To LoopTill
                                        IntBest(j) = AdrExt.APGibInternenAusEchtemIndex(Val(pstrArray(j)))
                                    Next
                                End If
                            Else
                                ' A single contact whose real index maps to internal 0 counts as
                                ' not found, and LoopTill is reset to 0.
                                LoopTill = 1
                                ReDim IntBest(1)
                                IntBest(1) = AdrExt.APGibInternenAusEchtemIndex(lIndexAnsprechpartner)
                                If IntBest(1) = 0 Then
                                    LoopTill = 0
                                End If
                            End If
                        ElseIf lIndexAnsprechpartner = -2 Then
                            ' geforderter Schalter: Anrede an alle Beteiligte
                            AdrZeilen(i) = "TANNSPECHTPRATER"
                            ' In this branch LoopTill keeps its initial 0, so the case file lookup
                            ' below still runs after the fixed line.
                            i = i + 1
                        End If

                        ' Fallback when no index gave a contact: the contact person is looked up
                        ' from the file number and the address number.
                        If LoopTill = 0 Then
                            ' Ansprechpartner via Akte (?)
                            If mb_AkteUebergeben Then
                                If Len(mo_Akte.sAktennummer) Then sAktenNummer = mo_Akte.sAktennummer
                            End If
                            ' Runs even when no case file was supplied, so the public sAktenNummer
                            ' field is normalised in place as well.
                            sAktenNummer = NeueBet.SepariereAktennummer(sAktenNummer)
                            ' The lookup is skipped when the file number is empty or the address
                            ' has no contact persons.
                            If Len(sAktenNummer) AndAlso AdrExt.AnzahlAnsprechpartner <> 0 Then
                                lIndexAnsprechpartner = NeueBet.GibAnsprechpartnerIndex(sAktenNummer, CInt(Val(sAdressnummer)))
                                If lIndexAnsprechpartner <> 0 Then
                                    LoopTill = 1
                                    ReDim IntBest(1)
                                    IntBest(1) = AdrExt.APGibInternenAusEchtemIndex(lIndexAnsprechpartner)
                                    If IntBest(1) = 0 Then
                                        LoopTill = 0
                                    End If
                                End If
                            End If

                        End If

                        ' A non-zero LoopTill counts as True here: 1 means one contact, more than
                        ' 1 means several joined on one line.
                        If LoopTill Then
                            If LoopTill = 1 Then
                                ' einen Ansprechpartner gefunden
                                AdrZeilen(i) = AdrExt(IntBest(1))
                                ' The contact's own salutation, mail and fax replace the
                                ' address-level values in the result.
                                Z0 = AdrExt.APBriefanrede(IntBest(1))
                                With mo_BriefdateiDaten
                                    .lIndexAnsprechpartner = lIndexAnsprechpartner
                                    .sAnredeName = AdrZeilen(i)
                                    .sBriefanrede = Z0
                                    .sEMail = AdrExt.APEmail(IntBest(1))
                                    .sFax = AdrExt.APFax(IntBest(1))
                                End With
                                If Len(AdrZeilen(i)) Then
                                    i = i + 1
                                End If
                            Else
                                ' Each part is built with a leading separator and the prefix is
                                ' cut off afterwards.
                                AdrZeilen(i) = String.Empty
                                With mo_BriefdateiDaten
                                    .lIndexAnsprechpartner = lIndexAnsprechpartner
                                    .sBriefanrede = String.Empty
                                    .sEMail = String.Empty
                                    .sFax = String.Empty
                                End With

                                ' The upper bound is evaluated once before the loop starts, so
                                ' reusing LoopTill as the counter still runs from 1 to the
                                ' original count.
                                For LoopTill = 1 To LoopTill
                                    ' mehrere Ansprechpartner
                                    Best = AdrExt(IntBest(LoopTill))
                                    If Len(Best) Then AdrZeilen(i) = AdrZeilen(i) & ", " & Best
                                    With mo_BriefdateiDaten
                                        ' 2006-10-06 automatische Wortschlangen-Groß- und Kleinschreib-Korrektur
                                        Best = AdrExt.APBriefanrede(IntBest(LoopTill))
                                        ' The first salutation is kept as is; each later one gets
                                        ' its first letter lowercased so the joined text reads as
                                        ' one phrase.
                                        If Len(Best) Then
                                            If Len(.sBriefanrede) Then
                                                .sBriefanrede = .sBriefanrede & ", " & MacheErstenBuchstabenKleinOderGross(Best, False)
                                            Else
                                                .sBriefanrede = Best
                                            End If
                                        End If
                                        Best = AdrExt.APEmail(IntBest(LoopTill))
                                        If Len(Best) Then
                                            .sEMail = .sEMail & ";" & Best
                                        End If
                                        Best = AdrExt.APFax(IntBest(LoopTill))
                                        If Len(Best) Then
                                            .sFax = .sFax & " o. " & Best
                                        End If
                                    End With
                                Next LoopTill
                                ' Strips the leading separators. Names ", A, B" become "A, B" (Mid
                                ' from 3), mails ";a;b" become "a;b" (Mid from 2), and faxes " o.
                                ' x o. y" become "x o. y" (Mid from 5).
                                AdrZeilen(i) = Mid$(AdrZeilen(i), 3)
                                mo_BriefdateiDaten.sEMail = Mid$(mo_BriefdateiDaten.sEMail, 2)
                                mo_BriefdateiDaten.sFax = Mid$(mo_BriefdateiDaten.sFax, 5)
                                mo_BriefdateiDaten.sAnredeName = AdrZeilen(i)
                                If Len(AdrZeilen(i)) Then
                                    i = i + 1
                                End If
                            End If   ' Ansprechpartner-Loop
                        End If      ' Ansprechpartner
                    End If

                    ' Any value still empty after the contact handling falls back to the
                    ' address-level fax, mail, individual salutation and address addition.
                    With mo_BriefdateiDaten
                        If Len(.sFax) = 0 Then .sFax = AdrExt.Fax
                        If Len(.sEMail) = 0 Then .sEMail = AdrExt.Mail
                        If Len(.sBriefanrede) = 0 Then .sBriefanrede = AdrExt.IndivAnrede
                        If Len(.sAnredeName) = 0 Then .sAnredeName = AdrExt.AdressZusatz
                    End With

                    ' Straße
                    ' neuer Code (2006-07-04)
                    aktzeile = AdrExt.Straße.Trim
                    ' If Ort is empty, the town line is built as country code, hyphen, postcode
                    ' and town name. With code "NL" and no postcode, "NL- Amsterdam" becomes "NL
                    ' Amsterdam" through the "- " replacement.
                    x71 = KorrigiereOrt(AdrExt.Ort)
                    If Len(x71) = 0 Then
                        If Len(AdrExt.AuslandsKennzeichen) Then x71 = AdrExt.AuslandsKennzeichen & "-"
                        x71 = x71 & AdrExt.PLZ & " " & AdrExt.OrtName
                        x71 = Replace(x71, "- ", " ")
                        x71 = Trim$(x71)
                    End If
                    ' sDollar4 keeps the town line as it is at this point, before any country or
                    ' PO box changes.
                    mo_BriefdateiDaten.sDollar4 = x71
                    ' StadtLandFluss runs only when a destination country is set; it may clear
                    ' x4strich for the home country or uppercase the town part of x71.
                    x4strich = AdrExt.Bestimmungsland.Trim
                    If Len(x4strich) Then
                        ' 2008-07-04
                        ' Problemfall: Es gibt ein Land gleichen Namens in einem anderen Land
                        ' also Vorderland berücksichtigen
                        StadtLandFluss(x4strich, x71, AdrExt.AuslandsKennzeichen, AdrExt.PLZ)
                    End If
                    ' The PO box replaces street and town only when both PO box town and PO box
                    ' postcode are set.
                    If bNimmPostfach Then
                        With AdrExt
                            If Len(.PostfachOrt) > 0 And Len(.PostfachPLZ) > 0 Then
                                ' The Dutch label is used only for code "NL" when parameter 9600
                                ' is active.
                                If AdrExt.AuslandsKennzeichen = "NL" Then
                                    If BE_Lib.AufParameterAktiv(9600) Then
                                        Best = "Postbus"
                                    Else
                                        Best = "Postfach"
                                    End If
                                Else
                                    Best = "Postfach"
                                End If
                                Best = (Best & " " & .PostfachNummer).Trim
                                ' When the box line equals the street line, nothing is replaced
                                ' and the street and town lines stay.
                                If aktzeile <> Best Then
                                    aktzeile = Best
                                    x71 = .PostfachPLZ & " " & .PostfachOrt
                                    ' With a country line, a box town that differs from the street
                                    ' town drops the country line; a matching town keeps it and
                                    ' uppercases the town.
                                    If Len(x4strich) Then
                                        If (.PostfachOrt <> .OrtName) Then
                                            x4strich = String.Empty
                                        Else
                                            ' 2008-10-30
                                            ' Postort in Großbuchstaben gemäß Vorschrift für den Niederländischen Postort
                                            x71 = .PostfachPLZ & " " & .PostfachOrt.ToUpper
                                        End If
                                    End If
                                End If
                                ' This exact value is turned into an empty street line, which is
                                ' then skipped.
                                If aktzeile = "Postfach G" Then aktzeile = String.Empty
                            End If
                        End With
                    End If

                    ' Street, town and country are appended in that order, and each empty one is
                    ' skipped through the i counter.
                    AdrZeilen(i) = aktzeile
                    If Len(AdrZeilen(i)) Then
                        i = i + 1
                    End If

                    ' Ortsname
                    AdrZeilen(i) = x71
                    If Len(AdrZeilen(i)) Then
                        i = i + 1
                    End If
                    ' Land
                    AdrZeilen(i) = x4strich
                    If Len(AdrZeilen(i)) Then
                        i = i + 1
                    End If

                    ' With a country line, sDollar4a holds the town and sDollar4b the country;
                    ' without one, sDollar4b holds the town and sDollar4a is empty.
                    With mo_BriefdateiDaten
                        If Len(x4strich) Then
                            .sDollar4a = x71
                            .sDollar4b = x4strich
                        Else
                            .sDollar4a = String.Empty
                            .sDollar4b = x71
                        End If
                    End With

                    ' Platzhalter um eine leere Zeile erweitert
                    ' 2005-07-01
                    ' Houston, wir haben ein strukturelles Problem --- gelöst
                    If i < 7 Then
                        ' 2009-04-21
                        ' zeile0 nicht belegen, wenn i >= 7
                        zeile0 = Trim$(AdrExt.AdressZeile1)
                        ' The leading line comes from AdressZeile1, or from AnredeCode when that
                        ' is empty.
                        If zeile0 Is Nothing OrElse zeile0.Length = 0 Then
                            zeile0 = Trim$(AdrExt.AnredeCode)
                        End If
                    End If
                End If
                ' Released right away because the XAdresse is only used inside this call.
                AdrExt = Nothing
            End If
            ' AdressData Ende

            If zeile0 = "Firma" Or zeile0 = "Fa." Then
                ' "Firma" or "Fa." as the leading line is dropped when FirmaNicht in 32DRUCK.INI
                ' is set, which is the default. Otherwise it is dropped only for address numbers
                ' 89000 to 99999.
                If galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean("Allgemein", "FirmaNicht", True, "32DRUCK.INI") Then
                    zeile0 = String.Empty
                Else
                    If lAdressnummer >= 89000 And lAdressnummer <= 99999 Then
                        zeile0 = String.Empty
                    End If
                End If
            End If

            If Len(zeile0) Then
                ' "Herr" becomes "Herrn" for the address form, before any RTF conversion.
                If zeile0 = "Herr" Then
                    zeile0 = zeile0 + "n"
                End If
                If (bDINalsRTF) Then
                    ErsetzeUmlauteRTF(zeile0)
                End If
                ' The leading line goes after the notes prefix and before all address lines.
                vz = vz & zeile0 & rtfumbruch
            End If

            ' i points one past the last filled slot, so i - 1 is the line count. Name, street and
            ' town give i = 4 and three lines.
            lComma = i - 1
            For i = 1 To lComma
                If (bDINalsRTF) Then
                    ErsetzeUmlauteRTF(AdrZeilen(i))
                End If
                vz = vz & AdrZeilen(i) & rtfumbruch
            Next
            ' Umlauts are converted to RTF only in the leading line and the address lines, not in
            ' the notes prefix built into vz.
            mo_BriefdateiDaten.sDINPlatzhalter = vz

            WerteAus = mo_BriefdateiDaten
        Catch ex As Exception
            ' The result is assigned only on success, so after an exception the caller gets
            ' Nothing unless GenerateError raises.
            BE_Lib.GenerateError(Err.Number, "xBriefdateiPH - WerteAus")
        End Try

    End Function


    ''' <summary>
    ''' Works ByRef so callers can convert AdrZeilen elements and zeile0 in place.
    ''' </summary>
    Private Sub ErsetzeUmlauteRTF(ByRef vsData As String)
        vsData = PLHalter.UmlautNachRTF(vsData)
    End Sub

    Private Function KorrigiereOrt(vsOrt As String) As String
        Return vsOrt.Trim
    End Function

    ''' <summary>
    ''' Example: for town "NL-1234 AB Amsterdam", code "NL" and postcode "1234", the code and the
    ''' next character are cut off. For a foreign code, the part after the postcode length is
    ''' uppercased, giving "1234 AB AMSTERDAM"; for the home code the country line is cleared
    ''' instead.
    ''' </summary>
    Private Sub StadtLandFluss(ByRef vsLand As String, ByRef vsOrt As String, vsAlKz As String, vsPLZ As String)
        Dim iLaenge As Integer
        Try
            If vsAlKz Is Nothing Then vsAlKz = String.Empty
            iLaenge = vsAlKz.Length
            ' Cuts the code and one more character, which is expected to be the hyphen.
            If iLaenge > 0 AndAlso vsOrt.StartsWith(vsAlKz) Then
                vsOrt = vsOrt.Substring(iLaenge + 1).TrimStart
            End If
            If vsAlKz <> GetFilterLaenderkuerzel() Then
                iLaenge = vsPLZ.Length
                ' Substring throws if the postcode is longer than the town line; the empty Catch
                ' then leaves vsOrt as changed so far.
                vsOrt = vsOrt.Substring(0, iLaenge) & vsOrt.Substring(iLaenge).ToUpper
            Else
                vsLand = String.Empty
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the country code of address number 1 as the home country, or "D" when it is empty or
    ''' the lookup fails. Every call loads the address again.
    ''' </summary>
    Private Function GetFilterLaenderkuerzel() As String
        Dim res As String = String.Empty
        Try
            Dim addressenClass As AdressenClass = New AdressenClass
            Dim obAdresse As Adresse = Nothing
            addressenClass.GetAdresse("1", obAdresse, "", "", True, False)
            If Len(obAdresse.Nr) Then
                res = obAdresse.Alkz
            End If
            If Len(res) = 0 Then
                res = "D"
            End If
        Catch
            res = "D"
        End Try
        Return res
    End Function


    ''' <summary>
    ''' Same rules as the XAdresse path in WerteAus, applied to mo_Adresse. The three ByRef outputs
    ''' receive the full town line, the town line for foreign mail, and the country name or the town
    ''' line.
    ''' </summary>
    Private Sub GibOrtLand(ByRef sDollar4 As String, ByRef sDollar4a As String, ByRef sDollar4b As String)
        ' 2006-11-07
        ' Fall: Alkz als String nicht nutzbar - wegen Pseudonym - Umstellung notwendig auf mdat_Adresse.Alkz

        Dim x4strich As String
        Dim x71 As String
        Dim iLaenge As Integer

        Try

            With mo_Adresse
                x71 = .Ort
                ' An explicit Ort wins; otherwise the line is built from country code, postcode
                ' and town name, like the XAdresse path.
                If Len(x71) = 0 Then
                    If Len(.Alkz) Then x71 = .Alkz & "-"
                    x71 = x71 & .PLZ & " " & .OrtNam
                    ' 2005-06-28
                    ' habe die Erklärung gefunden: Wenn .ort nicht definiert ist,
                    ' ist -> bo_akte.ort <- dafür verantwortlich!
                    ' Mithin ist die im Akteneigenen Ort überflüssig, weil überdeckt.
                    ' aber ungelöscht stören kann !
                    ' noch etwas: Wenn der Ortsname aus selvolio.bu.stdt.frstrname kommt
                    ' und das Kurzzeichen keinen Bindestrich hat, dann ergibt das im Zusammenhang
                    ' mit der aufwändigen Adresstruktur ein Minuszeichen vor dem Ort.
                    ' Dadurch wird an einem mir schmerzlich bewussten Probelmort die Logistik einer
                    ' Korrektur bei Vorhandensein einer PLZ-Kennzeichnung <und der Rekursion> durcheinander
                    ' gebracht, deshalb also hier die Korrektur:
                    x71 = Replace(x71, "- ", " ")
                    x71 = x71.Trim
                End If
                sDollar4 = x71
                sDollar4b = .sLänderName
                ' For the home country the stripped town line moves into sDollar4b and sDollar4a
                ' stays empty, so WerteAus prints the town in the country slot.
                If Len(sDollar4b) Then

                    ' 2008-07-04
                    ' Version 2
                    ' in Anlehnung an den entsprechenden Code in xAdresse
                    x4strich = x71
                    iLaenge = Len(.Alkz)
                    If iLaenge > 0 AndAlso x4strich.StartsWith(.Alkz) Then
                        x4strich = x4strich.Substring(iLaenge + 1).TrimStart
                    End If
                    If .Alkz <> GetFilterLaenderkuerzel() Then
                        iLaenge = Len(.PLZ)
                        x4strich = x4strich.Substring(0, iLaenge) & x4strich.Substring(iLaenge).ToUpper
                        sDollar4a = x4strich
                    Else
                        sDollar4a = String.Empty
                        sDollar4b = x4strich
                    End If
                Else
                    ' Without a country name the town line also goes to sDollar4b, so the caller's
                    ' line order stays the same.
                    sDollar4a = String.Empty
                    sDollar4b = x71
                End If
            End With

        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Changes only the first character: ASCII letters plus three extra codes per direction are
    ''' shifted by 32. "Sehr geehrter" with vbGross False gives "sehr geehrter"; other characters
    ''' and empty input pass through unchanged, and empty input returns an empty string.
    ''' </summary>
    Private Function MacheErstenBuchstabenKleinOderGross(vsText As String, vbGross As Boolean) As String

        ' 2006-10-06
        ' ersten Buchstaben gross oder klein machen
        Dim iAsc, iWert As Integer

        iWert = 0
        MacheErstenBuchstabenKleinOderGross = String.Empty
        If vsText.Length > 0 Then
            iAsc = Asc(vsText.Substring(0, 1))
            If vbGross Then
                If iAsc >= 97 And iAsc <= 122 Then
                    iWert = -32
                ElseIf iAsc = 228 Or iAsc = 246 Or iAsc = 252 Then
                    iWert = -32
                End If
            Else
                If iAsc >= 65 And iAsc <= 90 Then
                    iWert = 32
                ElseIf iAsc = 196 Or iAsc = 214 Or iAsc = 220 Then
                    iWert = 32
                End If
            End If
            If iWert = 0 Then
                MacheErstenBuchstabenKleinOderGross = vsText
            Else
                ' Rebuilds the string from the shifted first character and the rest unchanged.
                MacheErstenBuchstabenKleinOderGross = Chr(iAsc + iWert) & vsText.Substring(1)
            End If
        End If

    End Function

    Private Sub Class_Initialize_Renamed()
        mb_AdresseUebergeben = False
        bDINalsRTF = False
        bKeinVertreter = False
        bNimmPostfach = False
        ' Nothing becomes 0 for an Integer, which leaves the contact decision to NeueBet in
        ' WerteAus.
        lIndexAnsprechpartner = Nothing
        sAktenNummer = Nothing
        sAdressnummer = Nothing
    End Sub

    ''' <summary>
    ''' Runs the defaults so the flags and public fields start at False, 0 and Nothing.
    ''' </summary>
    Sub New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mo_Adresse = Nothing
        mo_Akte = Nothing
        mo_BriefdateiDaten = Nothing
    End Sub

    ''' <summary>
    ''' Drops the references to address, case file and result when the object is finalised.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
