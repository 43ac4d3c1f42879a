' Handles address maintenance: it rewrites GBK_ID/SAFE_ID entries in address notes for a fixed set
' of address numbers, collects representatives recursively from an address's Ver field, writes or
' deletes an address record with its dependent data, and abbreviates court names. zurückschreiben
' expects the caller to have opened the address file under llFileNr, built the text before the
' record in sfile and the text after it in sTemp2. It closes that handle itself before replacing
' the file. Several properties expose module-level flags, such as
' mbVertreterListeOhneWeitereVertreter, that change how these routines behave.
Imports Selvolio.Web.Application.Rmo
Imports System.Data.SqlClient
Imports Selvolio.Central.Global.Besonderheiten
Imports talrevik.central.global.definitions
Imports talrevik.central.global.kollisionspruefung
Imports Selvolio.Common.API
Imports Selvolio.Common.Contracts
Imports talrevik.central.compression
Imports talrevik.central.database.tier
Imports talrevik.central.routines
Imports talrevik.central.simpleadress.routines
Imports talrevik.central.trace.utility
Imports SELVOLIO.EBrief.ACHelper
Imports Selvolio.Common.Extensions
Imports talrevik.business.appakte
Imports talrevik.business.base
Imports talrevik.business.djdocclass
Imports talrevik.business.stammdaten.printing
Imports talrevik.central.user.interface.components
Imports System.Runtime.InteropServices

