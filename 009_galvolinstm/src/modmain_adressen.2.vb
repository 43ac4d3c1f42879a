' Keeps per-address secret data in small files under the data path, and parses two kinds of
' address text. Each reader and writer builds a SperrenClass lock named after the address number.
' It loops until the lock is taken, sleeping 100 ms between attempts and finally asking the user
' to retry or cancel. Then it reads, writes or deletes the file and releases the lock on its
' normal exits. Writers and readers must agree on file names, lock names and line order:
' GMAPasswortSchreiben pairs with GMAPasswortLesen, AppAkteDatenSchreiben with AppAkteDatenLesen,
' and DeSyncEBriefPasswortSchreiben with DeSyncEBriefPasswortLesen. ErstelleHRNummer and OrtSplit
' are self-contained string helpers.
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Partial Module modmain_adressen
#Region "GMA-Passwort"
    ' LESEN, SCHREIBEN, ANLEGEN - GMA Passworte ====================================================

    ''' <summary>
    ''' Schreibt das GMA-Passwort je nach Zustellung
    ''' </summary>
    ''' <param name="lAdressNr"></param>
    ''' <param name="clsAdresse"></param>
    ''' <param name="sCurrentPath"></param>
    ''' <param name="bDelete">true, um das GMA-Passwort zu löschen</param>
    ''' <returns></returns>
    Public Function GMAPasswortSchreiben(lAdressNr As Integer, clsAdresse As Adresse, sCurrentPath As String, Optional bDelete As Boolean = False) As Boolean
        Dim LG_Sperre As SperrenClass
        Dim sAlternativerPath As String
        Dim GMAAddrPath As String
        Dim sFile As String
        Dim sFileName As String
        Dim lErrCount As Integer = 0
        Dim sCode As String
        ' EBriefAktiv never changes after this line. Every masked Zustellung test below compares
        ' against it, so a test such as (Zustellung And X) = EBriefAktiv holds when the X bits of
        ' Zustellung equal the KEINE_VORGABE value, not when X is set.
        Dim EBriefAktiv As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_KEINE_VORGABE

        ' The address number as text keys both the lock adrgmap<nr> and the file adr\gmap<nr>.dat,
        ' e.g. 4711 gives adrgmap4711 and adr\gmap4711.dat. GMAPasswortLesen builds the same two
        ' names, so both sides must change together.
        sFile = lAdressNr.ToString

        ' Wenn sich das Passwort nicht geändert hat oder es keine gültige Zustellung gibt: Ende
        If Not (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_GM_Passworte) And
                (bDelete Or
                 ((clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT) = EBriefAktiv And
                  (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP) = EBriefAktiv And
                  (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP) = EBriefAktiv And
                  (((clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT) = EBriefAktiv And
                    (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL) = EBriefAktiv And
                    (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_ALTERNATIV) = EBriefAktiv And
                    (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_MEIN_RECHT_APP) = EBriefAktiv) Or
                   clsAdresse.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_KEINE_VERSCHLUESSELUNG Or
                   clsAdresse.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_STANDARDVERSCHLUESSELUNG)) Or
                 clsAdresse.bEBriefPasswortGeaendert Or clsAdresse.bGMAPasswortGeaendert Or
                 clsAdresse.bGoAppEMailGeaendert Or clsAdresse.bRMOBenutzerNummerGeaendert Or clsAdresse.RMOBenutzerVornameNachnameGeaendert Or
                 clsAdresse.bRMOKundenNummerGeaendert Or clsAdresse.bZustellungspasswortGeaendert)) Then
            ' Nothing to do counts as success, and True is returned without locking. The method
            ' goes on only from the ADR_GM_Passworte stage, and only when one of these holds:
            ' deletion is asked for, no delivery type needs the file any more, or the password,
            ' app e-mail, user number, name, customer number or delivery password is flagged as
            ' changed.
            Return True
        End If

        ' Pfad, in dem der/die Sync. Sperre(n) der GMA-Passwörter gesetzt werden:
        If sCurrentPath = RAPLATZ.sPoolPath Then
            ' Writes into the pool path place their locks under RAPlatz.LockFilePath. For any
            ' other target path the lock is placed in that path itself.
            sAlternativerPath = RARuntime.Instance.RAPlatz.LockFilePath
        Else
            sAlternativerPath = sCurrentPath
        End If

        LG_Sperre = New SperrenClass()
        LG_Sperre.sAlternativerPath = sAlternativerPath
        LG_Sperre.bMitEigenemUnterverzeichnis = True

        ' Sync. Sperre einrichten:
        sFileName = "adrgmap" & sFile
        ' Lock loop. Each failed Sperren sleeps 100 ms, and the tenth consecutive failure shows
        ' the lock holder with Retry/Cancel instead, so the prompt appears after nine pauses
        ' (about 0.9 s). Retry restarts the count; Cancel returns False without touching the file.
        Do
            If LG_Sperre.Sperren(sFileName) Then
                ' Path, in dem die GMA-Passwörter gespeichert sind:
                GMAAddrPath = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\gmap" & sFile & ".dat"

                ' Re-tests the removal case from the early exit without the changed-field flags.
                ' The file is removed instead of written when bDelete is set, or when the
                ' E_BRIEF_VERSCHLUESSELT, E_MAIL_GO_MANDANTEN_APP and GO_APP tests all hold and
                ' either every plain channel test holds or the encryption mode is none or
                ' standard.
                If bDelete Or
                   ((clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT) = EBriefAktiv AndAlso
                    (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP) = EBriefAktiv AndAlso
                    (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP) = EBriefAktiv AndAlso
                    (((clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT) = EBriefAktiv AndAlso
                      (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL) = EBriefAktiv AndAlso
                      (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_ALTERNATIV) = EBriefAktiv AndAlso
                      (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_MEIN_RECHT_APP) = EBriefAktiv) Or
                     clsAdresse.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_KEINE_VERSCHLUESSELUNG Or
                     clsAdresse.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_STANDARDVERSCHLUESSELUNG)) Then
                    ' GMA-Passwort nicht zum Verschlüsseln des E-Briefs benötigt bzw. gewünscht: Löschen
                    Try
                        ' File.Delete raises no error for a missing file, so removing a password
                        ' that was never stored still returns True.
                        IO.File.Delete(GMAAddrPath)
                        LG_Sperre.Entsperren(sFileName)
                        Return True
                    Catch ex As Exception
                        ' Deletion gets a single attempt. Any exception is shown, the lock is
                        ' released and False is returned.
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: GMAPasswortSchreiben Löschen")
                        LG_Sperre.Entsperren(sFileName)
                        Return False
                    End Try
                Else
                    ' The GMA password is the default content, and the branches below replace it
                    ' in priority order. With several flags set, the encrypted e-letter password
                    ' wins over the GMA app, and both win over the Go app record.
                    sCode = RARuntime.Instance.RACodier(clsAdresse.GetProperty("sGMAPasswort").ToString)

                    If (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT Then
                        sCode = RARuntime.Instance.RACodier(clsAdresse.GetProperty("sEBriefPasswort").ToString)

                    ElseIf (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP Then
                        ' The GMA app case writes the same encoded GMA password as the default.
                        sCode = RARuntime.Instance.RACodier(clsAdresse.GetProperty("sGMAPasswort").ToString)

                    ElseIf (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP Then
                        ' The Go app record has four lines in fixed order: encoded customer
                        ' number, encoded user number, then e-mail and full name through
                        ' CmeinungSecur.xyz. GMAPasswortLesen peels the lines in the same order
                        ' and delivers the first as sGMAPasswort, so for this delivery type that
                        ' output holds the decoded customer number.
                        Dim chrIDsend As New CmeinungSecur()
                        ' Verschlüsseln:
                        sCode = RARuntime.Instance.RACodier(clsAdresse.GetProperty("sRMOKundenNummer").ToString) & vbNewLine &
                                RARuntime.Instance.RACodier(clsAdresse.GetProperty("sRMOBenutzerNummer").ToString) & vbNewLine &
                                chrIDsend.xyz(clsAdresse.GetProperty("sGoAppEMail").ToString, "<ENCRYPTION_KEY>", True) & vbNewLine &
                                chrIDsend.xyz(clsAdresse.GetProperty("sRMOBenutzerVornameNachname").ToString, "<ENCRYPTION_KEY>", True)
                    End If

                    ' Bei E-Brief mit versteckten Passwort Zustellungspasswort zusätzlich speichern
                    If (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT) = EBriefAktiv And
                       (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP) = EBriefAktiv And
                       ((clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT Or
                        (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL Or
                        (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_ALTERNATIV) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_ALTERNATIV Or
                        (clsAdresse.Zustellung And AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_MEIN_RECHT_APP) = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_MEIN_RECHT_APP) And
                       (clsAdresse.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_PASSWORTVERSCHLUESSELUNG Or
                        clsAdresse.Zustellungsverschluesselung = AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG.RMADR_ADOBE_PASSWORTVERSCHLUESSELUNG) Then
                        ' Adds the delivery password as a second line only when all of these hold:
                        ' neither encrypted e-letter nor Go app is on; at least one of plain
                        ' e-letter, e-mail, alternative e-mail or MEIN_RECHT_APP is on; and the
                        ' encryption mode is password or Adobe password. GMAPasswortLesen returns
                        ' this second line as sZustellungspasswort.
                        sCode &= vbNewLine & RARuntime.Instance.RACodier(clsAdresse.sZustellungspasswort)
                    End If

                    ' Write loop. While lErrCount is below 10, a failed write sleeps 100 ms and
                    ' tries again. Once it reaches 10 the error is shown and False is returned;
                    ' the lock is released on both outcomes.
                    Do
                        Try
                            ' GMAPasswortLesen reads with the same Encoding.Default, so the
                            ' encodings of both sides must match.
                            IO.File.WriteAllText(GMAAddrPath, sCode, System.Text.Encoding.Default)
                            LG_Sperre.Entsperren(sFileName)
                            Return True
                        Catch ex As Exception
                            If lErrCount < 10 Then
                                RARuntime.Instance.RABSleep(100)
                                lErrCount += 1
                            Else
                                MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: GMAPasswortSchreiben")
                                LG_Sperre.Entsperren(sFileName)
                                Return False
                            End If
                        End Try
                    Loop
                End If
            Else
                lErrCount += 1
                If lErrCount < 10 Then
                    RARuntime.Instance.RABSleep(100)
                Else
                    If MsgBox(LG_Sperre.SperrInfoLesen(sFileName) & Space(64), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "Go Mandant App Passwort schreiben") = MsgBoxResult.Retry Then
                        lErrCount = 0
                    Else
                        ' Cancel gives up with False and leaves the file untouched.
                        Return False
                    End If
                End If
            End If
        Loop
    End Function

    ''' <summary>
    ''' Liest das GMA-Passwort und die angeschlossene Mandanten-App-ID
    ''' </summary>
    ''' <param name="sAdressNr"></param>
    ''' <param name="sGMAPasswort"></param>
    ''' <param name="sRMOBenutzerNummer"></param>
    ''' <param name="sGoAppEMail"></param>
    ''' <param name="sRMOBenutzerVornameNachname"></param>
    ''' <param name="sZustellungspasswort"></param>
    ''' <param name="sCurrentPath"></param>
    ''' <returns></returns>
    Friend Function GMAPasswortLesen(sAdressNr As String, ByRef sGMAPasswort As String, ByRef sRMOBenutzerNummer As String,
                                     ByRef sGoAppEMail As String, ByRef sRMOBenutzerVornameNachname As String, ByRef sZustellungspasswort As String, sCurrentPath As String) As Boolean
        Dim LG_Sperre As SperrenClass
        Dim sParkplatz As String
        Dim GMAAddrPath As String
        Dim sFileName As String
        Dim lErrCount As Integer = 0
        Dim sCode As String

        ' Outputs are cleared first, so a False result or a missing file leaves them empty.
        ' sRMOBenutzerVornameNachname is not among them and keeps the caller's value unless the
        ' file is read.
        sGMAPasswort = String.Empty
        sRMOBenutzerNummer = String.Empty
        sGoAppEMail = String.Empty
        sZustellungspasswort = String.Empty

        ' Before the ADR_GM_Passworte stage nothing is read and False is returned.
        If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_GM_Passworte) Then
            Return False
        End If

        ' An empty path means the default: data from RAPlatz.WorkingPoolPath and the lock under
        ' RAPlatz.LockFilePath. A given path serves for both.
        If sCurrentPath.Length > 0 Then
            sParkplatz = sCurrentPath
        Else
            sCurrentPath = RARuntime.Instance.RAPlatz.WorkingPoolPath
            sParkplatz = RARuntime.Instance.RAPlatz.LockFilePath
        End If

        LG_Sperre = New SperrenClass()
        LG_Sperre.sAlternativerPath = sParkplatz
        LG_Sperre.bMitEigenemUnterverzeichnis = True

        ' Sync. Sperre einrichten:
        sFileName = "adrgmap" & sAdressNr
        ' Same lock loop as the writer: 100 ms between attempts and a Retry/Cancel prompt at the
        ' tenth failure. Cancel leaves the loop and ends in Return False.
        Do
            If LG_Sperre.Sperren(sFileName) Then
                ' Path, in dem die GMA-Passwörter gespeichert sind:
                GMAAddrPath = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\gmap" & sAdressNr & ".dat"

                ' A missing file is not an error: the outputs stay empty and the lock is released
                ' with True.
                If IO.File.Exists(GMAAddrPath) Then
                    ' The counter restarts, so time spent waiting for the lock does not use up
                    ' read retries.
                    lErrCount = 0
                    Do
                        Try
                            sCode = IO.File.ReadAllText(GMAAddrPath, System.Text.Encoding.Default)
                            ' The splits peel the stored lines in the order GMAPasswortSchreiben
                            ' writes them. The first line becomes sGMAPasswort, the second
                            ' sRMOBenutzerNummer, the third sGoAppEMail and the remainder
                            ' sRMOBenutzerVornameNachname.
                            RARuntime.Instance.RASplitABC(sCode, sRMOBenutzerNummer, vbNewLine)
                            sGMAPasswort = RARuntime.Instance.RADecodier(sCode)
                            RARuntime.Instance.RASplitABC(sRMOBenutzerNummer, sGoAppEMail, vbNewLine)
                            RARuntime.Instance.RASplitABC(sGoAppEMail, sRMOBenutzerVornameNachname, vbNewLine)

                            ' Only non-empty parts are decoded, so a one-line file, holding just a
                            ' GMA or e-letter password, leaves the other outputs empty.
                            If Len(sRMOBenutzerNummer) > 0 Then sRMOBenutzerNummer = RARuntime.Instance.RADecodier(sRMOBenutzerNummer)
                            If Len(sGoAppEMail) > 0 Then
                                Dim chrIDinput2 As New CmeinungSecur()
                                ' E-mail and name were written through CmeinungSecur.xyz and are
                                ' read back through abc of the same class.
                                sGoAppEMail = chrIDinput2.abc(sGoAppEMail, "")
                            End If
                            If Len(sRMOBenutzerVornameNachname) > 0 Then
                                Dim chrIDinput2 As New CmeinungSecur()
                                sRMOBenutzerVornameNachname = chrIDinput2.abc(sRMOBenutzerVornameNachname, "")
                            End If

                            ' The second line is returned twice, as sRMOBenutzerNummer and as
                            ' sZustellungspasswort. In an e-letter file it holds the delivery
                            ' password, in a Go app file the user number, so the caller must
                            ' choose the meaning by delivery type.
                            sZustellungspasswort = sRMOBenutzerNummer
                            Exit Do
                        Catch ex As Exception
                            ' Read failures sleep 100 ms while the count stays below 10. The tenth
                            ' failure (after nine pauses) is shown, the lock released and False
                            ' returned.
                            lErrCount += 1
                            If lErrCount < 10 Then
                                RARuntime.Instance.RABSleep(100)
                            Else
                                MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: GMAPasswortLesen")
                                LG_Sperre.Entsperren(sFileName)
                                Return False
                            End If
                        End Try
                    Loop
                End If

                LG_Sperre.Entsperren(sFileName)
                ' Reached with the file read or absent; both release the lock and report True.
                Return True
            Else
                lErrCount += 1
                If lErrCount < 10 Then
                    RARuntime.Instance.RABSleep(100)
                Else
                    If MsgBox(LG_Sperre.SperrInfoLesen(sFileName) & Space(64), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "Go Mandant App Passwort lesen") = MsgBoxResult.Retry Then lErrCount = 0 Else Exit Do
                End If
            End If
        Loop

        Return False
    End Function
#End Region


#Region "E-BRIEF - Passwort - App-Akte Daten - lesen / schreiben"
    ''' <summary>
    ''' Reads the App-Akte password and e-mail of an address from adr\desync\aa&lt;nr&gt;.dat under
    ''' the lock adraa&lt;nr&gt;. False is returned only after ten failed reads. A temporary
    ''' address, a missing file and a cancelled lock prompt all return True with empty outputs.
    ''' </summary>
    Public Function AppAkteDatenLesen(lAddressNr As Long, ByRef sPassword As String, ByRef sEMailAddress As String, sCurrentPath As String) As Boolean

        Dim LG_Sperre As SperrenClass
        Dim AppAktePath As String
        Dim sFileName As String
        Dim sFile As String
        Dim lErrCount As Long
        Dim sCode As String
        Dim sParkplatz As String

        sFile = CStr(lAddressNr)
        sPassword = String.Empty
        sEMailAddress = String.Empty

        ' Temporary addresses skip the file entirely and report success with empty outputs.
        If gbTemporäreAdr = True Then
            AppAkteDatenLesen = True
            Exit Function
        End If

        ' Pfad, in dem der/die Sync. Sperre(n) der Temporaerdaten gesetzt werden:
        If Len(sCurrentPath) > 0 Then
            sParkplatz = sCurrentPath
        Else
            sCurrentPath = RARuntime.Instance.RAPlatz.WorkingPoolPath
            sParkplatz = RARuntime.Instance.RAPlatz.LockFilePath
        End If

        LG_Sperre = New SperrenClass()
        LG_Sperre.sAlternativerPath = sParkplatz
        LG_Sperre.bMitEigenemUnterverzeichnis = True

        ' Sync. Sperre einrichten:
        sFileName = "adraa" & sFile
        ' Lock loop: 100 ms between attempts and a Retry/Cancel prompt on the tenth failure.
        ' Cancel also ends in Return True.
        Do
            If LG_Sperre.Sperren(sFileName) Then
                ' Path, in dem die E-Brief-Passwörter gespeichert sind:
                AppAktePath = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\desync\aa" & sFile & ".dat"

                If RARuntime.Instance.RAFileExist(AppAktePath) <> 0 Then
                    ' The counter restarts, so lock waiting does not shorten the read retries.
                    lErrCount = 0

                    Do
                        Try
                            sCode = IO.File.ReadAllText(AppAktePath, System.Text.Encoding.Default)
                            ' The first line is the encoded password, the rest the e-mail, the
                            ' layout AppAkteDatenSchreiben writes.
                            RARuntime.Instance.RASplitABC(sCode, sEMailAddress, vbNewLine)
                            sPassword = RARuntime.Instance.RADecodier(sCode)

                            If Len(sEMailAddress) > 0 Then
                                Dim chrIDinput As New CmeinungSecur()
                                sEMailAddress = chrIDinput.abc(sEMailAddress, "")
                            End If

                            Exit Do
                        Catch ex As Exception
                            lErrCount += 1
                            ' Here the test is for exactly ten: nine failures sleep 100 ms, and
                            ' the tenth shows the error, releases the lock and returns False.
                            If lErrCount = 10 Then
                                MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: AppAkteDatenLesen")
                                LG_Sperre.Entsperren(sFileName)
                                Return False
                            Else
                                RARuntime.Instance.RABSleep(100)
                            End If
                        End Try
                    Loop
                End If

                LG_Sperre.Entsperren(sFileName)
                Exit Do
            Else
                lErrCount += 1
                If lErrCount < 10 Then
                    RARuntime.Instance.RABSleep(100)
                Else
                    If MsgBox(LG_Sperre.SperrInfoLesen(sFileName) & Space(64), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "AppAkte Daten lesen") = MsgBoxResult.Retry Then lErrCount = 0 Else Exit Do
                End If
            End If
        Loop

        Return True
    End Function

    ''' <summary>
    ''' Writes or deletes adr\desync\aa&lt;nr&gt;.dat, the file AppAkteDatenLesen reads, under the
    ''' same adraa&lt;nr&gt; lock. It acts only from the ADR_GM_Passworte stage on, and only when
    ''' deletion is asked for or the App-Akte password or e-mail has changed; otherwise it returns
    ''' True untouched.
    ''' </summary>
    Public Function AppAkteDatenSchreiben(lAddressNr As Long, clsAddress As Adresse, sCurrentPath As String, Optional bDelete As Boolean = False) As Boolean
        Dim LG_Sperre As SperrenClass
        Dim sParkplatz As String
        Dim AppAktePath As String
        Dim sFileName As String
        Dim sFile As String
        Dim lErrCount As Long
        Dim sCode As String

        sFile = CStr(lAddressNr)

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_GM_Passworte) And (bDelete Or clsAddress.bAppAktePasswortGeaendert Or clsAddress.bAppAkteEMailAdresseGeaendert) Then
            Dim strEMail = clsAddress.GetProperty("sAppAkteEMailAdresse").ToString
            Dim strPwd = clsAddress.GetProperty("sAppAktePasswort").ToString

            ' An address with both values empty is handled as a deletion, so no file with two
            ' empty lines is left behind.
            If Not bDelete AndAlso strEMail.Length = 0 AndAlso strPwd.Length = 0 Then
                bDelete = True
            End If

            ' Pfad, in dem der/die Sync. Sperre(n) der Temporaerdaten gesetzt werden:
            If sCurrentPath = RAPLATZ.sPoolPath Then
                sParkplatz = RARuntime.Instance.RAPlatz.LockFilePath
            Else
                sParkplatz = sCurrentPath
            End If

            LG_Sperre = New SperrenClass()
            LG_Sperre.sAlternativerPath = sParkplatz
            LG_Sperre.bMitEigenemUnterverzeichnis = True

            ' Sync. Sperre einrichten:
            sFileName = "adraa" & sFile
            lErrCount = 0
            Do
                If LG_Sperre.Sperren(sFileName) Then
                    ' Path, in dem die E-Brief-Passwörter gespeichert sind:
                    AppAktePath = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\desync\aa" & sFile & ".dat"

                    ' The desync folder is created on demand, also before a deletion.
                    If Not IO.Directory.Exists(RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\desync\") Then IO.Directory.CreateDirectory(RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\desync\")
                    If bDelete = True Then
                        Try
                            ' Datei löschen
                            IO.File.Delete(AppAktePath)
                            LG_Sperre.Entsperren(sFileName)
                            Return True
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: AppAkteDatenSchreiben Löschen")
                            LG_Sperre.Entsperren(sFileName)
                            Return False
                        End Try

                    Else
                        ' The two-line layout read back by AppAkteDatenLesen: encoded password,
                        ' then the e-mail through CmeinungSecur.xyz.
                        Dim chrIDsend As New CmeinungSecur()
                        ' Verschlüsseln:
                        sCode = RARuntime.Instance.RACodier(strPwd) & vbNewLine &
                                chrIDsend.xyz(strEMail, "", True)

                        ' Write loop. While lErrCount is below 10, a failed write sleeps 100 ms
                        ' and tries again. At 10 the error is shown, the lock released and False
                        ' returned.
                        Do
                            Try
                                IO.File.WriteAllText(AppAktePath, sCode, System.Text.Encoding.Default)
                                Exit Do
                            Catch ex As Exception
                                If lErrCount < 10 Then
                                    RARuntime.Instance.RABSleep(100)
                                    lErrCount += 1
                                Else
                                    MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: AppAkteDatenSchreiben")
                                    LG_Sperre.Entsperren(sFileName)
                                    Return False
                                End If
                            End Try
                        Loop

                        LG_Sperre.Entsperren(sFileName)
                        Exit Do
                    End If
                Else
                    lErrCount = lErrCount + 1
                    If lErrCount < 10 Then
                        RARuntime.Instance.RABSleep(100)
                    Else
                        ' Cancel leaves the loop without writing, and the method still returns
                        ' True.
                        If MsgBox(LG_Sperre.SperrInfoLesen(sFileName) & Space(64), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "AppAkte Daten schreiben") = MsgBoxResult.Retry Then lErrCount = 0 Else Exit Do
                    End If
                End If
            Loop
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads the De-Sync e-letter password and key of an address from adr\zi\p&lt;nr&gt;.dat under
    ''' the lock adrebp&lt;nr&gt;, which DeSyncEBriefPasswortSchreiben shares. The file is read only
    ''' from the ADR_GM_Passworte stage on, for non-temporary addresses, and when the ADR_SQL stage
    ''' is not reached or SQL reading is switched off; otherwise the outputs stay empty and True is
    ''' returned. The first line is decoded into the password; the text after the first CRLF is
    ''' returned undecoded as the key.
    ''' </summary>
    Public Function DeSyncEBriefPasswortLesen(lAdressNr As Long, ByRef sDeSyncEBriefPasswort As String, ByRef sDeSyncEBriefSchluessel As String, sCurrentPath As String, bLesenSQLAdressenAbschalten As Boolean) As Boolean
        Dim lFehler As Integer
        Dim lTimeOut As Long
        Dim LG_Sperre As SperrenClass
        Dim lFileNr As Integer
        Dim sFile As String
        Dim sInhalt As String
        Dim sZeile As String
        Dim sErrNr As String
        Dim sFileName As String
        Dim sSperrName As String
        Dim sMsg As String

        ' Errors jump to the handler at the end, and the numbered labels let Erl() name the
        ' failing step in its message.
        On Error GoTo Err_DeSyncEBriefPasswortLesen
1000:   sFile = CStr(lAdressNr)
1100:   DeSyncEBriefPasswortLesen = False
1110:   lFileNr = 0
1120:   sDeSyncEBriefPasswort = ""
1130:   sDeSyncEBriefSchluessel = ""
2000:   If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_GM_Passworte) And Not gbTemporäreAdr Then
3000:       If Not (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_SQL) And Not bLesenSQLAdressenAbschalten) Then
6000:           If Len(sCurrentPath) = 0 Then sCurrentPath = RAPLATZ.sPoolPath
6100:           LG_Sperre = New SperrenClass()
6200:           LG_Sperre.sAlternativerPath = sCurrentPath
6300:           LG_Sperre.bMitEigenemUnterverzeichnis = True
6400:           sSperrName = "adrebp" & sFile
6500:           lTimeOut = 0
                ' Lock loop: 100 ms between attempts and a Retry/Cancel prompt with the lock
                ' holder after ten failures. Cancel leaves with True and empty outputs.
                Do
6700:               If LG_Sperre.Sperren(sSperrName) Then
6800:                   sFileName = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\zi\p" & sFile & ".dat"
6900:                   If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
7000:                       lTimeOut = 0
                            ' lFileNr stays non-zero while the file is open, so the handler can
                            ' close it if reading fails.
                            lFileNr = FreeFile()
7100:                       Do
7200:                           FileOpen(lFileNr, sFileName, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
7300:                           Select Case Err.Number
                                    Case 0
7500:                                   Exit Do
                                    Case 70
7700:                                   lTimeOut += 1
7800:                                   If lTimeOut < 10 Then
7900:                                       RARuntime.Instance.RABSleep(100)
                                        Else
8100:                                       sMsg = "Die Datei " & sFileName & " wird gerade von einem anderen Benutzer bearbeitet."
8200:                                       If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "De-Sync E-Brief Passwort lesen") = MsgBoxResult.Retry Then
                                                lTimeOut = 0
                                            Else
                                                Exit Do
                                            End If
                                        End If
                                    Case Else
8500:                                   sMsg = "Fehler " & lFehler & " beim Öffnen der Datei " & sFileName
8510:                                   MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: DeSyncEBriefPasswortLesen")
8520:                                   Exit Do
                                End Select
8600:                       Loop
8700:                       If lFehler = 0 Then
8710:                           lTimeOut = 0
8730:                           sInhalt = Space(CInt(LOF(lFileNr)))
8740:                           FileGet(lFileNr, sInhalt, 1)
8750:                           FileClose(lFileNr)
8760:                           lFileNr = 0
8800:                           sDeSyncEBriefPasswort = sInhalt
8810:                           RARuntime.Instance.RASplitABC(sDeSyncEBriefPasswort, sDeSyncEBriefSchluessel, vbCrLf)
8820:                           sDeSyncEBriefPasswort = RARuntime.Instance.RADecodier(sDeSyncEBriefPasswort)
                            End If
                        End If
9000:                   LG_Sperre.Entsperren(sSperrName)
9010:                   Exit Do
                    End If
9030:               lTimeOut += 1
9040:               If lTimeOut < 10 Then
9050:                   RARuntime.Instance.RABSleep(100)
                    Else
9070:                   If MsgBox(LG_Sperre.SperrInfoLesen(sSperrName), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "De-Sync E-Brief Passwort lesen") = MsgBoxResult.Retry Then
                            lTimeOut = 0
                        Else
                            Exit Do
                        End If
                    End If
                Loop
            End If
        End If
10000:  DeSyncEBriefPasswortLesen = True

' Normal flow also falls into this label. With Err.Number 0 it only closes a file that is still
' open.
Err_DeSyncEBriefPasswortLesen:
        If Err.Number <> 0 Then
            sErrNr = CStr(Err.Number)
            sZeile = "Zeile: " & Erl()
            sMsg = "Fehler: " & sErrNr & vbCr & Err.Description & vbCr & sZeile & Space(64)
            Select Case Err.Number
                ' Errors 55 (file already open) and 70 (permission denied) are retried. While
                ' lTimeOut stays below 10, each one sleeps 100 ms and Resume re-runs the failing
                ' statement; after that the user gets Retry/Cancel. Cancel and all other errors
                ' end with False, because True is assigned only at the final label.
                Case 55, 70
                    lTimeOut += 1
                    If lTimeOut < 10 Then
                        RARuntime.Instance.RABSleep(100)
                        Resume
                    End If
                    If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "De-Sync E-Brief Passwort lesen") = MsgBoxResult.Retry Then
                        lTimeOut = 0
                        Resume
                    End If
                Case Else
                    MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: DeSyncEBriefPasswortLesen")
            End Select
        End If
        ' Closes the file if an error left it open; after a successful read lFileNr was already
        ' reset to 0.
        If lFileNr > 0 Then FileClose(lFileNr)
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Maintains adr\zi\p&lt;nr&gt;.dat for DeSyncEBriefPasswortLesen under the shared
    ''' adrebp&lt;nr&gt; lock. It acts from the ADR_GM_Passworte stage on when deletion is asked
    ''' for, De-Sync e-letter delivery is off, or the De-Sync password changed. With delivery off or
    ''' bDelete the file is removed. Otherwise the encoded password and the Base64 key, separated by
    ''' CRLF, go to a .tmp sibling, the old file is killed and the temp file renamed into place. The
    ''' lock is taken in sCurrentPath itself, with no default.
    ''' </summary>
    Public Function DeSyncEBriefPasswortSchreiben(lAdressNr As Long, clsAdresse As Adresse, sCurrentPath As String, Optional bDelete As Boolean = False) As Boolean
        Dim lTimeOut As Integer
        Dim bSchreiben As Boolean
        Dim bLoeschen As Boolean
        Dim bGeschrieben As Boolean
        Dim LG_Sperre As SperrenClass
        Dim lFileNr As Integer
        Dim sFile As String
        Dim sCode As String = ""
        Dim sZeile As String
        Dim sErrNr As String
        Dim sSperrName As String
        Dim sMsg As String
        Dim sFileName As String = ""
        Dim sTmpFile As String = ""

        ' The handler retries errors 55 and 70. For errors 53 and 58 it adds the temp and target
        ' paths to the message.
        On Error GoTo Err_DeSyncEBriefPasswortSchreiben
1000:   sFile = lAdressNr.ToString()
1100:   DeSyncEBriefPasswortSchreiben = False
1110:   lFileNr = 0
2000:   If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ADR_GM_Passworte) And (bDelete Or Not CBool(clsAdresse.GetProperty("bDeSyncEBriefVersand")) Or clsAdresse.bDeSyncEBriefPasswortGeaendert) Then
2100:       LG_Sperre = New SperrenClass()
2110:       LG_Sperre.sAlternativerPath = sCurrentPath
2120:       LG_Sperre.bMitEigenemUnterverzeichnis = True
2130:       sSperrName = "adrebp" & sFile
2200:       lTimeOut = 0
2300:       Do
2400:           If LG_Sperre.Sperren(sSperrName) Then
2500:               bGeschrieben = False
2600:               If bDelete Or Not CBool(clsAdresse.GetProperty("bDeSyncEBriefVersand")) Then
2700:                   bSchreiben = False
                        ' Deletion mode: nothing is written, and only the existing file is removed
                        ' below.
                        bLoeschen = True
                    Else
3000:                   sCode = RARuntime.Instance.RACodier(clsAdresse.GetProperty("sDeSyncEBriefPasswort").ToString()) & vbCrLf & clsAdresse.sDeSyncEBriefSchluesselAsBase64
3010:                   bSchreiben = True
3020:                   bLoeschen = False
                    End If
3050:               sFileName = RARuntime.Instance.RAAddBackSlash(sCurrentPath) & "adr\zi\p" & sFile & ".dat"
                    ' Content goes to <name>.tmp first, so the target is replaced only after the
                    ' temp file is complete and a failed write leaves the previous file in place.
                    ' Example: adr\zi\p4711.dat is built via adr\zi\p4711.tmp.
                    If bSchreiben Then
3070:                   sTmpFile = RARuntime.Instance.RAStripExtension(sFileName) & ".tmp"
                        ' LockReadWrite keeps other processes from opening the temp file while it
                        ' is being written.
                        lFileNr = FreeFile()
3080:                   FileOpen(lFileNr, sTmpFile, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
3090:                   If Err.Number = 0 Then
3100:                       Print(lFileNr, sCode)
3110:                       FileClose(lFileNr)
3120:                       lFileNr = 0
3130:                       bGeschrieben = True
3140:                       bLoeschen = True
                        End If
                    End If
3200:               If bGeschrieben Or bLoeschen Then
3210:                   If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
3220:                       lTimeOut = 0
3230:                       Do
3240:                           Kill(sFileName)
3250:                           If RARuntime.Instance.RAFileExist(sFileName) = 0 Then Exit Do
                                ' If Kill left the file in place, error 70 is raised so the
                                ' handler treats it like a locked file.
                                Err.Raise(70, , "Zugriff verweigert")
3260:                       Loop
                        End If
3280:                   If bGeschrieben Then
3290:                       lTimeOut = 0
3300:                       Rename(sTmpFile, sFileName)
3310:                       If RARuntime.Instance.RAFileExist(sFileName) = 0 Then Err.Raise(53)
                        End If
                    End If
3400:               LG_Sperre.Entsperren(sSperrName)
3410:               Exit Do
                End If
3500:           lTimeOut += 1
3510:           If lTimeOut < 10 Then
3520:               RARuntime.Instance.RABSleep(100)
                Else
3540:               If MsgBox(LG_Sperre.SperrInfoLesen(sSperrName), MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "De-Sync E-Brief Passwort schreiben") = MsgBoxResult.Retry Then
                        lTimeOut = 0
                    Else
                        ' Cancel leaves without changing the file, and the method still reaches
                        ' the final label with True.
                        Exit Do
                    End If
                End If
            Loop
        End If
10000:  DeSyncEBriefPasswortSchreiben = True

' Normal completion also passes here; only a set Err.Number produces a message.
Err_DeSyncEBriefPasswortSchreiben:
        If Err.Number <> 0 Then
            sErrNr = CStr(Err.Number)
            sZeile = "Zeile: " & Erl()
            sMsg = "Fehler: " & sErrNr & vbCr & Err.Description & vbCr & sZeile & Space(64)
            Select Case Err.Number
                ' Errors 55 and 70 sleep 100 ms and resume while lTimeOut is below 10, and then
                ' the user may retry. Every other outcome leaves the result at False.
                Case 55, 70
                    lTimeOut += 1
                    If lTimeOut < 10 Then
                        RARuntime.Instance.RABSleep(100)
                        Resume
                    End If
                    If MsgBox(sMsg, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "De-Sync E-Brief Passwort schreiben") = MsgBoxResult.Retry Then
                        lTimeOut = 0
                        Resume
                    End If
                Case Else
                    ' Error 53 is raised after the rename check and 58 can come from Rename, so
                    ' the source and target paths are added for these two.
                    If Err.Number = 53 Or Err.Number = 58 Then
                        sMsg = sMsg & vbCr & "Quelle: " & sTmpFile & vbCr & "Ziel: " & sFileName
                    End If
                    MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: DeSyncEBriefPasswortSchreiben")
            End Select
        End If
        ' Closes the temp file if an error struck between FileOpen and FileClose.
        If lFileNr > 0 Then FileClose(lFileNr)
        On Error GoTo 0
    End Function
#End Region

#Region "Konvertierungen - Adresse"

    ' HR - Bereich konvertieren
    Public Function ErstelleHRNummer(sText As String) As String
        ' Normalises a register number to the form [leading number ]HR<letter> <number>. Examples:
        ' "HRB 1234" stays "HRB 1234"; "12 HRA 55" keeps its leading 12 and gives "12 HRA 55"; "B
        ' 4711" gains the prefix as "HRB 4711"; a bare "4711" becomes "HRA 4711"; "HR 99" has no
        ' letter and becomes "HR_ 99".
        Dim sRChar As String
        Dim sLChar As String

        Dim sHR As String = String.Empty
        Dim sHeader As String
        Dim sNeuText As String

        Dim i As Integer
        Dim iHR As Integer

        Dim Buchstabe As String

        ' The untouched input is kept for the error message, because sText is rewritten below.
        sHeader = sText

        Try

            ErstelleHRNummer = String.Empty

            ' Empty input returns an empty string.
            If Len(sText) = 0 Then Exit Function

            ' Ist die Zahl schon vorne?
            i = InStr(sText, "HR", CompareMethod.Binary)
            ' The search for HR is case-sensitive.
            If i > 0 Then
                ' Val reads a leading number, e.g. 12 from "12 HRA 55". Text that starts with HR,
                ' such as "HRB 5", gives 0, so no number is put in front. Everything before HR is
                ' then dropped.
                If Val(sText) > 0 Then iHR = CInt(Val(sText))
                sText = Mid(sText, i)
                i = 1
            Else

                iHR = 0

                sLChar = Left(sText, 1)
                ' Input whose first character sorts outside A–Z gets the letter A, which turns a
                ' bare number into an HRA number.
                If sLChar < "A" Or sLChar > "Z" Then sText = "A " & sText
                sText = "HR" & sText
                i = 1
            End If

            If i = 1 Then
                sHR = Mid(sText, 1, 2)

                sRChar = Mid(sText, 3, 1)

                ' A missing or non-letter register letter is written as an underscore.
                If InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ", sRChar, CompareMethod.Binary) > 0 Then
                    sHR = sHR & sRChar & " "
                Else
                    sHR = sHR & "_ "
                End If

                ' The character after the letter decides the rest. A blank takes the trimmed
                ' remainder, a digit takes everything from that digit on, and any other character
                ' adds no number at all.
                Buchstabe = Mid(sText, 4, 1)

                If Buchstabe = " " Then
                    sHR = sHR & Trim(Mid(sText, 5))

                ElseIf InStr("0123456789", Buchstabe, CompareMethod.Binary) > 0 Then
                    sHR = sHR & Mid(sText, 4)
                End If
            End If

            ' A number found before HR is put back in front of the normalised text.
            If iHR > 0 Then
                sNeuText = CStr(iHR) & " " & sHR
            Else
                sNeuText = sHR
            End If
            ErstelleHRNummer = sNeuText

        Catch ex As Exception
            ' On any exception the input is shown and an empty string returned.
            MsgBox(ex.Message & vbCr & "Text:" & sHeader & "!")
            ErstelleHRNummer = String.Empty
        End Try
    End Function

    ' Funktion zum Ausschneiden der Angaben fuer Alkz, Plz_Neu und Plz_Alt aus Ortszeile!
    ' Ist die Funktion erfolgreich, wird der Wert 0 zurück gegeben.

    Public Function OrtSplit(ByRef Ort As String, ByRef PlzNeu As String, ByRef PlzO As String, ByRef Alkz As String) As Short
        ' Splits a place line into Alkz, PlzNeu and the remaining words in PlzO. Examples:
        ' "D-12345 Berlin" gives Alkz "D", PlzNeu "12345" and PlzO "Berlin"; "12345 Berlin" gives
        ' PlzNeu "12345" and PlzO "Berlin"; "A 1010 Wien" gives Alkz "A", PlzNeu "1010" and PlzO
        ' "Wien". "Bad Homburg", "Hamburg Altona" and a single word such as "Berlin" go entirely
        ' into PlzO.
        Dim OrtArg As String
        Dim h As String
        Dim lLen As Integer
        Dim lArrayCount As Integer
        Dim ch As String
        Dim ch1 As String
        Dim ch2 As String
        Dim bWarPlzNeu As Boolean = False
        Dim bWarPlzOAlkz As Boolean = False
        Dim vOrtArg As String()
        Dim vOrtArgNeu As String()

        Try
            ' 1 is only the starting value; each branch below sets 0 once it has filled the
            ' outputs.
            OrtSplit = 1

            OrtArg = Trim(Ort)
            lLen = InStr(OrtArg, "-", CompareMethod.Binary)

            ' A hyphen after the first character, in text that does not start with a number, is
            ' checked first. If the part before it is longer than BANK_MAXTIMEOUTCOUNTER (30)
            ' characters, or the number after it is outside 1–999999, the whole line is taken as
            ' the place. Example: in "Frankfurt-Oder", Val("Oder") is 0, so PlzO is
            ' "Frankfurt-Oder" and the other two are empty.
            If lLen > 1 And Val(OrtArg) = 0 Then
                h = Mid(OrtArg, 1, lLen - 1)
                ch = Val(Mid(OrtArg, lLen + 1))

                If Len(h) > BANK_MAXTIMEOUTCOUNTER Or Val(ch) < 1 Or Val(ch) > 999999 Then
                    Alkz = String.Empty
                    PlzNeu = String.Empty
                    PlzO = OrtArg
                    OrtSplit = 0
                    Exit Function
                End If
            End If

            ' From here on the line is split into blank-separated words, and the first word
            ' decides whether Alkz and PlzNeu are present.
            vOrtArg = Split(OrtArg, " ")
            lArrayCount = UBound(vOrtArg)

            If lArrayCount > -1 Then
                If lArrayCount > 0 Then
                    ' A hyphen inside the first word splits it into Alkz and PlzNeu, as in
                    ' "D-12345".
                    vOrtArgNeu = Split(vOrtArg(0), "-")
                    lArrayCount = UBound(vOrtArgNeu)

                    If lArrayCount > -1 And lArrayCount <> 0 Then
                        If lArrayCount > 0 Then
                            Alkz = vOrtArgNeu(0)
                            PlzNeu = vOrtArgNeu(1)

                        ElseIf Val(vOrtArgNeu(0)) = 0 Then
                            Alkz = String.Empty
                            PlzNeu = String.Empty

                        Else
                            Alkz = String.Empty
                            PlzNeu = vOrtArgNeu(0)
                        End If

                    ElseIf Val(vOrtArg(0)) > 0 Then
                        ' Plz_Neu existiert:
                        PlzNeu = vOrtArg(0)
                        ' A numeric first word is PlzNeu without Alkz, and bWarPlzNeu makes PlzO
                        ' start at the second word.
                        Alkz = String.Empty
                        bWarPlzNeu = True

                    ElseIf Len(vOrtArg(0)) > 3 Or (vOrtArg(0) = "Bad") Then ' Bad Homburg: Ort = "Bad Homburg v. d. Höhe" und nicht "Homburg v. d. Höhe"
                        ' Sonderfall: Bad
                        Alkz = String.Empty
                        ' "Bad" and any first word longer than three characters count as part of
                        ' the place, so the whole line goes to PlzO; "Bad Homburg" therefore stays
                        ' "Bad Homburg".
                        PlzNeu = String.Empty
                        bWarPlzOAlkz = True

                    Else
                        ' Alkz und Plz_Neu existiert
                        Alkz = vOrtArg(0)
                        ' Otherwise a short first word is taken as Alkz and the second word as
                        ' PlzNeu, as in "A 1010 Wien".
                        PlzNeu = vOrtArg(1)
                        bWarPlzOAlkz = True
                    End If


                    ' With both Alkz and PlzNeu empty, all words, joined back with single blanks,
                    ' go to PlzO.
                    If Len(Alkz) = 0 And Len(PlzNeu) = 0 Then
                        ' Kein AlKz und keine Plz_neu:
                        PlzO = vOrtArg(0)

                        If UBound(vOrtArg) > 0 Then
                            For lArrayCount = 1 To UBound(vOrtArg)
                                PlzO &= " " & vOrtArg(lArrayCount)
                            Next lArrayCount
                        End If

                    ElseIf Not bWarPlzNeu And Not bWarPlzOAlkz Then
                        ' Hyphen case such as "D-12345 Berlin": the place starts at the second
                        ' word.
                        PlzO = vOrtArg(1)

                        If UBound(vOrtArg) > 1 Then
                            For lArrayCount = 2 To UBound(vOrtArg)
                                PlzO &= " " & vOrtArg(lArrayCount)
                            Next lArrayCount
                        End If

                    ElseIf Not bWarPlzOAlkz Then
                        ' Numeric PlzNeu: the place starts at the second word.
                        If UBound(vOrtArg) > 0 Then
                            PlzO = vOrtArg(1)

                            If UBound(vOrtArg) > 1 Then
                                For lArrayCount = 2 To UBound(vOrtArg)
                                    PlzO &= " " & vOrtArg(lArrayCount)
                                Next lArrayCount
                            End If
                        End If

                    ElseIf UBound(vOrtArg) > 1 Then
                        ' Alkz and PlzNeu as separate words: the place starts at the third word.
                        ' With only two words, as in "A 1010", PlzO is not assigned.
                        PlzO = vOrtArg(2)

                        If UBound(vOrtArg) > 1 Then
                            For lArrayCount = 3 To UBound(vOrtArg)
                                PlzO &= " " & vOrtArg(lArrayCount)
                            Next lArrayCount
                        End If
                    End If

                    OrtSplit = 0
                Else
                    ' A single word is the place alone, with Alkz and PlzNeu empty.
                    Alkz = String.Empty
                    PlzNeu = String.Empty
                    PlzO = vOrtArg(0)
                    OrtSplit = 0
                End If

            Else
                ' Kein Platz im Ortsfeld Gefunden!:
                OrtArg = Replace(OrtArg, "-", " ")
                PlzNeu = String.Empty
                PlzO = String.Empty
                Alkz = String.Empty

                If InStr(OrtArg, " ", CompareMethod.Binary) = 0 Then
                    PlzO = OrtArg
                    PlzNeu = String.Empty
                    Alkz = String.Empty
                    OrtSplit = 0
                    Exit Function
                End If

                ch1 = UCase(Mid(OrtArg, 1, 1))

                If ch1 >= "A" And ch1 <= "Z" Then
                    lLen = InStr(OrtArg, " ", CompareMethod.Binary)
                    ch2 = Mid(OrtArg, lLen, 1)

                    If ch2 = " " Then
                        Alkz = Mid(OrtArg, 1, lLen - 1)
                        OrtArg = Trim(Mid(OrtArg, lLen))
                    End If

                End If

                lLen = InStr(OrtArg, " ", CompareMethod.Binary)

                If lLen > 0 And Val(OrtArg) > 0 Then
                    If InStr(OrtArg, "*", CompareMethod.Binary) > 0 Then
                        ' Gelöschte Adressen ...
                        OrtArg = Trim(Mid(OrtArg, lLen))
                        PlzNeu = Trim(Mid(OrtArg, InStr(OrtArg, "*", CompareMethod.Binary) + 1))
                        ' Suche nach dem SUFFIX (=VORHERIGEN ORT)
                        lLen = InStrRev(OrtArg, " ", -1, CompareMethod.Binary)

                        If lLen > 1 Then
                            OrtArg = Trim(Left(OrtArg, lLen))
                        Else
                            ' Gar kein SUFFIX (= VORHERIGER ORTSNAME) gefunden?
                            lLen = InStrRev(OrtArg, "*", -1, CompareMethod.Binary)

                            If lLen > 0 Then
                                OrtArg = Trim(Left(OrtArg, lLen - 1))
                            End If
                        End If

                    Else
                        PlzNeu = Trim(Mid(OrtArg, 1, lLen - 1))
                        OrtArg = Trim(Mid(OrtArg, lLen))
                    End If
                End If

                lLen = InStr(OrtArg, " ", CompareMethod.Binary)

                If lLen > 0 And Val(OrtArg) > 0 Then
                    PlzO = Trim(Mid(OrtArg, 1, lLen - 1))
                    OrtArg = Trim(Mid(OrtArg, lLen))

                ElseIf Len(OrtArg) > 0 Then
                    PlzO = OrtArg
                End If

                OrtSplit = 0

            End If

        Catch ex As Exception

            ' On any exception Alkz and PlzNeu are cleared, PlzO receives the original Ort
            ' unchanged, and 0 is still returned.
            OrtSplit = 0
            PlzNeu = String.Empty
            Alkz = String.Empty
            PlzO = String.Empty
            PlzO = Ort

        End Try

    End Function

#End Region

End Module
