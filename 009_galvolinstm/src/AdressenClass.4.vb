' Saves, creates or deletes one address, sending it either to SQL Server or to flat text files
' where each file holds every address sharing the same last two digits. The stored version is
' loaded first, so its display index, address relation, telephone registrations and communication
' index data can be withdrawn before the new values are written. On the file route the whole
' target file is read and split around the address's record, and the parts go to zurückschreiben;
' quick creation appends the packed lines instead. Module-level flags such as gbTemporäreAdr,
' mbNotarAdrSpeichern and the Telman fields carry state between these steps and into the helpers.
' The notary settings are cleared at the end of a completed run.
Option Compare Binary
Option Explicit On
Imports System.IO
Imports ADODB
Imports galvolin.common.ramain
Imports Selvolio.Adressen.Shared
Imports Enums = Selvolio.Adressen.Shared.Enums.Enums

Partial Public Class AdressenClass

    ''' <summary>
    ''' ADR is passed ByRef and changed here: a trailing Z is stripped from Nr, and the creation or
    ''' change stamps and the alternate pool are set on it. AdresseLöschen removes the address.
    ''' SchnellAnlage skips loading the stored version and, on the file route, appends lines without
    ''' searching for an existing record.
    ''' </summary>
    Public Overloads Sub PutAdresse(ByRef ADR As Adresse, Optional ByRef AdresseLöschen As Boolean = False, Optional ByRef SchnellAnlage As Boolean = False)
        Dim sPathO As String = String.Empty
        Dim adrA As New adredit
        Dim oldAdr As New Adresse

        On Error GoTo PutAdresse_Error

        ' A number ending in Z, in either case, marks a temporary address. Replace removes every Z
        ' and leaves Nr uppercased, so "1234z" becomes "1234". A number of one character leaves
        ' gbTemporäreAdr at whatever value an earlier call left.
        If ADR.Nr.Length > 1 Then
            If Right(UCase(ADR.Nr), 1) = "Z" Then
                gbTemporäreAdr = True
                ADR.Nr = Replace(UCase(ADR.Nr), "Z", "")
            Else
                gbTemporäreAdr = False
            End If
        End If

        Dim sErg As String
        Dim iSatznummer As Integer
        Dim iFehler As Integer
        Dim dblAdresse As Double
        Dim h As Integer
        Dim sZeile As String
        Dim bNeuAnlegen As Boolean
        Dim sAnfang As String
        Dim sRest As String
        Dim sPath As String
        Dim j As Integer
        Dim j2 As Integer
        Dim lAnfangPos As Integer
        Dim iAntwort As Integer
        Dim sAnfang2 As String
        Dim iOldAdrnr As Integer
        Dim sAdrNrFill As String
        Dim AnspP As clsAnsprechpartner
        Dim bk As clsBankverbindung
        Dim dtAdresseNr As Integer
        Dim ap As clsAnsprechpartner
        Dim strFehlermeldung As String
        Dim blnDatenbankZugriff As Boolean
        ' Because this local is Static, the check runs once per instance on the first call and
        ' later calls reuse its result. indexFileFunctions is created on every call, but only
        ' while the check is True.
        Static iscomDataIndexingActive As Object = Me.TryGetIsCommunicationDataIndexingActive()
        Dim indexFileFunctions As CommunicationIndexFileRoutines = Nothing
        '*******************************************************
        If iscomDataIndexingActive Then
            indexFileFunctions = Me.TryCreateCommunicationIndexFileRoutines()
        End If
        '*******************************************************

        'alte Adresse holen -------------------------------------------------------------------------------------
        If (Not SchnellAnlage) And (Not gbTemporäreAdr) Then
            ' Decryption errors are not reported while the stored version is read, and the flag is
            ' restored right afterwards. The rest of the method treats dtAdresseNr above zero as
            ' "a stored version exists".
            mbFehlerBeimEntschluesselnMelden = False
            Call GetAdresse(ADR.Nr, oldAdr, "", "", True, False)
            mbFehlerBeimEntschluesselnMelden = True
            dtAdresseNr = Val(oldAdr.Nr)
            If dtAdresseNr > 0 Then
                If iscomDataIndexingActive Then
                    ' A failure to remove the old communication index is only logged and cleared,
                    ' so the save continues.
                    On Error Resume Next
                    indexFileFunctions?.DeleteCommunicationIndexFileData(oldAdr)
                    If Err.Number <> 0 Then
                        LogDatei($"Fehler beim Löschen des Kommunikationsindexes für Adr {oldAdr.Nr}. FehlerNr: {Err.Number}, Beschreibung: {Err.Description}", LogDateien.Stammdaten, AktionLog.Löschen, StatusLog.Fehler, Nothing)
                        Err.Clear()
                    End If
                    On Error GoTo PutAdresse_Error
                End If
                ' On the file route, or for notary addresses, the display index and address
                ' relation of the old version are written with True as the last argument. The
                ' matching call for the new data further down passes False.
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(14) = False Or mbNotarAdrSpeichern Then
                    schreibe_nam_datei(oldAdr, True) ' Index für Anzeige
                    Call AdressbezugSchreiben(dtAdresseNr, oldAdr.Ver, 1, CType(IIf(Len(msNeuerDatenPath) > 0, msNeuerDatenPath, RAPLATZ.sPoolPath), String), True)
                End If
            End If
        Else
            dtAdresseNr = 0
        End If

        'Adresse speichern -------------------------------------------------------------------------------------
        blnDatenbankZugriff = False
        ' The SQL route is taken only for non-temporary, non-notary addresses while SQL reading is
        ' not switched off. Once taken, blnDatenbankZugriff turns off every flat-file write below.
        If (RARuntime.Instance.RAbWelcherKonvertierungsStand(14) = True) And (gbTemporäreAdr = False) And (mbNotarAdrSpeichern = False) And (mbLesenSQLAdressenAbschalten = False) Then
            On Error Resume Next
            Err.Clear()
            If Err.Number = 0 Then
                '24.11.2017 MSSQL-Fehlermeldungen sollen in SelvoLio angezeigt werden.
                If (mFehlermeldungenAnzeigen = True) Then
                    Call MSSQLAddressAccess.PutAdresseMSSQL(ADR, AdresseLöschen, SchnellAnlage)
                Else
                    Call MSSQLAddressAccess.PutAdresseMSSQL(ADR, Enums.ExceptionHandling.ReThrow, AdresseLöschen, SchnellAnlage)
                End If
            End If
            ' An SQL error is shown with its number and the address number but is not raised.
            ' blnDatenbankZugriff is still set to True afterwards, so the files are not written as
            ' a substitute.
            If Err.Number <> 0 Then
                strFehlermeldung = "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl()
                If Val(ADR.Nr) > 0 Then strFehlermeldung = strFehlermeldung & vbCr & "Adressnr.: " & ADR.Nr
                MsgBox(strFehlermeldung, vbInformation Or vbSystemModal, "Adressen auf den SQL-Server schreiben")
            End If
            blnDatenbankZugriff = True
            On Error GoTo PutAdresse_Error
            Err.Clear()
        End If

        '*** --------------------------------------------------------------------
        '***   Temp. Adresse
        '*** --------------------------------------------------------------------
        ' Spätestens hier gbTemporäreAdr wurde über die eigentliche Adressnummer ermittelt
        If gbTemporäreAdr = False Then
            If Not AdresseLöschen Then
                If Not SchnellAnlage Then
                    'Achtung: Trotz gespeicherter Mobilfunknummer, Telman-Ansprechpartner für diese
                    '         Adresse finden und hier übergeben.
                    msUpDateTelManMobilalt = oldAdr.sMobilTelefon
                    ' The old and new mobile numbers are parked in module fields for
                    ' AdressDLL_UpDateTelman, which receives only the landline numbers as
                    ' arguments.
                    msUpDateTelManMobilneu = ADR.sMobilTelefon

                    Call AdressDLL_UpDateTelman(CInt(Val(ADR.Nr)), oldAdr.Tel, oldAdr.Tel_2, ADR.Tel, ADR.Tel_2)

                    If blnDatenbankZugriff = False Then
                        schreibe_nam_datei(ADR)
                    End If


                End If
                ' Change date and user are stamped only on the file route. packe_adresse fills
                ' adrA with the lines that are written later.
                If (blnDatenbankZugriff = False) Then
                    ADR.dtÄnderungsdatum = Now
                    ADR.lÄnderungsBenutzerNr = rabenutzer.lNummer
                    Call packe_adresse(ADR, adrA)
                End If
            Else
                'Adresse löschen
                Dim iAnzahl As Integer = 0
                'wenn Akten vorhanden (löschflag = false) dann abbrechen
                If mbAdresseLöschenAuchMitVerknüpfung = False Then
                    ' Deletion ends without any message when the address is linked to files in any
                    ' status. Only when none are linked are its telephone numbers reported as
                    ' removed.
                    Dim adrIA As New AdrInAkte
                    iAnzahl = adrIA.Get_AnzahlAkten(CInt(Val(ADR.Nr)), AdrInAkte.eAktenstatus.eAlleAkten, 0)
                    If iAnzahl > 0 Then
                        Exit Sub
                    Else
                        'Telman löschen bei gelöschter Adresse
                        msUpDateTelManMobilalt = ADR.sMobilTelefon
                        Call AdressDLL_UpDateTelman(CInt(Val(ADR.Nr)), ADR.Tel, ADR.Tel_2, "", "")
                    End If
                Else
                    ' The permission to delete despite links lasts for one deletion: it is reset
                    ' here, so the next deletion is checked again.
                    mbAdresseLöschenAuchMitVerknüpfung = False
                End If
            End If
        Else
            If blnDatenbankZugriff = False Then
                Call packe_adresse(ADR, adrA)
            End If
        End If
        '*** /Temp. Adresse

        sZeile = Right(Trim(ADR.Nr), 1)   'So lässt sich die richtige Nr selektieren
        dblAdresse = Val(ADR.Nr)
        ' The record's file is named from the last two digits of the number padded to five places,
        ' plus "a". For example, 12345 gives "45a", 7 gives "07a" and 200000 gives "00a".
        sAdrNrFill = Right(dblAdresse.ToString("00000"), 2) & "a"
        sZeile = sZeile & "*" & vbCrLf
        iSatznummer = CInt(Val(ADR.Nr))

        ' The pool that is actually used is recorded on the address, and left blank for the
        ' default pool.
        If (Len(msNeuerDatenPath) > 0) Then
            sPath = msNeuerDatenPath
            ADR.sAlternativerDatenpool = msNeuerDatenPath
        Else
            sPath = RAPLATZ.sPoolPath
            ADR.sAlternativerDatenpool = ""

        End If

        ' Notary addresses go to one file named after the notary number. Otherwise, numbers from
        ' 89001 to 199999 go to GOADR under the data path, and all other numbers go to ADR under
        ' the pool.
        If mbNotarAdrSpeichern Then
            sPathO = RARuntime.Instance.RAAddBackSlash(msNotarPath) & "Nadr\" & "Nadr" & mlNotarnummer
        Else
            Select Case iSatznummer
                Case Is >= 200000, Is <= 89000
                    sPathO = RARuntime.Instance.RAAddBackSlash(sPath) & "ADR\"

                Case Is > 89000
                    sPathO = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "GOADR\"

                Case Else
                    If InStr(RARuntime.Instance.RADat(23), "Teltevan") > 0 Then
                        'ursprungsadressen in adr schreiben
                        If iSatznummer >= 70000 And iSatznummer < 89000 Then
                            sPathO = RARuntime.Instance.RAAddBackSlash(sPath) & "ADR\"
                        End If
                    End If
            End Select
        End If

        ' Without a target path, nothing is written.
        If Len(sPathO) = 0 Then
            Exit Sub
        End If

        ' Temporary addresses are stored apart: the path is uppercased, every ADR in it becomes
        ' ZADR, and the folder is created in lower case.
        If gbTemporäreAdr Then
            sPathO = Replace(UCase(sPathO), "ADR", "ZADR")
            sPathO = Replace(UCase(sPathO), "GOADR", "ZADR")
            sPathO = Replace(UCase(sPathO), "RAMICADR", "ZADR")
            RARuntime.Instance.RACreatePath(sPathO.ToLower)
        End If

        If (mbNotarAdrSpeichern = False) And (blnDatenbankZugriff = False) Then
            If RARuntime.Instance.RAFileExist(sPathO & sAdrNrFill) = 0 Then j2 = 0
        End If

        h = FreeFile()

        ' The file route reads the whole target file while holding an exclusive lock. j2 keeps the
        ' file length and is handed on to zurückschreiben.
        If (Not SchnellAnlage) And (blnDatenbankZugriff = False) Then
            FileOpen(h, sPathO & sAdrNrFill, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
            j2 = CInt(LOF(h))

            sAnfang = Space(j2)
            FileGet(h, sAnfang, , False)
            If Len(sAnfang) > 0 Then
                ' A CrLf is placed in front of the contents so that a header at the very start of
                ' the file also matches. Because of that prefix, j is the position in sAnfang
                ' where the "Nr*" line begins, and Mid(sAnfang, 1, j - 1) is everything before the
                ' record.
                j = InStr(vbCrLf & sAnfang, vbCrLf & Trim(ADR.Nr) & "*" & vbCrLf)

                ' The end of the record is found by searching past its header for the next line
                ' ending in the file's suffix and "*". For 12345 the pattern is "45*" plus CrLf,
                ' which the next header such as "10045*" contains; for 12307, Val turns "07" into
                ' "7*". The loop then walks back to the preceding LF, so sRest starts at that
                ' header line.
                If j > 0 Then
                    ' gefunden
                    '*** Vorsicht !!!
                    '    Wegen Adressensuche die Stelle des Zeilenbegins ermitteln!
                    lAnfangPos = j + Len(Trim(ADR.Nr) & "*")
                    '    Dateinummer für Suche festlegen
                    lAnfangPos = InStr(lAnfangPos, sAnfang, Val(Right("00000" & ADR.Nr, 2)) & "*" & vbCrLf)
                    If lAnfangPos > 0 Then
                        ' gefunden
                        ' Anfang suchen
                        If AdresseLöschen Then
                            LogDatei("PutAdr " & ADR.Nr, LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Gestartet, Nothing)
                        Else
                            LogDatei("PutAdr " & ADR.Nr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                        End If
                        sAnfang2 = Mid(sAnfang, 1, j - 1)
                        Do While Mid(sAnfang, lAnfangPos - 1, 1) <> vbLf
                            lAnfangPos = lAnfangPos - 1
                        Loop
                        sRest = Mid(sAnfang, lAnfangPos)

                        sAnfang = sAnfang2
                        ' zurückschreiben gets the text before the record as sAnfang and the text
                        ' after it as sRest, together with the open handle h and the length j2.
                        ' Its Boolean result is not used.
                        If zurückschreiben(ADR, sAnfang, AdresseLöschen, bNeuAnlegen, iOldAdrnr, adrA, sPath, h, j2, dtAdresseNr, oldAdr, sPathO, sAdrNrFill, sRest) Then
                        End If
                    Else
                        If AdresseLöschen Then
                            LogDatei("PutAdr " & ADR.Nr, LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Gestartet, Nothing)
                        Else
                            LogDatei("PutAdr " & ADR.Nr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                        End If

                        ' No later header means this record is the last one in the file, so sRest
                        ' is Nothing and only the text before the record is passed on.
                        sAnfang2 = Mid(sAnfang, 1, j - 1)
                        sRest = Nothing

                        sAnfang = sAnfang2
                        If zurückschreiben(ADR, sAnfang, AdresseLöschen, bNeuAnlegen, iOldAdrnr, adrA, sPath, h, j2, dtAdresseNr, oldAdr, sPathO, sAdrNrFill, sRest) Then
                        End If

                    End If
                Else
                    'neue Adresse
                    bNeuAnlegen = True
                    ' No header with this number exists, so the address is treated as new. The
                    ' creation stamp is today's date plus the current time of day, the change
                    ' stamps are cleared, and the whole file content becomes the prefix with an
                    ' empty rest.
                    ADR.dtAnlagedatum = Date.FromOADate(Today.ToOADate + TimeOfDay.ToOADate)
                    ADR.lAnlegeBenutzerNr = rabenutzer.lNummer
                    ADR.dtÄnderungsdatum = Nothing
                    ADR.lÄnderungsBenutzerNr = 0

                    Call packe_adresse(ADR, adrA)
                    LogDatei("PutAdr " & ADR.Nr, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)

                    sAnfang2 = sAnfang
                    sRest = ""
                    sAnfang = sAnfang2
                    If zurückschreiben(ADR, sAnfang, AdresseLöschen, bNeuAnlegen, iOldAdrnr, adrA, sPath, h, j2, dtAdresseNr, oldAdr, sPathO, sAdrNrFill, sRest) Then
                    End If
                End If
            Else
                'Eine Adresse wird erstellt.
                bNeuAnlegen = True
                ' An empty file also means a new address; sAnfang is then the empty string read
                ' from it.
                ADR.dtAnlagedatum = Date.FromOADate(Today.ToOADate + TimeOfDay.ToOADate)
                ADR.lAnlegeBenutzerNr = rabenutzer.lNummer
                ADR.dtÄnderungsdatum = Nothing
                ADR.lÄnderungsBenutzerNr = 0

                Call packe_adresse(ADR, adrA)
                LogDatei("PutAdr " & ADR.Nr, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)

                sAnfang2 = ""
                sRest = ""
                Call zurückschreiben(ADR, sAnfang, AdresseLöschen, bNeuAnlegen, iOldAdrnr, adrA, sPath, h, j2, dtAdresseNr, oldAdr, sPathO, sAdrNrFill, sRest)
            End If

            ' Closing h releases the lock taken when the file was opened.
            FileClose(h)
        Else
            ' This branch covers quick creation and SQL saves. Only quick creation on the file
            ' route writes here, appending the eight packed lines (plus the original number for
            ' notary addresses) without looking for an existing record.
            If blnDatenbankZugriff = False Then
                bNeuAnlegen = True

                LogDatei("PutAdr " & ADR.Nr & "Schnell", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)

                h = FreeFile()
                If mbNotarAdrSpeichern = False Then
                    FileOpen(h, sPathO & sAdrNrFill, OpenMode.Append, , , -1)
                Else
                    ' For notary addresses sPathO already names the file, so no suffix is added.
                    FileOpen(h, sPathO, OpenMode.Append, , , -1)
                End If

                With adrA
                    PrintLine(h, .zeile1)
                    PrintLine(h, .zeile2)
                    PrintLine(h, .zeile3)
                    PrintLine(h, .zeile4)
                    PrintLine(h, .zeile5)
                    PrintLine(h, .zeile6)
                    PrintLine(h, .zeile7)
                    PrintLine(h, .zeile8)

                    If mbNotarAdrSpeichern Then
                        PrintLine(h, CStr(ADR.lOrginalAdrnummer))
                    End If

                End With

                FileClose(h)
            End If

            ' The contact, bank, password, app and relation writes below run only in this branch
            ' and never for notary addresses.
            If mbNotarAdrSpeichern = False Then
                'Ansprechpartner
                If Not ADR.colAnsprechpartner.bGeändert Then
                    ' One changed contact marks the whole collection as changed, so the checks
                    ' below read a single flag. Bank connections are handled the same way.
                    For Each AnspP In ADR.colAnsprechpartner
                        If AnspP.bGeändert Then
                            ADR.colAnsprechpartner.bGeändert = True
                            Exit For
                        End If

                    Next

                End If

                'Bankverbindung
                If Not ADR.colBankverbindung.bGeändert Then
                    For Each bk In ADR.colBankverbindung
                        If bk.bGeändert Then
                            ADR.colBankverbindung.bGeändert = True
                            Exit For
                        End If
                    Next

                End If

                ' The numeric, Z-stripped number is the key for every helper call below.
                iOldAdrnr = CInt(Val(ADR.Nr))

                If ADR.colAnsprechpartner.bGeändert Or (bNeuAnlegen And ADR.colAnsprechpartner.Count > 0) Then

                    ' When RAbWelcherKonvertierungsStand(5) is True, the old contact phones are
                    ' withdrawn from Telman under the old number before the new ones are
                    ' registered. mlUpdateTelmanAnspNr names the contact only during each call and
                    ' is set back to 0 afterwards.
                    If RARuntime.Instance.RAbWelcherKonvertierungsStand(5) = True Then
                        'Telman updaten
                        If dtAdresseNr > 0 Then
                            'Index aktualisieren. Das alter löschen:
                            If blnDatenbankZugriff = False Then
                                ' The old contact index is written with True and the new one,
                                ' further down, with False; both happen only on the file route.
                                Call IndexdateiAnsprechpartnerSchreiben(oldAdr, True)
                            End If

                            'neue Telmandaten melden
                            For Each ap In oldAdr.colAnsprechpartner
                                msUpDateTelManMobilalt = ap.sMobilTelefon
                                msUpDateTelManMobilneu = String.Empty
                                mlUpdateTelmanAnspNr = ap.lAnsprechpartnerNr

                                Call AdressDLL_UpDateTelman(dtAdresseNr, ap.sTelefon1, ap.sTelefon2, "", "")

                                mlUpdateTelmanAnspNr = 0

                            Next

                        End If

                    End If

                    If blnDatenbankZugriff = False Then
                        LogDatei("PutAdr " & ADR.Nr & " Ansprechpartner", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)
                        ' Contact files are written only on the file route, and the outcome only
                        ' decides the log status.
                        If AnsprechpartnerSchreiben(iOldAdrnr, ADR.colAnsprechpartner, sPath, False) = True Then
                            LogDatei("PutAdr " & ADR.Nr & " Ansprechpartner", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
                        Else
                            LogDatei("PutAdr " & ADR.Nr & " Ansprechpartner", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
                        End If
                    End If

                    If RARuntime.Instance.RAbWelcherKonvertierungsStand(5) = True Then

                        'Index
                        If blnDatenbankZugriff = False Then
                            Call IndexdateiAnsprechpartnerSchreiben(ADR, False)
                        End If

                        'Telman updaten mit der neuen Adr-Nr
                        For Each ap In ADR.colAnsprechpartner
                            msUpDateTelManMobilalt = String.Empty
                            msUpDateTelManMobilneu = ap.sMobilTelefon
                            mlUpdateTelmanAnspNr = ap.lAnsprechpartnerNr

                            Call AdressDLL_UpDateTelman(iOldAdrnr, "", "", ap.sTelefon1, ap.sTelefon2)

                            mlUpdateTelmanAnspNr = 0

                        Next

                    End If

                End If

                ' Bank connections are skipped for temporary addresses and for SQL saves.
                If (gbTemporäreAdr = False) And (blnDatenbankZugriff = False) And (ADR.colBankverbindung.bGeändert Or (bNeuAnlegen And ADR.colBankverbindung.Count > 0)) Then
                    LogDatei("PutAdr " & ADR.Nr & " Bankverbindung", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)
                    If BankSchreiben(iOldAdrnr, ADR.colBankverbindung, False) = True Then
                        LogDatei("PutAdr " & ADR.Nr & " Bankverbindung", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
                    Else
                        LogDatei("PutAdr " & ADR.Nr & " Bankverbindung", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
                    End If
                End If

                '     Go Mandanten App Passwort 
                If gbTemporäreAdr = False Then
                    LogDatei("PutAdr " & ADR.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)
                    ' The app password is written even after an SQL save; AppAkte data is written
                    ' only on the file route.
                    If GMAPasswortSchreiben(iOldAdrnr, ADR, sPath, False) = True Then
                        LogDatei("PutAdr " & ADR.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
                    Else
                        LogDatei("PutAdr " & ADR.Nr & " Go Mandanten App Passwort", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
                    End If

                    If blnDatenbankZugriff = False Then
                        '     AppAkte Daten schreiben
                        LogDatei("PutAdr " & ADR.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)
                        If AppAkteDatenSchreiben(iOldAdrnr, ADR, sPath, False) = True Then
                            LogDatei("PutAdr " & ADR.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
                        Else
                            LogDatei("PutAdr " & ADR.Nr & " AppAkte Daten schreiben", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
                        End If
                    End If

                    '    Adressbezug schreiben
                    Dim sLogAdressbezug As String = "PutAdr " & ADR.Nr & " Adressbezug schreiben"
                    Dim bAdressbezug As Boolean

                    LogDatei(sLogAdressbezug, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Gestartet, Nothing)
                    ' The address relation is written with the new Ver for every non-temporary
                    ' save in this branch, and its result only decides the log status.
                    bAdressbezug = AdressbezugSchreiben(iOldAdrnr, ADR.Ver, 1, sPath, False)
                    If bAdressbezug = True Then
                        LogDatei(sLogAdressbezug, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
                    Else
                        LogDatei(sLogAdressbezug, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
                    End If

                End If

            End If

            If blnDatenbankZugriff = False Then
                LogDatei("PutAdr " & ADR.Nr & "Schnell", LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Erfolgreich, Nothing)
            End If
        End If

        ' The notary settings are used up here, so a caller must set mlNotarnummer,
        ' mbNotarAdrSpeichern and msNotarPath again before each notary save.
        mlNotarnummer = 0
        mbNotarAdrSpeichern = False
        msNotarPath = Nothing

        'Adressen-Replication (.Net)
        '-------------------------------------------------------
        If (InStr(RARuntime.Instance.RADat(23), "Jaldelia") > 0) Then
            If (RARuntime.Instance.RAFileExist(RARuntime.Instance.RAAddBackSlash(System.Environment.SystemDirectory) & "AdressenReplication.dll") <> 0) Then
                On Error Resume Next
                Dim oErgAdressenReplication = CreateObject("AdressenReplication.clsRAKundenDaten", "")
                If (oErgAdressenReplication Is Nothing) Then
                    MsgBox("Verweis auf AdressenReplication konnte nicht erstellt werden!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Else
                    On Error GoTo PutAdresse_Error
                    oErgAdressenReplication.UpdateAdresse(ADR)

                    Dim oFehlerAdressenReplication = oErgAdressenReplication.Fehlerobj
                    With oFehlerAdressenReplication
                        If .Number <> 0 Then
                            Err.Raise(.Number, .Source, .Description, .HelpFile, .HelpContext)
                        End If
                    End With
                    oErgAdressenReplication = Nothing

                End If

            End If
        End If

        UpdateRCPItem(ADR)

        ' The new communication index is written only for kept, non-temporary addresses. As with
        ' the removal at the start, failures are logged and cleared.
        If iscomDataIndexingActive AndAlso gbTemporäreAdr = False And AdresseLöschen = False Then
            On Error Resume Next
            indexFileFunctions?.WriteCommunicationIndexFileData(ADR)
            If Err.Number <> 0 Then
                LogDatei($"Fehler beim Schreiben des Kommunikationsindexes. Nr: {Err.Number}, Beschreibung: {Err.Description}", LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler, Nothing)
                Err.Clear()
            End If
            On Error GoTo PutAdresse_Error
        End If

        If blnDatenbankZugriff = False Then

            ' The protocol entry names the action, and deletion takes precedence: a delete records
            ' gelöscht, otherwise bNeuAnlegen chooses between angelegt and geändert. SQL saves
            ' write no entry here.
            Dim strTemp As String = If(AdresseLöschen, "gelöscht", If(bNeuAnlegen, "angelegt", "geändert"))

            AppendToAddressProtocol(ADR, strTemp, gbTemporäreAdr)

        End If

        ' OMK entries are kept only for existing, kept, non-temporary addresses. Sel "M" updates
        ' them, and a change away from "M" removes them.
        If dtAdresseNr > 0 AndAlso AdresseLöschen = False AndAlso gbTemporäreAdr = False Then
            If ADR.Sel = "M" Then
                UpdateOMK(ADR)
            ElseIf oldAdr.Sel = "M" AndAlso ADR.Sel <> "M" Then
                RemoveOMK(ADR)
            End If
        End If

' Normal completion and every handled error end here, so the notary flag is cleared.
errEND:
        mbNotarAdrSpeichern = False
        Exit Sub
PutAdresse_Error:
        ' Errors 55, 70 and 75 (file already open, permission denied, path/file access error) are
        ' treated as a locked file: after a one-second pause, Resume repeats the failing
        ' statement. The first ten such errors retry silently. On the eleventh, iFehler is 10 and
        ' the user is asked: Retry (4) restarts the count, while Cancel closes h, logs an abort
        ' and leaves.
        Select Case Err.Number
            Case 55, 70, 75
                RARuntime.Instance.RABSleep(1000)
                If iFehler = 10 Then
                    sErg = "Ihr File " & sPathO & sAdrNrFill & vbCrLf
                    sErg = sErg & "wird gerade bearbeitet. Bitte wählen Sie >WIEDERHOLEN<" & vbCrLf
                    sErg = sErg & "um einen erneuten Versuch zu starten."
                    iAntwort = MsgBox(sErg, MsgBoxStyle.Information Or MsgBoxStyle.RetryCancel, "Information (LOCK)")
                    If iAntwort = 4 Then
                        iFehler = 0
                    Else
                        FileClose(h)
                        If bNeuAnlegen Then
                            LogDatei("PutAdr " & ADR.Nr & " Zeile: " & Erl() & "NR.:" & Err.Number, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Abbruch, Nothing)
                        Else
                            If Not bNeuAnlegen Then
                                If AdresseLöschen Then
                                    LogDatei("PutAdr " & ADR.Nr & " Zeile: " & Erl() & "NR.:" & Err.Number, LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Abbruch, Nothing)
                                Else
                                    LogDatei("PutAdr " & ADR.Nr & " Zeile: " & Erl() & "NR.:" & Err.Number, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Abbruch, Nothing)
                                End If
                            End If
                        End If
                        RaiseEvent AdressenError(Err)
                        GoTo errEND
                    End If
                End If
                iFehler = iFehler + 1
                ' AdressenError is raised on every retry, not only on the final failure.
                RaiseEvent AdressenError(Err)
                Resume
            Case Else
                ' Any other error is logged with its number and shown to the user. FileClose
                ' without arguments then closes all files opened with FileOpen before the event is
                ' raised and the method exits.
                If bNeuAnlegen Then
                    LogDatei("PutAdr " & ADR.Nr & " Zeile: " & Erl() & "NR.:" & Err.Number, LogDateien.AdressenDLL, AktionLog.Neuanlegen, StatusLog.Fehler, Nothing)
                Else
                    If Not bNeuAnlegen Then
                        If AdresseLöschen Then
                            LogDatei("PutAdr " & ADR.Nr & " Zeile: " & Erl() & "NR.:" & Err.Number, LogDateien.AdressenDLL, AktionLog.Löschen, StatusLog.Fehler, Nothing)
                        Else
                            LogDatei("PutAdr " & ADR.Nr & " Zeile: " & Erl() & "NR.:" & Err.Number, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Fehler, Nothing)
                        End If
                    End If
                End If
                RARuntime.Instance.RAMsgBoxEx("Fehler: " & Err.Number & vbCrLf & ErrorToString() & vbCrLf & "Zeile: " & Erl(), 64 + 0, "Funktion: putadresse", "", 0)
                FileClose()

        End Select
        RaiseEvent AdressenError(Err)
        GoTo errEND
    End Sub

End Class
