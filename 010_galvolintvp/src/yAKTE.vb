' Loads one file record into flat public string and integer fields, driven by assigning the
' AktenID property. The setter passes the value to _AktenID, which either clears the fields (empty
' input) or normalizes the number and reads the record. That read goes through
' AktenLesenMitVertrauensstellung when parameter 20365 is active and through clsAktenroutinen
' otherwise. Master data and the first participants of each role are then copied into the fields.
' Errors never reach the caller; they are only written to the trace object created in the
' constructor.
Imports galvolin.stm
Imports galvolin.common
Imports App = System.Windows.Forms.Application

Public Class yAKTE
    ''' <summary>
    ''' Created in New and used only in the error path of _AktenID.
    ''' </summary>
    Private oXPTrace As common.xptrace.XPTrace


    Public AllgBemerkung As String
    Public AnzahlAuftraggeber As Integer
    Public AktenArt As String
    Public AktenTyp As Integer
    Public VerfahrensStatus As String
    Public AktenKurzInfo As String
    Public GegnerAdresse As String
    Public GegnerBetreff1 As String
    Public GegnerBetreff2 As String
    Public GegnerBetreff3 As String
    Public GegnerAdresse2 As String
    Public InstanzAdressse1 As String
    Public InstanzAktenzeichen1 As String
    Public InstanzAdressse2 As String
    Public InstanzAktenzeichen2 As String
    Public AktenJahrgang As String
    Public KorrespondenzAdresse1 As String
    Public KorrespondenzAdresse2 As String
    Public KorrespondenzAdresse3 As String
    Public KorrespondenzAdresse4 As String
    Public KorrespondenzBetreff1 As String
    Public KorrespondenzBetreff2 As String
    Public KorrespondenzBetreff3 As String
    Public KorrespondenzBetreff4 As String
    Public KorrespondenzKennzeichen1 As String
    Public KorrespondenzKennzeichen2 As String
    Public KorrespondenzKennzeichen3 As String
    Public KorrespondenzKennzeichen4 As String
    Public AktenKurzBezeichnung As String
    Public AktenLangBezeichnung As String
    Public MandantenAdresse As String
    Public MandantenBetreff1 As String
    Public MandantenBetreff2 As String
    Public MandantenBetreff3 As String
    Public MandantenSBStatus As Integer
    Public MandantenSB As String
    Public MandantensbBriefanrede As String
    Public MandantensbEmail As String
    Public MandantensbFax As String
    Public AktenNummer As Integer
    Public RechtsschutzAdresse As String
    Public RechtsschutzBetreff1 As String
    Public RechtsschutzBetreff2 As String
    Public RechtsschutzBetreff3 As String
    Public ReferatsKennzeichen As String
    Public Sachbearbeiter1stell As String
    Public Sachbearbeiter2stell As String
    Public Gegenstandswert As String
    Public AktenSachLang As String
    Public sAktenstandort As String

    '13.7.15: Strukturänderung für neue Adressen in der TVP:
    '  BeteiligtenID = Adressnummer und Kürzel
    '  Beteiligtendaten = ADressnummer und Adresse vollständig mit Anrede und Adresse; ist in CTM-Verwendung???
    Private Structure BeteiligtenTyp
        Public BeteiligtenID As String        'AdressnummerundKürzel   
        Public BeteiligtenAdresse As String
        Public BeteiligtenKennzeichen As String    'nur für den Fall der Korrespondenz
    End Structure


    Private xAktenID As String
    ''' <summary>
    ''' Setting runs the whole load. The getter returns the normalized number after a successful
    ''' load, empty after a clear, and otherwise the value from the last successful load.
    ''' </summary>
    Public Property AktenID() As String
        Get
            Return xAktenID
        End Get
        Set(ByVal Value As String)
            _AktenID(Value)
        End Set
    End Property

    Private x_BeteiligtenKorKuerzel As Int32
    Public Property lBeteiligtenArtZuMerkAdresse() As Int32
        Get
            Return x_BeteiligtenKorKuerzel
        End Get
        Set(ByVal Value As Int32)
            x_BeteiligtenKorKuerzel = Value
        End Set
    End Property

    Public Sub MerkAdressnummerVor(ByVal vlAdresse As Int32)
        ' wird zur Zeit nicht mehr verwendet
    End Sub

#Region "AktenID"
    ''' <summary>
    ''' Fills or clears the public fields from one Aktennummer; returns without a value, leaving
    ''' results in the fields.
    ''' </summary>
    Private Sub _AktenID(ByVal vNewValue As String)
        Try
            Dim ort As Integer
            Dim wert As Integer

            ' Nothing is treated like an empty string, which resets the fields and exits.
            ' AktenSachLang is not in this reset list.
            If vNewValue Is Nothing Then vNewValue = String.Empty
            If vNewValue = String.Empty Then
                xAktenID = String.Empty
                AllgBemerkung = String.Empty
                AnzahlAuftraggeber = 0
                AktenArt = String.Empty
                AktenTyp = 0
                VerfahrensStatus = String.Empty
                AktenKurzInfo = String.Empty
                GegnerAdresse = String.Empty
                GegnerBetreff1 = String.Empty
                GegnerBetreff2 = String.Empty
                GegnerBetreff3 = String.Empty
                GegnerAdresse2 = String.Empty
                InstanzAdressse1 = String.Empty
                InstanzAktenzeichen1 = String.Empty
                InstanzAdressse2 = String.Empty
                InstanzAktenzeichen2 = String.Empty
                AktenJahrgang = String.Empty
                KorrespondenzAdresse1 = String.Empty
                KorrespondenzAdresse2 = String.Empty
                KorrespondenzAdresse3 = String.Empty
                KorrespondenzAdresse4 = String.Empty
                KorrespondenzBetreff1 = String.Empty
                KorrespondenzBetreff2 = String.Empty
                KorrespondenzBetreff3 = String.Empty
                KorrespondenzBetreff4 = String.Empty
                KorrespondenzKennzeichen1 = String.Empty
                KorrespondenzKennzeichen2 = String.Empty
                KorrespondenzKennzeichen3 = String.Empty
                KorrespondenzKennzeichen4 = String.Empty
                AktenKurzBezeichnung = String.Empty
                AktenLangBezeichnung = String.Empty
                MandantenAdresse = String.Empty
                MandantenBetreff1 = String.Empty
                MandantenBetreff2 = String.Empty
                MandantenBetreff3 = String.Empty
                MandantenSBStatus = 0
                MandantenSB = String.Empty
                MandantensbBriefanrede = String.Empty
                AktenNummer = 0
                RechtsschutzAdresse = String.Empty
                RechtsschutzBetreff1 = String.Empty
                RechtsschutzBetreff2 = String.Empty
                RechtsschutzBetreff3 = String.Empty
                ReferatsKennzeichen = String.Empty
                Sachbearbeiter1stell = String.Empty
                Sachbearbeiter2stell = String.Empty
                Gegenstandswert = String.Empty
                sAktenstandort = String.Empty
                MandantensbEmail = String.Empty
                MandantensbFax = String.Empty
                Exit Sub
            End If
            '8.2.15: mögliche Trennzeichen für die Aktennummer prüfen
            vNewValue = Replace(vNewValue, ",", "/")
            vNewValue = Replace(vNewValue, ".", "/")

            '9.9.09: Nur prüfen, ob das Jahr 2stellig ist erst wenn/wenn kein - darin steht
            If InStr(vNewValue, "-") = 0 Then
                ort = InStr(vNewValue, "/")
                If ort > 0 Then
                    vNewValue = Left(vNewValue, ort + 2)  'Aktennummer auf 2 Stellen kürzen 
                End If
            End If

            Dim oAkte As clsAkte
            If Helper.AufParameterAktiv(20365, 0) Then
                Dim aLese As New AktenLesenMitVertrauensstellung
                oAkte = aLese.GetAkte(vNewValue)
                ' This text matters only when no record comes back; after a successful read it is
                ' overwritten with the record's own remark.
                If Not String.IsNullOrEmpty(aLese.ErrorMessageText) Then
                    AllgBemerkung = aLese.ErrorMessageText
                Else
                    AllgBemerkung = "Aktennummer existiert nicht!"
                End If
            Else
                ' The direct path reads all data with messages on and runs no confidentiality
                ' check.
                oAkte = (New clsAktenroutinen() With {.AktenDLL_KeinenDatensatzLock = True}).getakte_net(vNewValue, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, True)
            End If

            '12.1.06: Kein Lesen von Parametern, wenn die Akte gar nicht gefunden wird
            If oAkte Is Nothing OrElse String.IsNullOrEmpty(oAkte.sAktennummer) Then
                Exit Sub
            End If
            xAktenID = vNewValue

            ' Fields are not cleared before copying, so a role missing from this record leaves the
            ' previous record's values in place.
            With oAkte
                AllgBemerkung = .sAktenBemerkung
                AnzahlAuftraggeber = .lAnzahlAuftraggeber
                AktenArt = .sAktenArt
                AktenTyp = .lAktenTyp
                VerfahrensStatus = .sInsolvensverfahrensstatus
                AktenKurzInfo = .sAktenkurzinfo

                Dim Beteiligte As stm.clsAktenbeteiligter

                If .colAktenbeteiligte.CountBeteiligte(stm.RABeteiligtenArt.RA_GEGNER) > 0 Then
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.RA_GEGNER, 1)
                    If Not Beteiligte Is Nothing Then
                        ' An empty format yields the plain number, e.g. 4711 gives "4711".
                        GegnerAdresse = Format(Beteiligte.lAdressnummer, "")
                        GegnerBetreff1 = Beteiligte.sBetreffzeile1
                        GegnerBetreff2 = Beteiligte.sBetreffzeile2
                        GegnerBetreff3 = Beteiligte.sBetreffzeile3
                    End If
                End If

                If .colAktenbeteiligte.CountBeteiligte(stm.RABeteiligtenArt.RA_EIGENE_PARTEI) > 0 Then
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.RA_EIGENE_PARTEI, 1)
                    If Not Beteiligte Is Nothing Then
                        ' The first own-party participant is stored in GegnerAdresse2.
                        GegnerAdresse2 = Format(Beteiligte.lAdressnummer, "")
                    End If
                End If


                If .colAktenbeteiligte.CountBeteiligte(stm.RABeteiligtenArt.INSTANZ) > 0 Then
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.INSTANZ, 1)
                    If Not Beteiligte Is Nothing Then
                        InstanzAdressse1 = Format(Beteiligte.lAdressnummer, "")
                        ' Only instance addresses turn "0" into an empty string; other roles keep
                        ' "0".
                        If InstanzAdressse1 = "0" Then InstanzAdressse1 = String.Empty
                        InstanzAktenzeichen1 = Beteiligte.sBetreffzeile1
                    End If
                    ' Asked for even when only one instance exists; a Nothing result leaves the
                    ' second instance fields unchanged.
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.INSTANZ, 2)
                    If Not Beteiligte Is Nothing Then
                        InstanzAdressse2 = Format(Beteiligte.lAdressnummer, "")
                        If InstanzAdressse2 = "0" Then InstanzAdressse2 = String.Empty
                        InstanzAktenzeichen2 = Beteiligte.sBetreffzeile1
                    End If
                End If

                ' The year is padded to two digits and only the last two are kept: 7 gives "07",
                ' 2015 gives "15".
                AktenJahrgang = Right(Format(.lAktenJahrgang, "00"), 2)
                ' Correspondence slots 1 to 4 map one-to-one onto the numbered fields; a missing
                ' slot leaves its fields unchanged.
                For wert = 1 To 4
                    Dim Anrede As String
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.RA_KORRESPONDENZ, wert)
                    If Not Beteiligte Is Nothing Then
                        ' A Betreffnummer wins and gets a "#" prefix, e.g. "42" becomes "#42";
                        ' without it the first Betreff line is used.
                        Anrede = Beteiligte.sBetreffnummer
                        If String.IsNullOrEmpty(Anrede) Then
                            Anrede = Beteiligte.sBetreffzeile1
                        Else
                            Anrede = "#" & Anrede
                        End If
                        Select Case wert
                            Case 1
                                KorrespondenzAdresse1 = Format(Beteiligte.lAdressnummer, "")
                                KorrespondenzBetreff1 = Anrede
                                KorrespondenzKennzeichen1 = Beteiligte.sKennzeichen
                            Case 2
                                KorrespondenzAdresse2 = Format(Beteiligte.lAdressnummer, "")
                                KorrespondenzBetreff2 = Anrede
                                KorrespondenzKennzeichen2 = Beteiligte.sKennzeichen
                            Case 3
                                KorrespondenzAdresse3 = Format(Beteiligte.lAdressnummer, "")
                                KorrespondenzBetreff3 = Anrede
                                KorrespondenzKennzeichen3 = Beteiligte.sKennzeichen
                            Case 4
                                KorrespondenzAdresse4 = Format(Beteiligte.lAdressnummer, "")
                                KorrespondenzBetreff4 = Anrede
                                KorrespondenzKennzeichen4 = Beteiligte.sKennzeichen
                        End Select
                    End If
                Next

                AktenKurzBezeichnung = .sAktenkurzbezeichnung
                AktenLangBezeichnung = .sAktenlangbezeichnung

                Dim iAnspechpartnerNr As Int32 = 0
                '11.1.06: nur bei Mandanten mit eigenem Ansprechpartner wird auch ein Text nach MandantensbBriefanrede eingetragen
                '              im anderen Fall bleibt es wie #1872 'nicht festgelegt")
                If .colAktenbeteiligte.CountBeteiligte(stm.RABeteiligtenArt.MANDANT) > 0 Then
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.MANDANT, 1)
                    If Not Beteiligte Is Nothing Then
                        MandantenAdresse = Format(Beteiligte.lAdressnummer, "")
                        MandantenBetreff1 = Beteiligte.sBetreffzeile1
                        MandantenBetreff2 = Beteiligte.sBetreffzeile2
                        MandantenBetreff3 = Beteiligte.sBetreffzeile3
                        iAnspechpartnerNr = Beteiligte.lAnsprechpartnerNr
                    End If
                End If
                ' Only a client with a contact person sets status 2 and blanks the salutation.
                ' Otherwise MandantenSBStatus keeps its earlier value, which is 0 after a reset.
                If iAnspechpartnerNr <> 0 Then
                    MandantensbBriefanrede = String.Empty
                    MandantenSBStatus = 2
                End If
                AktenNummer = .lLaufendenummer
                If .colAktenbeteiligte.CountBeteiligte(stm.RABeteiligtenArt.RECHTSSCHUTZS) > 0 Then
                    Beteiligte = .colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.RECHTSSCHUTZS, 1)
                    If Not Beteiligte Is Nothing Then
                        RechtsschutzAdresse = Format(Beteiligte.lAdressnummer, "")
                        RechtsschutzBetreff1 = Beteiligte.sBetreffzeile1
                        RechtsschutzBetreff2 = Beteiligte.sBetreffzeile2
                        RechtsschutzBetreff3 = Beteiligte.sBetreffzeile3
                    End If
                End If
                ' Two-digit text, e.g. referat 3 gives "03".
                ReferatsKennzeichen = .lReferat.ToString("00")
                ' The flag is written onto the record right before AktenSachLang is read from it.
                .bAktenSBVornameNachname = Not common.ramain.RARuntime.Instance.RADat(242).Contains("E")
                AktenSachLang = .sAktensachbearbeiterBezeichnung
                Sachbearbeiter1stell = .sAktensachbearbeiter
                ' Both Sachbearbeiter fields receive the same value.
                Sachbearbeiter2stell = .sAktensachbearbeiter
                Gegenstandswert = Format(.cGegenstandswert, "")
                sAktenstandort = .sAktenStandort(True)
            End With

            ' Email and fax are blanked on every successful load, whatever the record holds.
            MandantensbEmail = String.Empty
            MandantensbFax = String.Empty
        Catch e As Exception
            ' Errors are only traced, and only when the error debug flag is on; fields filled
            ' before the exception keep their new values.
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.Fehler) Then
                oXPTrace.Monitor("_AktenID", "Fehler", e.Message)
            End If
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' BeteiligtenID is not used; both outputs are set to empty.
    ''' </summary>
    Public Sub GetBeteiligten(ByVal BeteiligtenID As String, ByRef Adresse As String, ByRef Kennzeichen As String)
        Adresse = String.Empty
        Kennzeichen = String.Empty

    End Sub

    Public Sub New()
        oXPTrace = New common.xptrace.XPTrace("yAkte", contracts.XPtraceAssemblyDebug.Textverarbeitung)
        If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("New")
        End If
    End Sub
End Class
