' Checks bookings and hands them to a storage backend implementing IBuchen. The constructor picks
' the backend: SQL or file, depending on the conversion state. Buchen first runs PrüfeBuchungen,
' which fills month placeholders in the booking text and then runs journal checks and file-account
' (Akte) checks. Only a booking set that passes all checks reaches ol.Buchen, and Buchungsmeldung
' and Rechnungsnummer are read back from the same backend. Shared helpers supply a running receipt
' number, placeholder replacement and fixed-length byte conversion.
Option Strict Off
Imports galvolin.common.ramain
Imports galvolin.common.globalconstants
Imports galvolin.common.contracts
Imports talrevik.business.stammdaten
Imports talrevik.business.math.financial
Imports galvolin.rechnungen
Imports talrevik.business.zwangsvollstreckung

Public Class clsBuchen
    Implements IBuchen
    REM some member variables for progress events!
    Public Event StarteProgress As IBuchen.StarteProgressEventHandler Implements IBuchen.StarteProgress
    Public Event Progress As IBuchen.ProgressEventHandler Implements IBuchen.Progress
    Public Event BeendeProgress As IBuchen.BeendeProgressEventHandler Implements IBuchen.BeendeProgress
    REM end of progress member variables!

    Private LME As Long
    Private m_lFiKobereich As Integer
    Public Shared gbArchivierteAnzeigen As Boolean

    Private m_NewStornoDatarow As FibuDataset.JournalTabRow
    Public Property NewStornoDatarow() As FibuDataset.JournalTabRow
        Get
            Return m_NewStornoDatarow
        End Get
        Set(ByVal Value As FibuDataset.JournalTabRow)
            m_NewStornoDatarow = Value
        End Set
    End Property

    ''' <summary>
    ''' Backend that receives checked bookings. It must be set by a constructor before Buchen or the
    ''' forwarded properties are used.
    ''' </summary>
    Private ol As IBuchen

    REM Property member variables!
    Public Property lFiKobereich() As Integer
        Get
            Return m_lFiKobereich
        End Get
        Set(ByVal Value As Integer)
            m_lFiKobereich = Value
        End Set
    End Property
    REM End of property member variables!


    Public Shared Function sBildeneueBelegnummer() As String
        Dim lsTemp As String

        lsTemp = CStr(Val(RARuntime.Instance.RADatDollar(8)) + 1)

        If Val(lsTemp) = 0 Then lsTemp = "1"
        RARuntime.Instance.RAWriteDatDollar(8, lsTemp)
        Return lsTemp
    End Function

    ''' <summary>
    ''' Returns the month offset by liDifferenz from lsdatum as "MM/yy", or an empty string if
    ''' lsdatum is not a date. For example, a date in month 3 with -1 yields "02/" followed by the
    ''' two-digit year.
    ''' </summary>
    Private Shared Function anderermonat(ByVal liDifferenz As Integer, ByVal lsdatum As String) As String
        If IsDate(lsdatum) = False Then
            anderermonat = String.Empty
        Else
            lsdatum = DateAdd("m", liDifferenz, lsdatum).ToString("MM.yy")
            ' The "MM.yy" result always has five characters, so position 3 is the dot, which
            ' becomes the slash.
            Mid(lsdatum, 3, 1) = "/"
            anderermonat = lsdatum
        End If
    End Function

    ''' <summary>
    ''' Replaces the tokens mm/jj, mm-1/jj, mm-2/jj and mm+1/jj with the matching month of lsdatum.
    ''' Without a date, today's date is used. None of the tokens contains another, so the order of
    ''' the Replace calls does not change the result.
    ''' </summary>
    Public Shared Function ersetzeplatzhalter(ByVal lstext As String, Optional ByVal lsdatum As String = "") As String
        If lsdatum.Length = 0 Then
            lsdatum = Now.ToString("dd.MM.yy")
        End If
        lstext = lstext.Replace("mm/jj", anderermonat(0, lsdatum))
        lstext = lstext.Replace("mm-1/jj", anderermonat(-1, lsdatum))
        lstext = lstext.Replace("mm-2/jj", anderermonat(-2, lsdatum))
        lstext = lstext.Replace("mm+1/jj", anderermonat(1, lsdatum))

        Return lstext

    End Function

#Region "Interface IBuchen"

