Imports System.ComponentModel
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports Selvolio.Central.Ui.Dialogs

Partial Public Class clsAktenroutinen

    ''' <summary>
    ''' This value is also the year modulus and the lock-retry wait, so changing it alters year
    ''' arithmetic as well.
    ''' </summary>


#Region "AktenNrErmittelnUndPruefen()"
    '--------------------------------------------------------------------------------------------------------
    ' AktenNrErmittelnUndPruefen()
    '--------------------------------------------------------------------------------------------------------
    ' Parameter:
    ' 1. In- (und Out-) Parameter = Übergabe der vorhandenen Aktennummer oder Rückgabe der ermittelten neuen
    '    Aktennummer
    ' 2. In-Parameter = mit oder ohne Jahrgang
    ' 3. Parameter: Bei Rückgabe der neuen Aktennummer wird hier True zurückgegeben
    ' 4. Parameter: Übergabe, ob ein Datensatz Init angelegt werden soll
    '
    '------------------------------------------------------------------------------------
    ' AtkenDLL Aufruf:     AktDLL(110000
    '------------------------------------------------------------------------------------
    Public Function AktenDLL_AktenNrErmittelnUndPrüfen(ByRef sAktenNr As String,
                                                     Optional ByVal Jahrgang As Integer = -1,
                                                     Optional ByRef NeueAktennummerAutomatisch As Boolean = False,
                                                     Optional ByRef MitDatensatzInit As Boolean = True) As Boolean

        Dim FAkte As New clsAkte
        Dim oSperre As SperrenClass
        Dim cJahr As String = vbNullString
        Dim sTemp As String = String.Empty
        Dim sMeldung As String = String.Empty
        Dim cDat1 As String = Chr(1)
        Dim cDat2 As String = Chr(2)
        Dim sNeueAktennummer As String = String.Empty
        Dim sPoolPath As String = String.Empty
        Dim sTitel As String = "Neue Aktennummer ermitteln"
        Dim lErrNr1 As Integer
        Dim sErrDesc As String
        Dim sErrHelpFile As String
        Dim lErrHelpContext As Integer
        Dim sErrSource As String

#Region "lokale Variablen"
        Dim lJahr As Integer
        Dim lErsteJahr As Integer
        Dim lAkt As Integer
        Dim lAkt2 As Integer
        Dim lNummernkreis As Integer
        Dim lSDat As Integer
        Dim lDDat As Integer
        Dim lReferat As Integer
        Dim lIndex As Integer
        Dim lErrMsgBoxResult As MsgBoxResult
        Dim bAktennummerGesperrt As Boolean
        Dim bDatensatzInitGefunden As Boolean
        Dim bNamensListenNichtSchreibenGesetzt As Boolean
