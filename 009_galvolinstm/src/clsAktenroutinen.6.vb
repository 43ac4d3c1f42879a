' Saves a case object (clsAkte) and, separately, its status text, either through the SQL layer or
' as files under the pool's "pr\" folder. PutAkte checks the case number, the read mode of the
' preceding read and the mandatory fields, then takes a per-case lock. Where a case limit or
' volume licence applies, it also takes a shared "aktlimit" lock and a counter record read with
' RADatDollarEx. It then hands the object to aktenSql.put_Akte_SQL or writes the pr, pb,
' participant, wv, info and ab parts in turn, skipping most later parts once an error is
' collected. Each PutAkte call clears the request flags mbAktenDLL_PutAkteNeueAkte and
' mvarAktenDLL_PutAkteZulassen, so callers must set them again before the next save.
' AktenStandSchreiben writes or deletes the status remark and planned follow-up action, retrying
' on I/O errors.
Option Explicit On 

Imports galvolin.common.control.Units
Imports Microsoft.Win32
Imports galvolin.common.control
Imports galvolin.common.dataAccess
Imports galvolin.common.dataAccess.models
Imports galvolin.common.datentypen
Imports galvolin.common.mechanics
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.stm.Classfactories
Imports galvolin.stm.Datenbankzugriff
Imports Selvolio.Central.Ui.Dialogs

Imports System.Data.SqlClient
Imports System.IO
Imports ADODB

Partial Public Class clsAktenroutinen

#Region "Attribute"




#End Region




