Option Explicit On
Option Strict Off
Imports rm.Net.Application
Imports galvolin.common.ramain
Imports galvolin.common.ramain.RARuntime
Imports galvolin.common.espAdresse


Imports System.Drawing
Imports Selvolio.AddIn.Extensions
Imports galvolin.common
Imports galvolin.common.cClass
Imports rm.VertrauensstellungenDatenhaltung
Imports adressdb = rm.VertrauensstellungenDatenhaltung.adressdb
Imports Selvolio.Adressen.Shared


Partial Public Class AdressenClass

#Region "Member variables"

#End Region


    'die eigentliche Druck-Routine  
    'Hier wird die eigentliche Formatierung 
    Public Sub packe_nam(ByRef ADR As Adresse, ByRef chr_namstring As String)
        ' Any runtime error shows a message box, and Resume Next carries on with the following
        ' statement. A failing step therefore leaves its part out of chr_namstring, while the rest
        ' of the line is still built.
        On Error GoTo FehlerHandler

        Dim Ret As String = String.Empty
        Dim NAMZUSATZ As String = String.Empty
        Dim lwoher As String = String.Empty
        Dim Ltemp As String = String.Empty
        Dim Lstr As String = String.Empty
        Dim i As Integer
        Dim LSORT As String = String.Empty
        Dim lpos As Integer
        Dim HAUPT As String = String.Empty
        Dim sepa_zeichen As String = String.Empty
        Dim Notiz As String = String.Empty
        Dim Vertrauensstellung As String = String.Empty

        Dim nrString As String = String.Empty
        Dim Ort As String = String.Empty
        Dim lstrasse As String = String.Empty

        nrString = ADR.Nr.Trim

        'MailXML Version 0.01
        If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<>false ist mailxml
            ' When RADat(260) does not contain "AOCX", the number is written as it is and closed
            ' by "|". Otherwise it is right-aligned to five characters, e.g. "42" becomes "   42".
            chr_namstring = nrString + "|"
        Else
            i = Val(nrString)   '1. Adreßnummer ausdrucken mit 5 Ziffer rechtsbündig auffüllen, bei Leerzeichen
            ' Numbers above 99999 do not fit into five places, so they are written as "X" followed
            ' by the result of RAMakeStringFromLong.
            If i > 99999 Then
                nrString = "X" + global.galvolin.common.ramain.RARuntime.Instance.RAMakeStringFromLong(i)   'numerische Adresse
            End If
            chr_namstring = Space(5 - Len(nrString)) + nrString
            'MailXML Version 0.02
        End If

        lwoher = global.galvolin.common.ramain.RARuntime.Instance.RADat(111)

        If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<>false ist mailxml
            Ort = ADR.Ort.Trim   'Ort und Straße anpassen 
            lstrasse = ADR.Stra.Trim
            'MailXML Version 0.38 / Overlay 1800 per XML

        Else

            ' Only in AOCX mode are city and street converted with RAToOem here. The other mode
            ' converts the name further down instead.
            Ort = global.galvolin.common.ramain.RARuntime.Instance.RAToOem(ADR.Ort.Trim)   'Ort und Straße anpassen 
            lstrasse = global.galvolin.common.ramain.RARuntime.Instance.RAToOem(ADR.Stra.Trim)
            'MailXML Version 0.02
        End If
        Ltemp = ADR.PLZ.Trim

        ' RADat(111) picks the source of the sort key: "O" (or AOCX mode) means city, "S" means
        ' street, and anything else means postal code. "O" is checked first, so it wins when both
        ' letters are present.
        If InStr(lwoher, "O") > 0 Or InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") <> 0 Then
            If Len(Ort) > 0 Then
                If UCase(Ort) Like "*[A-Z]-*[0-9]" Then 'für GrZ 75/5,9,25/4,0,....,100/
                    lpos = 2
                End If

                ' A five-digit code with a letter prefix, like "A-12345 Magdeburg", overrides lpos
                ' 2. Everything up to the first space is dropped, leaving "Magdeburg".
                If UCase(Ort) Like "*[A-Z]-[0-9][0-9][0-9][0-9][0-9] *" Or
                            UCase(Ort) Like "*[A-Z] [0-9][0-9][0-9][0-9][0-9] *" Then     'A-12345 Magdeburg oder K 12345 Berlin
                    lpos = 1
                    If InStr(Ort, " ") > 0 Then Ort = Mid(Ort, InStr(Ort, " ")).Trim
                End If
                If UCase(Ort) Like "[0-9][0-9][0-9][0-9][0-9] *" Then
                    lpos = 1
                    If InStr(Ort, " ") > 0 Then Ort = Mid(Ort, InStr(Ort, " ")).Trim
                End If

                If lpos = 1 Then
                    ' Val reads only the leading digits, so "100 Berlin" gives 100. The key is
                    ' then the first five characters after the space, "Berli", padded with spaces
                    ' when shorter.
                    If Val(Ort) > 0 Then
                        ' The commas inside the brackets are literal members of the character
                        ' list, not separators.
                        If Ort Like "*[a-z,ü,ö,ä,ß,(,)]" Then       'taucht in der Ortsangabe ein Zahl UND Stadtname auf?
                            If InStr(Ort, " ") > 0 Then
                                Lstr = Mid(Ort, InStr(Ort, " ")).Trim
                            Else
                                Lstr = Ort.Trim
                            End If
                            If Len(Lstr) > 5 Then
                                LSORT = Left(Lstr, 5)
                            Else
                                LSORT = Lstr + Space(5 - Len(Lstr))
                            End If
                        Else
                            LSORT = String.Empty
                        End If
                    ElseIf InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<>false ist mailxml LSORT Feld 31 für AOCX über XML immer übergeben
                        If Len(Ort) < 5 Then
                            LSORT = Left(Ort, 5) + Space(5 - Len(Ort))
                        Else
                            LSORT = Left(Ort, 5)
                        End If
                    End If

                ElseIf lpos = 2 Then 'für GrZ 75/5,9,25/4,0,....,100/
                    If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<>false ist mailxml LSORT Feld 31 für AOCX über XML immer übergeben
                        LSORT = Mid(Ort, 1, 5)
                    End If


                Else
                    LSORT = String.Empty
                End If
            End If

        ElseIf InStr(lwoher, "S") > 0 Then
            'LSORT=Strasse
            If Len(lstrasse) > 5 Then
                LSORT = Left(lstrasse, 5)
            Else
                LSORT = lstrasse + Space(5 - Len(lstrasse))
            End If

        Else            'PLZ oder Ort?
            If Len(Ltemp) > 0 Then
                ' Postal codes are zero-padded, e.g. "1067" gives "01067". Larger numbers keep
                ' only their first five digits, e.g. 123456 gives "12345". A code starting with
                ' letters has Val 0 and falls through to the city.
                If Val(Ltemp) > 0 And Val(Ltemp) < 100000 Then   'Postleitzahl vorhanden? 
                    LSORT = Format(Val(Ltemp), "00000")

                ElseIf Val(Ltemp) > 99999 Then      'füllende 0 für große Nummern ermöglichen
                    LSORT = Left(Val(Ltemp), 5)
                ElseIf Val(Ort) > 0 And Val(Ort) < 100000 Then       'Ort: Sollte sowas wie 100 Berlin im Feld stehen
                    ' A number in the city field is right-aligned instead of zero-padded, e.g.
                    ' "100 Berlin" gives "  100".
                    LSORT = Space(5 - Len(CStr(Val(Ort)))) & Val(Ort)

                ElseIf Val(Ort) > 99999 Then      'füllende 0 für große Nummern ermöglichen
                    LSORT = Left(Val(Ort), 5)
                Else
                    LSORT = Space(5)
                End If
            End If

        End If

        If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<> false ist mailxml Sorier dann im AOCX per XML

            'falls LSORT keine Leerstelbe ist: Feld nicht füllen!
            If Len(LSORT) = 0 Then
                ' In this mode the sort column is five characters wide, and Chr(&HFA) then closes
                ' it.
                LSORT = Space(5)
            End If

            chr_namstring = chr_namstring + LSORT +
                  Chr(&HFA) 'Sortierspalte trennen

            If Len(ADR.Sel) = 0 Then       'wenn dieses Feld gleich 0 oder Blank ist, oder der Anker weitere B-'s beinhaltet
                ' This writes back into the caller's record, so an empty selection stays " "
                ' afterwards.
                ADR.Sel = " "
            End If
            LSORT = ADR.Sel 'Such-Begriff
            LSORT = global.galvolin.common.ramain.RARuntime.Instance.RAToOem(LSORT)
            chr_namstring = chr_namstring + (LSORT + " ")
        End If   '<> false ist mailxml Sorter dann im AOCX per XML

        ' ----------------------------------------------------------------------------------------
        ' **** Packen Name ****
        ' ----------------------------------------------------------------------------------------
        '*** Namenszusatz herausnehmen - KEIN NAME mehr ohne Zusatz ***
        Ltemp = ADR.Nam

        HAUPT = namenszusatz(Ltemp, NAMZUSATZ, 0)

        If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<> false ist mailxml
            HAUPT = RARuntime.Instance.RAToOem(HAUPT)
        End If

        If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") <> 0 Then    'ist AOCX
            'może bydź, że w parametrze name ktoś już robił podstawienie
            'i name jest zbyt długi na Brief
            'np
            'Gutachterausschuss für Grundstückswerte der Stadt Berlin, als höhere Verwaltungsbehörde für das Stadtgebiet von Berlin in den Grenzen vom 1. April 1946 einschließlich der zwischen den Ländern Brandenburg und Berlin durch Staatsvertrag festgelegten Gebietsaustauschflächen und Berlin-Heiligensee
            HAUPT = Replace(HAUPT, "Gutachterausschuss für Grundstückswerte", "GfG") 'in einem Brief Namen NAM abkürzen, wenn er zu lang ist
            HAUPT = Replace(HAUPT, "Grundbuchamt", "GBA")
        Else
            ' The search text is lowercased and OEM-converted to match HAUPT after its conversion
            ' above. Replace compares case-sensitively, so only that spelling is shortened.
            HAUPT = Replace(HAUPT, global.galvolin.common.ramain.RARuntime.Instance.RAToOem(LCase("Gutachterausschuss für Grundstückswerte")), "GfG") 'in einem Brief Namen NAM abkürzen, wenn er zu lang ist
            HAUPT = Replace(HAUPT, "grundbuchamt", "GBA")
        End If


        ' The search leaves out the first letter. Left keeps that letter and Mid skips the ten
        ' characters of "mtsgericht", so "Amtsgericht Mitte" becomes "A", the marker and " Mitte".
        ' Only the first match is shortened, and only for one of the three names.
        i = InStr(HAUPT, "mtsgericht")

        If (i > 0) Then       '(bereinigt) Gefunden!
            If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") <> 0 Then    'ist AOCX
                '´ wurde "a" mit dem accent aigu ersetzt ((á)(Chr(140) Breitschrift)( Chr(251) Ausdruck))
                sepa_zeichen = "¹"
            Else
                sepa_zeichen = Chr(251)
            End If
            HAUPT = Left(HAUPT, i - 1) + sepa_zeichen + Mid(HAUPT, i + 10)

        Else
            i = InStr(HAUPT, "andgericht")

            If (i > 0) Then       '(bereinigt) Gefunden!
                If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") <> 0 Then    'ist AOCX
                    '³ wurde "â" mit dem accent circ ersetzt  (â) Chr(147) Breitschrift) Chr(252) Ausdruck
                    sepa_zeichen = "³"
                Else
                    sepa_zeichen = Chr(252)
                End If
                HAUPT = Left(HAUPT, i - 1) + sepa_zeichen + Mid(HAUPT, i + 10)

            Else
                i = InStr(HAUPT, "inanzamt")

                If (i > 0) Then       '(bereinigt) Gefunden!
                    If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") <> 0 Then    'ist AOCX
                        '2  wurde "â" mit dem  accent circ ersetzt (â)  (Chr(143) Breitschrift) Chr(253) Ausdruck)
                        sepa_zeichen = "²"
                    Else
                        sepa_zeichen = Chr(253)
                    End If
                    ' "inanzamt" has eight characters, hence i + 8.
                    HAUPT = Left(HAUPT, i - 1) + sepa_zeichen + Mid(HAUPT, i + 8)
                End If

            End If

        End If

        ' In AOCX mode the nobility particle is added further down instead, in its own position.
        If Len(ADR.sAdelsprädikat) > 0 And
                            InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then  ' <>0 then ist AOCX   'zw. Name,Vorname NICHT einfügen

            chr_namstring = chr_namstring +
                              HAUPT + " " + RARuntime.Instance.RAToOem(LCase(ADR.sAdelsprädikat)).Trim
        Else
            chr_namstring = chr_namstring +
                HAUPT

        End If


        If InStr(global.galvolin.common.ramain.RARuntime.Instance.RADat(260), "AOCX") = 0 Then    '<> false ist mailxml Falls Vorname zusammen mit dem Nachname, separiert durch Verbindung

            bildeNamstring_alt(ADR.Vor, chr_namstring)

            If Len(ADR.sAkademischerTitel) > 0 Then   'zw. Name,Vorname NICHT einfügen

                chr_namstring = chr_namstring + " " + global.galvolin.common.ramain.RARuntime.Instance.RAToOem(LCase(ADR.sAkademischerTitel)).Trim
            End If

            bildeNamstring_alt(ADR.Zus, chr_namstring)
            bildeNamstring_alt(ADR.Tel, chr_namstring)
            bildeNamstring_alt(ADR.fax, chr_namstring)
            bildeNamstring_alt(ADR.Tel_2, chr_namstring)
            bildeNamstring_alt(ADR.sMobilTelefon, chr_namstring)
            bildeNamstring_alt(ADR.GDat, chr_namstring)

        Else    'AOCX verarbeitung und XML
            chr_namstring = chr_namstring +
                       RTrim(" " + ADR.sAdelsprädikat)
            chr_namstring = chr_namstring + "|" 'für XML und Verbund mit dem Anzeigenmanager Feld mit V-vorname 
            chr_namstring = chr_namstring +
                      ADR.Vor.Trim +
                         RTrim(" " + Trim(ADR.sAkademischerTitel))

            'PLZ, ort, straße, zus., tel-1, fax, tel-2, mail, selektion 3
            chr_namstring = chr_namstring + "|" + Ltemp + "|" + Ort + "|" + lstrasse + "|" + ADR.Sel + "|" + ADR.Zus + "|" + ADR.Tel + "|" + ADR.fax + "|" + ADR.Tel_2 + "|" + ADR.MAIL + "|" + ADR.GDat + "|" + ADR.sMobilTelefon

        End If

        ' ----------------------------------------------------------------------------------------
        '*** GERICHTSKENNZAHL ***
        Notiz = ADR.Notiz
        i = InStr(Notiz, "Gerichtskennzahl: ")
        If (i > 0) Then       'soll der Rest von GZ weg?
            RARuntime.Instance.RASplitABC(Notiz, Ret, vbNewLine)
            ' "Gerichtskennzahl: " is 18 characters long, so only what follows it is kept, e.g.
            ' "Gerichtskennzahl: 1234" gives "1234".
            Notiz = Mid(Notiz, i + 18).Trim    'alles nach "Gerichtskennzahl"
        Else
            Notiz = String.Empty
        End If

        If Len(Notiz) > 0 Then
            ' This field is added only when a code exists, so the number of "|" fields varies
            ' between records.
            chr_namstring = chr_namstring + "|" + Notiz
        End If


        ' ----------------------------------------------------------------------------------------
        '*** Vertrauensstellung ***

        Vertrauensstellung = ADR.Ver
        If Len(Vertrauensstellung) > 0 Then

            'im Namensstring "stlg.:"  entfernen, um gleiche Adressen/Sortierungen  zu erkennen
            If Left(Vertrauensstellung, 1) = "A" Then
                ' A leading "A" is removed before the value is used for the lookup.
                Vertrauensstellung = Mid(Vertrauensstellung, 2)
            End If

            If InStr(Vertrauensstellung, ",") > 0 Then
                'Mehrere Adressen stehen schon in Stellung unter Abkürzung 63 'oder mail@gmx,de

                chr_namstring = chr_namstring + "..."

            Else        'Nur eine Adresse bisher


                'Namensstring setzen


                Dim iholbst As Boolean = mbKeineAustausch

                ' Both flags are cleared only for the lookup and restored afterwards. Because
                ' errors resume with the next statement, the restore still runs when GetAdresse
                ' fails.
                If mbKeineAustausch = True Then mbKeineAustausch = False 'false setzen, damit in getadresse getauscht wird
                Dim iHolAkaAdelUndNamVor As Boolean = mbAkaAdelUndNachnameVor
                If mbAkaAdelUndNachnameVor = True Then mbAkaAdelUndNachnameVor = False 'False setzen damit liefervorname Akademischer Titel einfügt

                Dim adrAustausch As New Adresse

                GetAdresse(Vertrauensstellung, adrAustausch, "", "", True, False)
                ' When the lookup returns no number, nothing is appended for the trusted address.
                If Len(adrAustausch.Nr) > 0 Then
                    chr_namstring = chr_namstring + adrAustausch.Nr + " " + adrAustausch.Vor_Nachname
                End If

                If iholbst = True Then mbKeineAustausch = True
                If iHolAkaAdelUndNamVor = True Then mbAkaAdelUndNachnameVor = True

            End If
        End If
        ' This separator is always written, so the contact person field keeps its place even
        ' without a trusted address.
        chr_namstring = chr_namstring + "|"
        'Ansprechpartner

        If ADR.colAnsprechpartner.Count > 0 Then

            ' With several contact persons only "..." is written. A single entry that is Nothing
            ' leaves the field empty.
            If ADR.colAnsprechpartner.Count > 1 Then


                chr_namstring = chr_namstring + "..."

            Else


                Dim AnsprechKlasse As clsAnsprechpartner = ADR.colAnsprechpartner.Item(0)

                If AnsprechKlasse IsNot Nothing Then

                    chr_namstring = chr_namstring + AnsprechKlasse.sAnsprechpartner
                End If


            End If
        End If

        chr_namstring = chr_namstring + "|"

        'Selektion 2
        chr_namstring = chr_namstring + Trim(ADR.Selektion2)
        chr_namstring = chr_namstring + "|"

        'Selection3
        chr_namstring = chr_namstring + Trim(ADR.sKennzeichen3)

        ' Leaves the method before the error handler.
        Return

FehlerHandler:
        RARuntime.Instance.RAMsgBoxEx("Packe_Name:" & ErrorToString() & " Zeile:" & Erl() & " Adressnummer:" & ADR.Nr & " LSORT:" & Ort, MsgBoxStyle.Critical, "", "", 0)

        Resume Next

    End Sub

End Class
