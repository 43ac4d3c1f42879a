Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports talrevik.central.database.tier
Imports talrevik.central.global
Imports talrevik.central.trace.utility
Imports galvolin.common.NumberHelper
Imports galvolin.common.ramain
Imports galvolin.datatypes.ADO_DATA

Partial Public Class AdressenClass

    ''' <summary>
    ''' Returns the packed record as eight CRLF-terminated lines, or String.Empty after an error.
    ''' The record number d is computed once here and reused later for two range checks.
    ''' </summary>
    Function packe_adresse_neu(ByRef ADR As Adresse) As String
        Dim d As Integer
        Dim zeilen As adredit_neu = New adredit_neu()
        Try
            With ADR
                Dim akazstring As String
                Dim istsek As String
                Dim kz As String
                Dim akazpos As Integer
                Dim alkzstr As String
                Dim p As Integer
                Dim nn As String = ""
                ' Val reads the leading digits, so Nr "12345x" gives d = 12345; a non-numeric Nr
                ' gives 0, which falls into both ranges below.
                d = CInt(Val(.Nr))
                nn = .Nr.Trim()
                zeilen.zeile1.Append(nn & "*")
                nn = .IAnr.Trim()
                ' A leading "Sehr geehrte" is cut off only when the salutation key is positive and
                ' the text's first and only comma is its last character. For example "Sehr geehrte
                ' Frau Meier," with key "3" gives "3# Frau Meier,", because Mid from position 13
                ' keeps the leading space. Every other case stores key, "#&" and the full text.
                If Val(.AnrSchl) > 0 Then
                    akazpos = InStr(UCase(nn), "SEHR GEEHRTE")
                    If akazpos = 1 And InStr(UCase(nn), ",") = Len(nn) Then
                        zeilen.zeile2.Append(.AnrSchl.Trim() & "#" & Mid(.IAnr.Trim(), akazpos + 12))
                    Else
                        zeilen.zeile2.Append(.AnrSchl.Trim() & "#&" & .IAnr.Trim())
                    End If
                Else
                    zeilen.zeile2.Append(.AnrSchl.Trim() & "#&" & .IAnr.Trim())
                End If
                Dim sZeile2 = RARuntime.Instance.RAToOem(zeilen.zeile2.ToString())
                zeilen.zeile2.Remove(0, zeilen.zeile2.Length)
                zeilen.zeile2.Append(sZeile2)
                zeilen.zeile3.Append(RARuntime.Instance.RAToOem(.Vor.Trim()))
                nn = RARuntime.Instance.RAToOem(.Adr1.Trim())
                If Len(nn) > 0 Then
                    zeilen.zeile3.Append("#" & nn)
                End If
                alkzstr = .Alkz.Trim()
                istsek = .HandelRegisterNr.Trim()
                kz = .Registergericht.Trim()
                ' With an empty or "D" Alkz, register number and court are written only as a pair.
                ' Otherwise each is written alone, and the court gets no Chr(252) prefix.
                If (Len(alkzstr) = 0) Or (alkzstr = "D") Then
                    If Len(istsek) > 0 And Len(kz) > 0 Then
                        zeilen.zeile3.Append(Chr(251) & RARuntime.Instance.RAToOem(istsek))
                        zeilen.zeile3.Append(Chr(252) & RARuntime.Instance.RAToOem(kz))
                    End If
                Else
                    If Len(istsek) > 0 Then
                        zeilen.zeile3.Append(Chr(251) & RARuntime.Instance.RAToOem(istsek))
                    End If
                    If Len(kz) > 0 Then
                        zeilen.zeile3.Append(RARuntime.Instance.RAToOem(kz))
                    End If
                End If
                ' enthält Datum
                If (d < 89000) Or (d > 99999) Then
                    ' CDbl is turned into text using the current culture, so replacing "," with
                    ' "." makes the decimal point fixed. For example a German "45000,5" becomes
                    ' "45000.5".
                    zeilen.zeile3.Append(baueXML(Replace(CDbl(.dtAnlagedatum.ToOADate()), ",", "."), "AD", True))
                    zeilen.zeile3.Append(baueXML(.lAnlegeBenutzerNr.ToString(), "AB", True))
                    zeilen.zeile3.Append(baueXML(Replace(CDbl(.dtÄnderungsdatum.ToOADate()), ",", "."), "ED", True))
                    zeilen.zeile3.Append(baueXML(.lÄnderungsBenutzerNr.ToString(), "EB", True))
                End If
                ' The UB flag is written only when a VAT ID is present, as "1" or "0".
                If .sUSt_ID_Nummer.Trim().Length > 0 Then
                    zeilen.zeile3.Append(baueXML(.sUSt_ID_Nummer, "UM", False))
                    If .bUSt_ID_NummerVerwenden Then
                        zeilen.zeile3.Append(baueXML("1", "UB", True))
                    Else
                        zeilen.zeile3.Append(baueXML("0", "UB", True))
                    End If
                End If
                If .bVorsteuerabzug Then
                    zeilen.zeile3.Append(baueXML("1", "VO", False))
                End If
                zeilen.zeile3.Append(baueXML(.sSteuernummer, "SN", False))
                zeilen.zeile3.Append(baueXML(.sVermerkeZusaetze, "VZ", False))
                kz = RARuntime.Instance.RAToOem(.Nam)
                ' After OEM conversion, these three substrings of the name are each replaced by
                ' one marker character. This shortens the stored name line.
                kz = kz.Replace("mtsgericht", Chr(251))
                kz = kz.Replace("andgericht", Chr(252))
                kz = kz.Replace("inanzamt", Chr(253))
                zeilen.zeile4.Append(kz.Trim())
                nn = baueXML(RARuntime.Instance.RAToOem(.Ver), "VA", False)
                nn = nn & baueXML(RARuntime.Instance.RAToOem(.GNam), "GN", False)
                ' The VA/GN fragment is appended only when their combined text is longer than one
                ' character.
                If Len(nn) > 1 Then
                    zeilen.zeile4.Append("*" & nn)
                End If
                nn = RARuntime.Instance.RAToOem(.GDat.Trim())
                If Len(nn) > 0 Then
                    zeilen.zeile4.Append("**" & nn)
                End If
                nn = RARuntime.Instance.RAToOem(.Ber.Trim())
                If Len(nn) > 0 Then
                    zeilen.zeile4.Append("***" & nn)
                End If
                nn = RARuntime.Instance.RAToOem(.Zus.Trim())
                If Len(nn) > 0 Then
                    zeilen.zeile4.Append("#" & nn)
                End If
                nn = Nothing
                ' Clearing nn drops the leftover Zus text before title, nobility, legal form and
                ' nationality are collected. The birthplace fragment is appended before those
                ' four.
                nn = baueXML(RARuntime.Instance.RAToOem(.sAkademischerTitel), "AK", False)
                nn = nn & baueXML(RARuntime.Instance.RAToOem(.sAdelsprädikat), "AD", False)
                nn = nn & baueXML(RARuntime.Instance.RAToOem(.sRechtsform), "RE", False)
                nn = nn & baueXML(RARuntime.Instance.RAToOem(.sStaatangehörigkeit), "ST", False)
                zeilen.zeile4.Append(baueXML(RARuntime.Instance.RAToOem(.sGeburtsOrt), "GORT", False))
                zeilen.zeile4.Append(nn)
                zeilen.zeile5.Append(RARuntime.Instance.RAToOem(.Stra.Trim()))
                zeilen.zeile5.Append(Chr(251) & RARuntime.Instance.RAToOem(.Postfach_PLZ.Trim()))
                zeilen.zeile5.Append(Chr(252) & RARuntime.Instance.RAToOem(.Postfach_Ort.Trim()))
                zeilen.zeile5.Append(Chr(253) & RARuntime.Instance.RAToOem(.Postfach_Nr.Trim()))
                zeilen.zeile5.Append(Chr(254) & RARuntime.Instance.RAToOem(.Tel_2.Trim()))
                zeilen.zeile5.Append(Chr(250) & RARuntime.Instance.RAToOem(.Selektion2.Trim()))
                nn = Nothing
                ' When Alkz is empty, nn stays Nothing, and the concatenations below treat it as
                ' an empty string. FL "0" is added only for a language code other than "D" when
                ' the standard salutation is off.
                If Len(alkzstr) > 0 Then
                    nn = baueXML(alkzstr, "LA", False)
                    If alkzstr <> "D" And (ADR.bstandardanrede = False) Then nn = nn & baueXML("0", "FL", False)
                End If
                nn = nn & baueXML(.PLZ, "PL", False)
                nn = nn & baueXML(.OrtNam, "OR", False)
                zeilen.zeile6.Append(nn)
                If .lRechtsschutzAdrNr > 0 Then
                    nn = baueXML(.lRechtsschutzAdrNr.ToString(), "RA", False)
                Else
                    nn = String.Empty
                End If
                nn = nn & baueXML(.RSV, "RV", False)
                If Len(nn) > 0 Then
                    zeilen.zeile6.Append("#" & nn)
                End If
                ' PLZ, place and the RA/RV section are OEM-converted with the whole line. The
                ' mobile number is appended afterwards, so it is not passed through RAToOem.
                Dim sZeile6 = RARuntime.Instance.RAToOem(zeilen.zeile6.ToString())
                zeilen.zeile6.Remove(0, zeilen.zeile6.Length)
                zeilen.zeile6.Append(sZeile6)
                zeilen.zeile6.Append(baueXML(.sMobilTelefon, "HY", False))

                zeilen.zeile7.Append(RARuntime.Instance.RAToOem(.Tel.Trim()))
                zeilen.zeile7.Append(Chr(255) & RARuntime.Instance.RAToOem(.fax.Trim()))
                ' A missing MAIL still leaves both Chr(255) separators after the fax number.
                zeilen.zeile7.Append(Chr(255) & Chr(255) & If(ADR.MAIL IsNot Nothing, RARuntime.Instance.RAToOem(ADR.MAIL.Trim()), ""))
                nn = .Bem.Trim()
                If Len(nn) > 0 Then
                    zeilen.zeile7.Append("#" & RARuntime.Instance.RAToOem(nn))
                End If
                If Len(.Notiz) > 0 Then
                    kz = .Notiz.Replace(vbCrLf, Chr(2))
                    p = InStr(zeilen.zeile7.ToString(), "*")
                    If p > 0 Then
                        akazstring = Mid(zeilen.zeile7.ToString(), 1, p - 1)
                        zeilen.zeile7.Remove(0, zeilen.zeile7.Length)
                        zeilen.zeile7.Append(akazstring)
                    End If
                    zeilen.zeile7.Append("*" & RARuntime.Instance.RAToOem(kz))
                End If
                kz = RARuntime.Instance.RAToOem(.HomePage.Trim())
                If Len(kz) > 0 Then
                    zeilen.zeile7.Append("#1#" & kz)
                End If
                zeilen.zeile7.Append(baueXML(.sInternetTelefon, "IT", False))

                If .bEBriefkasten Then
                    zeilen.zeile7.Append(baueXML(.sEBriefkastenNummer, "EN", False))
                    zeilen.zeile7.Append(baueXML("1", "EP", False))
                End If
                ' Hex writes the delivery value in hexadecimal, for example 10 as "A".
                zeilen.zeile7.Append(baueXML(Hex(.Zustellung), "ZU", True))
                If .bLoeschSchutz Then
                    zeilen.zeile7.Append(baueXML("1", "LS", False))
                End If
                ' cloud
                kz = .GetProperty("sCloudAccount").ToString().Trim()
                If kz.Length > 0 Then
                    zeilen.zeile7.Append(baueXML(kz, "CA", False))
                End If
                kz = .GetProperty("sCloudService").ToString().Trim()
                If kz.Length > 0 Then
                    zeilen.zeile7.Append(baueXML(kz, "CS", False))
                End If
                If CBool(.GetProperty("bNotifyCloudChanged")) Then
                    zeilen.zeile7.Append(baueXML("1", "CC", False))
                End If
                If CBool(.GetProperty("bDeSyncEBriefVersand")) Then
                    zeilen.zeile7.Append(baueXML("1", "DE", False))
                End If
                Dim lBenutzerNrZustellungGeaendert As Integer =
                    CInt(.GetProperty("lBenutzerNrZustellungGeaendert"))
                If lBenutzerNrZustellungGeaendert > 0 Then
                    zeilen.zeile7.Append("<ZB>" & CStr(lBenutzerNrZustellungGeaendert) & "</ZB>")
                End If
                Dim dtZustellungGeaendert As DateTime = CDate(.GetProperty("dtZustellungGeaendert"))
                ' Dates in 1900 or earlier count as unset. Others are written as dd.MM.yyyy.
                If dtZustellungGeaendert.Year > 1900 Then
                    zeilen.zeile7.Append("<ZD>" & Format(dtZustellungGeaendert, "dd.MM.yyyy") & "</ZD>")
                End If
                If CBool(.GetProperty("bEMailAnfragenAutorisierung")) Then
                    zeilen.zeile7.Append("<AA>1</AA>")
                End If
                ' BeaId may be Nothing. The null-conditional Trim then gives Nothing, which
                ' IsNullOrEmpty skips.
                kz = .BeaId?.Trim()
                If Not String.IsNullOrEmpty(kz) Then
                    zeilen.zeile7.Append("<BE>" & RARuntime.Instance.RAToOem(kz) & "</BE>")
                End If
                kz = Trim(.BeaUser)
                If Len(kz) > 0 Then
                    zeilen.zeile7.Append("<BU>" & RARuntime.Instance.RAToOem(kz) & "</BU>")
                End If
                ' ZV is always written, including "0" for a zero value.
                zeilen.zeile7.Append("<ZV>" & Hex(.Zustellungsverschluesselung) & "</ZV>")

                nn = baueXML(.BNam, "BN", False)
                nn = nn & baueXML(.BOrt, "BO", False)
                nn = nn & baueXML(.BLZ, "BZ", False)
                nn = nn & baueXML(.Kto, "KT", False)
                nn = nn & baueXML(.sKontoinhaber, "KI", False)
                nn = nn & baueXML(.sBIC, "BIC", False)
                nn = nn & baueXML(.sIBAN, "IBAN", False)

                ' The bank fragments and the "#" selection are OEM-converted together as one line.
                zeilen.zeile8.Append(nn)
                nn = .Sel.Trim()
                If nn.Length > 0 Then
                    zeilen.zeile8.Append("#" & nn)
                End If
                Dim sZeile8 = RARuntime.Instance.RAToOem(zeilen.zeile8.ToString())
                zeilen.zeile8.Remove(0, zeilen.zeile8.Length)
                zeilen.zeile8.Append(sZeile8)
                kz = .sKennzeichen3.Trim()
                If kz.Length > 0 Then
                    zeilen.zeile8.Append(baueXML(kz, "K3", False))
                End If
            End With
            Dim res As String = String.Empty
            If gbAdressenVerschluesseln And Not mbAdresseVerschluesselnAbschalten And Not gbTemporäreAdr And Not mbNotarAdrSpeichern And ((d < 89001) Or (d > 199999)) Then
                Dim cryp As cdy = New cdy()
                res = res & zeilen.zeile1.ToString() & vbCrLf
                res = res & "<CN>" & cryp.xyz(zeilen.zeile2.ToString(), "", True) & vbCrLf
                res = res & cryp.xyz(zeilen.zeile3.ToString(), "", True) & vbCrLf
                res = res & cryp.xyz(zeilen.zeile4.ToString(), "", True) & vbCrLf
                res = res & cryp.xyz(zeilen.zeile5.ToString(), "", True) & vbCrLf
                res = res & cryp.xyz(zeilen.zeile6.ToString(), "", True) & vbCrLf
                res = res & cryp.xyz(zeilen.zeile7.ToString(), "", True) & vbCrLf
                res = res & cryp.xyz(zeilen.zeile8.ToString(), "", True) & "</CN>" & vbCrLf
            Else
                res = res & zeilen.zeile1.ToString() & vbCrLf
                res = res & zeilen.zeile2.ToString() & vbCrLf
                res = res & zeilen.zeile3.ToString() & vbCrLf
                res = res & zeilen.zeile4.ToString() & vbCrLf
                res = res & zeilen.zeile5.ToString() & vbCrLf
                res = res & zeilen.zeile6.ToString() & vbCrLf
                res = res & zeilen.zeile7.ToString() & vbCrLf
                res = res & zeilen.zeile8.ToString() & vbCrLf
            End If

            Return res
        Catch ex As Exception
            ' The message shows Err's description and number together with the exception message.
            ' The caller only gets an empty string, so it must treat that value as a failure.
            MsgBox("Packe_Adresse_neu: " & Err.Description & Str(Err.Number) & vbCr & ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question)
            Return String.Empty
        End Try
    End Function
End Class