#Region "Properties..."
    ''' <summary>
    ''' Returns False without contacting the backend if any check fails. Otherwise the backend's own
    ''' result is returned.
    ''' </summary>
    Public Function Buchen(ByVal lstBuchungen As List(Of clsHauptbuchung)) As Boolean Implements IBuchen.Buchen
        If PrüfeBuchungen(lstBuchungen) = False Then
            Return False
        End If
        Return ol.Buchen(lstBuchungen)
    End Function

    ''' <summary>
    ''' Wraps a single booking in a one-element list so it follows the same check path.
    ''' </summary>
    Public Function Buchen(ByVal clsBuchung As clsHauptbuchung) As Boolean Implements IBuchen.Buchen
        Return Buchen(New List(Of clsHauptbuchung) From {clsBuchung})
    End Function

    Public ReadOnly Property Buchungsmeldung() As String Implements IBuchen.Buchungsmeldung
        Get
            Return ol.Buchungsmeldung
        End Get
    End Property

    Public ReadOnly Property Rechnungsnummer() As String Implements IBuchen.Rechnungsnummer
        Get
            Return ol.Rechnungsnummer
        End Get
    End Property
#End Region

#End Region

    ''' <summary>
    ''' In conversion mode every check is skipped. Otherwise each part booking with a ledger account
    ''' above 0 and no Kontoabgleich triggers a journal check of the whole main booking. A part
    ''' booking with a file number on a main booking with a nonzero file amount triggers the file
    ''' check. On success, Exit For leaves the part loop, so later part bookings of that main
    ''' booking are not examined.
    ''' </summary>
    Private Function PrüfeBuchungen(ByVal lstBuchungen As List(Of clsHauptbuchung)) As Boolean
        If m_bKonvertierung = True Then Return True
        For Each clsHaupt As clsHauptbuchung In lstBuchungen
            ' The booking date becomes the reference for the month placeholders, so "mm-1/jj"
            ' means the month before the booking date.
            clsHaupt.sBuchungsText = ersetzeplatzhalter(clsHaupt.sBuchungsText, clsHaupt.dtBuchungsDatum)

            For Each clsTeil As clsTeilBuchung In clsHaupt.listTeilbuchungen
                If clsTeil.lSachKonto > 0 Then
                    If clsTeil.bKontoabgleich = False Then
                        If Not PrüfeJournalBuchung(clsHaupt) Then
                            Return False
                        End If
                    End If
                End If
                If clsTeil.sAktennummer.Length > 0 And clsHaupt.cGesamtBetragAkte <> 0 Then
                    If PrüfeAktenkontoBuchung(clsHaupt) Then
                        Exit For
                    Else
                        Return False
                    End If
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shows any message returned by checkjournaldurchführen. That call uses its defaults, so the
    ''' cash-balance question is asked.
    ''' </summary>
    Private Function PrüfeJournalBuchung(ByVal clsHaupt As clsHauptbuchung) As Boolean
        Dim sError As String = checkjournaldurchführen(clsHaupt)
        If sError.Length > 0 Then
            MsgBox(sError & vbCr & "Speichern der Buchung nicht möglich.", , "PrüfeJournalBuchung")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Works on the booking itself, so the shortened text is kept for saving. A text over 128
    ''' characters first loses "RG " and has "Vorschussrechnung" shortened to "VR". If it is still
    ''' too long, the user's input is taken and cut to 64 characters.
    ''' </summary>
    Private Function PrüfeAktenkontoBuchung(ByVal clsHaupt As clsHauptbuchung) As Boolean
        With clsHaupt
            If .sBuchungsText.Trim.Length > 128 Then
                .sBuchungsText = Replace(.sBuchungsText, "RG ", "")
                .sBuchungsText = Replace(.sBuchungsText, "Vorschussrechnung", "VR")
                If .sBuchungsText.Trim.Length > 128 Then .sBuchungsText = Strings.Left(InputBox("Der Buchungstext darf maximal 128 Zeichen enthalten! Bitte korrigieren.", , .sBuchungsText), 64)
            End If
            If .cGesamtBetragAkte = 0 Then
                ' A zero amount is accepted only for the listed booking-type codes, matched
                ' exactly or by their last two characters.
                If .sAktenBuchungsArt <> "xx" And Right(.sAktenBuchungsArt, 2) <> "h*" And Right(.sAktenBuchungsArt, 2) <> "80" And Right(.sAktenBuchungsArt, 2) <> "4*" And Right(.sAktenBuchungsArt, 2) <> "3*" And .sAktenBuchungsArt <> "&&" And .sAktenBuchungsArt <> "[agf]K" Then
                    MsgBox("Ungültiger Betrag!", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Prüfe Aktenkontobuchung")
                    Return False
                End If
            Else
                If RARuntime.Instance.RAIsDouble(.cGesamtBetragAkte) = False Then
                    MsgBox("Zu großer Betrag!", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Prüfe Aktenkontobuchung")
                    Return False
                End If
            End If
            If RARuntime.Instance.RAIsDatum(modFunktionen.toStringDatum(.dtBuchungsDatum)) = False Then
                MsgBox("Falsches Datum!", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                Return False
            ElseIf RARuntime.Instance.RAGetProfileBoolean(RARuntime.Instance.RABenutzer.lNummer, "DATECHECK", False, "RAAKBUCH.INI") = False Then
                If DateDiff("d", .dtBuchungsDatum, Now) < 0 Then
                    MsgBox("Zukünftiges Datum darf nicht eingegeben werden!", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Prüfe Aktenkontobuchung")
                    Err.Number = 10
                    ' Exit Function leaves the result at Boolean's default, False, so the caller
                    ' treats a future date as a failed check.
                    Exit Function
                End If
            End If

        End With
        Return True
    End Function


    ''' <summary>
    ''' Returns True without checking when the finance module is unlicensed or no finance account is
    ''' set. Messages are off by default, which also suppresses the cash-balance question inside the
    ''' check.
    ''' </summary>
    Public Function CheckJournalbuchung(ByVal clsHaupt As clsHauptbuchung, Optional ByVal bFinanzkontoprüfung As Boolean = True, Optional ByVal bBelegprüfung As Boolean = True, Optional ByVal bMitMeldung As Boolean = False) As Boolean
        If RARuntime.Instance.RAb_ModulIstLizenziert(LizenzierungsArt.Finanzbuchhaltung) = False Then Return True
        If clsHaupt.lFinanzKonto = 0 Then Return True
        Dim sError As String = checkjournaldurchführen(clsHaupt, bFinanzkontoprüfung, bBelegprüfung, bMitMeldung)
        If sError.Length > 0 Then
            If bMitMeldung Then MsgBox(sError, MsgBoxStyle.Critical, "Prüfe Journalbuchung")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and returns the first failure text; an empty string means
    ''' the booking passed. Only the first part booking is inspected, so an empty part list raises
    ''' an exception.
    ''' </summary>
    Private Function checkjournaldurchführen(ByVal clsHaupt As clsHauptbuchung, Optional ByVal bFinanzkontoprüfung As Boolean = True, Optional ByVal bBelegprüfung As Boolean = True, Optional ByVal bmitMeldung As Boolean = True) As String
        Dim nSachkonto As Integer
        With clsHaupt
            nSachkonto = .listTeilbuchungen.Item(0).lSachKonto

            If bBelegprüfung = True Then
                If .sBelegnummer.Length = 0 Then
                    If RARuntime.Instance.RAGetProfileBoolean("Allgemein", "MitBeleg", False, RARuntime.Instance.RAPlatz.sDatPath & "\benutzer\32fibu.ini") = True Then
                        Return "Die Belegnummer fehlt!"
                    End If
                End If
            End If
            If clsHaupt.sBuchungsText.Length = 0 Then
                Return "Bitte einen Buchungstext eingeben!"
            End If

            Dim lKto As Integer = .lFinanzKonto

            ' Finance accounts must lie in 1000–1499. A finance account of 1500 fails here before
            ' any lookup.
            If lKto < 1000 Or lKto > 1499 Then
                Return "Finanzkonto nicht vorhanden! " & .lFinanzKonto.ToString
            ElseIf lKto = nSachkonto Then
                Return "Sachkonto und Finanzkonto sind gleich!"
            ElseIf bFinanzkontoprüfung = True AndAlso (nSachkonto < 1 Or nSachkonto > 999) AndAlso (nSachkonto < 1099 Or nSachkonto > 9999) AndAlso nSachkonto <> 1360 Then
                Return "Sachkonto nicht vorhanden! " & nSachkonto
            ElseIf .listTeilbuchungen.Item(0).cAusgaben <> 0 And nSachkonto >= 8000 And nSachkonto < 9000 Then
                Return "Eine Ausgabe kann nicht auf einem Einnahmekonto gebucht werden!"
            ElseIf .listTeilbuchungen.Item(0).cEinnahmen <> 0 And nSachkonto >= 4000 And nSachkonto < 5000 Then
                Return "Eine Einnahme kann nicht auf einem Aufwandskonto gebucht werden!"
            End If

            ' The same variable receives both lookups. After the second call it holds the finance
            ' account's row, so the balance check below uses the finance account's balance.
            Dim sKontoblatt As KontenZeile = Nothing

            Dim clsKonten As New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)
            If bFinanzkontoprüfung = True Then
                If Not clsKonten.GetSachkonto(nSachkonto, sKontoblatt, .dtBuchungsDatum.Year.ToString) Then
                    Return "Sachkonto nicht vorhanden! " & nSachkonto.ToString("0000")
                End If

                If Not clsKonten.GetSachkonto(.lFinanzKonto, sKontoblatt, .dtBuchungsDatum.Year.ToString) Then
                    Return "Finanzkonto nicht vorhanden! " & .lFinanzKonto.ToString
                End If

                ' When setting slot 176 contains "M", the cash account number comes from the first
                ' four characters of slot 291, with 1000 as the default. An expense on that
                ' account that would push its balance below zero asks the user; answering No
                ' returns "x", a non-empty text that counts as failure.
                If RARuntime.Instance.RADatDollar(176).Contains("M") Then
                    Dim nKasse As Integer = CInt(Val(Left(RARuntime.Instance.RADatDollar(291), 4)))
                    If nKasse = 0 Then nKasse = 1000
                    If .listTeilbuchungen.Item(0).cAusgaben <> 0 Then
                        If .lFinanzKonto = nKasse Then
                            If sKontoblatt.dSaldo - .listTeilbuchungen.Item(0).cAusgaben < 0 Then
                                If bmitMeldung = True Then
                                    If MsgBox("Der Bestand des Kassenkontos würde nach dieser Buchung negativ! Buchung akzeptieren?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                                        Return "x"
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If IsDate(.dtBuchungsDatum) = False Then
                Return "Falsches Buchungsdatum!"
            End If
            ' The earliest allowed date is read from characters 2 to 9 of setting slot 191.
            If .dtBuchungsDatum < DateValue(Mid(RARuntime.Instance.RADatDollar(191), 2, 8)) Then
                Return "Das Buchungsdatum ist kleiner als das erste zulässige Buchungsdatum!" & vbCrLf & _
                    "Erstes zulässiges Buchungsdatum: " & Mid(RARuntime.Instance.RADatDollar(191), 2, 8)
            End If

            If .dtBuchungsDatum > Now Then
                ' A future date passes only if it falls in next calendar year and setting slot 635
                ' contains "107". A date later in the current year is always rejected.
                If .dtBuchungsDatum.Year <> Year(Now) + 1 Or RARuntime.Instance.RADat(635).Contains("107") = False Then
                    Return "Zukünftiges Datum darf nicht eingegeben werden!"
                End If
            End If

            If .sBelegnummer.Length > 6 Then
                Return "Die Belegnummer ist zu lang!"
            End If
            If .listTeilbuchungen.Item(0).cEinnahmen = 0 And .listTeilbuchungen.Item(0).cAusgaben = 0 Then
                Return "Ungültiger Betrag!"
            End If
            ' Giving both a VAT rate and a VAT amount is allowed only in the SQL conversion state.
            If .listTeilbuchungen.Item(0).cMwstSatz > 0 And .listTeilbuchungen.Item(0).cMwstBetrag > 0 Then
                If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQLDB) Then
                    Return "Entweder MwSt% oder MwSt-Betrag! Beides ist nicht erlaubt."
                End If
            End If
            ' The VAT amount is compared with whichever gross side is nonzero, by absolute value.
            ' For example, VAT 20 on income 15 fails, while VAT 20 with zero income skips this
            ' test.
            If System.Math.Abs(.listTeilbuchungen.Item(0).cMwstBetrag) > System.Math.Abs(.listTeilbuchungen.Item(0).cEinnahmen) And System.Math.Abs(.listTeilbuchungen.Item(0).cEinnahmen) > 0 Then
                Return "MwSt-Betrag darf nicht größer als Bruttobetrag sein!"
            End If
            If System.Math.Abs(.listTeilbuchungen.Item(0).cMwstBetrag) > System.Math.Abs(.listTeilbuchungen.Item(0).cAusgaben) And System.Math.Abs(.listTeilbuchungen.Item(0).cAusgaben) > 0 Then
                Return "MwSt-Betrag darf nicht größer als Bruttobetrag sein!"
            End If
            If .listTeilbuchungen.Item(0).cMwstSatz < 0 Or .listTeilbuchungen.Item(0).cMwstSatz > 100 Then
                Return "Falscher MwSt-Satz !"
            End If
            ' Accounts 1000–1399 and 1800–1900 reject only positive VAT values. The 1600–1700
            ' range below rejects any nonzero VAT value.
            If nSachkonto >= 1000 And nSachkonto <= 1399 Or nSachkonto >= 1800 And nSachkonto <= 1900 Then
                If .listTeilbuchungen.Item(0).cMwstSatz > 0 Or .listTeilbuchungen.Item(0).cMwstBetrag > 0 Then
                    Return "Auf dieses Konto darf keine USt gebucht werden!"
                End If
            End If
            If nSachkonto >= 1600 And nSachkonto <= 1700 Then
                If .listTeilbuchungen.Item(0).cMwstSatz <> 0 Or _
                .listTeilbuchungen.Item(0).cMwstBetrag <> 0 Then
                    Return "MwSt nur zulässig auf Konten 4000-4999 und 8000-8999!"
                End If
            End If


        End With
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the file in read mode only when setting slot 9 lacks "AA", and tells the user if the
    ''' file has been archived in the meantime.
    ''' </summary>
    Public Function bAktejetztabgelegt(ByVal sAktennummer As String) As Boolean
        Dim cAkte As New stm.clsAktenroutinen

        If RARuntime.Instance.RADat(9).Contains("AA") = False Then
            With cAkte.getakte_net(sAktennummer.Trim, stm.clsAktenroutinen.raEnumlleseart.db_modusLesen, True)
                If .bAkteIstAbgelegt = True Then
                    MsgBox("Akte " + sAktennummer.Trim + " wurde inzwischen abgelegt." & vbCr & _
                    "Buchung wird nicht gespeichert.", MsgBoxStyle.Information)

                End If
            End With
        End If

    End Function

    ''' <summary>
    ''' Copies the string into a byte array of exactly Anzahl bytes. Longer input is cut and shorter
    ''' input is padded with spaces (32). For example, "AB" with 4 gives 65, 66, 32, 32. An empty
    ''' string with Anzahl 0 returns Nothing. A character whose Asc value does not fit a byte raises
    ''' an exception, which is shown, and the partly filled array is returned.
    ''' </summary>
    Public Shared Function ConvertString_ToByteArray(ByVal Ausdruck As String, ByVal Anzahl As Integer) As Byte()


        Dim b() As Byte = Nothing
        Dim j As Integer = 0

        j = Ausdruck.Length
        If j = 0 And Anzahl = 0 Then
            Return Nothing
        End If
        If j > Anzahl Then
            j = Anzahl
        ElseIf j = 0 Then
            j = Anzahl
            Ausdruck = Space(Anzahl)
        End If
        ReDim b(Anzahl - 1)
        Try
            For i As Integer = 0 To j - 1
                b(i) = Asc(Ausdruck.Substring(i, 1))
            Next
            If j < Anzahl Then
                For i As Integer = j To Anzahl - 1
                    b(i) = 32
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return b

    End Function

#Region "Constructor..."
    ''' <summary>
    ''' Journal encryption is on when global.ini holds "ja" in any letter case. The finance account
    ''' range defaults to 1099 and is read from 32fibu.ini. The backend follows the SQL conversion
    ''' state.
    ''' </summary>
    Sub New()
        If LCase(RARuntime.Instance.RAGetProfile("DatenVerschluesselung", "Journal", Nothing, RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "benutzer\global.ini")) = "ja" Then
            mbjournalVerschluesseln = True
        Else
            mbjournalVerschluesseln = False
        End If
        m_lFiKobereich = RARuntime.Instance.RAGetProfileInteger(RARuntime.Instance.RAPlatz.sPoolPath, "Finanzkontenbereich", 1099, RARuntime.Instance.RAPlatz.sDatPath & "\benutzer\32fibu.ini")

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQLDB) Then
            ol = New clsBuchenSQL
        Else
            ol = New clsBuchenFile
        End If

    End Sub
    ''' <summary>
    ''' Only when bSQL is True are a backend and the conversion flag set. A True conversion flag
    ''' makes PrüfeBuchungen skip all checks.
    ''' </summary>
    Sub New(ByVal aFilePath As String, ByVal bSQL As Boolean, ByVal bKonvertierung As Boolean)
        If bSQL = True Then
            ol = New clsBuchenSQL(aFilePath, bKonvertierung)
            m_bKonvertierung = bKonvertierung
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Set only by the three-argument constructor. When True, all booking checks are bypassed.
    ''' </summary>
    Private m_bKonvertierung As Boolean

    Private mbjournalVerschluesseln As Boolean
    Public Property bJournalverschlüsseln() As Boolean
        Get
            Return mbjournalVerschluesseln
        End Get
        Set(ByVal value As Boolean)
            mbjournalVerschluesseln = value
        End Set
    End Property

    Private m_BstornoBuchung As Boolean
    Public Property bStornoBuchung() As Boolean
        Get
            Return m_BstornoBuchung
        End Get
        Set(ByVal value As Boolean)
            m_BstornoBuchung = value
        End Set
    End Property


End Class
