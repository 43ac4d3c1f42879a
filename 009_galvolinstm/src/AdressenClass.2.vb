' Searches, reads and maintains addresses. A surname search string is broken into last name, first
' name and name suffix, then handed either to the MSSQL access object or to the older
' SucheNachNamen routine, depending on the conversion state. Single addresses are read the same
' way through GetAdresseNeu. Phone changes are written into a shared fixed-width text file named
' 32telman.dat, which is locked while it is read, rewritten and saved. Before
' AdressDLL_UpDateTelman is called, the class fields for the old and new mobile number and the
' contact person number must be set. Several small parsing helpers and thin wrappers over
' LeseAdressenAlle and modmain_adressen complete the class.
#Region "Imports"
Imports talrevik.business.stammdaten.Adressen
Imports System.Runtime.InteropServices
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports rm.vertrauensstellungen.datenhaltung
Imports Selvolio.Central.Ui.Dialogs
Imports System.IO
Imports System.Text
#End Region 'Imports

Partial Public Class AdressenClass
#Region "Member"


#End Region 'Member

    ''' <summary>
    ''' Returns the result of the chosen search routine, with the hits in colDaten. A string of the
    ''' form "[NACHNAME=Meier [VORNAME=Hans" is split into last name and upper-cased first name. Any
    ''' other string is used whole as the last name. If the conversion-state test fails, the parsing
    ''' block is skipped and both names stay empty.
    ''' </summary>
    Function AdressDLL_SucheNachnamenEx(ByVal SName As String, ByRef colDaten As colSuchNachnamenEx) As Boolean
        Dim bReturn As Boolean
        Dim sNamen(99) As String
        Dim dummy(99) As String
        Dim NameZusatz As String = String.Empty
        Dim bNameZusatz As Boolean
        Dim strProzedurName As String = "AdressDLL_SucheNachnamenEx"
        ' Any runtime error jumps to Fehler, where Erl reports the most recent numeric label (902,
        ' 1030, 1020 or 1010). This is how the message tells how far the method got.
        On Error GoTo Fehler
        If _RMTrace.RADebugFlag() = True Then _RMTrace.Monitor(strProzedurName, "In", SName, SName.Length.ToString())

902:
        ' Replaces the caller's collection first, so hits from an earlier call never mix with the
        ' new ones.
        colDaten = New colSuchNachnamenEx()

1030:
        Dim nPos1, nPos2 As Integer
        Dim sGeborenName, stmpName As String
        sGeborenName = String.Empty
        stmpName = ""

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Adressen3Postanschriften) Or InStr(RARuntime.Instance.RADat(260), "AOCX") = 0 Then
            nPos1 = InStr(UCase(SName), "[NACHNAME=")
            nPos2 = InStr(UCase(SName), "[VORNAME=")
            stmpName = SName
            sGeborenName = String.Empty
            ' Both markers must be present and "[NACHNAME=" must start the string. Otherwise
            ' stmpName keeps the whole input.
            If nPos1 = 1 And nPos2 > 0 Then
                ' The offset of 9 is the length of "[VORNAME=", so everything after that marker
                ' becomes the upper-cased first name, for example "HANS".
                sGeborenName = UCase(Mid$(SName, nPos2 + 9))
                ' Cuts the input just before "[VORNAME=". With "[NACHNAME=Meier [VORNAME=Hans",
                ' nPos2 is 17, so SName becomes "[NACHNAME=Meier ".
                SName = Mid$(SName, nPos1, nPos2 - 1)
                ' Skips the 10 characters of "[NACHNAME=", giving "Meier " before the trim.
                stmpName = Mid$(SName, nPos1 + 10)
                stmpName = stmpName.Trim()
            End If
            ' namenszusatz reports any name suffix through the ByRef NameZusatz, and the returned
            ' name is upper-cased.
            stmpName = UCase(namenszusatz(stmpName, NameZusatz, 0))
1020:
            If NameZusatz.Trim.Length > 0 Then
                ' Moves the suffix behind a "*" separator. If the name is "MEIER VON" and the
                ' suffix is "von", the result is "MEIER*VON" and bNameZusatz tells the search
                ' routine about this form.
                stmpName = Trim(Replace(stmpName, UCase(NameZusatz), "")) & "*" & UCase(NameZusatz)
                bNameZusatz = True
            Else
                bNameZusatz = False
            End If
1010:
        End If


        ' Neue Klasse für MSSQL
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADRESSEN_MSSQL_Umstellung) Then
            ' The MSSQL object reads its own two option fields, so they are copied from this class
            ' before the search. The Return inside keeps the older routine below from running as
            ' well.
            With MSSQLAddressAccess
                .bAnsprechpartnerBeruecksichtigen = mbAnsprechpartnerBeruecksichtigen
                .AdressDLL_KeineDatenPools = Me.AdressDLL_KeineDatenPools
                bReturn = .SucheNachnamenEXMSSQL(stmpName, sGeborenName, colDaten, bNameZusatz)
                If _RMTrace.RADebugFlag() = True Then _RMTrace.Monitor(strProzedurName, "Out", bReturn.ToString(), colDaten.Count.ToString())
                Return bReturn
            End With
        End If