#Region "PutAkte"

    ''' <summary>
    ''' Returns 0 on success, otherwise a negative code or the Number of the first collected error.
    ''' sAktenNr is ByRef: on the SQL path it is overwritten with the number returned by
    ''' put_Akte_SQL. Problems are gathered in mvarclsakte.colError rather than raised; untrapped
    ''' runtime errors go to Alle_Fehler.
    ''' </summary>
    Public Function PutAkte(ByRef sAktenNr As String, mvarclsakte As clsAkte) As Integer
        '###############################################################
        '#
        '#   Parameter(E/A) sAktenNr            : Aktennummer im Format "6rrr/jj"
        '#                   mvarclsakte        : Akte
        '#
        '#   Rückgabewerte  :   bei 0 funktion ok.
        '#
        '#
        '#   Achtung
        '#           Diese Funktion speichert im Netzwerk diese nur wieder wenn alle Daten vollständig gelesen wurden!
        '#           Verwendet werden hierzu die Routinenkonstannten RALese*, etwa RaLesePB
        '#           Zum Schreiben der Akte muss grundsätzlich dieser Parameter = RaAlleDatenLesen übergeben werden
        '###############################################################
        Dim lrc As Integer              'Returncode
        ' Used-case count from the licence record; it is raised by one for this save and written
        ' back at L2 only when the save returns 0.
        Dim laufendeAktenKostenlos As Integer
        Dim iLen As Integer
        ' Set only after the licence record was read and passed its checks; it gates the counter
        ' write-back at L2.
        Dim bLimitVorhanden As Boolean = False
        ' Volume limit read from the licence record; it is written back unchanged next to the new
        ' count.
        Dim lMax As Integer
        Dim sInfotext As String = String.Empty
        Dim AktO As String = String.Empty
        Dim bSchreiben As Boolean
        Dim lAkt As Integer
        Dim lAndern As Integer
        Dim bUnterAkte As Byte
        Dim lLfdNr As Integer
        Dim lAktNummer As Integer
        Dim bIstUnterAkte As Byte
        Dim bAktenAnlegen As Boolean = False
        Dim bOrdnerBearbeittenRaLese As Boolean
        Dim aktion As AktionLog
        Dim sAdmA As String

        Dim sInfoDatei As String = String.Empty

        Dim rp As clsError

        Dim i As Integer
        Dim bSperreAkten As Boolean
        ' aktenSperre holds the per-case lock under schluessel, and sMaximalAkten_pool_Akt_Sperre
        ' holds the shared limit lock under schluesselLimit; each is released with its own key.
        Dim aktenSperre As SperrenClass = Nothing
        Dim sMaximalAkten_pool_Akt_Sperre As SperrenClass = Nothing
        Dim schluessel As String = String.Empty
        Dim schluesselLimit As String = String.Empty

        On Error GoTo Alle_Fehler

        ' Resets the shared Nullstring field to 200 NUL characters at the start of every call.
        Nullstring = New String(Chr(0), 200)

        ' A fresh error collection per call, so the result computed at Fertigmachen reflects only
        ' this save.
        mvarclsakte.colError = New colError

        'Prüfen ob Aktennummer ungültig ist
        If Val(sAktenNr) > If(RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.TAPI3ProzedurenEntfernt) AndAlso RARuntime.Instance.RADat(697).Contains("G"), 999999, 99999) Then
            ' Val reads only the leading digits, so "6123/24" yields 6123. The upper bound is
            ' 999999 when the TAPI3ProzedurenEntfernt stage is reached and RADat(697) contains
            ' "G", otherwise 99999. A larger value shows a message and returns -9.
            MessageDialog.Show(RARuntime.Instance.RAGetText(RAResStringID.RASQLAKte_Gefüllt), My.Application.Info.Title)
            Err.Number = -9
            mvarclsakte.colError.Addcls(Err(), RARuntime.Instance.RAGetText(RAResStringID.RASQLAKte_Gefüllt), Erl())
            PutAkte = -9
            Exit Function
        End If

        ' Copy of the number as passed in; the number check, the lock key and the volume-licence
        ' split all use this copy.
        Dim sAktenNr_Holen As String = sAktenNr

        'Prüfen ob Akte neu angelegt wird oder nicht.
        'Wenn bAktenDLL_PutAkteNeueAkte == False Ablauf in bestehende akte: siehe 3.181
        'Wenn bAktenDLL_PutAkteZulassen == False Ablauf in bestehende akte: siehe 3.181
        If mbAktenDLL_PutAkteNeueAkte = False And mvarAktenDLL_PutAkteZulassen = True Then

            ' For an existing case without an explicit read mode, the mode the object was opened
            ' with is taken over, so the checks below compare against how it was actually read.
            If mlLeseArt = 0 Then
                If mvarclsakte.lWieWurdeAkteGelesen > 0 Then
                    mlLeseArt = mvarclsakte.lWieWurdeAkteGelesen
                    'Mindestens wie geöffnet lesen, Leseart wie geöffnet setzen
                End If
            End If

            ' Returns -1 when clsUnterakte.AktenNummerPrüfen rejects the number.
            If clsUnterakte.AktenNummerPrüfen(sAktenNr_Holen) = False Then
                PutAkte = -1  'RAzahl_Error
                Exit Function
            End If

            ' The case must have been read with PB. Unless only PR is written, KORR, Betreff and
            ' WV must also be set and RALeseKeineBeteiligte must be clear, otherwise -2. This
            ' keeps a save from writing parts that were never loaded.
            If (mlLeseArt And raEnumlleseart.RaLesePB) <> raEnumlleseart.RaLesePB Then
                PutAkte = -2  'RaLESEART_ERROR
                Exit Function
            End If

            'Rückwärtskompatibilität bei direktem DLL-Aufruf
            If mbNurPRSchreiben = False Then
                If (mlLeseArt And raEnumlleseart.RaLeseKorr) <> raEnumlleseart.RaLeseKorr Then
                    PutAkte = -2  'RaLESEART_ERROR
                    Exit Function
                End If
                If (mlLeseArt And raEnumlleseart.RaLeseBetreff) <> raEnumlleseart.RaLeseBetreff Then
                    PutAkte = -2  'RaLESEART_ERROR
                    Exit Function
                End If
                If (mlLeseArt And raEnumlleseart.RaLeseWV) <> raEnumlleseart.RaLeseWV Then
                    PutAkte = -2  'RaLESEART_ERROR
                    Exit Function
                End If
                If (mlLeseArt And raEnumlleseart.RALeseKeineBeteiligte) = raEnumlleseart.RALeseKeineBeteiligte Then
                    PutAkte = -2  'RaLESEART_ERROR
                    Exit Function
                End If

                If mvarAktenDLL_PutAkteZulassen = False Then
                    PutAkte = -3  'RaLESEART_ERROR
                    Exit Function
                End If

                ' Returns -12 when participant reading was switched off for GetAkte, yet the
                ' object's participant collection holds entries.
                If mbGetAkteBeteiligteNichtLesen = True Then
                    If mvarclsakte.colAktenbeteiligte.Count > 0 Then
                        PutAkte = -12
                        Exit Function
                    End If
                End If
            End If

        End If

        ' trenneAkte splits the number into lAkt, lAndern and the sub-case byte bUnterAkte, which
        ' every file routine below receives.
        trenneAkte(sAktenNr, lAkt, lAndern, bUnterAkte, False, True)

        ' The object counts as a sub-case only when the number carries no sub-case part and both
        ' sUnterakte and sHauptAkteZurUnterakte are filled. The result is mirrored into
        ' _IstUnterakte.
        If bUnterAkte = 0 AndAlso mvarclsakte.sUnterakte.Length > 0 AndAlso mvarclsakte.sHauptAkteZurUnterakte.Length > 0 Then
            mvarclsakte.bIsUnterakte = True
            _IstUnterakte = True
        Else
            mvarclsakte.bIsUnterakte = False
            _IstUnterakte = False
        End If


        '###############################################################
        '#       Admin Pfad lesen
        '###############################################################

        If Len(msAlternativerPool) > 0 Then
            ' The alternative pool wins over RAPLATZ.sPoolPath. "pr\" is then appended, and the
            ' folder is created in lower case if missing, before any log entry or file write uses
            ' it.
            sAdmA = msAlternativerPool
        Else
            sAdmA = RAPLATZ.sPoolPath
        End If

        sAdmA = RARuntime.Instance.RAAddBackSlash(sAdmA) & "pr\"
        If Not Directory.Exists(sAdmA) Then
            Directory.CreateDirectory(sAdmA.ToLower)
        End If


        'Untearktennummer in Hauptakte wandeln wenn liAkteID oder liAndern uner Autt 65535 gefüllt ist.
        If bUnterAkte > 0 Then
            If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.TAPI3ProzedurenEntfernt) Or m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
                ' On the file-based path, a sub-case number is mapped to an internal case number.
                ' When one is found, it replaces lAkt, and SubtractYearOffset removes the offset
                ' from lAndern.
                Dim IUnterakte As Integer = LiefereInterneUnterAktenNummer(lAndern, lAkt, bUnterAkte, sAdmA)
                If IUnterakte > 0 Then
                    lAkt = IUnterakte
                    lAndern = SubtractYearOffset(lAndern)
                End If
            End If
        End If

        ' Start entry in the Stammdaten log. When neither request flag is set, aktion keeps its
        ' default and no start entry is written.
        If mbAktenDLL_PutAkteNeueAkte Then
            aktion = AktionLog.Neuanlegen
            LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Gestartet, sAdmA)
        ElseIf mvarAktenDLL_PutAkteZulassen Then
            aktion = AktionLog.Ändern
            LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Gestartet, sAdmA)
        End If

        If mbAktenDLL_PutAkteNeueAkte Then
            'Beim Anlegen immer alle Daten lesen
            mlLeseArt = raEnumlleseart.RaAlleDatenLesen
            bAktenAnlegen = True
        End If

        ' Both request flags are cleared here, before any validation can exit. From here on,
        ' bAktenAnlegen carries the new-case state and mbAktenDLL_PutAkteNeueAkte is False.
        mbAktenDLL_PutAkteNeueAkte = False
        mvarAktenDLL_PutAkteZulassen = False

        ' Mandatory fields: a creation date whose Val is 0 gives -4, a clerk that is blank after
        ' trimming gives -6, and an empty short description gives -7. VB compares Nothing and ""
        ' as equal, so both fail.
        If Val(mvarclsakte.dtAnlagedatum) = 0 Then
            PutAkte = -4
            Exit Function
        End If

        If Trim(mvarclsakte.sAktensachbearbeiter) = vbNullString Then
            PutAkte = -6
            Exit Function
        End If

        If mvarclsakte.sAktenkurzbezeichnung = vbNullString Then
            PutAkte = -7
            Exit Function
        End If


        ' Aktensperre anfordern (und als "Platzhalter" reservieren)
        If Not AktenDLL_KeinenDatensatzLock Then

            ' Per-case lock under "A" plus the number without "/" and "-", e.g. "6123/24" gives
            ' "A612324". The text names the current user for anyone who is blocked.
            aktenSperre = New SperrenClass

            aktenSperre.bMitEigenemUnterverzeichnis = True
            schluessel = "A" & sAktenNr_Holen.Replace("/", "").Replace("-", "")


            aktenSperre.sAlternativerText =
                        "Die Akte: " & sAktenNr & " ist von Benutzer: " & rabenutzer.sName & " gesperrt."
            ' Retries with RABSleep(50) between attempts. After the 21st failure it shows the
            ' stored lock info: Retry restarts the count, and Cancel leaves the loop, after which
            ' the save goes on.
            While aktenSperre.Sperren(schluessel) = False
                i = i + 1
                RARuntime.Instance.RABSleep(50)
                ' Wenn mehr als 20 Versuche gescheitert sind, Option zum Einbrechen anbieten
                If i > 20 Then
                    sInfotext = aktenSperre.SperrInfoLesen(schluessel)
                    If RARuntime.Instance.RAMsgBoxEx(sInfotext, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Information, "Information", "", 0) = MsgBoxResult.Retry Then
                        i = 0
                    Else
                        Exit While
                    End If
                End If

            End While
        End If

        ' Pruefungen      (prueft auch, ob gerade jemand anderes an dieser Akte arbeitet)
        If glAktenBegrenzung > 0 OrElse (gbVolumenLizenz AndAlso Not mvarclsakte.bUnterAktenAlteStruktur AndAlso bAktenAnlegen) Then
            '   Maximal erlaubte Anzahl Akten
            'Service-Masken 2.1.3 !!!
            If gbVolumenLizenz Then
                ' trenneAkte is called again on the kept copy to obtain lAktNummer, which the code
                ' below compares with calendar years.
                trenneAkte(sAktenNr_Holen, lLfdNr, lAktNummer, bIstUnterAkte, False, True)
                ' Uses the current year; a year before 2007 collects -20 and skips to
                ' Fertigmachen.
                Dim lAbt As Integer = Year(Now)
                If lAbt < 2007 Then
                    Err.Number = -20
                    mvarclsakte.colError.Addcls(Err(), gcsTEXT_VOLUMENLIZENZ_2007, 0)
                    GoTo Fertigmachen
                End If

                ' Accepted years run from ErstesVorjahr to the current year inclusive. A number
                ' outside that range collects -21 with a text naming the range.
                Dim ErstesVorjahr As Integer = ErstesVorjahrErmitteln(lAbt)

                ' Prüfung der zulässigen Jahre
                If lAktNummer < ErstesVorjahr OrElse lAktNummer > lAbt Then
                    Err.Number = -21
                    Dim HinweisText As String = HinweistextZulaessigeJahreBeiVolumenlizenzErzeugen(ErstesVorjahr, lAbt)
                    mvarclsakte.colError.Addcls(Err(), HinweisText, 0)
                    GoTo Fertigmachen
                End If

            End If

            ' Diese Prüfung gilt auch für die SQL-Version, da es um die Anzahl der Akten bzw. die Gesamtzahl der Volumina geht - nicht um das Jahr


            '   Lesen zum Zugriff
            sMaximalAkten_pool_Akt_Sperre = New SperrenClass With {.bMitEigenemUnterverzeichnis = True, .sAlternativerPath = RAPLATZ.sDatPath}

            ' The shared "aktlimit" lock in RAPLATZ.sDatPath serialises reading, incrementing and
            ' writing the counter between concurrent saves. Its text names the user and case for
            ' anyone who waits.
            With sMaximalAkten_pool_Akt_Sperre
                .sAlternativerText = "Der Benutzer " & rabenutzer.lNummer.ToString &
                                     " (" & rabenutzer.sName &
                                     ") bearbeitet gerade die Akte " &
                                     sAktenNr_Holen &
                                     ". Warten Sie bitte, bis die Bearbeitung beendet wurde."
            End With


            schluesselLimit = "aktlimit"

            i = 0
            ' Makes ten attempts with RABSleep(gconstMaxAkten_kostenlos) between them, then shows
            ' a system-modal Retry/Cancel box on each further failure. Cancel leaves bSperreAkten
            ' False, which collects -9.
            Do
                bSperreAkten = sMaximalAkten_pool_Akt_Sperre.Sperren(schluesselLimit)
                If bSperreAkten Then Exit Do

                'Wenn mehr als 10 Versuche gescheitert sind, Option zum Einbrechen anbieten (30.07.2019)
                If i < 10 Then
                    i += 1
                    RARuntime.Instance.RABSleep(gconstMaxAkten_kostenlos)
                ElseIf MsgBox(sMaximalAkten_pool_Akt_Sperre.SperrInfoLesen(schluesselLimit), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "Akte speichern") = MsgBoxResult.Retry Then
                    i = 0
                Else
                    Exit Do
                End If

            Loop


            If bSperreAkten = False Then
                Err.Number = -9
                mvarclsakte.colError.Addcls(Err(), sMaximalAkten_pool_Akt_Sperre.sAlternativerText, 0)
                GoTo Fertigmachen
            End If


            ' Picks the record index: 525 for a fixed case limit, otherwise 700 plus lAktNummer
            ' Mod gconstMaxAkten_kostenlos, so the volume record depends on the year part of the
            ' number.
            If glAktenBegrenzung > 0 Then
                iLen = 525
            Else
                If gbVolumenLizenz Then iLen = 700 + lAktNummer Mod gconstMaxAkten_kostenlos
            End If

            ' Reads the record at index iLen from RAPLATZ.sDatPath into sInfoDatei. A non-zero
            ' result collects -9 and skips to Fertigmachen.
            lrc = RARuntime.Instance.RADatDollarEx(iLen, sInfoDatei, RAPLATZ.sDatPath)
            If lrc = 0 Then
                lMax = 0
                laufendeAktenKostenlos = 0
                If glAktenBegrenzung > 0 Then
                    ' Fixed-limit layout is Chr(1), four characters holding the count, then
                    ' Chr(2); without both markers the count starts at 0. A count at or above
                    ' glAktenBegrenzung fails. Within ten of the limit a warning shows the
                    ' remainder, e.g. limit 500 and count 493 warn of 7, and 494 is later stored.
                    If Mid(sInfoDatei, 1, 1) = Chr(1) And Mid(sInfoDatei, 6, 1) = Chr(2) Then
                        laufendeAktenKostenlos = RARuntime.Instance.RAMakeLongFromString(Mid(sInfoDatei, 2, 4))
                    End If
                    If laufendeAktenKostenlos >= glAktenBegrenzung Then
                        Err.Number = -9
                        mvarclsakte.colError.Addcls(Err(), gconstMaxAktenText, 0)
                        GoTo Fertigmachen
                    ElseIf laufendeAktenKostenlos >= glAktenBegrenzung - 10 Then
                        MaxAktenWarnungsText(glAktenBegrenzung - laufendeAktenKostenlos)
                    End If
                    laufendeAktenKostenlos = laufendeAktenKostenlos + 1
                    bLimitVorhanden = True
                ElseIf gbVolumenLizenz Then
                    ' Volume layout holds the limit in characters 2 to 5 and the used count in
                    ' characters 7 to 10, matching the "[max|count]" text written at L2. The same
                    ' rules apply: at the limit -9, within ten a warning, then the count plus one.
                    lMax = RARuntime.Instance.RAMakeLongFromString(Mid(sInfoDatei, 2, 4))
                    laufendeAktenKostenlos = RARuntime.Instance.RAMakeLongFromString(Mid(sInfoDatei, 7, 4))
                    If laufendeAktenKostenlos >= lMax Then
                        Err.Number = -9
                        mvarclsakte.colError.Addcls(Err(), gcsTEXT_AKTENVOLUMEN_LEER, 0)
                        GoTo Fertigmachen
                    ElseIf laufendeAktenKostenlos >= lMax - 10 Then
                        MaxAktenWarnungsText(lMax - laufendeAktenKostenlos)
                    End If

                    laufendeAktenKostenlos = laufendeAktenKostenlos + 1
                    bLimitVorhanden = True
                End If

            Else
                '   Fehler
                Err.Number = -9
                mvarclsakte.colError.Addcls(Err(), "Bei der Prüfung einer limitierten Version ist ein Fehler aufgetreten.", 0)
                GoTo Fertigmachen
            End If

        End If

        'Die sAktKZPrg ist als property mit lesen und schreiben ausgestattet, außerdem wird die Aktenkennzeichen immer mit einem Leerzeichen ersetzt.
        'Dies geschieht, um zu gewährleisten das die Aktenkennzeichen (Warnungskennzeichen) nicht verloren geht. Sollte in der Akte das Kennzeichen bereits enthalten sein, wird es durchgeschrieben,
        'sonst wird es leer geschrieben.
        'Zulässige Kennzeichen siehe Warnungen.txt
        If String.IsNullOrEmpty(mvarclsakte.sAktenkennzeichen) Then
            If Not String.IsNullOrEmpty(mvarclsakte.sAktenArt) Then  'Wenn mvarclsakte.sAktenArt gefüllt ist, sAktenkennzeichen aus sAktenArt abbilden.
                mvarclsakte.sAktenkennzeichen = mvarclsakte.sAktenArt
            End If
        End If
        ' Normalises the case flag. Nothing becomes empty, and only the trimmed text before the
        ' first tab is kept, e.g. "W" & vbTab & "x" gives "W". Unless RADat(607) contains "A",
        ' anything longer than one character is cleared. sAktenArt is then made equal to it.
        If mvarclsakte.sAktenkennzeichen Is Nothing Then mvarclsakte.sAktenkennzeichen = String.Empty
        If mvarclsakte.sAktenkennzeichen.Length > 0 Then mvarclsakte.sAktenkennzeichen = mvarclsakte.sAktenkennzeichen.Split(vbTab(0))(0).Trim
        If Not RARuntime.Instance.RADat(607).Contains("A") AndAlso mvarclsakte.sAktenkennzeichen.Length > 1 Then
            mvarclsakte.sAktenkennzeichen = String.Empty
        End If

        If mvarclsakte.sAktenArt Is Nothing Then mvarclsakte.sAktenArt = String.Empty
        If mvarclsakte.sAktenArt <> mvarclsakte.sAktenkennzeichen Then
            mvarclsakte.sAktenArt = mvarclsakte.sAktenkennzeichen
        End If


        ' Ablauf ab 2009
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.TAPI3ProzedurenEntfernt) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then

            ' SQL path: taken from the TAPI3ProzedurenEntfernt stage on, unless SQL storage is
            ' temporarily switched off.
            mvarclsakte.bAktenAufSQLServerAbgeschaltet = False

            ' ID Wiedervorlagegrund an den ID Textstring anhängen
            If mvarclsakte.colWiedervorlagen IsNot Nothing Then
                ' Each follow-up whose original reason text is filled gets its reason ID from
                ' SchreibeWVGrund before the object is stored.
                For lB As Integer = 0 To mvarclsakte.colWiedervorlagen.Count - 1
                    With mvarclsakte.colWiedervorlagen.Item(lB)
                        If .sWiedervorlageGrundAlsTextOrginal.Length > 0 Then
                            .lWiedervorlageGrund = SchreibeWVGrund(.lWiedervorlageGrund, .sWiedervorlageGrundAlsTextOrginal)
                        End If
                    End With
                Next
            End If

            mvarclsakte.sAktennummer = sAktenNr

            ' The read mode passed to SQL is the object's own LeseArt unless that is keine;
            ' otherwise mlLeseArt is used.
            Dim ilesearteAufSQL As raEnumlleseart
            If mbAktenDLL_PutAkteNeueAkte Then
                ilesearteAufSQL = raEnumlleseart.RaAlleDatenLesen
            Else
                If mvarclsakte.LeseArt <> raEnumlleseart.keine Then
                    ilesearteAufSQL = CType(mvarclsakte.LeseArt, raEnumlleseart)
                Else
                    ilesearteAufSQL = mlLeseArt
                End If
            End If
            ' put_Akte_SQL returns the stored number, which replaces the caller's sAktenNr; an
            ' empty result means -8. Both outcomes jump straight to the counter update at L2.
            sAktenNr = aktenSql.put_Akte_SQL(mvarclsakte, bAktenAnlegen, ilesearteAufSQL)
            If sAktenNr = String.Empty Then
                PutAkte = -8
                GoTo L2
            End If
            PutAkte = 0
            GoTo L2

        End If


        ' So geht es bis Jetzt 31.12.2008

        ' Anlegen

        On Error Resume Next

        ' File path: for an existing case, the current pr, and depending on the mode pb and wv,
        ' are read into a separate clsAkte under Resume Next. Each failure is collected with Err
        ' and Erl.
        Dim org As New clsAkte
        ' 3.181 Use_NL 0 -> ist bereits alles in Akt drin !??!
        mbNamensListenNichtSchreiben = True

        If bAktenAnlegen = False Then
            '   Lesen
            'hier ist myAkte schon gefüllt (17.12.2009)
            bOrdnerBearbeittenRaLese = lese_pr(org, lAkt, lAndern, sAdmA)
            If bOrdnerBearbeittenRaLese = False Then
                mvarclsakte.colError.Addcls(Err(), "Funktion: lese_pr", Erl())
            End If

            If (mlLeseArt And raEnumlleseart.RaLesePB) = raEnumlleseart.RaLesePB Then
                bOrdnerBearbeittenRaLese = lese_pb(org, lAkt, lAndern, sAdmA)
                If bOrdnerBearbeittenRaLese = False Then
                    mvarclsakte.colError.Addcls(Err(), "Funktion: lese_pb", Erl())
                End If
            End If

            If mbNurPRSchreiben = False Then
                If (mlLeseArt And raEnumlleseart.RaLeseWV) = raEnumlleseart.RaLeseWV Then
                    bOrdnerBearbeittenRaLese = lese_wv(org, lAkt, lAndern, sAdmA)
                    If bOrdnerBearbeittenRaLese = False Then
                        mvarclsakte.colError.Addcls(Err(), "Funktion: lese_wv", Erl())
                    End If
                End If
            End If

        End If

        On Error GoTo Alle_Fehler

        If mvarclsakte.colError.Count > 0 Then
            Exit Function
        End If

        ' Wenn beim Einlesen der Akte Fehler aufgetreten sind, darf die alte Akte nicht gelöscht werden

        On Error Resume Next

        ' PR is written first and is mandatory: on failure the call returns -8 at once.
        If schreibe_pr(mvarclsakte, lAkt, lAndern, sAdmA, False) = False Then
            PutAkte = -8
            mvarclsakte.colError.Addcls(Err(), "Funktion: schreibe_pr", Erl())
            PutAkte = -8
            Exit Function
        End If

        'PB zur AKTE 31.12.2008
        If (mlLeseArt And raEnumlleseart.RaLesePB) = raEnumlleseart.RaLesePB Then
            ' Optional parts are written only while colError is empty, so one failure stops the
            ' remaining guarded parts. Participants and the case memo have no such guard.
            If mvarclsakte.colError.Count = 0 Then
                bOrdnerBearbeittenRaLese = schreibe_pb(mvarclsakte, lAkt, lAndern, sAdmA)
                If bOrdnerBearbeittenRaLese = False Then
                    mvarclsakte.colError.Addcls(Err(), "Funktion: schreibe_pb", Erl())
                    PutAkte = -8
                End If
            End If
        End If

        If mbNurPRSchreiben Then
            ' Hier nix tun
        Else

            ' Participants are written unless the read mode includes RALeseKeineBeteiligte.
            If (mlLeseArt And raEnumlleseart.RALeseKeineBeteiligte) <> raEnumlleseart.RALeseKeineBeteiligte Then

                bOrdnerBearbeittenRaLese = schreibe_beteiligte(mvarclsakte, lAkt, lAndern, sAdmA)
                If bOrdnerBearbeittenRaLese = False Then
                    mvarclsakte.colError.Addcls(Err(), "Funktion: schreibe_beteiligte", Erl())
                    PutAkte = -8
                End If
            End If

            'WV zur AKTE 31.12.2008
            If (mlLeseArt And raEnumlleseart.RaLeseWV) = raEnumlleseart.RaLeseWV Then
                If mvarclsakte.colError.Count = 0 Then
                    bOrdnerBearbeittenRaLese = schreibe_wv(mvarclsakte, lAkt, lAndern, sAdmA)
                    If bOrdnerBearbeittenRaLese = False Then
                        mvarclsakte.colError.Addcls(Err(), "Funktion: schreibe_wv", Erl())
                        PutAkte = -8
                    Else

                        ' Under Resume Next, follow-up remarks are written only when no runtime
                        ' error is pending. If that write fails, the failure is collected and Err
                        ' is cleared.
                        If Err.Number = 0 Then
                            bSchreiben = WVBemerkungenSchreiben(mvarclsakte.colWiedervorlagen)
                            If bSchreiben = False Then
                                mvarclsakte.colError.Addcls(Err(), "Die Funktion WVBemerkungSchreiben wurde nicht erfolgreich ausgeführt.", Erl())
                                Err.Clear()
                                PutAkte = -8
                            End If
                        End If
                    End If
                End If
            End If

            'InfoDateiSchreiben 
            If (mlLeseArt And raEnumlleseart.RaLeseInfo) = raEnumlleseart.RaLeseInfo Then
                If mvarclsakte.colError.Count = 0 Then
                    'Der InfoDateiSchreiben Text schreibt nur eine Information in die Datei.
                    'Das lesen wird in der RAMDLL.dll unter der Funktion RAInfodateic gemacht.
                    If Not schreibe_info(mvarclsakte, lAkt, lAndern, sAdmA, bUnterAkte) Then
                        mvarclsakte.colError.Addcls(Err(), "Funktion: InfoDatenSchreiben", Erl())
                        PutAkte = -8
                    End If
                End If
            End If

            'AB & GH zur AKTE 31.12.2008
            If ((mlLeseArt And raEnumlleseart.RALeseOnlineAufschlag) = raEnumlleseart.RALeseOnlineAufschlag) Or ((mlLeseArt And raEnumlleseart.RaLeseAktenNotiz) = raEnumlleseart.RaLeseAktenNotiz) Or ((mlLeseArt And raEnumlleseart.RaAlleDatenLesen) = raEnumlleseart.RaAlleDatenLesen) Then
                ' The ab part is written when the mode includes online surcharge or case note, or
                ' every bit of RaAlleDatenLesen.
                If mvarclsakte.colError.Count = 0 Then
                    bOrdnerBearbeittenRaLese = schreibe_ab(mvarclsakte, lAkt, lAndern, sAdmA)
                    If bOrdnerBearbeittenRaLese = False Then
                        mvarclsakte.colError.Addcls(Err(), "Funktion: Schreibe_Aktenbeteiligte", Erl())
                        PutAkte = -8
                    End If
                End If
            End If

            ' AktenNotiz
            If ((mlLeseArt And raEnumlleseart.RaLeseAktenNotiz) = raEnumlleseart.RaLeseAktenNotiz) Then
                AktenMemoSchreiben(sAktenNr, mvarclsakte.sAktenNotiz)
            End If

            'Fehler ins Logfile Schreiben.
            If mvarclsakte.colError.Count > 0 Then
                ' Logs each collected error as description, number and line, then an end entry
                ' marked Fehler or Erfolgreich.
                For Each rp In mvarclsakte.colError
                    LogDatei(rp.Description & vbTab & rp.Number & vbTab & rp.lZeilennummer, LogDateien.Stammdaten, aktion, StatusLog.Fehler, sAdmA)
                Next
                LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Fehler, sAdmA)
            Else
                LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Erfolgreich, sAdmA)
            End If

        End If 'bMNurPRSchreiben

        '###############################################################################