#End Region

        On Error GoTo Err_Trap
        Err.Clear()
        AktenDLL_AktenNrErmittelnUndPrüfen = False

        ' msAlternativerPool must be a string, empty meaning none. Nothing raises an error on
        ' .Length.
        If msAlternativerPool.Length > 0 Then
            sPoolPath = msAlternativerPool
        Else
            sPoolPath = RAPLATZ.sPoolPath
        End If

        sPoolPath = RARuntime.Instance.RAAddBackSlash(sPoolPath) & "pr\"

        '----------------------------------------------------------------------------
        'Anzahl der maximal anlegbaren Akten im gewünschten Jahrgang ermitteln
        'Dazu die in Parameter 100 (Volllizenz  Demolizenz 029) gespeicherte
        'Berechtigung übernehmen
        '----------------------------------------------------------------------------

        Dim lAktuellesJahr As Integer = Year(Now)

        ' A given file number always takes precedence, and its last two characters supply the
        ' year, so Jahrgang is ignored. A non-numeric ending raises an error that goes to
        ' Err_Trap.
        If sAktenNr.Length > 0 Then
            lJahr = Right(sAktenNr, 2)
        Else
            If Jahrgang < 0 Then
                lJahr = lAktuellesJahr
            Else
                lJahr = Jahrgang
            End If
        End If

        ' Reduces any year to two digits, for example 2024 to 24. gconstMaxAkten_kostenlos doubles
        ' as the modulus here.
        lJahr = lJahr Mod gconstMaxAkten_kostenlos


        'Aktenbegrenzung prüfen, alternativ VolumenLizenz prüfen
        If glAktenBegrenzung > 0 Or gbVolumenLizenz Then
            If gbVolumenLizenz Then
                lErsteJahr = lJahr

                ' Vierstellige Jahreszahl konstruieren
                If lErsteJahr < 70 Then
                    ' Two-digit pivot at 70: 24 becomes 2024 and 85 becomes 1985.
                    lErsteJahr = lErsteJahr + 2000
                Else
                    lErsteJahr = lErsteJahr + 1900
                End If

                'nur Akten ab dem Jahr 2007 anlegen, aber nicht in der Zukunft
                If lAktuellesJahr < 2007 Then

                    MsgBox(gcsTEXT_VOLUMENLIZENZ_2007, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, sTitel)
                    sAktenNr = String.Empty
                    Exit Function
                End If

                Dim iVorjahr As Integer = ErstesVorjahrErmitteln(lAktuellesJahr)

                'Jahr zu alt oder zu neu? > keine Lizenz
                If lErsteJahr < iVorjahr Or lErsteJahr > lAktuellesJahr Then

                    MsgBox(HinweistextZulaessigeJahreBeiVolumenlizenzErzeugen(iVorjahr, lAktuellesJahr),
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, sTitel)
                    sAktenNr = String.Empty
                    Exit Function
                End If
            End If

            ''Anzahl der bislang angelegten Akten im gewünschten Jahr ermitteln
            'die Akten nach Jahren getrennt notieren
            Dim bMaxAktenlookupOK As Boolean = False
            Dim lAktenMaxlookupIndex As Integer
            Dim sAktenMaxlookupdaten As String

            If glAktenBegrenzung > 0 Then
                'Nur volle Jahre
                lAktenMaxlookupIndex = 525
            ElseIf gbVolumenLizenz Then
                'jahresreferenzierte Summe der Akten
                lAktenMaxlookupIndex = 700 + lJahr
            End If

            Dim riResult As Integer
            ' Any nonzero result counts as a failed lookup and blocks creation, with sAktenNr
            ' cleared.
            riResult = RARuntime.Instance.RADatDollarEx(lAktenMaxlookupIndex, sAktenMaxlookupdaten, RAPLATZ.sDatPath)
            'Was immer wir abgeholt haben nun auswerten:
            If riResult = 0 Then
                'Entweder Akten im Jahr Referenziert oder Gesamtaktenzahl
                If glAktenBegrenzung > 0 Then
                    'Gesamtzahl der Akten
                    If Left(sAktenMaxlookupdaten, 1) = cDat1 And Mid(sAktenMaxlookupdaten, 6, 1) = cDat2 Then
                        ' Framed record: Chr(1), then a four-character count, then Chr(2).
                        ' Creation is blocked when the count reaches glAktenBegrenzung. If the
                        ' markers are missing, an empty framed record of 20 characters with a zero
                        ' count is written and creation continues.
                        If RARuntime.Instance.RAMakeLongFromString(Mid$(sAktenMaxlookupdaten, 2, 4)) >= glAktenBegrenzung Then
                            sAktenNr = String.Empty
                            MaxAktenWarnungsText(0)
                            bMaxAktenlookupOK = True
                        End If
                    Else
                        'Kein Wert, also hinschreiben
                        RARuntime.Instance.RAWriteDatDollarEx(lAktenMaxlookupIndex, cDat1 & New String(vbNullChar, 4) & cDat2 & New String(vbNullChar, 14), RAPLATZ.sDatPath)
                    End If
                ElseIf gbVolumenLizenz Then
                    'Zahl ist summiert, die des Jahrgangs beginnt ab Stelle 7
                    If RARuntime.Instance.RAMakeLongFromString(Mid$(sAktenMaxlookupdaten, 7, 4)) >= RARuntime.Instance.RAMakeLongFromString(Mid$(sAktenMaxlookupdaten, 2, 4)) Then
                        ' Reached when the value at characters 7–10 has reached the value at
                        ' characters 2–5. In that case no file may be created for this year.
                        sAktenNr = String.Empty
                        MaxAktenWarnungsText(0)
                        bMaxAktenlookupOK = True
                    End If
                End If
            Else
                'Lookup-Return war keine NUll, also Übertrag nicht erfolgt
                sAktenNr = String.Empty
                bMaxAktenlookupOK = True
            End If
            'Lookup-Prüfung auswerten
            If bMaxAktenlookupOK Then
                'Zurück
                Exit Function
            End If
        End If

        '-----------------------------------------------------
        'neue Aktennummern ermitteln, z.B. 1/09 bis 99999/09
        '-----------------------------------------------------

        cJahr = Right("0" & lJahr, 2)

        ' Year-to-parameter mapping: 99 maps to 399, 0–49 to 400–449, and 50–98 to themselves. For
        ' example, year 24 uses parameter 424.
        If lJahr = 99 Then 'jahrgangsabhängig Nummernkreis ermitteln
            lNummernkreis = 399
        ElseIf lJahr >= 0 And lJahr <= 49 Then
            lNummernkreis = lJahr + 400
        Else
            lNummernkreis = lJahr
        End If


        'Hilfsfunktion zur Ermittlung aller Aktennummern in Datei
        lIndex = 0

        ' Retries while the result is 70, waiting gconstMaxAkten_kostenlos between tries. There
        ' are at most 11 reads, after which the loop continues with whatever was read last.
        While RARuntime.Instance.RADatDollarEx(lNummernkreis, sTemp) = 70 'Datei gesperrt
            RARuntime.Instance.RABSleep(gconstMaxAkten_kostenlos)
            If lIndex >= 10 Then Exit While
            lIndex = lIndex + 1
        End While

        ' Val of an empty or unreadable value is 0, so numbering then starts at 1.
        lAkt = Val(sTemp)

        ' The 99999 limit applies only to file storage.
        If lAkt >= 99999 And Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) Then 'Keine Anlage mehr möglich
            MessageDialog.Show(RARuntime.Instance.RAGetText(RAResStringID.Maximale_Anzahl_von_Akten_erreicht), sTitel)
            Exit Function
        End If

        ' lAkt keeps the value read at the start. RAPHASE_2_Raus compares against it to decide
        ' whether the counter must be rewritten.
        lAkt2 = lAkt 'ist zu dem Zeitpunkt die höchste im Nummernkreis vergebene Aktennummer

        oSperre = New SperrenClass
        oSperre.bMitEigenemUnterverzeichnis = True

        ' The pivot here is 50, not 70 as in the licence check. The four-digit year is needed for
        ' DateSerial in the Init-record age checks.
        If lJahr < 50 Then
            lJahr = lJahr + 2000
        Else
            lJahr = lJahr + 1900
        End If

        ' In SQL mode the starting point depends on RADat(649) and RADat(697). Either the count
        ' restarts so the first number is 1, or it continues one past the value from the
        ' file-based counter.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) AndAlso Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
            ' Sonderregelung für Kunden die überwiegend Doppelakten generieren. Wenn man umschaltet, beginnt die Zählung bei 1/Jahr, nicht onter der letzten Aktennummer, die in Datei PR Akt01.pr gespeichert wurde. 

            If RARuntime.Instance.RADat(649).Contains("A") Then
                If Not RARuntime.Instance.RADat(697).Contains("J") Then
                    lAkt2 = 0   'beginnt mit 1
                End If
            Else
                lAkt2 = lAkt2 + 1 'es wurde die in der Sekündären Datei hinterlegte Aktennummer hochgezählt - nutzen bis die Primärdatei wiederhergestellt ist
            End If
        End If


        While True 'Solange kleinstem markierten Datensatz mit Init-Satz belegen bis halt irgendwann mal alle Akten angelegt

            ' Remembers whether the flag was already set before this call. Only a flag set by this
            ' call is cleared again at the end.
            bNamensListenNichtSchreibenGesetzt = mbNamensListenNichtSchreiben

            If Not mbNamensListenNichtSchreiben Then mbNamensListenNichtSchreiben = True 'beim Ermitteln der nächsten Aktennummer sollen in TableView.pr bei jedem neuen Anlegen einer Akte keine Namenslisten anwachsen
            If NeueAktennummerAutomatisch Then

                sAktenNr = String.Empty

                'neue Aktennummer suchen und prüfen
                bDatensatzInitGefunden = False

                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then

                    aktenSql.SetzeSB_Anlagenummernkreis = m_SetzeSB_Anlagenummernkreis
                    ' An empty result aborts with False. Only the numeric part before "/" is kept
                    ' as the new highest number.
                    sNeueAktennummer = aktenSql.holeneueAktennummer(Jahrgang, lAkt2)

                    If sNeueAktennummer = "" Then
                        Exit Function
                    Else
                        'gema dem SQL Namensschema kann keine Bindestrich nachgestellt bekommen.
                        lAkt2 = Val(sNeueAktennummer)
                    End If

                    GoTo RAPHASE_2_Raus
                Else
                    ' Tries numbers upward from the highest stored one until one is both lockable
                    ' and free. A number counts as free when no record with a plausible creation
                    ' date exists. It also counts as free when the record is an Init record with
                    ' no Referat that was created before today. An Init record from today stays
                    ' reserved, because another session may still be filling it. The loop has no
                    ' upper bound.
                    Do
                        lAkt2 = lAkt2 + 1
                        sNeueAktennummer = lAkt2 & "/" & cJahr

                        bAktennummerGesperrt = oSperre.Sperren(sNeueAktennummer)

                        If bAktennummerGesperrt Then
                            'z.B. 12345/15 sperren und gültige freie Aktennummer finden

                            FAkte = New clsAkte
                            lese_pr(FAkte, sNeueAktennummer, sPoolPath)

                            'Akte gefunden?
                            If FAkte.dtAnlagedatum.Day >= 1 And FAkte.dtAnlagedatum.Day <= 31 _
                            And FAkte.dtAnlagedatum.Month >= 1 And FAkte.dtAnlagedatum.Month <= 12 _
                            And FAkte.dtAnlagedatum.Year > 1969 Then
                                'Datensatz gefunden

                                'Wenn Akte nicht angelegt = vorhandener noch nicht angelegter Datensatz existiert
                                If FAkte.sAktenkurzbezeichnung.Trim() = gconstDatenInit Then
                                    'Abfragen ob der Init Datensatz mur einen Tag alt ist
                                    If DateDiff("d", FAkte.dtAnlagedatum, DateSerial(lJahr, Now.Month, Now.Day)) > 0 And FAkte.lReferat = 0 Then
                                        bDatensatzInitGefunden = True
                                    End If
                                End If
                            Else
                                bDatensatzInitGefunden = True
                            End If

                            ' Only a rejected candidate is unlocked here. The chosen number stays
                            ' locked until its Init record is written, so no other session can
                            ' pick it in between.
                            If Not bDatensatzInitGefunden Then
                                'wieder entsperren
                                oSperre.Entsperren(sNeueAktennummer)
                            End If
                        End If
                    Loop While Not bDatensatzInitGefunden

                    ' The Init record is written while the lock is still held, and only then
                    ' unlocked. This order keeps two sessions from choosing the same number.
                    If bDatensatzInitGefunden Then

                        'Leere Datei anlegen
                        schreibe_pr(initprsatz, sNeueAktennummer, sPoolPath, False)
                    End If

                    If bAktennummerGesperrt Then
                        oSperre.Entsperren(sNeueAktennummer)
                    End If

                    GoTo RAPHASE_2_Raus

                End If

            Else 'UrAktenNr

                If Len(sAktenNr) > 0 Then

                    Do
                        bAktennummerGesperrt = oSperre.Sperren(sAktenNr)

                        If bAktennummerGesperrt Then
                            'Prüfung
                            FAkte = getakte_net(sAktenNr, raEnumlleseart.Readinit, False)

                            'Akte bereits angelegt?
                            If Len(FAkte.sAktennummer) > 0 Then
                                sMeldung = "Die Akte " & sAktenNr & " existiert bereits!" & vbCr
                                sMeldung = sMeldung & "Aktenkurzbezeichnung: " & FAkte.sAktenkurzbezeichnung & vbCr
                                sMeldung = sMeldung & "Anlagedatum: " & FAkte.dtAnlagedatum.ToString("dd.MM.yyyy") & vbCr

                                If FAkte.bAkteIstAbgelegt Then
                                    sMeldung = sMeldung & "Ablagenummer: " & FAkte.lAblagenummer.ToString("00000") & vbCr
                                    sMeldung = sMeldung & "Ablagedatum: " & FAkte.dtAblagedatum.ToString("dd.MM.yyyy") & vbCr
                                End If
                            Else
                                ' A number with no existing file counts as "Yes", so the typed
                                ' number is used as is.
                                sMeldung = String.Empty
                                'Die Akte ist noch nicht angelegt.
                                'Das Datum wird aus der Load_Akte-Funktion richtig zurückgegeben.
                                'Dieses ist aber entgegen der Annahme, dass leere, initialisierte Akten
                                ' 00.00.1970 haben dann falsch. Alternativ gesetzt:
                                lErrMsgBoxResult = MsgBoxResult.Yes
                            End If
                        Else
                            sMeldung = String.Empty
                        End If

                        If Not bAktennummerGesperrt Or FAkte.sAktennummer.Length = 0 Then

                            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
                                'Anpassung für Akten_Auf_SQL
                                FAkte = getakte_net(sAktenNr, raEnumlleseart.Readinit, True)
                                lReferat = FAkte.lReferat
                                lSDat = FAkte.dtAnlagedatum.Day
                                lDDat = FAkte.dtAnlagedatum.Month
                            Else
                                'Prüfung anhand visual basic
                                lese_pr(FAkte, sAktenNr, sPoolPath)

                                lSDat = FAkte.dtAnlagedatum.Day
                                lDDat = FAkte.dtAnlagedatum.Month
                                lReferat = FAkte.lReferat

                                If (lSDat > 0) And (lSDat < 32) And (lDDat > 0) And (lDDat < 13) Then
                                    If Not bAktennummerGesperrt And lReferat > 0 Then
                                        sMeldung = "Die Akte " & sAktenNr & " wird gerade von einem anderen Benutzer bearbeitet." & vbCr
                                    ElseIf bAktennummerGesperrt And FAkte.sAktennummer.Length = 0 _
                                        AndAlso (Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) Or m_bAkten_Auf_SQL_Temporär_abgeschaltet) Then
                                        ' An Init record created today with no Referat belongs to
                                        ' someone else's ongoing creation. "No" then sends the
                                        ' search on to the next free number instead of offering to
                                        ' overwrite.
                                        If FAkte.sAktenkurzbezeichnung.Trim() = gconstDatenInit Then
                                            'Abfragen ob der Init Datensatz mur einen Tag alt ist
                                            If DateDiff("d", DateSerial(lJahr, lDDat, lSDat), DateSerial(lJahr, Now.Month, Now.Day)) < 1 And lReferat = 0 Then
                                                'Aktentausch zulassen, für Jahrgänge keiner Schutz mehr
                                                lErrMsgBoxResult = MsgBoxResult.No
                                            End If
                                        ElseIf lReferat > 0 Then
                                            'Der Datensatz enthällt einen richtigen Datensatz aber Sperrung greift, da andere Benutzer den DS gerade bearbeiten
                                            lErrMsgBoxResult = MsgBoxResult.No
                                        End If
                                    End If
                                End If
                                ' Unlockable number without a message: another session holds it,
                                ' so the search moves on to the next free number.
                                If Not bAktennummerGesperrt And Len(sMeldung) = 0 Then
                                    lErrMsgBoxResult = MsgBoxResult.No
                                End If
                            End If
                        End If

                        'Für die Nutzer keine Fremzeichen wie §x...
                        If Len(sMeldung) > 0 Then
                            sMeldung = sMeldung & vbCr & "Möchten Sie diese Akte überschreiben?" & vbCr & vbCr
                            sMeldung = sMeldung & "Wenn Sie ""Nein"" wählen, sucht SELVOLIO die nächste freie Aktennummer und verwendet diese."

                            ' DefaultButton2 makes "No" the default, so pressing Enter never
                            ' overwrites an existing file.
                            lErrMsgBoxResult = MsgBox(sMeldung, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal Or MsgBoxStyle.DefaultButton2, sTitel)
                        End If

                    Loop Until bAktennummerGesperrt Or lErrMsgBoxResult = MsgBoxResult.No Or lErrMsgBoxResult = MsgBoxResult.Cancel

                    Select Case lErrMsgBoxResult
                        Case MsgBoxResult.Cancel
                            GoTo RAPHASE_3_Cancel
                        Case MsgBoxResult.Yes
                            GoTo RAPHASE_1_Yes
                        Case MsgBoxResult.No
                            ' Answering "No" releases the typed number and switches to automatic
                            ' mode, so the surrounding While loop runs again and searches upward
                            ' from the typed number. For example, "123/24" gives lAkt2 = 123, and
                            ' the first candidate tried is 124/24. The caller also sees
                            ' NeueAktennummerAutomatisch = True.
                            If bAktennummerGesperrt Then oSperre.Entsperren(sAktenNr)
                            NeueAktennummerAutomatisch = True
                            lAkt2 = Val(sAktenNr)
                        Case Else
                            GoTo RAPHASE_2_Raus
                    End Select
                Else
                    'Bearbeitung ohne Phase 1
                    GoTo RAPHASE_2_Raus
                End If

            End If

        End While