#Region "--- Alt ---"
        ' The older routine receives the same parsed values, but the two options are passed
        ' directly as arguments.
        bReturn = SucheNachNamen(stmpName, sGeborenName, colDaten, mbAdressDLL_KeineDatenPools, mbAnsprechpartnerBeruecksichtigen, bNameZusatz)
        If _RMTrace.RADebugFlag() = True Then _RMTrace.Monitor(strProzedurName, "Out", bReturn.ToString(), colDaten.Count.ToString())
        Return bReturn
#End Region '--- Alt ---

' The handler shows error number, description and label and returns False. colDaten keeps whatever
' was filled before the error.
Fehler:
        Dim Bef As String
        bReturn = False
        Bef = "Fehler: " & CStr(Err().Number)
        Bef = Bef & Chr(13) & Err().Description
        Bef = Bef & Chr(13) & "Zeile: " & CStr(Erl())

        ' The 50 trailing spaces widen the system-modal box.
        MsgBox(Bef & Space$(50), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation, "Funktion: AdressDLL_SucheNachnamenEx")
        Return bReturn
    End Function 'AdressDLL_SucheNachnamenEx


    ''' <summary>
    ''' Replaces, deletes or appends the address's Tel1, Tel2 and mobile records in 32telman.dat.
    ''' The method does nothing and returns False unless the Counter entry of the Telefonmanager
    ''' section in 32TELENO.INI is greater than zero. The mobile numbers come from the class fields
    ''' msUpDateTelManMobilalt and msUpDateTelManMobilneu, and the contact person number from
    ''' mlUpdateTelmanAnspNr. It returns True only after the file has been written.
    ''' </summary>
    Function AdressDLL_UpDateTelman(ByVal lAdrNr As Integer, ByVal sAlteTel1 As String, ByVal sAlteTel2 As String, ByVal sNeuTel1 As String, ByVal sNeuTel2 As String) As Boolean
        Dim bresult As Boolean
        Dim lStart As Long
        Dim lEnde As Long
        Dim lLenTel1 As Long
        Dim lLenTel2 As Long
        Dim lLenMobil As Long
        Dim sPath As String
        Dim sKeyWord As String
        Dim F As String
        Dim sAnspNr As String
        Dim msgboxret As MsgBoxResult
        Dim lSperrCount As Long
        Dim sSatz As String
        Dim sNeueTel1 As String = String.Empty
        Dim sNeueTel2 As String = String.Empty
        Dim sNeueMobil As String = String.Empty

        'fragt ob TeleIni.Dat im Aufruf oder Pool-Pfad modifiert werden soll
        If Val(RARuntime.Instance.RAGetProfile("Telefonmanager", "Counter", Nothing, "32TELENO.INI")) > 0 Then
            ' Implicit conversion of the address number to text. It fills columns 1 to 7 of each
            ' record, and a longer number loses its eighth character to the ";" written
            ' afterwards.
            F = lAdrNr
            ' Land-line numbers keep their hyphens (flag False), while the two mobile fields below
            ' are stripped of them (flag True). Both fields are overwritten in place.
            sAlteTel1 = ConvertiereTelefon(sAlteTel1, False)
            sAlteTel2 = ConvertiereTelefon(sAlteTel2, False)
            sNeuTel1 = ConvertiereTelefon(sNeuTel1, False)
            sNeuTel2 = ConvertiereTelefon(sNeuTel2, False)

            msUpDateTelManMobilalt = ConvertiereTelefon(msUpDateTelManMobilalt, True)
            msUpDateTelManMobilneu = ConvertiereTelefon(msUpDateTelManMobilneu, True)

            ' A path set in msNeuerDatenPath takes precedence over the workstation's pool path.
            If Len(msNeuerDatenPath) > 0 Then sPath = msNeuerDatenPath Else sPath = RAPLATZ.sPoolPath
            sPath = RARuntime.Instance.RAAddBackSlash(sPath) & "benutzer\32telman.dat"
            ' The lock keyword is the bare file name without path or extension, "32telman". Every
            ' user of the same file locks the same keyword.
            sKeyWord = RARuntime.Instance.RAStripExtension(RARuntime.Instance.RAStripPath(sPath))
        Else
            Exit Function
        End If



        '    datei sperren und lesen
        Dim SperrDings As SperrenClass = New SperrenClass()
        Dim TemporaerString As String = ""
        lSperrCount = 0

        ' Each pass tries to take the lock. On success the whole read-modify-write runs and the
        ' loop ends. On failure the loop waits 100 ms and counts the attempt.
        While bResult = False
            If SperrDings.Sperren(sKeyWord) Then

                Const READFILEERRORRETRYORCANCEL As Short = 10
                Dim I06 As Short = 0
                ' Up to 10 read attempts, 100 ms apart, are made on an IOException. After the
                ' tenth failure the user chooses Retry, which starts a new round of 10, or Cancel,
                ' which releases the lock and returns False.
                While I06 < READFILEERRORRETRYORCANCEL
                    Try
                        TemporaerString = File.ReadAllText(sPath, Encoding.Default)
                        Exit While
                    Catch e As IOException
                        I06 = I06 + 1
                        If I06 < READFILEERRORRETRYORCANCEL Then
                            Threading.Thread.Sleep(100)
                        Else

                            If MsgBox("Die Datei " & sPath & " wird gerade von einem anderen Benutzer bearbeitet.", MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "RAAdressen.AdressenClass.AdressDLL_UpDateTelman") = MsgBoxResult.Retry Then
                                lSperrCount = 0
                                I06 = 0
                            Else
                                SperrDings.Entsperren(sKeyWord)
                                adressDLL_updatetelman = False
                                Exit Function
                            End If
                        End If
                    Catch dankeVb6 As Exception
                        ' Any other read error is reported once, the lock is released and the
                        ' method returns False without retrying.
                        MsgBox("Fehler " & dankeVb6.Message & " beim Öffnen der Datei " & sPath & ".", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question, "RAAdressen.AdressenClass.AdressDLL_UpDateTelman")
                        SperrDings.Entsperren(sKeyWord)
                        adressDLL_updatetelman = False
                        Exit Function
                    End Try
                End While
                '  schreiben der neuen Tel1/2  mit Vergleich mit der alten Telefon-Nummer
                If mlUpdateTelmanAnspNr > 0 Then sAnspNr = CStr(mlUpdateTelmanAnspNr)
                ' The current field value is remembered and the property is switched on while the
                ' new records are built. It is switched back off afterwards only if it was off
                ' before, so an existing True setting is never changed.
                Dim alteOrtsnetzKZEntfernen As Boolean = _OrtsnetzKennzahlEntfernen
                If alteOrtsnetzKZEntfernen = False Then OrtsnetzKennzahlEntfernen = True
                lLenTel1 = Len(sNeuTel1)
                If lLenTel1 > 0 Then
                    ' Each record is 44 characters: address number in columns 1 to 7, ";" in
                    ' column 8, number in columns 9 to 38, ";" in column 39, contact number in
                    ' columns 40 to 42 and CRLF in columns 43 to 44. Mid$ assignment never
                    ' lengthens the string, and the later ";" and CRLF writes overwrite any
                    ' overflow. So a number is cut to 30 characters and the contact number to 3.
                    ' Address 1234 with "0301234567" gives "1234   ;0301234567", padding to column
                    ' 38, ";", three spaces and CRLF.
                    sNeueTel1 = Space(44)
                    Mid$(sNeueTel1, 1) = F
                    Mid$(sNeueTel1, 8, 1) = ";"
                    Mid$(sNeueTel1, 9) = sNeuTel1
                    Mid$(sNeueTel1, 39, 1) = ";"
                    If mlUpdateTelmanAnspNr > 0 Then
                        Mid$(sNeueTel1, 40) = sAnspNr
                    End If
                    Mid$(sNeueTel1, 43, 2) = "" & vbCr & vbLf
                End If

                lLenTel2 = Len(sNeuTel2)
                If lLenTel2 > 0 Then
                    sNeueTel2 = Space(44)
                    Mid$(sNeueTel2, 1) = F
                    Mid$(sNeueTel2, 8, 1) = ";"
                    Mid$(sNeueTel2, 9) = sNeuTel2
                    Mid$(sNeueTel2, 39, 1) = ";"
                    If mlUpdateTelmanAnspNr > 0 Then
                        Mid$(sNeueTel2, 40) = sAnspNr
                    End If
                    Mid$(sNeueTel2, 43, 2) = "" & vbCr & vbLf
                End If

                lLenMobil = Len(msUpDateTelManMobilneu)
                If lLenMobil > 0 Then
                    sNeueMobil = Space(44)
                    Mid$(sNeueMobil, 1) = F
                    Mid$(sNeueMobil, 8, 1) = ";"
                    Mid$(sNeueMobil, 9) = msUpDateTelManMobilneu
                    Mid$(sNeueMobil, 39, 1) = ";"
                    If mlUpdateTelmanAnspNr > 0 Then
                        Mid$(sNeueMobil, 40) = sAnspNr
                    End If
                    Mid$(sNeueMobil, 43, 2) = "" & vbCr & vbLf
                End If

                If alteOrtsnetzKZEntfernen = False Then OrtsnetzKennzahlEntfernen = False

                Dim bGefunden1 As Boolean = False
                ' The search key uses the same layout without CRLF, 42 characters long. Without an
                ' old number nothing is searched, and lStart is 0 so that a new number is appended
                ' below.
                If Len(sAlteTel1) > 0 Then
                    sSatz = Space(42)
                    Mid$(sSatz, 1) = F
                    Mid$(sSatz, 8, 1) = ";"
                    Mid$(sSatz, 9) = sAlteTel1
                    Mid$(sSatz, 39, 1) = ";"
                    If mlUpdateTelmanAnspNr > 0 Then
                        Mid(sSatz, 40) = sAnspNr
                    End If
                    ' Prefixing both text and key with CRLF makes only a match at the start of a
                    ' line count, including the first line. Because both strings carry the same
                    ' two-character prefix, lStart is also the record's position in the unprefixed
                    ' text.
                    lStart = InStr("" + vbCrLf + TemporaerString, "" + vbCrLf + sSatz)
                    If lStart = 0 Then
                        'Alten Datensatz ohne Telefontyp finden
                        sSatz = Left(sSatz, 38)
                        ' The second try compares only the first 38 columns (address number and
                        ' phone number), so a record is still found when its contact person
                        ' columns differ.
                        lStart = InStr("" + vbCrLf + TemporaerString, "" + vbCrLf + sSatz)
                    End If
                    If lStart > 0 Then
                        ' Finds the CRLF that ends the matched line and includes it in the removed
                        ' range. For a last line without CRLF, the range runs to the end of the
                        ' text.
                        lEnde = InStr(CInt(lStart + Len(sSatz)), TemporaerString, "" + vbCrLf)
                        If lEnde > 0 Then
                            lEnde = lEnde + 2
                        Else
                            lEnde = Len(TemporaerString) + 1
                        End If
                        ' After the decrement, lStart is the count of characters kept before the
                        ' old record. The record is then replaced by the new one, or dropped when
                        ' the new number is empty.
                        lStart = lStart - 1
                        If lLenTel1 > 0 Then
                            TemporaerString = Mid$(TemporaerString, 1, lStart) & sNeueTel1 & Mid$(TemporaerString, lEnde)
                        Else
                            TemporaerString = Mid$(TemporaerString, 1, lStart) & Mid$(TemporaerString, lEnde)
                        End If
                        bGefunden1 = True
                    End If
                Else
                    lStart = 0
                End If
                ' When no old record was found or none was given, a non-empty new number is
                ' appended at the end of the text.
                If lStart = 0 And Not bGefunden1 Then
                    If lLenTel1 > 0 Then
                        TemporaerString = TemporaerString & sNeueTel1
                    End If
                End If
                Dim bGefunden2 As Boolean = False
                ' Tel2 follows exactly the same search, replace, delete or append steps as Tel1,
                ' on the already changed text.
                If Len(sAlteTel2) > 0 Then
                    sSatz = Space(42)
                    Mid$(sSatz, 1) = F
                    Mid$(sSatz, 8, 1) = ";"
                    Mid$(sSatz, 9) = sAlteTel2
                    Mid$(sSatz, 39, 1) = ";"
                    If mlUpdateTelmanAnspNr > 0 Then
                        Mid$(sSatz, 40) = sAnspNr
                    End If
                    lStart = InStr("" + vbCrLf + TemporaerString, "" + vbCrLf + sSatz)
                    If lStart = 0 Then
                        'Alten Datensatz ohne Telefontyp finden
                        sSatz = Left(sSatz, 38)
                        lStart = InStr("" + vbCrLf + TemporaerString, "" + vbCrLf + sSatz)
                    End If
                    If lStart > 0 Then
                        lEnde = InStr(CInt(lStart + Len(sSatz)), TemporaerString, "" + vbCrLf)
                        If lEnde > 0 Then
                            lEnde = lEnde + 2
                        Else
                            lEnde = Len(TemporaerString) + 1
                        End If
                        lStart = lStart - 1
                        If lLenTel2 > 0 Then
                            TemporaerString = Mid$(TemporaerString, 1, lStart) & sNeueTel2 & Mid$(TemporaerString, lEnde)
                        Else
                            TemporaerString = Mid$(TemporaerString, 1, lStart) & Mid$(TemporaerString, lEnde)
                        End If
                        bGefunden2 = True
                    End If
                Else
                    lStart = 0
                End If


                If lStart = 0 And Not bGefunden2 Then
                    If lLenTel2 > 0 Then
                        TemporaerString = TemporaerString & sNeueTel2
                    End If
                End If
                ' The mobile number uses the same steps again, with the class fields as old and
                ' new values.
                Dim bGefundenMobilalt As Boolean = False
                If Len(msUpDateTelManMobilalt) > 0 Then
                    sSatz = Space(42)
                    Mid(sSatz, 1) = F
                    Mid(sSatz, 8, 1) = ";"
                    Mid(sSatz, 9) = msUpDateTelManMobilalt
                    Mid(sSatz, 39, 1) = ";"
                    If mlUpdateTelmanAnspNr > 0 Then
                        Mid(sSatz, 40) = sAnspNr
                    End If
                    lStart = InStr("" + vbCrLf + TemporaerString, "" + vbCrLf + sSatz)
                    If lStart = 0 Then
                        'Alten Datensatz ohne Telefontyp finden
                        sSatz = Left(sSatz, 38)
                        lStart = InStr("" + vbCrLf + TemporaerString, "" + vbCrLf + sSatz)
                    End If
                    If lStart > 0 Then
                        lEnde = InStr(CInt(lStart + Len(sSatz)), TemporaerString, "" + vbCrLf)
                        If lEnde > 0 Then
                            lEnde = lEnde + 2
                        Else
                            lEnde = Len(TemporaerString) + 1
                        End If
                        lStart = lStart - 1
                        If lLenMobil > 0 Then
                            TemporaerString = Mid$(TemporaerString, 1, lStart) & sNeueMobil & Mid$(TemporaerString, lEnde)
                        Else
                            TemporaerString = Mid$(TemporaerString, 1, lStart) & Mid$(TemporaerString, lEnde)
                        End If
                        bGefundenMobilalt = True
                    End If
                Else
                    lStart = 0
                End If
                If lStart = 0 And Not bGefundenMobilalt Then
                    If lLenMobil > 0 Then
                        TemporaerString = TemporaerString & sNeueMobil
                    End If
                End If

                'sperren und schreiben

                Const WRITEFILEERRORRETRYORCANCEL As Short = 10
                Dim ICOUNT As Short = 0
                ' The write is attempted once and then retried 10 times, 100 ms apart. After the
                ' eleventh failure the error is shown, the lock is released and False is returned.
                While True
                    Try
                        File.WriteAllText(sPath, TemporaerString, Encoding.Default)
                        Exit While
                    Catch ex As Exception
                        If ICOUNT < WRITEFILEERRORRETRYORCANCEL Then
                            RARuntime.Instance.RABSleep(100)
                            ICOUNT = ICOUNT + 1
                        Else
                            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question, "RAAdressen.AdressenClass.AdressDLL_UpDateTelman")
                            SperrDings.Entsperren(sKeyWord)
                            adressDLL_updatetelman = False
                            Exit Function
                        End If
                    End Try
                End While
                ' Every exit after a successful Sperren releases the lock, on this success path as
                ' well as on the failure paths above.
                SperrDings.Entsperren(sKeyWord)

                bresult = True
                Exit While
            End If
            ' The lock dialog appears when the counter exceeds 10, which is on the twelfth failed
            ' attempt after eleven 100 ms waits. Retry restarts the count. Cancel leaves the loop
            ' with bresult still False.
            If lSperrCount > 10 Then
                msgboxret = MsgBox(SperrDings.SperrInfoLesen(sKeyWord), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "RAAdressen.AdressenClass.AdressDLL_UpDateTelman")
                If msgboxret = MsgBoxResult.Retry Then
                    lSperrCount = 0
                    Continue While
                Else
                    adressDLL_updatetelman = False
                    Exit While
                End If
            End If
            RARuntime.Instance.RABSleep(100)
            lSperrCount = lSperrCount + 1
        End While
        Return bresult
    End Function

    ''' <summary>
    ''' Keeps only "(", ")", "+" and the digits 0 to 9, plus "-" when the flag is False. All other
    ''' characters, spaces included, are dropped. "+49 (30) 123-45" becomes "+49(30)123-45", or
    ''' "+49(30)12345" with the default flag True.
    ''' </summary>
    Private Function ConvertiereTelefon(ByVal sTel As String, Optional ByVal bRemoveASCII_045 As Boolean = True) As String
        Dim sZielString, sOneChar As String
        Dim asciiValue As Long
        sZielString = String.Empty
        For asciiValue = 1 To Len(sTel)
            sOneChar = Mid$(sTel, CInt(asciiValue), 1)
            Select Case Asc(sOneChar)
                Case 40
                    sZielString = "" & sZielString & sOneChar
                Case 41
                    sZielString = "" & sZielString & sOneChar
                Case 43
                    sZielString = "" & sZielString & sOneChar
                Case 48 To 57
                    sZielString = "" & sZielString & sOneChar
                Case 45
                    If bRemoveASCII_045 = False Then sZielString = "" & sZielString & sOneChar
            End Select
        Next asciiValue
        ConvertiereTelefon = sZielString
    End Function 'konvertieretelefon
    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:AdresseLeer
    ' PARAMETERS:ADR As Adresse
    ' RETURNS:
    '--------------------------------------------------------------------------------
    '               Setzt eine Adresse leer
    '--------------------------------------------------------------------------------

    Public Sub adresseleer(ByRef A As Adresse)


        ' The caller's reference is replaced by a fresh Adresse, and the object it referred to
        ' before is left unchanged.
        Dim ADR As New Adresse()

        A = ADR

    End Sub 'adresseleer

    Public Function AdrStrToIdx(ByVal sAdrNr As String) As Short
    End Function 'AdrStrToIdx

    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:AlteInNeuePLZ
    ' PARAMETERS:Text As String
    ' RETURNS:String
    '--------------------------------------------------------------------------------
    '               Hilfsfunktion zum Schwerpunktdatupdate aus AK-Main
    '--------------------------------------------------------------------------------
    Public Function AlteInNeuePLZ(ByVal Text As String) As String
        Dim Pos2 As Integer
        Dim Pos3 As Integer
        Dim Ort As String
        Dim Plz As String
        Dim spzbis1995 As String
        Ort = String.Empty
        Plz = String.Empty
        spzbis1995 = String.Empty
        Text = Replace(Text, "" & Chr(250), " ")
        Dim Len1 As Integer = Len(Text)
        Pos2 = InStr(Text, "#")
        If Pos2 > 0 Then
            spzbis1995 = Trim(Mid$(Text, 1, Pos2 - 1))
        Else
            spzbis1995 = Trim(Text)
        End If
        AlteInNeuePLZ = spzbis1995
        '* sonst nichts unternehmen
        If Len1 = 0 Then Exit Function
        ' Kennung "*" vorhanden, -->  ab diesem OrtsTeil ignorieren
        Pos2 = InStr(spzbis1995, "*")
        ' The "*" branch, traced with "Neudorf *12345": the first digit is at 10, after the "*" at
        ' 9, so Ort is the whole text. Plz becomes "Neudorf " once the "*" is removed, and the
        ' result is "12345" & " " & "Neudorf ", which is "12345 Neudorf ".
        If Pos2 > 0 Then
            Dim iasc As Integer
            Dim l As Integer
            Dim i As Integer
            For i = 1 To Len1
                If Len(spzbis1995) >= i Then
                    iasc = Asc(Mid$(spzbis1995, i, 1))
                    If iasc >= 48 And iasc <= 57 Then
                        ' When digits come first, Ort is the text after the number. Val reads the
                        ' leading number and its printed length is skipped: "12345 Alt*Neu" gives
                        ' "Alt*Neu".
                        Ort = Trim(Mid$(spzbis1995, i + Len("" & Val(Mid$(spzbis1995, i)))))
                        Exit For
                    End If
                End If
            Next i
            '            wenn PLZ gefunden wird
            If Pos2 < i Then
                ' When the loop finds no digit, i ends at Len1 + 1, so this branch also takes the
                ' whole text.
                Ort = spzbis1995
            End If
            Len1 = Len(Ort)
            For i = 1 To Len1
                l = Asc(Mid$(Ort, i, 1))
                'wenn ZahlenKombi gefunden wird, stop
                'Left$(Ort, i - 1) ist nun der reine Ort
                'wenn kein "*" vor dem i-1 Zeichen auftritt, kein PLZ gefunden
                If l >= 48 And l <= 57 Then
                    ' Plz holds the text before the first digit of Ort. A trailing "*" is stripped
                    ' from it; otherwise it is kept as found.
                    Plz = Trim(Mid$(Ort, 1, i - 1))
                    If Right$(Plz, 1) <> "*" Then Exit For
                    Plz = Mid$(Plz, 1, Len(Plz) - 1)
                    Exit For
                End If
            Next i
            'wenn "*" vor Zahlenkombi nicht gefunden wird, Ende
            If Len(Plz) > 0 Then
                Pos2 = InStr(Ort, "*")
                'wenn "*" noch nicht gefunden wurde, ist etwas faul
                If Pos2 > 0 Then
                    'Neventstehender String ist Ort (Kleinschreibung)
                    'plz hat keine rechte Leerstelle
                    Ort = Trim(Mid$(Ort, Pos2 + 1)) & " " & Plz
                    ' Only when both a Plz and a "*" in Ort exist is the default result replaced.
                    AlteInNeuePLZ = Ort
                End If
            End If
        Else
            '        Markant: Stadtname SP (xxxx)
            Pos2 = InStr(spzbis1995, "(")
            Pos3 = InStr(spzbis1995, ")")
            If (Pos2 > 0 And Pos3 > 0) Then
                ' Val reads the number after "(", stopping at ")". "Kleinstadt (1234)" gives 1234,
                ' so the result is "Kleinstadt". A zero or non-numeric value keeps the default.
                If Val(Mid$(Text, Pos2 + 1, Pos3 - Pos2)) > 0 Then
                    Ort = Trim(Mid$(spzbis1995, 1, (Pos2 - 1)))
                    AlteInNeuePLZ = Ort
                End If
            End If
        End If
    End Function 'AlteInNeuePLZ

    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:ExistiertAdresse
    ' PARAMETERS:lAdrNr As Integer
    ' RETURNS:Boolean
    '--------------------------------------------------------------------------------
    '               Prüft ob Adresse existiert
    '--------------------------------------------------------------------------------
    Public Function ExistiertAdresse(ByVal lAdrNr As Integer) As Boolean
        'Adresse existiert
        Dim clsAdresse As Adresse = New Adresse()

        ' Zero and negative numbers are never looked up and return False. Otherwise the address
        ' counts as existing when GetAdresse fills a positive Nr.
        If lAdrNr > 0 Then
            GetAdresse(CStr(lAdrNr), clsAdresse, "", "", True, False)

            If Val(clsAdresse.Nr) > 0 Then
                ExistiertAdresse = True
            End If
        End If
    End Function 'ExistiertAdresse

    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:FindeGeburtsname
    ' PARAMETERS:Text As String, StartPos As Integer
    ' RETURNS:Integer
    '--------------------------------------------------------------------------------
    '                  Findet Geburtsnamen in Partnerschaftsnamen
    '--------------------------------------------------------------------------------

    Public Function FindeGeburtsname(ByVal Text As String, ByVal StartPos As Integer) As Integer
        ' Returns the 1-based position of the first character at or after StartPos that is not a
        ' digit, comma or space, or 0 if there is none. A StartPos of 0 or less starts at 1. "12,
        ' Meier" gives 5.
        Dim Len1 As Integer
        Dim hPos As Integer
        Dim i As Integer
        Len1 = Len(Text)
        Text = UCase(Text)
        If StartPos <= 0 Then StartPos = 1
        For i = StartPos To Len1
            Select Case Asc(Mid$(Text, i, 1))
                Case 48 To 57
                Case 44
                Case 32
                Case Else
                    hPos = i
                    GoTo FoundName
            End Select
        Next i
        FindeGeburtsname = 0
        Exit Function

