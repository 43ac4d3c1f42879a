' Loads one case record by its ID and copies its values into public fields as display-ready
' strings and numbers. The AktenID setter is the entry point: it normalizes the ID, skips the
' reload when the ID is unchanged, and either fills every field from the record or clears them all
' for an empty ID. Aufbewahrungsdauer and AktenSBsafeID are computed on first read from values the
' setter stored and then cached in private fields, so AktenID must be set before either is read.
' AktenSBsafeID stays cached for the object's lifetime because the setter never resets it.
Imports galvolin.stm
Imports galvolin.common.ramain

Public Class XAkte
    ''' <summary>
    ''' The AktenID setter declares a local with the same name, so only Class_Terminate_Renamed
    ''' touches this field.
    ''' </summary>
    Private myAkte As galvolin.stm.clsAktenroutinen
    ''' <summary>
    ''' Holds the record from the latest load attempt and is handed out by KlasseAkte.
    ''' </summary>
    Private cAkte As clsAkte
    ''' <summary>
    ''' Normalized ID of the last record that loaded with a case number; the setter compares against
    ''' it to skip reloading.
    ''' </summary>
    Private xAktenID As String


    Public AllgBemerkung As String
    Public AblageNummer As String
    Public AnlageDatum As String
    Public AnzahlAuftraggeber As Integer
    Public AktenArt As String
    Public GegnerAdresse As String
    Public GegnerArt As String
    Public GegnerBetreff1 As String
    Public GegnerBetreff2 As String
    Public GegnerBetreff3 As String
    Public GegnerAdresse2 As String
    Public AktenJahrgang As String
    Public AktenKurzBezeichnungGanz As String
    Public AktenKurzBezeichnung As String
    Public AktenLangBezeichnung As String
    Public AktenLangBezeichnungGanz As String
    Public MandantenAdresse As String
    Public MandantenBetreff1 As String
    Public MandantenBetreff2 As String
    Public MandantenBetreff3 As String
    Public AktenNummer As Integer
    Public RechtsschutzAdresse As String
    Public RechtsschutzBetreff1 As String
    Public RechtsschutzBetreff2 As String
    Public RechtsschutzBetreff3 As String
    Public ReferatsKennzeichen As String
    Public Sachbearbeiter1stell As String
    Public Gegenstandswert As String
    Public AblageDatum As String
    Public AktenSachLang As String
    ''' <summary>
    ''' Nothing means not yet computed and an empty string means computed with no result, so the
    ''' lookup runs at most once.
    ''' </summary>
    Private AktenSachSafeID As String = Nothing
    ''' <summary>
    ''' Zero means no stored period, which makes Aufbewahrungsdauer fall back to the referat file
    ''' and then to the defaults.
    ''' </summary>
    Private miAufbewahrungsdauer As Integer
    Private miReferat As Integer
    Private mbNotarAkte As Boolean
    Public PruefungGwG As Integer

    ''' <summary>
    ''' Resolves the period in this order: the record's stored value, then the referat's line in the
    ''' rabdauer file, then 7 for notary records or 6 otherwise. For example, stored 0 with referat
    ''' 3 and a third file line of "10" gives 10; if that line is 0 or the file is missing, the
    ''' result is 6 or 7.
    ''' </summary>
    Public ReadOnly Property Aufbewahrungsdauer As Integer
        Get
            Dim iDauer As Integer = miAufbewahrungsdauer

            If iDauer = 0 Then
                If miReferat > 0 Then
                    iDauer = GetAufbewahrfristZumReferat(miReferat)
                End If
                If iDauer = 0 Then
                    If mbNotarAkte Then

                        iDauer = 7

                    Else

                        iDauer = 6

                    End If
                End If

                ' The result is cached, so the file is read at most once until the next record
                ' load.
                miAufbewahrungsdauer = iDauer
            End If

            Return iDauer
        End Get
    End Property

    Public ReadOnly Property AktenSBsafeID As String
        Get
            If AktenSachSafeID Is Nothing Then

                ' Len of Nothing is 0, so an unset or empty staff member gives an empty ID without
                ' any lookup.
                If Len(Sachbearbeiter1stell) = 0 Then
                    AktenSachSafeID = String.Empty
                Else
                    AktenSachSafeID = GetSafeID(Sachbearbeiter1stell)
                End If

            End If

            Return AktenSachSafeID
        End Get
    End Property

    ''' <summary>
    ''' Looks up the staff member by short name among BeaAnwalt entries, takes that entry's user
    ''' number, then scans the users from GetUsersWithBea for the same Benutzernummer and returns
    ''' its BeaId. If any step finds nothing, the result is an empty string.
    ''' </summary>
    Private Function GetSafeID(ByVal sAktenSB As String) As String
        Dim sSafeID As String = Nothing
        Dim iBenuNr As Integer
        Dim ColSB As Sachbearbeiter.colSachbearbeiter
        Dim oSB As Sachbearbeiter.clsSachbearbeiter
        Dim udUsersWithBea As IEnumerable(Of UserInfo)

        Try

            ColSB = New Sachbearbeiter.colSachbearbeiter

            If ColSB.ReadSB Then
                oSB = ColSB.Item(sAktenSB, Sachbearbeiter.colSachbearbeiter.enumSachbearbeiterArt.BeaAnwalt)
                If Not oSB Is Nothing Then
                    iBenuNr = oSB.iBenutzerNr
                    ' A user number of zero or less skips the user scan.
                    If iBenuNr > 0 Then
                        udUsersWithBea = New BeaUtil().GetUsersWithBea()
                        If Not udUsersWithBea Is Nothing Then
                            For Each ui As UserInfo In udUsersWithBea
                                If ui.User.Benutzernummer = iBenuNr Then
                                    sSafeID = ui.Address.BeaId
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' An error is shown to the user and the function still returns normally, with an empty
            ' string unless an ID was already found.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "XAkte - GetSafeID")
        End Try

        ' Never returns Nothing, so the caller's Nothing check caches the result after one call.
        If sSafeID Is Nothing Then sSafeID = String.Empty

        Return sSafeID
    End Function


    ''' <summary>
    ''' Nothing before the first successful set.
    ''' </summary>
    Public ReadOnly Property KlasseAkte() As galvolin.stm.clsAkte
        Get
            On Error Resume Next
            Return cAkte
        End Get
    End Property

    Public Property AktenID() As String
        Get

            Dim ohinSaetz As String

            ohinSaetz = xAktenID

            AktenID = ohinSaetz

        End Get
        Set(ByVal value As String)

            Dim myAkte As clsAktenroutinen
            Dim oGegner As clsAktenbeteiligter
            Dim [myClass] As clsAkte
            Dim lClassGegner As Integer

            ' Any error is cleared at L0 and execution resumes at the next statement. A failed
            ' read, such as a member access on a missing participant, therefore leaves that one
            ' field unchanged while the rest still fill.
            On Error GoTo L0


            ' An empty ID goes to L1, which blanks every field and the remembered ID.
            If value = "" Then GoTo L1


            ' Comma and dot become slash, so "123,24", "123.24" and "123/24" load the same record
            ' and compare equal below.
            value = Replace(value, ",", "/")
            value = Replace(value, ".", "/")

            ' When the ID is unchanged, the fields keep their current values and nothing is
            ' reloaded.
            If xAktenID = value Then
                Exit Property
            End If

            myAkte = New clsAktenroutinen

            cAkte = myAkte.getakte_net(value, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen)

            ' A record without a case number counts as not found: the fields keep their previous
            ' values and xAktenID keeps the old ID.
            If cAkte.sAktennummer Is Nothing Then
                myAkte = Nothing
                Exit Property
            Else
                xAktenID = value
            End If

            [myClass] = cAkte

            With [myClass]

                If .lAblagenummer = 0 Then
                    AblageNummer = String.Empty
                Else
                    AblageNummer = .lAblagenummer.ToString
                End If

                AnlageDatum = FormatiereDatum(.dtAnlagedatum)
                ' Years before 1900, including the default Date whose year is 1, are treated as no
                ' filing date.
                If Year(.dtAblagedatum) < 1900 Then
                    AblageDatum = String.Empty
                Else
                    AblageDatum = FormatiereDatum(.dtAblagedatum)
                End If
                AllgBemerkung = .sAktenBemerkung
                AnzahlAuftraggeber = .lAnzahlAuftraggeber
                AktenArt = .sAktenArt
                ' These three values feed the lazy Aufbewahrungsdauer, which recomputes whenever
                ' the stored period is zero.
                miAufbewahrungsdauer = .lAufbewahrungsfrist
                miReferat = .lReferat
                mbNotarAkte = .bNotarAkte
                PruefungGwG = .lPruefungGwG

                ' With the new participant handling and type "N", the opponent address fields come
                ' from the client list. With three or more clients, GegnerAdresse takes client 2
                ' and GegnerAdresse2 takes client 3. With exactly two, GegnerAdresse is "0" and
                ' GegnerAdresse2 takes client 2. Otherwise both are "0".
                If NeueBet.fbNeueBeteiligtenverwaltung() And AktenArt = "N" Then
                    lClassGegner = .colAktenbeteiligte.CountBeteiligte(RABeteiligtenArt.rbaAUFTRAGgeber)
                    If lClassGegner > 2 Then
                        GegnerAdresse = Format(.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.rbaAUFTRAGgeber, 2).lAdressnummer)
                        GegnerAdresse2 = Format(.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.rbaAUFTRAGgeber, 3).lAdressnummer)
                    Else
                        If lClassGegner = 2 Then
                            GegnerAdresse2 = Format(.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.rbaAUFTRAGgeber, 2).lAdressnummer)
                            GegnerAdresse = "0"
                        Else
                            GegnerAdresse = "0"
                            GegnerAdresse2 = "0"
                        End If
                    End If
                Else
                    ' Otherwise the first address comes from the first RV opponent and the second
                    ' from the first plain opponent.
                    GegnerAdresse = Format(.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.rbaRVGegner, 1).lAdressnummer)
                    GegnerAdresse2 = Format(.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.rbaGegner, 1).lAdressnummer)
                End If

                ' Kind and subject lines always come from the first RV opponent, whichever branch
                ' filled the addresses.
                oGegner = .colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.rbaRVGegner, 1)

                If oGegner Is Nothing Then
                    GegnerArt = String.Empty
                    GegnerBetreff1 = String.Empty
                    GegnerBetreff2 = String.Empty
                    GegnerBetreff3 = String.Empty
                Else
                    GegnerArt = Format(oGegner.sKennzeichen)
                    GegnerBetreff1 = oGegner.sBetreffzeile1
                    GegnerBetreff2 = oGegner.sBetreffzeile2
                    GegnerBetreff3 = oGegner.sBetreffzeile3
                End If

                ' Pads to two digits and keeps the last two, so 2024 gives "24" and 5 gives "05".
                AktenJahrgang = Right(Format(.lAktenJahrgang, "00"), 2)

                AktenKurzBezeichnung = .sAktenkurzbezeichnung
                AktenKurzBezeichnungGanz = .sAktenkurzbezeichnung_1

                AktenLangBezeichnung = .sAktenlangbezeichnung
                AktenLangBezeichnungGanz = .sAktenlangbezeichnung_1

                Dim xManda As clsAktenbeteiligter
                xManda = .colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.rbaAUFTRAGgeber, 1)

                If Not xManda Is Nothing Then
                    MandantenAdresse = Format(xManda.lAdressnummer)
                    MandantenBetreff1 = xManda.sBetreffzeile1
                    MandantenBetreff2 = xManda.sBetreffzeile2
                    MandantenBetreff3 = xManda.sBetreffzeile3
                Else
                    MandantenAdresse = String.Empty
                    MandantenBetreff1 = String.Empty
                    MandantenBetreff2 = String.Empty
                    MandantenBetreff3 = String.Empty
                End If

                AktenNummer = .lLaufendenummer
                Dim xahr As clsAktenbeteiligter
                xahr = .colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.rbaRECHTSSCHUTZversicherung, 1)

                If Not xahr Is Nothing Then
                    RechtsschutzAdresse = Format(xahr.lAdressnummer)
                    RechtsschutzBetreff1 = xahr.sBetreffzeile1
                    RechtsschutzBetreff2 = xahr.sBetreffzeile2
                    RechtsschutzBetreff3 = xahr.sBetreffzeile3
                Else
                    RechtsschutzAdresse = String.Empty
                    RechtsschutzBetreff1 = String.Empty
                    RechtsschutzBetreff2 = String.Empty
                    RechtsschutzBetreff3 = String.Empty
                End If

                ' Referat 3 gives "03".
                ReferatsKennzeichen = Format(.lReferat, "00")
                ' Writes a flag back into the record, set to false when setting 242 contains "E".
                ' This happens before the designation is read on the next line.
                .bAktenSBVornameNachname = Not RARuntime.Instance.RADat(242).Contains("E")
                AktenSachLang = .sAktensachbearbeiterBezeichnung
                ' Source for AktenSBsafeID.
                Sachbearbeiter1stell = .sAktensachbearbeiter

                If .cGegenstandswert = 0.0 Then
                    Gegenstandswert = "0"
                Else
                    ' Uses the current culture's group and decimal separators with exactly two
                    ' decimals, so 1234567.5 becomes "1,234,567.50" or "1.234.567,50".
                    Gegenstandswert = Format(.cGegenstandswert, "#,###,###,##0.00")
                End If
            End With

            Exit Property

L1:
            ' cAkte and the cached AktenSachSafeID are left as they are.
            xAktenID = ""
            AllgBemerkung = ""
            AblageNummer = ""
            AblageDatum = ""
            AnlageDatum = ""
            AnzahlAuftraggeber = 0
            AktenArt = ""
            miAufbewahrungsdauer = 0
            miReferat = 0
            mbNotarAkte = False
            PruefungGwG = 0
            GegnerAdresse = ""
            GegnerArt = ""
            GegnerBetreff1 = ""
            GegnerBetreff2 = ""
            GegnerBetreff3 = ""
            GegnerAdresse2 = ""
            AktenJahrgang = ""
            AktenKurzBezeichnung = ""
            AktenKurzBezeichnungGanz = String.Empty
            AktenLangBezeichnung = ""
            AktenLangBezeichnungGanz = String.Empty
            MandantenAdresse = ""
            MandantenBetreff1 = ""
            MandantenBetreff2 = ""
            MandantenBetreff3 = ""
            AktenNummer = 0
            RechtsschutzAdresse = ""
            RechtsschutzBetreff1 = ""
            RechtsschutzBetreff2 = ""
            RechtsschutzBetreff3 = ""
            ReferatsKennzeichen = ""
            AktenSachLang = ""
            Sachbearbeiter1stell = ""
            Gegenstandswert = ""
            Exit Property

L0:
            Err.Clear()
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Reads the rabdauer file under the pool path, where line N holds the period for referat N,
    ''' counting from 1. Val takes the leading number, so "10 Jahre" gives 10 and text gives 0. A
    ''' missing file, too few lines or a referat below 1 returns 0.
    ''' </summary>
    Private Function GetAufbewahrfristZumReferat(ByVal iReferat As Integer) As Integer

        Dim iFrist As Integer = 0
        Dim sRAFile As String
        Dim sZeile As String
        Dim iZ As Integer = 0
        Dim FS As System.IO.FileStream = Nothing
        Dim SR As System.IO.StreamReader = Nothing

        Try

            With RARuntime.Instance

                sRAFile = .RAAddBackSlash(.RAPlatz.sPoolPath) & "pr\rabdauer"

                If .RAFileExist(sRAFile) Then

                    ' ReadWrite sharing lets the file be read while another process has it open
                    ' for writing.
                    FS = New System.IO.FileStream(sRAFile, IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    SR = New System.IO.StreamReader(FS)

                    sZeile = SR.ReadLine
                    Do While Not sZeile Is Nothing
                        iZ = iZ + 1
                        If iZ = iReferat Then
                            iFrist = CInt(Val(sZeile))
                            Exit Do
                        End If
                        sZeile = SR.ReadLine
                    Loop

                End If
            End With

        Catch ex As Exception
            ' Errors are shown and 0 is returned, which makes the caller use its default period.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "XAkte - GetAufbewahrfristZumReferat")
        Finally
            ' Closes the reader before its underlying stream, on both success and error.
            If Not SR Is Nothing Then
                SR.Close()
                SR.Dispose()
            End If
            If Not FS Is Nothing Then
                FS.Close()
                FS.Dispose()
            End If
        End Try

        Return iFrist

    End Function

    ''' <summary>
    ''' Uses a fixed day.month.year pattern, so day 5 of month 3 gives "05.03." followed by the
    ''' four-digit year. Formatting errors yield an empty string.
    ''' </summary>
    Private Function FormatiereDatum(ByVal dtDatum As Date) As String

        Dim sBuffer As String = String.Empty

        Try
            sBuffer = Format(dtDatum, "dd.MM.yyyy")
        Catch
        End Try

        Return sBuffer

    End Function

    Private Sub Class_Terminate_Renamed()
        myAkte = Nothing
    End Sub

End Class
