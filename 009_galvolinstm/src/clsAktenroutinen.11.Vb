Option Explicit On


Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.VBMath
Imports System.IO

Imports System.Text
Imports galvolin.tapi_Connector
Imports DigitalBoxDeleteHelpers
Imports SELVOLIO.EBrief.ACHelper
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Partial Public Class clsAktenroutinen



    Public Function SetInfo(ByVal sAktennummer As String, ByVal lModus As Integer, ByVal lEintragNummer As Integer, ByVal cInfonummer As Byte, ByVal sDatum As String) As Boolean
        Dim bErfolgreich As Boolean

        If sAktennummer.Length = 0 Then
            Return True
        End If

        '-- Akte einlesen
        On Error Resume Next

        If (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur)) And (m_bAkten_Auf_SQL_Temporär_abgeschaltet = False) Then
            Select Case lModus
                Case 0
                    Return aktenSql.SchreibeEintragHistorie(sAktennummer, cInfonummer, 0)
                Case 1
                    Return aktenSql.SchreibeEintragHistorie(sAktennummer, cInfonummer, lEintragNummer)
                Case 2
                    Return aktenSql.löscheEintragAktenhistorie(sAktennummer, lEintragNummer)
            End Select
        End If

        Dim lJahr As Integer = 0
        Dim L As Integer = 0
        Dim liinterneunterak As Byte = 0
        Dim strProfildatei As String = String.Empty
        Dim dtDatum As Date
        Dim objAkte As New clsAkte
        trenneAkte(sAktennummer, L, lJahr, liinterneunterak, False, False)

        If (msAlternativerPool.Length > 0) Then
            strProfildatei = System.IO.Path.Combine(msAlternativerPool, "PR\")
        Else
            strProfildatei = System.IO.Path.Combine(RAPLATZ.sPoolPath, "PR\")
        End If

        If Not IsDate(sDatum) Then
            sDatum = Format(Now, "dd.MM.yy")
        End If

        dtDatum = DateValue(sDatum)

        'interneUnterAkte
        If (liinterneunterak > 0) Then
            Dim newL As Integer
            newL = LiefereInterneUnterAktenNummer(lJahr, L, liinterneunterak, strProfildatei)
            If (newL > 0) Then
                L = newL
                lJahr = SubtractYearOffset(lJahr)

            Else
                Return False
            End If
        End If

        If lese_info(objAkte, L, lJahr, clsAktenroutinen.raEnumlleseart.RaLeseInfo, strProfildatei, liinterneunterak) = True Then

            Select Case lModus

                Case 0
                    For Each objHistorieEintrag As clsInfo In objAkte.clsInfoDatei.colInfoDatei
                        If objHistorieEintrag.dtInfoDatum = dtDatum And objHistorieEintrag.lInfoTyp = cInfonummer Then
                            Return True
                        End If
                    Next

                    If objAkte.clsInfoDatei.colInfoDatei.Count = 19 Then
                        objAkte.clsInfoDatei.colInfoDatei.RemoveAt(0)
                    End If

                    Dim i As Integer = 1
                    For Each objHistorieEintrag As clsInfo In objAkte.clsInfoDatei.colInfoDatei
                        objHistorieEintrag.lLaufendeInfoNr = i
                        i += 1
                    Next

                    Dim objNeuerInfoEintrag As New clsInfo
                    With objNeuerInfoEintrag
                        .lInfoTyp = cInfonummer
                        .dtInfoDatum = dtDatum
                        .lLaufendeInfoNr = objAkte.clsInfoDatei.colInfoDatei.Count + 1
                    End With

                    objAkte.clsInfoDatei.colInfoDatei.Add(objNeuerInfoEintrag)
                Case 1
                    Dim objInfoEintrag As clsInfo = Nothing
                    For Each objInfoEintrag In objAkte.clsInfoDatei.colInfoDatei
                        If objInfoEintrag.lLaufendeInfoNr = lEintragNummer Then
                            Exit For
                        End If
                    Next
                    With objInfoEintrag
                        .lInfoTyp = cInfonummer
                        .dtInfoDatum = dtDatum
                    End With

                Case 2
                    objAkte.clsInfoDatei.colInfoDatei.RemoveAt(lEintragNummer)
                    Dim i As Integer = 1
                    For Each objHistorieEintrag As clsInfo In objAkte.clsInfoDatei.colInfoDatei
                        objHistorieEintrag.lLaufendeInfoNr = i
                        i += 1
                    Next
            End Select

            If (RARuntime.Instance.RADat(260).Contains("Sozien")) Then
                LogDatei("setinfo: " & sAktennummer, LogDateien.Stammdaten, AktionLog.null, StatusLog.test, "")

            End If
            bErfolgreich = schreibe_info(objAkte, L, lJahr, strProfildatei, liinterneunterak)
        End If
        Return bErfolgreich
    End Function

    Friend Function SetInfo(ByVal sAktennummer As String, ByVal colHistorie As colInfoDatei) As Boolean

        If sAktennummer.Length = 0 Then Return True

        '-- Akte einlesen
        Dim lJahr As Integer = 0
        Dim L As Integer = 0
        Dim liinterneunterak As Byte = 0
        Dim strProfildatei As String = String.Empty
        Dim objAkte As New clsAkte
        trenneAkte(sAktennummer, L, lJahr, liinterneunterak, False, False)

        If (msAlternativerPool.Length > 0) Then
            strProfildatei = System.IO.Path.Combine(msAlternativerPool, "PR\")
        Else
            strProfildatei = System.IO.Path.Combine(RAPLATZ.sPoolPath, "PR\")
        End If
        'interneUnterAkte
        If (liinterneunterak > 0) Then
            Dim newL As Integer
            newL = LiefereInterneUnterAktenNummer(lJahr, L, liinterneunterak, strProfildatei)
            If (newL > 0) Then
                L = newL
                lJahr = SubtractYearOffset(lJahr)

            Else
                Return False
            End If
        End If

        If lese_info(objAkte, L, lJahr, clsAktenroutinen.raEnumlleseart.RaLeseInfo, strProfildatei, liinterneunterak) = True Then
            objAkte.clsInfoDatei.colInfoDatei = colHistorie
            Return schreibe_info(objAkte, L, lJahr, strProfildatei, liinterneunterak)
        End If

    End Function

    Public Sub VertrauensstellungenPruefen(ByVal Akte As clsAkte)
        VertrauensstellungenPruefen(Akte, True)
    End Sub

    Public Sub VertrauensstellungenPruefen(ByVal Akte As clsAkte, ByVal AktenNummerEntfernen As Boolean)

        Dim sKeinZugriff As String
        Dim sKeineBerechtigungenAktendaten As String
        Dim sKeineBerechtigungenDokumente As String
        Dim objVertrauensstellung As Object
        Dim objBenutzerberechtigung As Object
        Dim i As Integer

        If RARuntime.Instance.RADat(698).Contains("G") Then

            If _VertrauensstellungenPruefen Then
                If Not String.IsNullOrEmpty(Akte.sAktennummer) Then
                    If VertrauensstellungenFunc Is Nothing Then
                        Try
                            VertrauensstellungenDatenhaltungInitialisieren()
                        Catch oEx As FileNotFoundException
                            If Not VertrauensstellungenFunc Is Nothing Then
                                VertrauensstellungenFunc = Nothing
                            End If

                            Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung = "Die Prüfung auf eine Vertrauensstellung ist nicht möglich, weil die Datei rm.vertrauensstellungen.datenhaltung.dll nicht im Verzeichnis " &
                                                                                             Environment.CurrentDirectory & " gefunden wurde."
                            Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten = Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung
                            Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungDokumente = Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung

                            'Zugriff verwehren
                            Akte.sAktennummer = String.Empty
                        Catch oEx As Exception
                            If Not VertrauensstellungenFunc Is Nothing Then
                                VertrauensstellungenFunc = Nothing
                            End If
                            Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung = "Die Prüfung auf eine Vertrauensstellung ist nicht möglich." & System.Environment.NewLine & System.Environment.NewLine & oEx.Message
                            Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten = Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung
                            Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungDokumente = Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung

                            'Zugriff verwehren
                            Akte.sAktennummer = String.Empty
                        End Try
                    End If

                    If Not VertrauensstellungenFunc Is Nothing Then
                        'Korrekte Vertrauensstellung anhand der Aktennummer ermitteln
                        objVertrauensstellung = VertrauensstellungErmitteln(Akte.sAktennummer)

                        If Not objVertrauensstellung Is Nothing Then
                            Akte.Vertrauensstellung.Vorhanden = True

                            If objVertrauensstellung.Verschlüsselt Then
                                Akte.Vertrauensstellung.Verschlüsselt = objVertrauensstellung.Verschlüsselt
                            End If

                            Akte.Vertrauensstellung.Bezeichnung = objVertrauensstellung.Bezeichnung
                            If objVertrauensstellung.Passwort.Length > 0 Then
                                Akte.Vertrauensstellung.Passwort = RARuntime.Instance.RACodier(objVertrauensstellung.Passwort)
                            End If

                            sKeinZugriff = String.Empty
                            sKeineBerechtigungenAktendaten = String.Empty
                            sKeineBerechtigungenDokumente = String.Empty

                            'Die berechtigte Benutzergruppe ermitteln
                            objBenutzerberechtigung = BenutzerberechtigungFinden(objVertrauensstellung, RARuntime.Instance.RABenutzer.lNummer)

                            If Not objBenutzerberechtigung Is Nothing Then

                                '-- Aktendaten
                                If BenutzerBerechtigungAkten(objBenutzerberechtigung) Then
                                    Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten = True
                                Else
                                    sKeineBerechtigungenAktendaten = "Der Zugriff ist nur mit der Berechtigung für die Aktendaten möglich."
                                End If

                                '-- Dokumente und Druckdaten
                                If BenutzerBerechtigungDokumente(objBenutzerberechtigung) Then
                                    Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Dokumente = True
                                Else
                                    sKeineBerechtigungenDokumente = "Der Zugriff ist nur mit der Berechtigung für Dokumente und Druckdaten möglich."
                                End If
                            Else
                                sKeinZugriff = "Der Zugriff ist nur für den berechtigten Personenkreis ("
                                i = 0
                                For Each objBenutzerberechtigung In objVertrauensstellung.BenutzerBerechtigungen
                                    If i > 0 Then sKeinZugriff = sKeinZugriff & ", "
                                    sKeinZugriff = sKeinZugriff & "Benutzer " & objBenutzerberechtigung.BenutzerNummer.ToString
                                    i = i + 1
                                Next objBenutzerberechtigung
                                sKeinZugriff = sKeinZugriff & ") möglich."
                            End If

                            If sKeinZugriff.Length > 0 Then
                                sKeinZugriff = " " & sKeinZugriff
                            End If

                            sKeinZugriff = "Für die angeforderte Akte " & Akte.sAktennummer & " liegt eine Vertrauensstellung vor." & sKeinZugriff

                            Akte.Vertrauensstellung.TextVorschlagHinweisVertrauensstellung = sKeinZugriff

                            If Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten = False Then
                                If sKeineBerechtigungenAktendaten.Length > 0 Then
                                    sKeineBerechtigungenAktendaten = " " & sKeineBerechtigungenAktendaten
                                End If
                                Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten = sKeinZugriff & sKeineBerechtigungenAktendaten

                                If AktenNummerEntfernen Then
                                    Akte.sAktennummer = ""
                                End If

                                ' Anpassung für RAStand3: Kurzbezeichnung je nach Konvertierungsstand ersetzen
                                Dim loZ As Integer

                                Dim lcZ As String = If(RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur), Akte.sAktenkurzbezeichnung_1, Akte.sAktenkurzbezeichnung)
                                Dim sMuss As String = String.Empty

                                If lcZ.Length > 2 Then
                                    loZ = lcZ.Length - 3
                                    If lcZ.Substring(loZ) Like " -#" Then
                                        sMuss = lcZ.Substring(loZ)
                                    Else
                                        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur) Then
                                            If lcZ.Length > 3 Then
                                                loZ = lcZ.Length - 4
                                                If lcZ.Substring(loZ) Like " -##" Then
                                                    sMuss = lcZ.Substring(loZ)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                lcZ = "Vertrauensstellung liegt vo"
                                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur) OrElse
                                    sMuss.Length = 0 Then
                                    lcZ &= "r"
                                End If
                                lcZ &= sMuss

                                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur) Then
                                    Akte.sAktenkurzbezeichnung_1 = lcZ
                                Else
                                    Akte.sAktenkurzbezeichnung = lcZ
                                End If

                                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur) Then
                                    If Akte.sAktenlangbezeichnung_1.Length > 0 Then Akte.sAktenlangbezeichnung_1 = String.Empty
                                Else

                                    If Akte.sAktenlangbezeichnung.Length > 0 Then Akte.sAktenlangbezeichnung = String.Empty
                                End If

                                If Akte.sAktenBezeichnungZusatz.Length > 0 Then Akte.sAktenBezeichnungZusatz = String.Empty
                                If Akte.sAktenBemerkung.Length > 0 Then Akte.sAktenBemerkung = String.Empty
                            End If

                            If Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Dokumente = False Then
                                If sKeineBerechtigungenDokumente.Length > 0 Then
                                    sKeineBerechtigungenDokumente = " " & sKeineBerechtigungenDokumente
                                End If
                                Akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungDokumente = sKeinZugriff & sKeineBerechtigungenDokumente
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Function loesche_Nam(ByVal sSuchtext As String, ByVal sName As String, ByVal lsWas As String) As Boolean
        Dim strDateinamen As String = "", strPath As String = ""
        Dim strDaten As String = ""

        '-- löscht in der *M*G Kartei die Akten Nummer oder hört auf

        On Error GoTo LabelLMGFehler

        If sName.Length = 0 Then Return True

        strDateinamen = ErstelleDateiNamen(sName)

        If strDateinamen.Length > 0 Then

            '--- Ein Name entspricht ein File
            If (msAlternativerPool.Length > 0) Then
                strPath = System.IO.Path.Combine(msAlternativerPool, "Nam" + lsWas + "\" + strDateinamen)
            Else
                strPath = System.IO.Path.Combine(RAPLATZ.sPoolPath, "Nam" + lsWas + "\" + strDateinamen)
            End If

            If RARuntime.Instance.RAFileExist(strPath) = -1 Then

                '--- File ueberschreiben, d.h. löschens des Schmusestrings
                If gbAktenDLL_DebugMode Then RARuntime.Instance.RAMsgBoxEx("Datei: " + strPath & vbCrLf & "Lesen Modus: Binary", MsgBoxStyle.SystemModal + MsgBoxStyle.Information, "Information", "", 0)
                strDaten = FileIO.FileSystem.ReadAllText(strPath, System.Text.Encoding.Default).Replace(ChrW(0), String.Empty)
                '-- löschen
                If G.IsCaseFileSearch_WithoutSpecialCharsMod_Active Then
                    sName = G.RemoveSpecialCharsForSearch(sName)
                End If
                sName = RARuntime.Instance.RAToOem(UCase(sName)) + sSuchtext
                If strDaten.Contains(sName) Then
                    Dim lWo As Integer
                    Dim x As String

                    lWo = 1
                    Do
                        lWo = InStr(lWo, strDaten, sName, 0)
                        If lWo > 0 Then

                            '--- Löschstring gefunden
                            x = InStr(lWo + Len(sName), strDaten, vbCrLf, 0)
                            If x > 0 Then

                                '--- Längere Daten in der Zeile
                                x += 2
                                strDaten = Left(strDaten, lWo - 1) + Mid(strDaten, x)
                            Else

                                '--- kurze Daten in der Zeile
                                strDaten = Left(strDaten, lWo - 1)
                                lWo = Len(strDaten) + 1
                            End If
                        Else
                            Exit Do
                        End If
                    Loop

                    '--- Datei neue schreiben
                    If gbAktenDLL_DebugMode Then RARuntime.Instance.RAMsgBoxEx("Datei: " + strPath + ".tmp" & vbCrLf & "Schreiben Modus: Binary", MsgBoxStyle.SystemModal + MsgBoxStyle.Information, "Information", "", 0)
                    FileIO.FileSystem.WriteAllText(strPath & ".tmp", strDaten, False, System.Text.Encoding.Default)
                    '-- lösche die alte Datei ggf. erst
                    If RARuntime.Instance.RAFileExist(strPath) = -1 Then
                        If gbAktenDLL_DebugMode Then RARuntime.Instance.RAMsgBoxEx("Datei: " + strPath & vbCrLf & "Löschen", MsgBoxStyle.SystemModal + MsgBoxStyle.Information, "Information", "", 0)
                        Kill(strPath)
                    Else
                        If gbAktenDLL_DebugMode Then RARuntime.Instance.RAMsgBoxEx("Datei: " + strPath + " konnte nicht gelöscht werden. Datei nicht vorhanden.", MsgBoxStyle.SystemModal + MsgBoxStyle.Information, "Information", "", 0)
                    End If

                    '-- Die neue Datei wird zur Nam Datei
                    If gbAktenDLL_DebugMode Then RARuntime.Instance.RAMsgBoxEx("Datei: " + strPath + ".tmp" & vbCrLf & "Umbenennen nach " & strPath, MsgBoxStyle.SystemModal + MsgBoxStyle.Information, "Information", "", 0)
                    Rename(strPath & ".tmp", strPath)
                End If
            End If
        End If
        Return True
LabelLMGFehler:
        If Err.Number = 58 And RARuntime.Instance.RADat(240).Contains("A8") Then ' Datei kann bei Windows365 nicht umbenannt werden (ALS VORÜBERGEHENDE Notlösung)
            FileCopy(strPath & ".tmp", strPath)
            Kill(strPath & ".tmp")
            Resume Next
        End If
        RARuntime.Instance.RAMsgBoxEx("Fehler: " & Err.Number & vbCrLf & ErrorToString() & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "Funktion: LöscheNamMNamG", "", 0)
    End Function

    Public Function AktenDLL_LöscheNamMNamG(ByVal sAktenNr As String, ByVal sAktenkurzbezeichnung As String) As Boolean
        Dim sM As String = String.Empty
        Dim sG As String = String.Empty
        Dim sSchmuSearch As String
        Dim lnr As Integer
        Dim app As String = ""

        AktenDLL_LöscheNamMNamG = True
        If (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur)) And (m_bAkten_Auf_SQL_Temporär_abgeschaltet = False) Then
            AktenDLL_LöscheNamMNamG = True
            Exit Function
        End If

        If sAktenkurzbezeichnung.Length = 0 Then
            AktenDLL_LöscheNamMNamG = False
            Exit Function
        Else
            sAktenkurzbezeichnung = sAktenkurzbezeichnung.Replace(ChrW(0), String.Empty).Replace("ß", "SS").Trim

            If Right(sAktenkurzbezeichnung, 3) Like " -#" Then

                sAktenkurzbezeichnung = Left(sAktenkurzbezeichnung, sAktenkurzbezeichnung.Length - 3)
            End If

            TeileGegnerMandant(sAktenkurzbezeichnung, sM, sG)
            RARuntime.Instance.RASplitABC(sAktenNr, app, "-")
            If app.Length > 0 Then
                app = "-" + app
            End If
            lnr = Val(Right(sAktenNr, 2))

            If lnr < 70 Then
                lnr += gconstMaxAkten_kostenlos
            End If
            sSchmuSearch = "*" & Chr(lnr) & Val(sAktenNr).ToString & app
            loesche_Nam(sSchmuSearch, sG, "M")
            loesche_Nam(sSchmuSearch, sM, "G")
        End If
        Return True
    End Function

    Public Function AktenDLL_AktenJahrgängeErmitteln(ByRef VonJahrgang As Int32, ByRef BisJahrgang As Int32) As Boolean
        '--- liefert das erste Jahr mit dem Akten im System angelegt wurden "Ab Jahr"
        '   und liefert das hoechte Jahr mit dem Akten im System angelegt wurden "Bis Jahr"
        Dim strPath As String = ""
        Dim i As Integer, iInc As Integer
        Dim strFileName As String = ""
        Dim bJahrgangIsGreater2020 As Boolean = False

        If (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur)) And (m_bAkten_Auf_SQL_Temporär_abgeschaltet = False) Then
            Return aktenSql.AktenJahrgängeErmitteln_SQL(VonJahrgang, BisJahrgang)
        End If

        VonJahrgang = 0
        BisJahrgang = 0

        '--- Pfade ermitteln ---
        If (msAlternativerPool.Length > 0) Then
            strPath = msAlternativerPool
        Else
            strPath = RAPLATZ.sPoolPath
        End If
        strPath = RARuntime.Instance.RAAddBackSlash(strPath) & "pr\pr-"

        If Date.Today.Year > 2020 Then
            bJahrgangIsGreater2020 = True
        End If

        i = 1970
        If bJahrgangIsGreater2020 Then
            iInc = 2049
        Else
            iInc = 2019
            If Date.Today.Year > 2019 Then
                iInc += 1
            End If
        End If
        For i = 1970 To iInc
            If VonJahrgang = 0 Then
                '--- ab Jahr
                If Not bJahrgangIsGreater2020 Or i < 2021 Then
                    strFileName = strPath & i.ToString.Substring(2, 2)
                Else
                    strFileName = strPath & i.ToString
                End If
                If File.Exists(strFileName) Then
                    If FileLen(strFileName) > 0 Then
                        VonJahrgang = i
                    End If
                End If
            End If
            If BisJahrgang = 0 Then
                '--- bis Jahr
                If Not bJahrgangIsGreater2020 Or iInc < 2021 Then
                    strFileName = strPath & iInc.ToString.Substring(2, 2)
                Else
                    strFileName = strPath & iInc.ToString
                End If
                If File.Exists(strFileName) Then
                    If FileLen(strFileName) > 0 Then
                        BisJahrgang = iInc
                    End If
                End If
            End If
            If BisJahrgang > 0 And VonJahrgang > 0 Then Return True
            iInc -= 1
        Next
        Return True
    End Function

    Public Function AktenDLL_LieferLetzteAktenNr(ByVal lJahrgang As Integer) As Integer
        Dim strPath As String = ""
        Try
            If (msAlternativerPool.Length > 0) Then
                strPath = msAlternativerPool
            Else
                strPath = RAPLATZ.sPoolPath
            End If
            If lJahrgang < 50 Then
                lJahrgang += 2000
            ElseIf lJahrgang < gconstMaxAkten_kostenlos Then
                lJahrgang += 1900
            End If

            If (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raStandOrdnerstruktur)) And (m_bAkten_Auf_SQL_Temporär_abgeschaltet = False) Then
                Return aktenSql.LieferLetzteAktenNr_SQL(lJahrgang)
            Else


                If Date.Today.Year > 2020 And lJahrgang > 2020 Then
                    strPath = strPath & "\pr\pr-" & lJahrgang.ToString
                Else
                    strPath = strPath & "\pr\pr-" & lJahrgang.ToString.Substring(2, 2)
                End If
                AktenDLL_LieferLetzteAktenNr = My.Computer.FileSystem.GetFileInfo(strPath).Length \ 160
            End If

        Catch Messages As Exception
            Return 0
        End Try
    End Function