FoundName:
        FindeGeburtsname = hPos 'Found First Char
        Exit Function

    End Function

    Public Function get_namfile(ByVal chr_string As String) As String

        ' Takes the first non-blank character, or the second one when the text starts with a
        ' double quote. An empty string yields an empty result.
        If Left$(LTrim$(chr_string), 1) = Chr(34) Then
            get_namfile = Mid$(Trim$(chr_string), 2, 1)
        Else
            get_namfile = Left$(Trim$(chr_string), 1)
        End If

        ' The comparison is case-insensitive. The umlauts and Nordic vowels are mapped to
        ' lower-case double letters, so "Özdemir" gives "oo", while any other character is
        ' returned in its original case.
        Select Case LCase(get_namfile)
            Case "ü" : get_namfile = "uu"
            Case "ö", "ø" : get_namfile = "oo"
            Case "ä", "å", "æ" : get_namfile = "aa"
        End Select

    End Function

    '15.2.2006
    Public Sub GetAdresseNeu(ByVal sAdressNr As String, ByRef clsAdresse As Adresse, ByRef sAdr As String(), Optional ByVal bSonderfunktionAus As Boolean = False)
        ' The slot in sAdr is the address number modulo 100 when the number is above 99, so sAdr
        ' needs indices 0 to 99. For example, address 1234 uses slot 34. An empty slot is set to
        ' an empty string before use.
        Dim lAdrNr As Integer = CInt(Val(sAdressNr))
        Dim lNummer As Integer
        lNummer = lAdrNr
        If lNummer > 99 Then lNummer = lNummer Mod 100

        If sAdr(lNummer) Is Nothing Then
            sAdr(lNummer) = String.Empty
        End If

        ' The MSSQL path is used only in the matching conversion state, when SQL reading is not
        ' switched off and the number contains no "z". Every other case goes to GetAdresse_Alt,
        ' which displays its own errors.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Adressen3Postanschriften) And Not mbLesenSQLAdressenAbschalten And sAdressNr.ToLower().Contains("z") = False Then
            gbTemporäreAdr = sAdressNr.ToLower().Contains("z")
            clsAdresse = New Adresse()
            If lAdrNr > 0 Then
                ' clsAdresse is replaced first, so a number of 0 or less returns an empty Adresse.
                ' The name-output options are copied onto the access object, and afterwards the
                ' first address line it recorded is copied back.
                With MSSQLAddressAccess
                    .GetrennteAusgabedesNamens = mbAkaAdelUndNachnameVor
                    .bNurRufnameAusgeben = Not mbKeineAustausch
                    clsAdresse = .GetAdresseMSSQL(sAdressNr, String.Empty, sAdr(lNummer), bSonderfunktionAus, True)
                    msAdresszeile1Merker = .sAdresszeile1Merker
                End With
            End If
        Else

            GetAdresse_Alt(sAdressNr, clsAdresse, "", sAdr(lNummer), bSonderfunktionAus, Enums.ExceptionHandling.CatchWithDisplayingErrorMsg)
        End If
        ' Blanks a telephone number that consists only of a known local area code, but only for
        ' addresses with no country code or "D".
        If _OrtsnetzKennzahlEntfernen Then
            If Not String.IsNullOrEmpty(clsAdresse.Tel) Then
                If String.IsNullOrEmpty(clsAdresse.Alkz) OrElse clsAdresse.Alkz = "D" Then
                    If _OrtsnetzKennzahlen.Contains(clsAdresse.Tel) Then
                        clsAdresse.Tel = String.Empty
                    End If
                End If
            End If
        End If
    End Sub 'GetAdresseNeu

    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:GetNAdresse
    ' PARAMETERS:Byval adressnummer as string, ADR As Adresse, Notarnummer As Integer, Optional Path As String, Optional datei As String
    ' RETURNS:
    '--------------------------------------------------------------------------------
    '               Lesen von NotarAdressen
    '--------------------------------------------------------------------------------
    Public Sub GetNAdresse(ByVal adressnummer As String, ByRef ADR As Adresse, ByVal Notarnummer As Integer, Optional ByVal Path As String = "", Optional ByVal datei As String = "")

    End Sub 'GetNAdresse

    ''' <summary>
    ''' The public overloads let LeseAdressenAlle use its default exception handling. The Friend
    ''' overloads pass an explicit mode.
    ''' </summary>
    Public Function LeseAdrAll(ByRef ADR() As String) As Boolean 'Lesen Aller Adressen In Das Array
        Return LeseAdressenAlle(ADR, AdressenClass.WelcheAdressen.Adressen)
    End Function 'LeseAdrAll

    Friend Function LeseAdrAll(ByRef ADR() As String, ByVal exHandling As Enums.ExceptionHandling) As Boolean 'Lesen Aller Adressen In Das Array
        Return LeseAdressenAlle(ADR, AdressenClass.WelcheAdressen.Adressen, exHandling)
    End Function 'LeseAdrAll

    ''' <summary>
    ''' Same as LeseAdrAll, but selects the court-location address set.
    ''' </summary>
    Public Function LeseGOAdrAll(ByRef goadr() As String) As Boolean 'Lesen Aller GerichtsOrt Adressen In Das Array
        Return LeseAdressenAlle(goadr, AdressenClass.WelcheAdressen.Gerichtsort)
    End Function 'LeseGOAdrAll

    Friend Function LeseGOAdrAll(ByRef goadr() As String, ByVal exHandling As Enums.ExceptionHandling) As Boolean 'Lesen Aller GerichtsOrt Adressen In Das Array
        Return LeseAdressenAlle(goadr, AdressenClass.WelcheAdressen.Gerichtsort, exHandling)
    End Function 'LeseGOAdrAll

    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:LeseRAMicAdrAll
    ' PARAMETERS:RAMicAdr() As Array
    ' RETURNS:
    '--------------------------------------------------------------------------------
    '                Lesen Aller Selvolio Adressen In Das Array
    '--------------------------------------------------------------------------------
    Public Function LeseRAMicAdrAll(ByRef RAMicAdr() As Array) As Boolean
    End Function

    '--------------------------------------------------------------------------------
    ' WARNING! DO NOT MODIFY OR DELETE THE FOLLOWING PROCEDURE HEADER
    ' MEMBER:LeseTemporaereAdrAll
    ' PARAMETERS:Byval TempADR() as string
    ' RETURNS:Boolean
    '--------------------------------------------------------------------------------
    '                   Lesen Aller temporären Adressen In Das Array
    '                   wenn .ini Eintrag ZeitPfad=.ini-path & nam-dri *
    '                   Obsolet: Seit 1104 gibt es keine temporären Adressen mehr
    '--------------------------------------------------------------------------------
    Public Function LeseTemporaereAdrAll(ByRef TempADR() As String) As Boolean
        'Der Begriff TemporäreAdressen ist in der Konvertierung 1104 obsolet geworden
        Return LeseAdressenAlle(TempADR, AdressenClass.WelcheAdressen.TemporaereAdressen)
    End Function 'LeseTemporaereAdrAll

    ''' <summary>
    ''' Works through schreibe_nam_datei, passing True as its second argument.
    ''' </summary>
    Public Sub lösche_nam_eintrag(ByRef ADR As Adresse)
        schreibe_nam_datei(ADR, True)
    End Sub 'lösche_nam_eintrag

    ''' <summary>
    ''' Forwards to the module routine of the same name. The suffix comes back through chr_zusatz,
    ''' which AdressDLL_SucheNachnamenEx relies on.
    ''' </summary>
    Public Function namenszusatz(ByVal chr_name As String, ByRef chr_zusatz As String, ByRef chr_mode As Short) As String
        Return modmain_adressen.namenszusatz(chr_name, chr_zusatz, chr_mode)
    End Function 'namenszusatz
End Class