Fertigmachen:
        ' Common exit: resets mbNurPRSchreiben, releases the per-case lock if one was created, and
        ' derives the result.
        mbNurPRSchreiben = False

        If Not aktenSperre Is Nothing Then
            aktenSperre.Entsperren(schluessel)
        End If
        aktenSperre = Nothing

        ' The result is 0, or the Number of the first collected error (the collection is 1-based),
        ' e.g. -21 from the year check.
        PutAkte = 0
        If mvarclsakte.colError.Count > 0 Then PutAkte = mvarclsakte.colError.Item(1).Number

        'Fehler im Log ausgeben 29.01.2014
        If mvarclsakte.colError.Count > 0 Then
            For Each rp In mvarclsakte.colError
                LogDatei(rp.Description & vbTab & rp.Number & vbTab & rp.lZeilennummer, LogDateien.Stammdaten, aktion, StatusLog.Fehler, sAdmA)
            Next
            LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Fehler, sAdmA)
        Else
            LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Erfolgreich, sAdmA)
        End If

L2:
        ' L2 writes the counter back only if the licence record was checked and the result is 0,
        ' so a failed save uses no case. The limit lock is released only if it was obtained.
        If glAktenBegrenzung > 0 OrElse (gbVolumenLizenz AndAlso Not mvarclsakte.bUnterAktenAlteStruktur) Then
            If bLimitVorhanden = True Then
                'Zähler der angelegten Akten speichern
                If PutAkte = 0 Then
                    If glAktenBegrenzung > 0 Then
                        ' The fixed-limit record is rebuilt in a 20-character buffer as Chr(1),
                        ' the count and Chr(2); the volume record is written as "[" max "|" count
                        ' "]".
                        sInfotext = Space(20)
                        Mid(sInfotext, 1, 6) = Chr(1) & RARuntime.Instance.RAMakeStringFromLong(laufendeAktenKostenlos) & Chr(2)
                    ElseIf gbVolumenLizenz Then
                        sInfotext = "[" & RARuntime.Instance.RAMakeStringFromLong(lMax) & "|" & RARuntime.Instance.RAMakeStringFromLong(laufendeAktenKostenlos) & "]"
                    End If
                    RARuntime.Instance.RAWriteDatDollarEx(iLen, sInfotext, RAPLATZ.sDatPath)
                End If
            End If
            If Not sMaximalAkten_pool_Akt_Sperre Is Nothing Then
                If bSperreAkten Then
                    sMaximalAkten_pool_Akt_Sperre.Entsperren(schluesselLimit)
                End If
            End If
        End If
        Exit Function