Partial Public Class AdressenClass

    ''' <summary>
    ''' Returns sAdressNotiz with its GBK_ID/SAFE_ID entries swapped, removed or left alone,
    ''' depending on sAdressNr and on today's date compared with the cutoff days passed to
    ''' DateSerial. Address numbers not listed below get the note back unchanged.
    ''' </summary>
    Friend Shared Function GBKIDOderSAFEIDVerwenden(sAdressNr As String, sAdressNotiz As String) As String
        Dim lSuchString1 As String = String.Empty
        Dim lSuchString2 As String = String.Empty
        Dim lCase As Integer
        Dim lPos As Integer
        Dim lPos1 As Integer

        ' Each listed address number sets its own search strings. Case 1 means the note may hold
        ' both a GBK_ID and a SAFE_ID entry, case 2 means only the SAFE_ID entry is handled, and 0
        ' leaves the note untouched.
        Select Case sAdressNr
            Case "90024" 'Kollege
                lSuchString2 = "SAFE_ID sp1-0000000000001-000000001"
                lCase = 2 'Kollege verwendet nur noch seine ID.Umwandeln oder löschen
            Case "90066" 'Kollege
                lSuchString2 = "SAFE_ID sp1-0000000000002-000000002"
                lCase = 2 'Kollege verwendet nur noch seine ID.Umwandeln oder löschen
            Case "90121" 'Kollege
                lSuchString2 = "SAFE_ID sp1-0000000000003-000000003"
                lCase = 2 'Kollege verwendet nur noch seine ID.Umwandeln oder löschen
            Case "90174" 'Kollege
                lSuchString2 = "SAFE_ID sp1-0000000000004-000000004"
                lCase = 2 'Kollege verwendet nur noch seine ID.Umwandeln oder löschen
            Case "90638" 'Kollege
                lSuchString1 = "GBK_ID 0001"
                lSuchString2 = "SAFE_ID sp1-0000000000005-000000005"
                lCase = 1
            Case "90703" 'Kollege
                lSuchString1 = "GBK_ID 0002"
                lSuchString2 = "SAFE_ID sp1-0000000000006-000000006"
                lCase = 1
            Case "90554" 'Kollege
                lSuchString1 = "GBK_ID 0003"
                lSuchString2 = "SAFE_ID sp1-0000000000007-000000007"
                lCase = 1
            Case "90538" 'Kollege
                lSuchString1 = "GBK_ID 0004"
                lSuchString2 = "SAFE_ID sp1-0000000000008-000000008"
                lCase = 1
            Case "90584" 'Kollege
                lSuchString1 = "GBK_ID 0005"
                lSuchString2 = "SAFE_ID sp1-0000000000009-000000009"
                lCase = 1
            Case Else
                lCase = 0
        End Select

        If lCase > 0 Then
            Select Case lCase
                Case 1
                    ' Both positions are 1-based and 0 when the text is absent. They are taken
                    ' before any replacement, so lPos and lPos1 still point at where the removed
                    ' text started.
                    lPos = InStr(1, sAdressNotiz, lSuchString1, vbTextCompare)
                    lPos1 = InStr(1, sAdressNotiz, lSuchString2, vbTextCompare)
                    If lPos > 0 Then
                        ' After the first cutoff day the GBK_ID entry is retired. If SAFE_ID is
                        ' already present, the GBK_ID text is deleted; otherwise it is replaced in
                        ' place by the SAFE_ID text.
                        If Date.Compare(Now.Date, DateSerial(2011, 12, 31)) > 0 Then
                            If lPos1 > 0 Then
                                sAdressNotiz = sAdressNotiz.Replace(lSuchString1, String.Empty)
                                ' After removal, the character at lPos is whatever followed the
                                ' deleted text. If that is a line break it is dropped too, so no
                                ' blank line remains. Example: for the note lSuchString1 & vbCrLf
                                ' & lSuchString2, lPos = 1, removal leaves vbCrLf at position 1,
                                ' and the result is just lSuchString2.
                                If Mid$(sAdressNotiz, lPos, 2) = vbCrLf Then
                                    sAdressNotiz = Left$(sAdressNotiz, lPos - 1) & Mid$(sAdressNotiz, lPos + 2)
                                End If
                            Else
                                sAdressNotiz = Replace(sAdressNotiz, lSuchString1, lSuchString2)
                            End If
                            lCase = 3
                        ElseIf Date.Compare(Now.Date, DateSerial(2012, 1, 1)) < 0 Then
                            If lPos1 > 0 Then
                                sAdressNotiz = sAdressNotiz.Replace(lSuchString2, String.Empty)
                                If Mid$(sAdressNotiz, lPos1, 2) = vbCrLf Then
                                    sAdressNotiz = Left$(sAdressNotiz, lPos1 - 1) & Mid$(sAdressNotiz, lPos1 + 2)
                                End If
                                lCase = 2
                            End If
                        End If
                    ElseIf lPos1 > 0 AndAlso Date.Compare(Now.Date, DateSerial(2012, 1, 1)) < 0 Then
                        sAdressNotiz = sAdressNotiz.Replace(lSuchString2, lSuchString1)
                        lCase = 4
                    End If
                Case 2
                    ' Case 2 addresses carry only a SAFE_ID. Before their own cutoff day that
                    ' entry is deleted, together with a line break directly after it. From that
                    ' day on the note is returned as is.
                    lPos1 = InStr(1, sAdressNotiz, lSuchString2, vbTextCompare)
                    If lPos1 > 0 Then
                        If Date.Compare(Now.Date, DateSerial(2012, 2, 1)) < 0 Then
                            sAdressNotiz = sAdressNotiz.Replace(lSuchString2, String.Empty)
                            If Mid$(sAdressNotiz, lPos1, 2) = vbCrLf Then
                                sAdressNotiz = Left$(sAdressNotiz, lPos1 - 1) & Mid$(sAdressNotiz, lPos1 + 2)
                            End If
                        End If
                    End If
            End Select
        End If

        Return sAdressNotiz

    End Function

    ''' <summary>
    ''' Walks the addresses listed in an address's Ver field and adds each one to colVertreter. It
    ''' recurses into every address that Addcls accepts, so representatives of representatives are
    ''' collected too. Returns True only when Ver began with 'A' and its list was processed; errors
    ''' are shown in a message box and leave the result False.
    ''' </summary>
    Private Function ADRListeAufbereiten(ByVal lAdrNr As Integer, ByRef colVertreter As colVertreterliste) As Boolean
        Dim adrtmp As Adresse

        adrtmp = New Adresse

        ADRListeAufbereiten = False

        Try
            Dim laAnstellungsverhaeltnis() As String
            Dim j As Integer
            Dim bAnstellungsverhaeltnis As Boolean
            Dim NewAdr As Integer

            If lAdrNr > 0 Then
                'adrtmp wird als Übergabeparameter gefüllt. Enthält AdrString von Daten
1200:
                ' The numeric labels are what Erl reports in the catch block's message. adrtmp is
                ' reused for every lookup in this call, so after the loop it holds the last
                ' address read.
                GetAdresse(lAdrNr, adrtmp, "", "", True, False)

                ' Val yields 0 for a missing or non-numeric Nr, which ends the walk at this
                ' address.
                If Val(adrtmp.Nr) > 0 Then
                    ' A leading 'A' in any case marks the rest of Ver as a comma-separated list of
                    ' address numbers, and the marker is stripped before splitting. Without the
                    ' marker nothing is added and the function returns False.
                    If UCase(Left(adrtmp.Ver, 1)) = "A" Then
                        adrtmp.Ver = Mid(adrtmp.Ver, 2)
                        bAnstellungsverhaeltnis = True
                    Else
                        bAnstellungsverhaeltnis = False
                    End If

                    If bAnstellungsverhaeltnis Then
                        laAnstellungsverhaeltnis = Split(adrtmp.Ver, ",")
2100:
                        If UBound(laAnstellungsverhaeltnis) > -1 Then
2200:
                            For j = 0 To UBound(laAnstellungsverhaeltnis)
                                ' Only the first listed address is passed to Addcls with the
                                ' employment flag set; every later entry gets False.
                                If j > 0 Then
                                    bAnstellungsverhaeltnis = False
                                End If

2400:
                                ' Empty entries are skipped rather than looked up, such as the
                                ' middle one in 'A12,,34' or the single entry left by a bare 'A'.
                                If laAnstellungsverhaeltnis(j).Length > 0 Then
2500:
                                    GetAdresse(laAnstellungsverhaeltnis(j), adrtmp, "", "", True, False)

                                    NewAdr = Val(adrtmp.Nr)

                                    If NewAdr > 0 Then
                                        ' Recursion continues only when Addcls returns an object,
                                        ' so whatever Addcls rejects ends that branch of the walk.
                                        If colVertreter.Addcls(adrtmp, bAnstellungsverhaeltnis, False) IsNot Nothing Then
                                            Call ADRListeAufbereiten(NewAdr, colVertreter)
                                        End If
                                    End If
                                End If

                                ' With AdressDLL_bVertretterlisteOhneWeitereVertretter set, only
                                ' the first entry of each list is followed, at every recursion
                                ' level.
                                If mbVertreterListeOhneWeitereVertreter Then
                                    Exit For
                                End If
                            Next
3000:
                            ADRListeAufbereiten = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Exceptions are not rethrown. The caller sees False, and the user gets the error
            ' number, description and last passed label via Err and Erl.
            MsgBox("Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl, vbSystemModal Or vbQuestion Or vbCritical, "Funktion: ADRListeAufbereiten")
        End Try
    End Function

    ''' <summary>
    ''' Trims svalue. An empty or whitespace-only value adds nothing; otherwise the value is
    ''' converted by RAToOem and appended after ', '.
    ''' </summary>
    Private Sub bildeNamstring_alt(ByVal svalue As String, ByVal sbisherigerString As String)
        'Baut erweiterten Namen aus Titel Adelsbez Namenszusatz
        svalue = svalue.Trim()
        If svalue.Length > 0 Then
            sbisherigerString = sbisherigerString & ", " & galvolin.common.ramain.RARuntime.Instance.RAToOem(svalue)
        End If
    End Sub

    ''' <summary>
    ''' Completes saving or deleting one address: it writes or removes the dependent data, then
    ''' writes the finished text back to the address file opened under llFileNr. On return, sfile
    ''' holds the complete file content and lAdrNr the address number taken from adr.Nr via Val.
    ''' </summary>
    Private Function zurückschreiben(ByVal adr As Adresse,
                                 ByRef sfile As String,
                                 ByVal adresselöschen As Boolean,
                                 ByVal bneueAdresse As Boolean,
                                 ByRef lAdrNr As Integer,
                                 ByRef chr_adredit As adredit,
                                 ByVal sPath As String,
                                 ByVal llFileNr As Integer,
                                 ByVal llFileLänge As Integer,
                                 ByVal lAlteAdrNr As Integer,
                                 ByVal AdrAlt As Adresse,
                                 ByVal chr_path As String,
                                 ByVal chr_dateiname As String,
                                 ByVal sTemp2 As String) As Boolean

        If adresselöschen = False Then

            With chr_adredit
                ' The eight edited address lines form the record itself. The delete path skips
                ' them, so the record disappears from the rewritten file.
                sfile = sfile & .zeile1 & vbNewLine
                sfile = sfile & .zeile2 & vbNewLine
                sfile = sfile & .zeile3 & vbNewLine
                sfile = sfile & .zeile4 & vbNewLine
                sfile = sfile & .zeile5 & vbNewLine
                sfile = sfile & .zeile6 & vbNewLine
                sfile = sfile & .zeile7 & vbNewLine
                sfile = sfile & .zeile8 & vbNewLine
            End With

            ' While mbNotarAdrSpeichern is set, contact persons and bank details are left alone
            ' entirely.
            If mbNotarAdrSpeichern = False Then
                ' A collection counts as changed if any single entry is. The collection flag is
                ' raised at the first changed entry found, which triggers the write below.
                If adr.colAnsprechpartner.bGeändert = False Then
                    For Each AnsPtmp As clsAnsprechpartner In adr.colAnsprechpartner
                        If AnsPtmp.bGeändert Then
                            adr.colAnsprechpartner.bGeändert = True

                            Exit For
                        End If
                    Next
                End If

                If adr.colBankverbindung.bGeändert = False Then
                    For Each BankTmp As clsBankverbindung In adr.colBankverbindung
                        If BankTmp.bGeändert Then
                            adr.colBankverbindung.bGeändert = True

                            Exit For
                        End If
                    Next
                End If

                lAdrNr = Val(adr.Nr)

                ' Contact persons are rewritten when something changed, or for a new address that
                ' already has some.
                If (adr.colAnsprechpartner.bGeändert Or (bneueAdresse And adr.colAnsprechpartner.Count > 0)) Then
                    If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.konvertierungsstand1) Then
                        ' When there is an earlier address number, the old contacts are removed
                        ' from the telephone list first. Each call passes the old phone numbers as
                        ' old values and empty new values. The mobile number and contact number
                        ' travel in module fields, and mlUpdateTelmanAnspNr is reset to 0 after
                        ' each call.
                        If lAlteAdrNr > 0 Then
                            IndexdateiAnsprechpartnerSchreiben(AdrAlt, True)

                            For Each Ansp As clsAnsprechpartner In AdrAlt.colAnsprechpartner
                                msUpDateTelManMobilalt = Ansp.sMobilTelefon() 'alte Nummer anzeigen, zum Versuch löschen des alten Eintrags aus Telefonliste
                                msUpDateTelManMobilneu = String.Empty
                                mlUpdateTelmanAnspNr = Ansp.lAnsprechpartnerNr

                                AdressDLL_UpDateTelman(lAlteAdrNr, Ansp.sTelefon1, Ansp.sTelefon2, String.Empty, String.Empty)

                                mlUpdateTelmanAnspNr = 0
                            Next
                        End If
                    End If

                    ' Writes the current contacts. Then, under the same conversion-state check, it
                    ' rebuilds the index and registers each contact's phone numbers as new values
                    ' with empty old ones.
                    Call AnsprechpartnerSchreiben(lAdrNr, adr.colAnsprechpartner, sPath, False)

                    If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.konvertierungsstand1) Then
                        IndexdateiAnsprechpartnerSchreiben(adr, False)

                        For Each Ansp As clsAnsprechpartner In adr.colAnsprechpartner
                            msUpDateTelManMobilalt = String.Empty
                            msUpDateTelManMobilneu = Ansp.sMobilTelefon()
                            mlUpdateTelmanAnspNr = Ansp.lAnsprechpartnerNr

                            AdressDLL_UpDateTelman(lAdrNr, String.Empty, String.Empty, Ansp.sTelefon1, Ansp.sTelefon2)

                            mlUpdateTelmanAnspNr = 0
                        Next
                    End If
                End If

                ' Bank details follow the same rule as contact persons: they are rewritten when
                ' changed, or when a new address has any.
                If (adr.colBankverbindung.bGeändert Or (bneueAdresse And adr.colBankverbindung.Count > 0)) Then
                    Call BankSchreiben(lAdrNr, adr.colBankverbindung, False)
                End If
            End If

            Call LogDatei("PutAdr " & adr.Nr & " Adressbezug schreiben", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)
            ' Each of the three following writes is logged as started and then as successful or
            ' failed. A failure is only logged and does not stop the save.
            If AdressbezugSchreiben(lAdrNr, adr.Ver, 1, sPath, False) Then
                Call LogDatei("PutAdr " & adr.Nr & " Adressbezug schreiben", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
            Else
                Call LogDatei("PutAdr " & adr.Nr & " Adressbezug schreiben", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
            End If

            Call LogDatei("PutAdr " & adr.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
            If GMAPasswortSchreiben(lAdrNr, adr, sPath, False) Then
                Call LogDatei("PutAdr " & adr.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)
            Else
                Call LogDatei("PutAdr " & adr.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Fehler, Nothing)
            End If

            Call LogDatei("PutAdr " & adr.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
            If AppAkteDatenSchreiben(lAdrNr, adr, sPath, False) Then
                Call LogDatei("PutAdr " & adr.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)
            Else
                Call LogDatei("PutAdr " & adr.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Fehler, Nothing)
            End If
        Else
            'Kollisionsprüfung
            If galvolin.common.ramain.RARuntime.Instance.RAbKolliServerAktiv Then
                ' When the collision server is active, the address is also removed there through a
                ' late-bound COM object; if CreateObject yields Nothing, that step is skipped.
                Dim oKollisionsInfo As Object
                oKollisionsInfo = CreateObject("KolliPrüfung.clsKollisionsInfo")
                If Not oKollisionsInfo Is Nothing Then
                    Call oKollisionsInfo.AdressePhysikalischLoeschen(Val(adr.Nr))
                    oKollisionsInfo = Nothing
                End If
            End If

            lAdrNr = Val(adr.Nr)

            ' Deleting mirrors saving: contacts, their index entries and bank details are removed
            ' unless mbNotarAdrSpeichern is set. Each step is logged and never stops the deletion
            ' on failure.
            If mbNotarAdrSpeichern = False Then
                Call LogDatei("PutAdresse Nr." & adr.Nr & " Ansprechpartner", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Gestartet, Nothing)
                If AnsprechpartnerLöschen(lAdrNr, sPath) Then
                    Call LogDatei("PutAdresse Nr." & adr.Nr & " Ansprechpartner", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Erfolgreich, Nothing)
                Else
                    Call LogDatei("PutAdresse Nr." & adr.Nr & " Ansprechpartner", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Fehler, Nothing)
                End If

                If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.konvertierungsstand1) Then
                    IndexdateiAnsprechpartnerSchreiben(adr, True)
                End If

                Call LogDatei("PutAdresse Nr." & adr.Nr & " Bankverbindungen", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Gestartet, Nothing)
                If BankLöschen(lAdrNr) Then
                    Call LogDatei("PutAdresse Nr." & adr.Nr & " Bankverbindungen", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Erfolgreich, Nothing)
                Else
                    Call LogDatei("PutAdresse Nr." & adr.Nr & " Bankverbindungen", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Fehler, Nothing)
                End If


            End If

            Call LogDatei("PutAdr " & adr.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Gestartet, Nothing)
            ' The password and AppAkte writers receive True here, the flag that the save path
            ' passes as False.
            If GMAPasswortSchreiben(lAdrNr, adr, sPath, True) Then
                Call LogDatei("PutAdr " & adr.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Erfolgreich, Nothing)
            Else
                Call LogDatei("PutAdr " & adr.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Fehler, Nothing)
            End If

            Call LogDatei("PutAdr " & adr.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Gestartet, Nothing)
            If AppAkteDatenSchreiben(lAdrNr, adr, sPath, True) Then
                Call LogDatei("PutAdr " & adr.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Erfolgreich, Nothing)
            Else
                Call LogDatei("PutAdr " & adr.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Fehler, Nothing)
            End If

            ' Finally, the address's entries are removed from the telephone list.
            Call AdressDLL_LöscheAdrAusTelman(lAdrNr)
        End If

        ' sTemp2 is appended in both paths, so the text that followed the record in the file is
        ' kept.
        sfile = sfile & sTemp2
        If adresselöschen = True Then
            lösche_nam_eintrag(adr)
        End If

        ' When deleting, or when the new content is shorter than the original length llFileLänge,
        ' the text goes to a .tmp file first; the handle is closed, the original deleted and the
        ' .tmp renamed over it. Otherwise the handle is closed and the file overwritten directly.
        ' In both paths the handle is closed before the original is touched, and the text is
        ' written in the system default encoding.
        If adresselöschen = True Or Len(sfile) < llFileLänge Then
            FileIO.FileSystem.WriteAllText(chr_path & chr_dateiname & ".tmp", sfile, False, System.Text.Encoding.Default) 'Neue Akte auf TMP
            FileSystem.FileClose(llFileNr)
            FileSystem.Kill(chr_path & chr_dateiname)
            FileSystem.Rename(chr_path & chr_dateiname & ".tmp", chr_path & chr_dateiname) 'TMP in DAT
        Else
            FileSystem.FileClose(llFileNr)
            FileIO.FileSystem.WriteAllText(chr_path & chr_dateiname, sfile, False, System.Text.Encoding.Default) 'Neue Akte direkt in die Datei schreiben
        End If

        ' Logs the overall outcome as new, deleted or changed. This is reached only if no step
        ' above threw.
        If bneueAdresse = True Then
            Call LogDatei("PutAdresse Nr." & adr.Nr,
                          LogDateien.AdressenDLL,
                          AktionLog.Neuanlegen,
                          StatusLog.Erfolgreich,
                          Nothing)
        ElseIf bneueAdresse = False Then
            If adresselöschen = True Then
                Call LogDatei("PutAdresse Nr." & adr.Nr,
                              LogDateien.AdressenDLL,
                              AktionLog.Löschen,
                              StatusLog.Erfolgreich,
                              Nothing)
            Else
                Call LogDatei("PutAdresse Nr." & adr.Nr,
                              LogDateien.AdressenDLL,
                              AktionLog.Ändern,
                              StatusLog.Erfolgreich,
                              Nothing)
            End If
        End If

    End Function

    ''' <summary>
    ''' Abbreviates the first matching court type found in Name: 'Amtsgericht Köln' becomes 'AG
    ''' Köln', and 'Kammergericht Berlin' becomes 'KG Berlin'. Matching is case-sensitive, so
    ''' 'Bundesarbeitsgericht' does not satisfy the 'Arbeitsgericht' test. Only one court type is
    ''' replaced per call, and unknown names come back unchanged.
    ''' </summary>
    Private Function ChangeGerichtsname(Name As String) As String
        If Name.Contains("Amtsgericht") Then               '1. Amtsgericht 
            ChangeGerichtsname = Name.Replace("Amtsgericht", "AG")
        ElseIf Name.Contains("Landgericht") Then           '2. Landgericht
            ChangeGerichtsname = Name.Replace("Landgericht", "LG")
        ElseIf Name.Contains("Oberlandesgericht Bayern") Then '6.Bayerisches Oberstes Landesgericht
            ChangeGerichtsname = Name.Replace("Oberlandesgericht Bayern", "BayObLG")
        ElseIf Name.Contains("Oberlandesgericht") Then     '3. Oberlandesgerichte
            ChangeGerichtsname = Name.Replace("Oberlandesgericht", "OLG")
        ElseIf Name.Contains("Kammergericht Berlin") Then  '3-2.Kammergerichte Berlin
            ChangeGerichtsname = Name.Replace("Kammergericht", "KG")
        ElseIf Name.Contains("Arbeitsgericht") Then        '4. Arbeitsgericht
            ChangeGerichtsname = Name.Replace("Arbeitsgericht", "ArbG")
        ElseIf Name.Contains("Bundesarbeitsgericht") Then   '4.Bundesarbeitsgericht
            ChangeGerichtsname = Name.Replace("Bundesarbeitsgericht", "BAG")
        ElseIf Name.Contains("Landesarbeitsgericht") Then   '4.Landesarbeitsgericht 
            ChangeGerichtsname = Name.Replace("Landesarbeitsgericht", "LAG")
        ElseIf Name.Contains("Familiengericht") Then       '5. Familiengericht
            ChangeGerichtsname = Name.Replace("Familiengericht", "FamG")
        ElseIf Name.Contains("Bundesgerichtshof") Then     '5-2.BGH
            ChangeGerichtsname = Name.Replace("Bundesgerichtshof", "BGH")
        ElseIf Name.Contains("Bundessozialgericht") Then     '7. Bundessozialgericht
            ChangeGerichtsname = Name.Replace("Bundessozialgericht", "BSG")
        ElseIf Name.Contains("Landessozialgericht") Then     '7.Landessozialgericht
            ChangeGerichtsname = Name.Replace("Landessozialgericht", "LSG")
        ElseIf Name.Contains("Sozialgericht") Then           '7.Sozialgericht
            ChangeGerichtsname = Name.Replace("Sozialgericht", "SG")
        ElseIf Name.Contains("Bundesfinanzhof") Then        '8.Bundesfinanzhof
            ChangeGerichtsname = Name.Replace("Bundesfinanzhof", "BFH")
        ElseIf Name.Contains("Finanzgericht") Then           '8.Landesfinanzgerichte
            ChangeGerichtsname = Name.Replace("Finanzgericht", "FG")
        ElseIf Name.Contains("Bundesverwaltungsgericht") Then       '9.Bundesverwaltungsgericht
            ChangeGerichtsname = Name.Replace("Bundesverwaltungsgericht", "BVerwG")
        ElseIf Name.Contains("Verwaltungsgerichtshof") Then   '9.Verwaltungsgerichtshof
            ChangeGerichtsname = Name.Replace("Verwaltungsgerichtshof", "VGH")
        ElseIf Name.Contains("Verwaltungsgericht") Then     '9.Verwaltungsgericht
            ChangeGerichtsname = Name.Replace("Verwaltungsgericht", "VG")
        ElseIf Name.Contains("Oberverwaltungsgericht") Then   '9.Oberverwaltungsgericht
            ChangeGerichtsname = Name.Replace("Oberverwaltungsgericht", "OVG")
        ElseIf Name.Contains("Bundesverfassungsgericht") Then '10.Bundesverfassungsgericht
            ChangeGerichtsname = Name.Replace("Bundesverfassungsgericht", "BVerfG")
        ElseIf Name.Contains("Landesverfassungsgericht") Then  '10.Landesverfassungsgericht
            ChangeGerichtsname = Name.Replace("Landesverfassungsgericht", "LVerfG")
        ElseIf Name.Contains("Staatsgerichtshof") Then       '10.Staatsgerichtshof
            ChangeGerichtsname = Name.Replace("Staatsgerichtshof", "StGH")
        ElseIf Name.Contains("Verfassungsgerichtshof") Then '10.Verfassungsgerichtshof
            ChangeGerichtsname = Name.Replace("Verfassungsgerichtshof", "VerfG")
        ElseIf Name.Contains("Gemeinsamer Senat der obersten Gerichtshöfe des Bundes") Then '11.Gemeinsamer Senat der obersten Gerichtshöfe des Bundes
            ChangeGerichtsname = Name.Replace("Gemeinsamer Senat der obersten Gerichtshöfe des Bundes", "GmSOBG")
        ElseIf Name.Contains("Bundespatentgericht") Then    '12.Bundespatentgericht
            ChangeGerichtsname = Name.Replace("Bundespatentgericht", "BPatG")
        ElseIf Name.Contains("Europäischer Gerichtshof für Menschenrechte") Then
            ChangeGerichtsname = Name.Replace("Europäischer Gerichtshof für Menschenrechte", "EGMR")
        ElseIf Name.Contains("Europäischer Gerichtshof") Then '13.EuGH
            ChangeGerichtsname = Name.Replace("Europäischer Gerichtshof", "EuGH")
        ElseIf Name.Contains("Gericht erster Instanz der Europäischen Gemeinschaften") Then
            ChangeGerichtsname = Name.Replace("Gericht erster Instanz der Europäischen Gemeinschaften", "EuG")
        ElseIf Name.Contains("Internationaler Gerichtshof") Then '14.IGH
            ChangeGerichtsname = Name.Replace("Internationaler Gerichtshof", "IGH")
        ElseIf Name.Contains("Internationaler Strafgerichtshof") Then '15.IStGH
            ChangeGerichtsname = Name.Replace("Internationaler Strafgerichtshof", "IStGH")
        Else
            ChangeGerichtsname = Name
        End If

    End Function


    ''' <summary>
    ''' Stores the flag in mbAdresseLöschenAuchMitVerknüpfung; there is no getter.
    ''' </summary>
    Public WriteOnly Property AdressDLL_AdresseLöschenAuchMitVerknüpfung As Boolean
        Set(value As Boolean)
            mbAdresseLöschenAuchMitVerknüpfung = value
        End Set
    End Property
    Public WriteOnly Property bAbbruch As Boolean
        Set(value As Boolean)
        End Set
    End Property
    Public Property notarprgflag As Boolean
        Set(value As Boolean)
            mnotarprgflag = value
        End Set
        Get
            Return mnotarprgflag
        End Get
    End Property
    ''' <summary>
    ''' Write-only; the value is kept in mlArt.
    ''' </summary>
    Public WriteOnly Property PostfachAnzeigeArt As Integer
        Set(value As Integer)
            mlArt = value
        End Set
    End Property
    ''' <summary>
    ''' Returns mlPostfachOderStraße, which this property never sets itself.
    ''' </summary>
    Public ReadOnly Property PostfachOderStraße As Integer
        Get
            Return mlPostfachOderStraße
        End Get
    End Property
    Public Property rufnameflag As Boolean
        Set(value As Boolean)
            mrufnameflag = value
        End Set
        Get
            Return mrufnameflag
        End Get
    End Property
    Public Property sAdresszeile1Merker As String
        Set(value As String)
            msAdresszeile1Merker = value
        End Set
        Get
            Return msAdresszeile1Merker
        End Get
    End Property
    Public Property bLesenSQLAdressenAbschalten As Boolean
        Set(value As Boolean)
            ' currentValue is True when the new value equals the stored one. In that case the Lazy
            ' mass reader is replaced, so the next access builds a new one through
            ' CreateAdressenMassenLeser.
            Dim currentValue As Boolean = mbLesenSQLAdressenAbschalten = value

            mbLesenSQLAdressenAbschalten = value

            If currentValue Then
                _adressenMassenLeser = New Lazy(Of IAdressenMassenLeser)(AddressOf CreateAdressenMassenLeser)
            End If

        End Set
        Get
            Return mbLesenSQLAdressenAbschalten
        End Get
    End Property
    Public Property bAdresseVerschluesselnAbschalten As Boolean
        Get
            Return mbAdresseVerschluesselnAbschalten
        End Get
        Set(value As Boolean)
            mbAdresseVerschluesselnAbschalten = value
        End Set
    End Property
    Public Property AdressDLL_bNotaradresseLesen As Boolean
        Set(value As Boolean)
            mbNotaradresseLesen = value
        End Set
        Get
            Return mbNotaradresseLesen
        End Get
    End Property
    ''' <summary>
    ''' Backed by mbAkaAdelUndNachnameVor rather than a field named after the property.
    ''' </summary>
    Public Property GetrennteAusgabedesNamens As Boolean
        Set(value As Boolean)
            mbAkaAdelUndNachnameVor = value
        End Set
        Get
            Return mbAkaAdelUndNachnameVor
        End Get
    End Property
    Public Property gbAdelUndAkademisch As Boolean
        Set(value As Boolean)
            mbAdelUndAkademisch = value
        End Set
        Get
            Return mbAdelUndAkademisch
        End Get
    End Property
    ''' <summary>
    ''' Read by ADRListeAufbereiten, where True limits each representative list to its first entry.
    ''' </summary>
    Public Property AdressDLL_bVertretterlisteOhneWeitereVertretter As Boolean
        Set(value As Boolean)
            mbVertreterListeOhneWeitereVertreter = value
        End Set
        Get
            Dim b As Boolean
            b = mbVertreterListeOhneWeitereVertreter
            Return b
        End Get
    End Property
    Friend Property AdressDLL_bNamenslistenSchnellschreiben As Boolean
        Set(value As Boolean)
            mbNamenslistenSchnellschreiben = value
        End Set
        Get
            Return mbNamenslistenSchnellschreiben
        End Get
    End Property
    ''' <summary>
    ''' The path is kept in msNamenslistenPath exactly as given; nothing here checks or normalizes
    ''' it.
    ''' </summary>
    Friend Property AdressDLL_sNamenslistenPath As String
        Set(value As String)
            msNamenslistenPath = value
        End Set
        Get
            Return msNamenslistenPath
        End Get
    End Property

End Class