RAPHASE_1_Yes:
        'Akte anlegen, da die ermittelte Nummer frei ist.
        If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) Or m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
            ' The Init record is written only for file storage and only when MitDatensatzInit is
            ' set.
            If MitDatensatzInit Then schreibe_pr(initprsatz, sAktenNr, sPoolPath, False)
        End If

        sNeueAktennummer = sAktenNr  'Die einzige Rückgabe

        lAkt2 = Val(sNeueAktennummer)
        If bAktennummerGesperrt Then oSperre.Entsperren(sAktenNr)

        GoTo RAPHASE_2_Raus

RAPHASE_3_Cancel:
        If bAktennummerGesperrt Then oSperre.Entsperren(sAktenNr)
        GoTo RAPHASE_3_Raus

' The counter parameter is only rewritten when the new number is above the highest one read at the
' start. A lower number typed by the user never lowers it. If the write returns -1, the function
' returns False and sAktenNr is left unchanged, even though an Init record may already exist.
RAPHASE_2_Raus:
        'eventuell nächste freie Aktennummer zurückgeben
        If lAkt2 > lAkt AndAlso RARuntime.Instance.RAWriteDatDollarEx(lNummernkreis, sNeueAktennummer) = -1 Then        'Nummernkreis anpassen
            sMeldung = "Die ermittelte neue Aktennummer " & sNeueAktennummer & " konnte nicht"
            If gbAktenDLL_DebugMode Then
                sMeldung = sMeldung & vbCr & " im Parameter " & lNummernkreis
            End If
            sMeldung = sMeldung & " gespeichert werden!"
            MsgBox(sMeldung, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, sTitel)

        Else
            sAktenNr = sNeueAktennummer
            AktenDLL_AktenNrErmittelnUndPrüfen = True
        End If