Alle_Fehler:
        ' Records the runtime error with its line, logs every collected error plus an end entry,
        ' and resets the per-call state. The function returns whatever PutAkte held when the error
        ' occurred.
        mvarclsakte.colError.Addcls(Err(), "Funktion: Allgemeiner Fehler in der Routine PutAkte", Erl())

        'Fehler ins Logfile Schreiben.
        If mvarclsakte.colError.Count > 0 Then
            For Each rp In mvarclsakte.colError
                LogDatei(rp.Description & vbTab & rp.Number & vbTab & rp.lZeilennummer, LogDateien.Stammdaten, aktion, StatusLog.Fehler, sAdmA)
            Next
            LogDatei("PutAkte für Akte:" & sAktenNr, LogDateien.Stammdaten, aktion, StatusLog.Fehler, sAdmA)
        End If

        aktenSperre = Nothing

        mbNurPRSchreiben = False

    End Function

#End Region

    ''' <summary>
    ''' Stores the status remark and planned follow-up action, through aktenSql on the SQL path or
    ''' otherwise as a two-line text file, and returns True on success. The attribute prevents the
    ''' method from being inlined or optimised.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Friend Function AktenStandSchreiben(cAkte As clsAkte, llfdnummer As Integer, vonjahr As Integer, yunterakte As Byte) As Boolean
        Dim erg As Boolean = False
        Dim counter As Integer = 0
        ' AKTensTAND
        Dim fehlermldung As String = "Der Sachstand zur Akte " & cAkte.sAktennummer & " konnte nicht gespeichert werden." & Environment.NewLine & Environment.NewLine
        ' The loop repeats only after an IOException. The tenth I/O failure shows the message and
        ' returns False; any other exception shows it at once and returns False.
        Do While True
            Try
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.TAPI3ProzedurenEntfernt) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
                    erg = aktenSql.aktenstandschreiben(cAkte.sAktennummer, cAkte.clsInfoDatei.sBemerkung, cAkte.clsInfoDatei.sGeplanteFolgeaktion)
                Else
                    ' Akt Stand
                    ' bei allen Konvertierungsstufen könnte dies schon aufgespielt sein

                    Dim sDateiname As String = LiefereAktStandDateiname(cAkte.sAktennummer, llfdnummer, vonjahr, cAkte.bIsUnterakte)

                    Dim stdDatei As String = sDateiname
                    Dim sPfadinDatei As String = String.Empty
                    ' RASplitABC is given the marker "aktstand\"; the resulting sPfadinDatei is
                    ' used only in log texts.
                    Call RARuntime.Instance.RASplitABC(stdDatei, sPfadinDatei, "aktstand\")

                    ' Len treats Nothing as 0, so missing texts count as empty. When either text
                    ' is filled, any Nothing is replaced by "" so lengths can be logged and both
                    ' lines written.
                    If Len(cAkte.clsInfoDatei.sBemerkung) > 0 Or Len(cAkte.clsInfoDatei.sGeplanteFolgeaktion) > 0 Then
                        If IsNothing(cAkte.clsInfoDatei.sBemerkung) Then
                            cAkte.clsInfoDatei.sBemerkung = String.Empty
                        End If
                        If IsNothing(cAkte.clsInfoDatei.sGeplanteFolgeaktion) Then
                            cAkte.clsInfoDatei.sGeplanteFolgeaktion = String.Empty
                        End If
                        ' The log folder is the directory two levels above the status file.
                        LogDatei(sPfadinDatei & " schreiben " & cAkte.clsInfoDatei.sBemerkung.Length.ToString & " " & cAkte.clsInfoDatei.sGeplanteFolgeaktion.Length.ToString, LogDateien.Stammdaten, AktionLog.keine, StatusLog.test, Path.GetDirectoryName(Path.GetDirectoryName(sDateiname)))
                        Dim verzname As String = RARuntime.Instance.RAStripFilename(sDateiname)
                        ' Creates the folder in lower case when RADirExist returns 0. It then
                        ' overwrites the file with the remark and the follow-up action, each
                        ' followed by CRLF, in the system default encoding.
                        If RARuntime.Instance.RADirExist(verzname) = 0 Then
                            Call RARuntime.Instance.RACreatePath(verzname.ToLower)
                        End If
                        FileIO.FileSystem.WriteAllText(sDateiname, cAkte.clsInfoDatei.sBemerkung & vbCrLf & cAkte.clsInfoDatei.sGeplanteFolgeaktion & vbCrLf, False, Text.Encoding.Default)
                    Else
                        ' When both texts are empty, an existing file is deleted. A failing Kill
                        ' is ignored, and the result is still True.
                        If RARuntime.Instance.RAFileExist(sDateiname) <> 0 Then
                            LogDatei(sPfadinDatei & " löschen", LogDateien.Stammdaten, AktionLog.keine, StatusLog.test, Path.GetDirectoryName(Path.GetDirectoryName(sDateiname)))
                            Try
                                Kill(sDateiname)
                            Catch
                            End Try
                        End If
                    End If
                    erg = True
                End If
                Exit Do
            Catch ex As IOException
                counter += 1
                If counter >= 10 Then
                    MsgBox(fehlermldung & ex.Message & Environment.NewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "AktenStandSchreiben")
                    Exit Do
                End If
                RARuntime.Instance.RABSleep(500)
            Catch ex As Exception
                MsgBox(fehlermldung & ex.Message & Environment.NewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "AktenStandSchreiben")
                Exit Do
            End Try
        Loop
        Return erg
    End Function

End Class