#Region "17.03.2022 STM-648 - Volltextsuche nach Akteninhalt"

    ''' <summary>
    ''' Sucht nach Akten, deren Dokumentinhalte die Suchbegriffe enthalten. "oder verknüpft", "ganzes Wort", "Groß-Kleinschreibung wie angegeben".
    ''' </summary>
    ''' <param name="Suchbegriff1">Suchbegriff 1 der 2 angebotenen</param>
    ''' <param name="Suchbegriff2">Suchbegriff 2 der 2 angebotenen</param>
    ''' <param name="bOder_Verknüpfung">Anzahl der zu erfüllenden Bedingungen</param>
    ''' <param name="bGanzeswort">Klammerung des Suchbegriffs ("Teiwortsuche")</param>
    ''' <param name="bGrossKlein">Klammerung des Suchbegriffs ("Groß-Kleinschreibung wie angegeben suchen")</param>
    ''' <param name="aktendata">Ausgabe: Akten, deren Inhalt der Suchbegriff enthält</param>
    ''' <param name="bMitAbgelegtenAkten">Suchanweisung: Nur akutelle Akten (Datum Abgelegt UND Datum Wiedervorlage leer) ODER Jahresbereich ("von Jahrgang" und/oder "bis Jahrgang")</param>
    ''' <param name="svonjahrgang">siehe bMitAbgelegtenAkten</param>
    ''' <param name="sbisjahrgang">siehe bMitAbgelegtenAkten</param>
    ''' <returns>nur false, falls das Suchen per SQL schief ging</returns>
    Public Function AktenVolltextsuche(ByVal Suchbegriff1 As String,
                                    ByVal Suchbegriff2 As String,
                                    ByVal bOder_Verknüpfung As Integer,
                                    ByVal bGanzeswort As Boolean,
                                    ByVal bGrossKlein As Boolean,
                                    ByRef aktendata As STMdataset.AktentabDataTable,
                                    ByVal bMitAbgelegtenAkten As Boolean,
                                    ByVal svonjahrgang As String,
                                    ByVal sbisjahrgang As String
                                    ) As Boolean

        Try

            Return aktenSql.AktenVolltextsucheMSSQL(Suchbegriff1,
                                                   Suchbegriff2,
                                                   bOder_Verknüpfung,
                                                   bGanzeswort,
                                                   bGrossKlein,
                                                   aktendata,
                                                   bMitAbgelegtenAkten,
                                                   svonjahrgang,
                                                   sbisjahrgang
                                                   )

        Catch oEx As Exception

            MsgBox(oEx.Message.ToString & vbCrLf & oEx.StackTrace.ToString, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Aktenvolltextsuche SQL")
            Return False
        End Try

    End Function

#End Region

    Public Function AktenDLL_BetreffLesen(ByVal lBetreffnummer As Integer, ByRef clsBetreff As betreffclass) As Boolean
        Dim s(2) As String

        clsBetreff = New betreffclass
        If GetBetreff(lBetreffnummer, s) Then
            clsBetreff.zl1 = s(0)
            clsBetreff.zl2 = s(1)
            clsBetreff.zl3 = s(2)
            Return True
        End If
    End Function

    Public Function AkteInIndexdateienSchreiben(ByVal AktenNr As String, ByVal Akte As clsAkte) As Boolean
        Return AkteInIndexdateienSchreiben(AktenNr, Akte, String.Empty, True, String.Empty, String.Empty, String.Empty, String.Empty)
    End Function


End Class