RAPHASE_3_Raus:
        ' If the flag was already set when captured, it is left set for the caller.
        If bNamensListenNichtSchreibenGesetzt Then
            ' Soll TableView.pr etwa nicht aktualisiert werden? 
            Exit Function
        End If

        mbNamensListenNichtSchreiben = False


        'Akte anlegen mit Erfolg zurück!

        Exit Function

Err_Trap:

        lErrNr1 = Err.Number
        sErrDesc = Err.Description
        sErrHelpFile = Err.HelpFile
        lErrHelpContext = Err.HelpContext
        sErrSource = Err.Source

        ' A source already containing "Zeile:" comes from a nested call and keeps its location.
        ' Otherwise this function's location is added.
        If InStr(sErrSource, "Zeile:") > 0 Then
            'Fehler in Unterfunktion entstanden
        Else
            'Fehler im Hauptprogramm
            sErrSource = "Zeile: " & Erl() & vbCr & "Funktion: AktenDLL_AktenNrErmittelnUndPrüfen" & vbCr & "Klasse: clsAktenroutinen" & vbCr & "DLL: 32akten.dll"
        End If

        Err.Clear()

        ' The flag is cleared before re-raising so a failed call does not leave name-list writing
        ' switched off.
        If Not bNamensListenNichtSchreibenGesetzt Then
            mbNamensListenNichtSchreiben = False
        End If

        On Error GoTo 0
        Err.Raise(lErrNr1, sErrSource, sErrDesc, sErrHelpFile, lErrHelpContext)

        Exit Function

    End Function
