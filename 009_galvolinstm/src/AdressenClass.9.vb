' Packs an address record into the eight text lines of an adredit buffer, and turns an address's
' list of representatives into one or more chosen addresses. packe_adresse reads the Adresse
' fields and converts most text with RAToOem. It joins the fields with marker characters and
' baueXML tags, then encrypts lines two to eight when the global and module switches allow. The
' two representative functions load the main address with GetAdresse, split its Ver field at
' commas into address numbers, and collect the main address and each representative in a
' colVertreterliste. They then show that list in frmVertreterListe or return it directly,
' depending on module flags. AdressenVolltextsuche only forwards to another overload.
Option Explicit On
Imports galvolin.cdatabytes
Imports Selvolio.Web.Application.Rmo
Imports galvolin.common.ramain
Imports System.Data.SqlClient


Partial Public Class AdressenClass

    ''' <summary>
    ''' Fills zeile1 to zeile8 of chr_adredit from ADR; the order in which fields are appended is
    ''' the layout the lines carry, so moving a step changes the stored format. Any exception is
    ''' shown in a system-modal message box and not rethrown, which can leave chr_adredit partly
    ''' filled.
    ''' </summary>
    Public Sub packe_adresse(ByRef ADR As Adresse, ByRef chr_adredit As adredit)
        Try

            Dim il As Integer
            Dim lngvrp As Integer
            Dim idummy As Integer
            ' lngvrp holds the numeric address number and later decides both whether audit data is
            ' written and whether encryption runs.
            Dim lsdummy1, lsdummy, lsAlkz, lsHR, lsRegGericht As String
            With ADR
                '// ADRNr 
                lngvrp = Val(.Nr)
                lsdummy1 = .Nr.Trim()
                ' Line one carries only the trimmed address number followed by "*"; it is never
                ' encrypted.
                chr_adredit.zeile1 = lsdummy1 & "*"

                '// Anrede 
                lsdummy1 = .IAnr.Trim()
                ' A salutation key above zero allows the standard greeting to be shortened;
                ' otherwise the full text is kept behind the "&" marker.
                If Val(.AnrSchl) > 0 Then
                    il = InStr(UCase(lsdummy1), "SEHR GEEHRTE")
                    ' The first comma must be the last character, so the text has exactly one
                    ' comma, at its end; And evaluates both sides, which is harmless because an
                    ' empty text already fails il = 1.
                    If il = 1 And
                        InStr(UCase(lsdummy1), ",") = Len(lsdummy1) Then
                        ' Keeps only the text after the twelve-character greeting, e.g. key "2"
                        ' and "Sehr geehrte Damen und Herren," give "2# Damen und Herren,".
                        chr_adredit.zeile2 = .AnrSchl.Trim() & "#" & Mid(.IAnr.Trim(), il + 12)
                    Else
                        ' The "&" after "#" marks a salutation stored in full rather than
                        ' shortened.
                        chr_adredit.zeile2 = .AnrSchl.Trim() & "#" & "&" & .IAnr.Trim()
                    End If
                Else
                    chr_adredit.zeile2 = .AnrSchl.Trim() & "#" & "&" & .IAnr.Trim()
                End If
                ' RAToOem is applied to the finished line, so the key, "#" and "&" pass through
                ' the same conversion as the salutation text.
                chr_adredit.zeile2 = RARuntime.Instance.RAToOem(chr_adredit.zeile2)
                '// Vorname  Adresse1
                chr_adredit.zeile3 = RARuntime.Instance.RAToOem(.Vor.Trim())
                lsdummy1 = RARuntime.Instance.RAToOem(.Adr1.Trim())
                If Len(lsdummy1) > 0 Then
                    ' The "#" separator is only added when Adr1 has content, so a line without it
                    ' holds the first name alone.
                    chr_adredit.zeile3 = chr_adredit.zeile3 & "#" & lsdummy1

                    'Rechtsform / Handelsregister_Nr1
                End If
                lsAlkz = .Alkz.Trim()
                lsHR = .HandelRegisterNr.Trim()
                lsRegGericht = .Registergericht.Trim()

                ' For an empty country code or "D", register number and court are written only as
                ' a pair; for other codes each one is written on its own when present.
                If Len(lsAlkz) = 0 Or lsAlkz = "D" Then
                    If Len(lsHR) > 0 And Len(lsRegGericht) > 0 Then
                        chr_adredit.zeile3 = chr_adredit.zeile3 & Chr(251) & RARuntime.Instance.RAToOem(lsHR)
                        chr_adredit.zeile3 = chr_adredit.zeile3 & Chr(252) & RARuntime.Instance.RAToOem(lsRegGericht)

                    End If
                Else
                    ' Chr(251) and Chr(252) precede the register number and the court, so each
                    ' value can be found by its leading character.
                    If Len(lsHR) > 0 Then
                        chr_adredit.zeile3 = chr_adredit.zeile3 & Chr(251) & RARuntime.Instance.RAToOem(lsHR)
                    End If
                    If Len(lsRegGericht) > 0 Then
                        chr_adredit.zeile3 = chr_adredit.zeile3 & Chr(252) & RARuntime.Instance.RAToOem(lsRegGericht)
                    End If
                End If
                ' Audit data is left out for address numbers 89000 to 99999, e.g. Nr "95000" gets
                ' no AD/AB/ED/EB tags while "150000" gets them.
                If lngvrp < 89000 Or lngvrp > 99999 Then
                    '// Anlagedat / Anlage_BenutzerNr / Aenderungsdat / Aenderungs_BenutzerNr
                    chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(Replace(.dtAnlagedatum.ToOADate(), ",", "."), "AD", True)
                    chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(.lAnlegeBenutzerNr.ToString, "AB", True)
                    chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(Replace(.dtÄnderungsdatum.ToOADate(), ",", "."), "ED", True)
                    chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(.lÄnderungsBenutzerNr.ToString, "EB", True)

                End If

                ' The UB flag is written only together with a VAT number, as "1" or "0", so the
                ' flag never appears without the number.
                If .sUSt_ID_Nummer.Trim.Length > 0 Then
                    chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(.sUSt_ID_Nummer, "UM", False)
                    If .bUSt_ID_NummerVerwenden = True Then
                        chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML("1", "UB", True)
                    Else
                        chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML("0", "UB", True)
                    End If
                End If
                If .bVorsteuerabzug = True Then
                    chr_adredit.zeile3 &= baueXML("1", "VO", False)
                End If
                ' Tax number and remarks are passed to baueXML without RAToOem, unlike most other
                ' text fields of this line.
                chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(.sSteuernummer, "SN", False)
                chr_adredit.zeile3 = chr_adredit.zeile3 & baueXML(.sVermerkeZusaetze, "VZ", False)

                '// Nachname
                lsdummy1 = RARuntime.Instance.RAToOem(.Nam)
                ' The three substrings in the name are replaced by single characters Chr(251),
                ' Chr(252) and Chr(253) before storing.
                lsdummy1 = lsdummy1.Replace("mtsgericht", Chr(251))
                lsdummy1 = lsdummy1.Replace("andgericht", Chr(252))
                lsdummy1 = lsdummy1.Replace("inanzamt", Chr(253))
                chr_adredit.zeile4 = lsdummy1.Trim

                ' VA and GN are joined first so that they share one "*" marker in the line.
                lsdummy1 = baueXML(RARuntime.Instance.RAToOem(.Ver), "VA", False)
                lsdummy1 &= baueXML(RARuntime.Instance.RAToOem(.GNam), "GN", False)

                ' The combined text is appended only when it is longer than one character.
                If Len(lsdummy1) > 1 Then
                    chr_adredit.zeile4 = chr_adredit.zeile4 & "*" & lsdummy1

                End If
                ' The number of stars tells the fields apart: "*" before VA/GN, "**" before GDat,
                ' "***" before Ber, and "#" before Zus.
                lsdummy1 = RARuntime.Instance.RAToOem(.GDat.Trim)
                If Len(lsdummy1) > 0 Then
                    chr_adredit.zeile4 = chr_adredit.zeile4 & "**" & lsdummy1

                End If
                lsdummy1 = RARuntime.Instance.RAToOem(.Ber.Trim)
                If Len(lsdummy1) > 0 Then
                    chr_adredit.zeile4 = chr_adredit.zeile4 & "***" & lsdummy1

                End If
                lsdummy1 = RARuntime.Instance.RAToOem(.Zus.Trim)
                If Len(lsdummy1) > 0 Then
                    chr_adredit.zeile4 = chr_adredit.zeile4 & "#" & lsdummy1

                End If
                lsdummy1 = Nothing
                ' AK, the tag also named "AD" here and unrelated to the AD date in zeile3, RE and
                ' ST are collected first.
                lsdummy1 = baueXML(RARuntime.Instance.RAToOem(.sAkademischerTitel), "AK", False)
                lsdummy1 &= baueXML(RARuntime.Instance.RAToOem(.sAdelsprädikat), "AD", False)
                lsdummy1 &= baueXML(RARuntime.Instance.RAToOem(.sRechtsform), "RE", False)
                lsdummy1 &= baueXML(RARuntime.Instance.RAToOem(.sStaatangehörigkeit), "ST", False)
                ' GORT is appended directly, so it ends up before the AK/AD/RE/ST block that was
                ' built above it.
                chr_adredit.zeile4 &= baueXML(RARuntime.Instance.RAToOem(.sGeburtsOrt), "GORT", False)

                chr_adredit.zeile4 &= lsdummy1

                '// Straße
                chr_adredit.zeile5 = .Stra.Trim()
                chr_adredit.zeile5 = RARuntime.Instance.RAToOem(chr_adredit.zeile5)
                ' Postbox fields, the second phone and Selektion2 follow their marker characters
                ' even when empty, so every subfield keeps a fixed position.
                chr_adredit.zeile5 = chr_adredit.zeile5 & Chr(251) & RARuntime.Instance.RAToOem(.Postfach_PLZ.Trim())
                chr_adredit.zeile5 = chr_adredit.zeile5 & Chr(252) & RARuntime.Instance.RAToOem(.Postfach_Ort.Trim())
                chr_adredit.zeile5 = chr_adredit.zeile5 & Chr(253) & RARuntime.Instance.RAToOem(.Postfach_Nr.Trim())
                chr_adredit.zeile5 = chr_adredit.zeile5 & Chr(254) & RARuntime.Instance.RAToOem(.Tel_2.Trim())


                chr_adredit.zeile5 = chr_adredit.zeile5 & Chr(250) & RARuntime.Instance.RAToOem(.Selektion2.Trim())

                '// Postleitzahl  Ort
                lsdummy1 = Nothing
                ' The LA tag is written only when a country code exists; FL "0" is added for a
                ' foreign code when the standard salutation is off.
                If Len(lsAlkz) > 0 Then
                    lsdummy1 = baueXML(lsAlkz, "LA", False)
                    If lsAlkz <> "D" And Not .bstandardanrede Then
                        lsdummy1 &= baueXML("0", "FL", False)
                    End If
                End If
                lsdummy1 &= baueXML(.PLZ, "PL", False)
                lsdummy1 &= baueXML(.OrtNam, "OR", False)
                chr_adredit.zeile6 = lsdummy1
                ' The RA tag is included only for a positive legal-protection address number; RV
                ' is always passed to baueXML.
                If .lRechtsschutzAdrNr > 0 Then
                    lsdummy1 = baueXML(.lRechtsschutzAdrNr.ToString, "RA", False)
                Else
                    lsdummy1 = String.Empty
                End If
                lsdummy1 &= baueXML(.RSV, "RV", False)



                ' The "#" separator and the RA/RV part are appended only when that part produced
                ' text.
                If Len(lsdummy1) > 0 Then
                    chr_adredit.zeile6 = chr_adredit.zeile6 & "#" & lsdummy1

                End If

                ' The whole line is converted after assembly, so tags and separators pass through
                ' RAToOem as well.
                chr_adredit.zeile6 = RARuntime.Instance.RAToOem(chr_adredit.zeile6)
                ' The mobile number is appended after the conversion and is therefore stored
                ' without RAToOem.
                chr_adredit.zeile6 = chr_adredit.zeile6 & baueXML(.sMobilTelefon, "HY", False)

                '// Telefon1  FAX   E-Mail   Bemerkung   Notiz   Homepage

                chr_adredit.zeile7 = RARuntime.Instance.RAToOem(.Tel.Trim())
                ' Fax follows one Chr(255); two Chr(255) precede the e-mail, and a Nothing MAIL is
                ' stored as empty text.
                chr_adredit.zeile7 = chr_adredit.zeile7 & Chr(255) & RARuntime.Instance.RAToOem(.fax.Trim())
                chr_adredit.zeile7 = chr_adredit.zeile7 & Chr(255) & Chr(255) & If(ADR.MAIL IsNot Nothing, RARuntime.Instance.RAToOem(ADR.MAIL.Trim()), "")
                lsdummy1 = .Bem.Trim()

                If Len(lsdummy1) > 0 Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "#" & RARuntime.Instance.RAToOem(lsdummy1)
                End If

                If Len(.Notiz) > 0 Then
                    ' CRLF pairs in the note become Chr(2), so a multi-line note stays on the
                    ' single line.
                    lsdummy = .Notiz.Replace(vbCrLf, Chr(2))
                    ' Everything from the first "*" already in the line is cut off before "*" and
                    ' the note are added, so only one "*" segment precedes the note.
                    idummy = InStr(chr_adredit.zeile7, "*")
                    If idummy > 0 Then
                        chr_adredit.zeile7 = Mid(chr_adredit.zeile7, 1, idummy - 1)
                    End If
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "*" & RARuntime.Instance.RAToOem(lsdummy)
                End If

                lsdummy = RARuntime.Instance.RAToOem(.HomePage.Trim())
                If Len(lsdummy) > 0 Then
                    ' A homepage is written as "#1#" followed by the address.
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "#" & "1" & "#" & lsdummy
                End If
                chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML(.sInternetTelefon, "IT", False)
                If .bEBriefkasten Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML(.sEBriefkastenNummer, "EN", False)
                    chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML("1", "EP", False)
                End If

                ' The delivery value is written in hexadecimal, e.g. 10 becomes "A"; this tag and
                ' ZV are always written.
                chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML(Hex(.Zustellung), "ZU", True)
                If .bLoeschSchutz Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML("1", "LS", False)
                End If
                ' The GetProperty results are converted with ToString, CBool, CInt or CDate; a
                ' value that cannot be converted raises an exception that ends in the Catch block.
                Dim SCloudAccount As String = .GetProperty("sCloudAccount").ToString().Trim()
                If SCloudAccount.Length > 0 Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML(SCloudAccount, "CA", False)
                End If

                Dim SCloudService As String = .GetProperty("sCloudService").ToString().Trim()
                If SCloudService.Length > 0 Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML(SCloudService, "CS", False)
                End If

                ' The CC, DE and AA flags are written only as "1" when set; a cleared flag leaves
                ' its tag out.
                If CBool(.GetProperty("bNotifyCloudChanged")) Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & baueXML("1", "CC", False)
                End If


                If CBool(.GetProperty("bDeSyncEBriefVersand")) Then
                    chr_adredit.zeile7 &= baueXML("1", "DE", False)
                End If

                ' These tags are written as literal strings here instead of through baueXML.
                Dim LBenutzerNrZustellungGeaendert As Integer = CInt(.GetProperty("lBenutzerNrZustellungGeaendert"))
                If LBenutzerNrZustellungGeaendert > 0 Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "<ZB>" & LBenutzerNrZustellungGeaendert & "</ZB>"
                End If

                ' A year of 1900 or earlier, including the default Date, counts as not set;
                ' otherwise the date is written as day.month.four-digit year.
                Dim dtZustellungGeaendert As Date = CDate(.GetProperty("dtZustellungGeaendert"))
                If dtZustellungGeaendert.Year > 1900 Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "<ZD>" & Format(dtZustellungGeaendert, "dd.MM.yyyy") & "</ZD>"
                End If
                If CBool(.GetProperty("bEMailAnfragenAutorisierung")) Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "<AA>1</AA>"
                End If

                ' The null-conditional Trim turns a missing BeaId into Nothing, which
                ' IsNullOrEmpty treats like an empty ID.
                Dim BeA As String = .BeaId?.Trim()
                If Not String.IsNullOrEmpty(BeA) Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "<BE>" & RARuntime.Instance.RAToOem(BeA) & "</BE>"
                End If
                ' The VB Trim function returns an empty string for Nothing, so a missing BeaUser
                ' is simply skipped.
                Dim BeAUser As String = Trim(.BeaUser)
                If Len(BeAUser) > 0 Then
                    chr_adredit.zeile7 = chr_adredit.zeile7 & "<BU>" & RARuntime.Instance.RAToOem(BeAUser) & "</BU>"
                End If
                ' The encryption setting is always written, in hexadecimal like ZU.
                chr_adredit.zeile7 = chr_adredit.zeile7 & "<ZV>" & Hex(.Zustellungsverschluesselung) & "</ZV>"

                '// Bankleitzahl  Blz-Ort  BLZ   Bank-Kontonummer  Selektion
                lsdummy1 = baueXML(.BNam, "BN", False)
                lsdummy1 &= baueXML(.BOrt, "BO", False)
                lsdummy1 &= baueXML(.BLZ, "BZ", False)
                lsdummy1 &= baueXML(.Kto, "KT", False)
                lsdummy1 &= baueXML(.sKontoinhaber, "KI", False)
                lsdummy1 &= baueXML(.sBIC, "BIC", False)
                lsdummy1 &= baueXML(.sIBAN, "IBAN", False)
                chr_adredit.zeile8 = lsdummy1

                ' Sel is appended behind "#" only when non-empty.
                lsdummy = .Sel.Trim()
                If lsdummy.Length > 0 Then
                    chr_adredit.zeile8 = chr_adredit.zeile8 & "#" & lsdummy
                End If
                ' Bank data and the selection are converted in one pass.
                chr_adredit.zeile8 = RARuntime.Instance.RAToOem(chr_adredit.zeile8)

                ' K3 is appended after the conversion and keeps its original characters.
                lsdummy = .sKennzeichen3.Trim()
                If lsdummy.Length > 0 Then
                    chr_adredit.zeile8 = chr_adredit.zeile8 & baueXML(lsdummy, "K3", False)
                End If

            End With

            '#### ADRS verschlüsseln
            If gbAdressenVerschluesseln And
               Not (mbAdresseVerschluesselnAbschalten) And
               Not (gbTemporäreAdr) And
               Not (mbNotarAdrSpeichern) And
               (lngvrp < 89001 Or lngvrp > 199999) Then
                ' Encryption uses a second number range: it is skipped for 89001 to 199999, e.g.
                ' Nr "150000" is stored unencrypted while "50000" is encrypted when the flags
                ' allow.
                Dim lscdyacces As New cdy
                ' Each of lines two to eight is passed through lscdyacces.xyz with the same fixed
                ' key string and True; line two gets a leading "<CN>".
                chr_adredit.zeile2 = "<CN>" & lscdyacces.xyz(chr_adredit.zeile2, "<ADDRESS_ENCRYPTION_KEY>", True)
                chr_adredit.zeile3 = lscdyacces.xyz(chr_adredit.zeile3, "<ADDRESS_ENCRYPTION_KEY>", True)
                chr_adredit.zeile4 = lscdyacces.xyz(chr_adredit.zeile4, "<ADDRESS_ENCRYPTION_KEY>", True)
                chr_adredit.zeile5 = lscdyacces.xyz(chr_adredit.zeile5, "<ADDRESS_ENCRYPTION_KEY>", True)
                chr_adredit.zeile6 = lscdyacces.xyz(chr_adredit.zeile6, "<ADDRESS_ENCRYPTION_KEY>", True)
                chr_adredit.zeile7 = lscdyacces.xyz(chr_adredit.zeile7, "<ADDRESS_ENCRYPTION_KEY>", True)
                ' The closing "</CN>" after line eight pairs with the "<CN>" on line two; line one
                ' stays plain.
                chr_adredit.zeile8 = lscdyacces.xyz(chr_adredit.zeile8, "<ADDRESS_ENCRYPTION_KEY>", True) & "</CN>"
            End If '#### END verschlüsseln 

        Catch ex As Exception
            ' Shows both the VB Err data and the .NET message; the caller receives no error
            ' signal.
            MsgBox("Packe_Adresse: " & Err.Description & Str(Err.Number) & vbCr &
                        ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a representative is chosen; its address goes to adrRück and its number to
    ''' lNeueAdrNr. Otherwise the result is False, and these outputs are set to Nothing and 0 only
    ''' when the dialog is cancelled.
    ''' </summary>
    Public Function AdressDLL_VertreterListe(ByVal lAdrNr As Integer, ByRef lNeueAdrNr As Integer, Optional ByRef adrRück As Adresse = Nothing) As Boolean
        Dim colvrt As colVertreterliste
        Dim strArray() As String
        Dim lVertrAdrNr As Integer
        Dim iCount As Integer
        Dim bTemp As Boolean
        Dim adr As New Adresse
        Dim VL As New frmVertreterListe
        Try
1000:       AdressDLL_VertreterListe = False
            ' A non-positive number or an address not found leaves the result False and the ByRef
            ' outputs untouched.
            If lAdrNr > 0 Then
1200:           GetAdresse(lAdrNr, adr, "", "", True, False)

                If Val(adr.Nr) > 0 Then
                    ' The list is processed only when Ver starts with "A" in either case; that
                    ' letter is removed before the split.
                    If UCase(Left(adr.Ver, 1)) = "A" Then
                        adr.Ver = Mid(adr.Ver, 2)
                        bTemp = True
                    Else
                        bTemp = False
                    End If
                    If bTemp = True Then
                        ' Ver is expected to hold comma-separated address numbers, e.g. "A12,34"
                        ' becomes "12" and "34".
                        strArray = Split(adr.Ver, ",")
2100:                   If UBound(strArray) > -1 Then
2200:                       colvrt = New colVertreterliste
                            ' The main address goes into the collection first, with the flags
                            ' False, True, so representatives start at the second entry.
                            colvrt.Addcls(adr, False, True)
2400:                       For iCount = 0 To UBound(strArray)
                                ' bTemp is True only for iCount 0, so only the first
                                ' representative is added with the True flag.
                                If iCount > 0 Then
                                    bTemp = False
                                End If
2600:                           If Len(strArray(iCount)) > 0 Then
2700:                               GetAdresse(strArray(iCount), adr, "", "", True, False)
                                    ' adr is reused for each representative; a number that loads
                                    ' no address is skipped.
                                    lVertrAdrNr = Val(adr.Nr)
                                    If lVertrAdrNr > 0 Then
                                        ' ADRListeAufbereiten runs only when Addcls returned an
                                        ' entry.
                                        If colvrt.Addcls(adr, bTemp, False) IsNot Nothing Then
                                            ADRListeAufbereiten(lVertrAdrNr, colvrt)
                                        End If
                                    End If
                                End If
                            Next
                            ' With this flag the dialog appears only for more than two entries,
                            ' i.e. the main address and at least two representatives.
                            If mbVertretterlisteNurGrößer1Vertreter Then
                                If colvrt.Count > 2 Then
100:                                With VL
                                        .colVertreter = colvrt
                                        .bMultiSelect = False
                                        .ShowDialog()
                                        If .bOK Then
105:                                        AdressDLL_VertreterListe = True
                                            adrRück = colvrt(.lSelectedAdresse).clsAdresse
                                            lNeueAdrNr = Val(colvrt(.lSelectedAdresse).clsAdresse.Nr)
108:
                                        Else
                                            adrRück = Nothing
110:                                        lNeueAdrNr = 0
111:
                                        End If
112:
                                    End With
113:
                                Else
                                    ' With exactly two entries, entry 2 is returned without a
                                    ' dialog; with one entry the result stays False.
                                    If colvrt.Count > 1 Then
                                        adrRück = colvrt(2).clsAdresse
                                        lNeueAdrNr = Val(colvrt(2).clsAdresse.Nr)
117:                                    AdressDLL_VertreterListe = True
118:
                                    End If
119:
                                End If
                            Else

5100:                           With VL
                                    ' Without the flag the dialog is shown even for a single
                                    ' representative, and the selected index picks the entry.
                                    .colVertreter = colvrt
                                    .bMultiSelect = False
                                    .ShowDialog()
                                    If .bOK Then
                                        adrRück = colvrt(.lSelectedAdresse).clsAdresse
                                        lNeueAdrNr = Val(colvrt(.lSelectedAdresse).clsAdresse.Nr)
5800:                                   AdressDLL_VertreterListe = True
                                    Else
                                        adrRück = Nothing
6000:                                   lNeueAdrNr = 0
                                    End If
                                End With
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Erl() reports the last numeric label reached, e.g. 2700 when the error came while
            ' loading a representative.
            MsgBox("Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl(), MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "Funktion: VertreterListe")
        End Try
    End Function

    ''' <summary>
    ''' Fills coladrRück with the addresses selected in a multi-select dialog, or with all collected
    ''' addresses when no window is wanted; returns True in those cases.
    ''' </summary>
    Public Function AdressDLL_VertreterListeMitMehrerenADR(ByVal lAdrNr As Integer, ByRef coladrRück As Microsoft.VisualBasic.Collection) As Boolean
        Dim colvrt As colVertreterliste
        Dim clsvrt As clsVertreterAdr
        Dim strArray() As String
        Dim lVertrAdrNr As Integer
        Dim iCount As Integer
        Dim bTemp As Boolean
        Dim adr As New Adresse
        Dim VL As New frmVertreterListe
        ' Errors jump to Fehler, which shows a message; the result keeps whatever value it had,
        ' normally False.
        On Error GoTo Fehler
        AdressDLL_VertreterListeMitMehrerenADR = False
        If lAdrNr > 0 Then
            GetAdresse(lAdrNr, adr, "", "", True, False)
            If Val(adr.Nr) > 0 Then

                ' Here Ver is split without removing a prefix; each entry carries its own optional
                ' "A".
                strArray = Split(adr.Ver, ",")

                If UBound(strArray) > -1 Then
                    ' iCount is still 0, so this checks only the first entry, case-sensitively;
                    ' without a leading "A" nothing is collected and False is returned.
                    If Left(strArray(iCount), 1) = "A" Then
                        colvrt = New colVertreterliste
                        ' bTemp is still False here, so the main address is added with False,
                        ' True.
                        colvrt.Addcls(adr, bTemp, True)
                        iCount = 0
                        ' When the flag is set, only the first entry is processed in the Else
                        ' branch below.
                        If Not mbVertreterListeOhneWeitereVertreter Then
                            For iCount = 0 To UBound(strArray)

                                If strArray(iCount).Length > 0 Then
                                    ' Each entry is flagged on its own: "A12,A34,56" flags 12 and
                                    ' 34 but not 56.
                                    If Left(strArray(iCount), 1) = "A" Then
                                        bTemp = True
                                        ' Replace removes every "A" from the entry, leaving the
                                        ' number for GetAdresse and Val.
                                        strArray(iCount) = Replace(strArray(iCount), "A", Nothing)
                                    Else
                                        bTemp = False
                                    End If

                                    GetAdresse(strArray(iCount), adr, "", "", True, False)
                                    lVertrAdrNr = Val(adr.Nr)
                                    If lVertrAdrNr > 0 Then
                                        If colvrt.Addcls(adr, bTemp, False) IsNot Nothing Then
                                            ' ADRListeAufbereiten receives the number taken from
                                            ' the entry, not adr.Nr.
                                            ADRListeAufbereiten(Val(strArray(iCount)), colvrt)
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            If strArray(iCount).Length > 0 Then

                                If Left(strArray(iCount), 1) = "A" Then
                                    bTemp = True
                                    strArray(iCount) = Replace(strArray(iCount), "A", Nothing)
                                Else
                                    bTemp = False
                                End If

                                GetAdresse(strArray(iCount), adr, "", "", True, False)
                                lVertrAdrNr = Val(adr.Nr)
                                If lVertrAdrNr > 0 Then
                                    If colvrt.Addcls(adr, bTemp, False) IsNot Nothing Then
                                        ADRListeAufbereiten(Val(strArray(iCount)), colvrt)
                                    End If
                                End If
                            End If
                        End If

                        ' When the window is switched off, the next branch returns every entry
                        ' without asking.
                        If Not mbVertretterlisteOhneFenster Then
                            If mbVertretterlisteNurGrößer1Vertreter Then
                                ' Unlike AdressDLL_VertreterListe, two or fewer entries return
                                ' False here instead of passing an entry back directly.
                                If colvrt.Count > 2 Then

                                    With VL
                                        .colVertreter = colvrt
                                        .bMultiSelect = True
                                        .ShowDialog()
                                        If .bOK Then
                                            coladrRück = .colAdressen
                                            AdressDLL_VertreterListeMitMehrerenADR = True
                                        End If
                                    End With
                                End If
                            Else

                                With VL
                                    .colVertreter = colvrt
                                    .bMultiSelect = True
                                    .ShowDialog()
                                    If .bOK Then
                                        coladrRück = .colAdressen
                                        AdressDLL_VertreterListeMitMehrerenADR = True
                                    End If
                                End With
                            End If
                        Else
                            ' The main address is included as well, so the result is True whenever
                            ' the collection has any entry.
                            coladrRück = New Microsoft.VisualBasic.Collection
                            For Each clsvrt In colvrt
                                coladrRück.Add(clsvrt.clsAdresse)
                            Next
                            AdressDLL_VertreterListeMitMehrerenADR = coladrRück.Count > 0
                        End If
                        colvrt = Nothing
                    End If
                End If
            End If
        End If
        ' Exit Function keeps the normal path from falling into the error handler.
        Exit Function
Fehler:
        ' ErrorToString gives the text of the current error; Erl() names the last numeric label
        ' reached.
        MsgBox("Fehler: " & Err.Number & vbCrLf & ErrorToString() & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "Funktion: AdressDLL_VertreterListeMitMehrerenADR")
    End Function

    Public Function AdressenVolltextsuche(ByVal Suchbegriff1 As String, ByVal Suchbegriff2 As String, ByVal bOder_Verknüpfung As Integer, ByVal bGanzeswort As Boolean, ByVal bGrossKlein As Boolean, ByVal bMitGO As Boolean, ByRef adressendata As STMdataset.AdressenTabDataTable) As Boolean
        ' Forwards all arguments unchanged to the eight-parameter overload with True as the last
        ' argument; the result and the filled table come from that overload.
        Return AdressenVolltextsuche(Suchbegriff1, Suchbegriff2, bOder_Verknüpfung, bGanzeswort, bGrossKlein, bMitGO, adressendata, True)
    End Function
End Class