#End Region

    ''' <summary>
    ''' legt eine neue Unteraktennummer für die übergebene Aktennummer an
    ''' </summary>
    ''' <param name="aktenNr">bestehende Aktennummer, für die eine neue Unterakte angelegt werden soll</param>
    ''' <returns>neue Unteraktennummer</returns>
    ''' <remarks>Unteraktenjahrgänge werden jede 10 Jahre diskret abgehandelt. Jahrgang 2011 bezieht sich auf 2021. Eine ausschließliche Anwendung im 10~Jahreszyklus ist vorgesehen. Sollten Unteraktennummern in Jahre angelegt werden, die außerhalb des Acht=Jahreszykluses liegen, können interne Konflikte entstehen.</remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function AktenNrErmittelnUndPruefenUA(aktenNr As String) As String
        Dim oSperre = New SperrenClass
        ' One lock per internal year serializes sub-file allocation across users. If the lock is
        ' taken, the call fails at once rather than waiting.
        Dim cSperrNotation As String = "UAEr" & InternerUnteraktenJahrgang(aktenNr)

        If Not oSperre.Sperren(cSperrNotation) Then
            Throw New Exception("Eine neue Unteraktennummer kann nicht ermittelt werden, weil ein anderer Benutzer gerade eine Unterakte anlegt.")
        End If

        Try
            If useSql() Then
                Return aktenSql.AktennummerermittelUA(aktenNr)

            Else
                Return UnteraktennummerErmittelnDateisystem(aktenNr)
            End If
        Finally
            oSperre.Entsperren(cSperrNotation)

        End Try
    End Function

    Private Function UnteraktennummerErmittelnDateisystem(aktenNr As String) As String
        Dim jahrgng As Integer = InternerUnteraktenJahrgang(aktenNr)
        Dim zDatei As String = String.Empty

        ' Only when both today's year and the internal year are after 2020 does the file use the
        ' four-digit year, as in pru-2023. Otherwise it uses the last two digits, as in pr-15.
        If DateTime.Today.Year > 2020 And jahrgng > 2020 Then
            zDatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "pr\pru-" & jahrgng.ToString()
        Else
            zDatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "pr\pr-" & Right(jahrgng, 2)
        End If

        '////Unteraktennummer//////

        Dim nummer As String = CStr(RARuntime.Instance.RAFileSize(zDatei) \ 160 + 1) & "/" & jahrgng

        ' The number is derived from the file size in 160-byte records. For example, 3200 bytes
        ' gives 3200 \ 160 + 1 = 21. The limit 32767 is the largest signed 16-bit value.
        If Val(nummer) > 32767 Then Throw New Exception("Eine neue Unteraktennummer kann nicht ermittelt werden, weil die maximale Anzahl der Unterakten bereits angelegt wurde.")

        '/////////////////////////
        Dim sPoolPath As String = String.Empty

        If msAlternativerPool.Length > 0 Then
            sPoolPath = msAlternativerPool
        Else
            sPoolPath = RAPLATZ.sPoolPath
        End If

        sPoolPath = RARuntime.Instance.RAAddBackSlash(sPoolPath) & "pr\"

        Dim unteraktenDatei As New clsAkte
        unteraktenDatei.bIsUnterakte = True
        ' The next number depends on this file's size, so the record must be written while the
        ' caller's lock is still held.
        If Not schreibe_pr(unteraktenDatei, nummer, sPoolPath, True) Then Throw New Exception("Fehler beim Ermitteln der UnteraktenNr: schreibe_pr()")

        Return nummer
    End Function


    Private Function useSql() As Boolean
        Return RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) AndAlso Not m_bAkten_Auf_SQL_Temporär_abgeschaltet
    End Function

    Private Function JahrVonAktenNr(aktenNr As String) As Integer
        Dim nummer As Integer, jahrgang As Integer, readArt As Byte
        trenneAkte(aktenNr, nummer, jahrgang, readArt, False, False)
        Return jahrgang
    End Function

    Private Function InternerUnteraktenJahrgang(aktenNr As String) As Integer
        Return InternerUnteraktenJahrgang(JahrVonAktenNr(aktenNr))
    End Function

    Private Function InternerUnteraktenJahrgang(aktenJahr As Integer) As Integer
        'Der Internen Unteraktenjahrgang bezieht sich auf einen 10~Jahreszyklus (110 - 99)
        'Jahrgang 2011 bezieht sich auf 2021. Eine ausschließliche Anwendung im 10~Jahreszyklus ist vorgesehen.
        Return SubtractYearOffset(aktenJahr)
    End Function

    ''' <summary>
    ''' The Anlagedatum of Now is what the age checks compare against to tell a fresh Init record
    ''' from an abandoned one.
    ''' </summary>
    Private Function initprsatz() As clsAkte
        Dim lokalesFeldOZeug As New clsAkte

        lokalesFeldOZeug.sAktenkurzbezeichnung = gconstDatenInit
        lokalesFeldOZeug.dtAnlagedatum = Now()
        lokalesFeldOZeug.sAktenkennzeichen = String.Empty

        lokalesFeldOZeug.sVorsteuerabzug = String.Empty

        lokalesFeldOZeug.sAktensachbearbeiter = String.Empty


        Return lokalesFeldOZeug

    End Function

#Region "AktenDLL_einfo"
    Public Sub AktenDLL_einfo(ByVal InfoNr As Integer,
                              ByVal Aktennr As String,
                              ByVal asaldo1 As String,
                              ByVal fsaldo1 As String)

        einfo(InfoNr, Aktennr, asaldo1, fsaldo1)

    End Sub

    Private Sub einfo(ByRef InfoNr As Integer,
                      ByVal Aktennr As String,
                      ByRef asaldo1 As String,
                      ByRef fsaldo1 As String)

        '-----------------------------------------------------------------------------
        ' EINFO
        ' Unterfunktion zur Schreibung des Infosatzes
        ' InfoNr:           0           = keine neuen Daten eintragen
        '                   1 - 255     = neue Daten eintragen
        '                   -1          = nur letzten Eintrag wieder zurückschreiben
        '                   -100        = Parameter abholen
        ' asaldo1:          *           = Übertragung Saldo-Akte-alt + Saldo-akte-neu
        '                   saldo-akte  = Neuer Saldo
        ' fsaldo1:          *           = Übertragung Saldo-Forderung-alt + Saldo-Forderung-neu
        '                   saldo-forderung = Neuer Saldo
        ' Aktennummer:      aktuelle Akte, die hier genutzt werden soll, ohne vorher mit Pr einen Akte auszuwählen
        '------------------------------------------------------------------------------
        '------------------------------------------------------------------------------

        Dim curAsaldoNeu2 As Double
        Dim curFsaldoNeu2 As Double

        If Aktennr.Length = 0 OrElse Aktennr.Contains("/") = False Then
            Exit Sub
        End If

        Dim aNummer As Integer = Val(Aktennr)

        ' Only numbers from 1 to 99999 are accepted, or up to 999999 in SQL mode when RADat(697)
        ' contains "G". Val reads the part before "/", so "123/24" gives 123.
        If aNummer > If(RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) AndAlso RARuntime.Instance.RADat(697).Contains("G"), 999999, 99999) Or aNummer < 1 Then
            Exit Sub
        End If

        'Akten_auf_sql
        '-----------------------------------------------------------------------------
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_Auf_SQL) Then

            Dim bAkteGram As Byte
            Dim bFaktura As Byte

            ' Balances come back via Str with a trailing "E". Str puts a leading space before
            ' positive values, for example " 12.5E".
            If InfoNr = -100 Then
                ' Parameter abholen und Akte auswählen
                aktenSql.getAkte_sql(Aktennr, raEnumlleseart.RaLeseInfo) 'Felder erst nach bAkteid füllen
                asaldo1 = Str(mvarclsAkte.clsInfoDatei.curSaldoAktenkonto) & "E"
                fsaldo1 = Str(mvarclsAkte.clsInfoDatei.curSaldoForderung) & "E"
                Exit Sub

            End If

            'Einlesen der Expliziten Angabe *, ob nur die angegebene Summe oder die Summe alt+neu gemeint ist
            If StringExtensions.RASubString(asaldo1, 0, 1) = "*" Then
                asaldo1 = StringExtensions.RASubString(asaldo1, 1)
                bAkteGram = 1
            End If

            If asaldo1.Length > 0 Then
                curAsaldoNeu2 = Val(asaldo1)
                If bAkteGram = 0 Then bAkteGram = 2
            End If

            If StringExtensions.RASubString(fsaldo1, 0, 1) = "*" Then
                fsaldo1 = StringExtensions.RASubString(fsaldo1, 1)
                bFaktura = 1
            End If

            If fsaldo1.Length > 0 Then
                curFsaldoNeu2 = Val(fsaldo1)
                If bFaktura = 0 Then bFaktura = 2
            End If

            If bAkteGram > 0 Or bFaktura > 0 Then
                'Explizite Layer 1 Werte übermitteln
                'Kontostände schreiben und an der gelieferten Akten-ID speichern

                If aktenSql.schreibeKontostand(Aktennr, curAsaldoNeu2, curFsaldoNeu2, bAkteGram, bFaktura) = False Then
                    Exit Sub
                End If
            End If

            If InfoNr > 0 Then
                aktenSql.SchreibeEintragHistorie(Aktennr, InfoNr, 0)
            End If

            Exit Sub

        End If
        ''''''''''''''''''''''''''''''''''''

        ' *** Daten hinzufügen

        asaldo1 = asaldo1.Trim
        fsaldo1 = fsaldo1.Trim

        Dim lAktenJahr As Integer = 0
        Dim bIsUnterakteByPath As Byte = 0
        Dim curAsaldoNeu As Double, curFsaldoNeu As Double
        Dim bAsaldo As Boolean
        Dim bFsaldo As Boolean
        Dim lAktenNummer As Integer
        Dim curAsaldoAkte As Double, curFsaldoForderung As Double
        Dim bKonnteGelesenWerden As Boolean

        '...aus Referenz auf Unterakte ableiten, z.B. 123.45/09 ID-Verzeichnis
        Dim zyklusAktenVerzeichnis As String = String.Empty
        Dim lokaleAkte2 As New clsAkte

        'Nummer und Jahr aus übergebener Akte ableiten und Verzeichnis bestimmen
        trenneAkte(Aktennr, lAktenNummer, lAktenJahr, bIsUnterakteByPath, False, False)

        If msAlternativerPool.Length > 0 Then
            zyklusAktenVerzeichnis = IO.Path.Combine(msAlternativerPool, "PR\")
        Else
            zyklusAktenVerzeichnis = IO.Path.Combine(RAPLATZ.sPoolPath, "PR\")
        End If


        'Summen auf Info-Satz übernehmen
        If asaldo1.Length > 0 And StringExtensions.RASubString(asaldo1, 0, 1) = "*" Then
            bAsaldo = True
        End If

        ' "*" is detected before this line removes every "E" and "*" from the string.
        asaldo1 = asaldo1.Replace("E", String.Empty).Replace("*", String.Empty)

        If fsaldo1.Length > 0 And StringExtensions.RASubString(fsaldo1, 0, 1) = "*" Then
            bFsaldo = True
        End If

        fsaldo1 = fsaldo1.Replace("E", String.Empty).Replace("*", String.Empty)

        curAsaldoNeu2 = Val(asaldo1)
        curFsaldoNeu2 = Val(fsaldo1)

        ' Sub-files are read and written under their internal reference number and internal year.
        ' A reference of 0 or less ends the call without writing anything.
        If bIsUnterakteByPath > 0 Then

            Dim lReferenzAktenNummer As Integer

            lReferenzAktenNummer = LiefereInterneUnterAktenNummer(lAktenJahr, lAktenNummer, bIsUnterakteByPath, zyklusAktenVerzeichnis)

            If lReferenzAktenNummer <= 0 Then
                Exit Sub
            End If

            'Ausgabeparameter überschreiben für korrektes Einlesen
            lAktenNummer = lReferenzAktenNummer

            lAktenJahr = SubtractYearOffset(lAktenJahr)

        End If
        ''''''''''''''''''''''''''''''''''''''''''''

        bKonnteGelesenWerden = lese_info(lokaleAkte2, lAktenNummer, lAktenJahr, raEnumlleseart.RaLeseInfo, zyklusAktenVerzeichnis, bIsUnterakteByPath)

        ' If the info record cannot be read, nothing is written, and for -100 the parameters stay
        ' unchanged.
        If bKonnteGelesenWerden Then
            'Akteninformationen einlesen
            curAsaldoAkte = lokaleAkte2.clsInfoDatei.curSaldoAktenkonto
            curFsaldoForderung = lokaleAkte2.clsInfoDatei.curSaldoForderung

            If InfoNr = -100 Then
                'Parameter abholen
                asaldo1 = Str(curAsaldoAkte) & "E"
                fsaldo1 = Str(curFsaldoForderung) & "E"
                Exit Sub
            End If

            ' Only a positive InfoNr starts from the stored balances. For other values both
            ' balances start at 0, so "*" adds to zero and an empty string leaves 0.
            If InfoNr > 0 Then
                curAsaldoNeu = curAsaldoAkte
                curFsaldoNeu = curFsaldoForderung
            End If

            If bAsaldo Then
                curAsaldoNeu = curAsaldoNeu + curAsaldoNeu2
            Else
                If Len(asaldo1) Then curAsaldoNeu = curAsaldoNeu2
            End If

            If bFsaldo Then
                curFsaldoNeu = curFsaldoNeu + curFsaldoNeu2
            Else
                If Len(fsaldo1) Then curFsaldoNeu = curFsaldoNeu2
            End If

            ' With InfoNr = 0 nothing is written to the file, balances included. The SQL branch
            ' above writes balances regardless of InfoNr.
            If InfoNr = 0 Then     'kein Infoeintrag vorgesehen
                'Infonr = 0 spart den (meist überflüssigen) INFO-Datensatz
                'nur auswerten, wenn definierte Infonummer übergeben wurde.
                GoTo raus
            End If

            Dim infoVorhanden As Boolean = True

            'Infodaten eintragen
            If InfoNr > 0 And InfoNr < 256 Then

                Dim lInfoIndex As Integer

                'Datum und Infotyp prüfen und ggf. eintragen
                With lokaleAkte2.clsInfoDatei.colInfoDatei

                    For lInfoIndex = 0 To .Count - 1

                        With .Item(lInfoIndex)
                            ' An entry with the same timestamp and type suppresses a duplicate
                            ' entry.
                            If .dtInfoDatum = Now() And .lInfoTyp = InfoNr Then
                                infoVorhanden = False
                                Exit For

                            End If
                        End With

                    Next

                End With

                If infoVorhanden Then
                    'neuen eintrag anlegen ;-)
                    If lokaleAkte2.clsInfoDatei.colInfoDatei.Count = 19 Then
                        lokaleAkte2.clsInfoDatei.colInfoDatei.RemoveAt(0)
                    End If

                    Dim lnew As Integer = 1
                    For Each item As clsInfo In lokaleAkte2.clsInfoDatei.colInfoDatei
                        item.lLaufendeInfoNr = lnew
                        lnew += 1
                    Next

                    Dim neuerInfoEintrag As New clsInfo

                    neuerInfoEintrag.lInfoTyp = InfoNr
                    neuerInfoEintrag.dtInfoDatum = Now()
                    neuerInfoEintrag.lLaufendeInfoNr = lokaleAkte2.clsInfoDatei.colInfoDatei.Count + 1

                    lokaleAkte2.clsInfoDatei.colInfoDatei.Add(neuerInfoEintrag)
                End If

            End If

            RARuntime.Instance.RARund(curAsaldoNeu, String.Empty)
            lokaleAkte2.clsInfoDatei.curSaldoAktenkonto = curAsaldoNeu
            RARuntime.Instance.RARund(curFsaldoNeu, String.Empty)
            lokaleAkte2.clsInfoDatei.curSaldoForderung = curFsaldoNeu

            If RARuntime.Instance.RADat(260).Contains("Sozien") Then
                LogDatei("einfo: " & Aktennr, LogDateien.Stammdaten, 0, StatusLog.test, "")
            End If

            ' For sub-files this writes under the internal number and year set above, not the ones
            ' passed in.
            schreibe_info(lokaleAkte2, lAktenNummer, lAktenJahr, zyklusAktenVerzeichnis, bIsUnterakteByPath)

        End If

raus:
        Exit Sub

    End Sub

#End Region


End Class
