' Reads a bookkeeping journal stored as plain text (seven lines per booking) from the "steuer"
' folder of a pool path into the JournalTab of a FibuDataset. It also lists which booking years
' have such a file. journalFillBinary reads the file, cuts it into seven-line blocks and hands
' each block to bildeneueJournalrow. That method optionally validates the lines through the
' PrüfeZeile routines and then fills one row through SplitZeile2 to SplitZeile7. The validation
' routines collect errors in m_iFehler and m_sProtokoll, which SchreibeProtokoll writes out and
' reports after the whole file has been read.
Imports galvolin
Imports galvolin.stm
Imports galvolin.common.ramain
Imports System.IO

Partial Public Class JournaldatenFile
    Implements iJournaldaten
    ''' <summary>
    ''' Directory of the journal files, normally the pool path plus SUB_PATH; the poolPath setter
    ''' stores its value unchanged, so it must already point at that folder.
    ''' </summary>
    Private filePath As String
    Private clsFunk As New clsFunktionen
    ''' <summary>
    ''' Created on demand by journalFillBinary when no dataset was assigned through afibuds, so
    ''' callers can either supply a dataset to append to or read the one built here.
    ''' </summary>
    Private m_FibuDS As FibuDataset
    ''' <summary>
    ''' Directory search pattern for the journal files: DAU followed by two characters, the last two
    ''' digits of the booking year.
    ''' </summary>
    Private Const FILE_NAME = "DAU??"
    Private Const SUB_PATH As String = "\steuer\"
    ''' <summary>
    ''' Set by journalFillBinary before any row is built; SplitZeile7 reads it to choose the
    ''' receipt-number layout, so calling bildeneueJournalrow directly uses the year of the last
    ''' file read.
    ''' </summary>
    Private m_Buchungsjahr As Integer
    Private clsAkt As galvolin.stm.clsAktenroutinen
    ''' <summary>
    ''' Upper bound of the first valid financial-account range checked in PrüfeZeile4, chosen per
    ''' file read from setting 645.
    ''' </summary>
    Private miFikoBereich As Integer
    ''' <summary>
    ''' Used as a flag, not a count: fehler_zusammenbauen sets it to 1, and journalFillBinary resets
    ''' it to 0 for each file.
    ''' </summary>
    Private m_iFehler As Integer
    Private m_sProtokoll As String

    Private Property afibuds As FibuDataset Implements iJournaldaten.afibuds
        Get
            Return m_FibuDS
        End Get
        Set(value As FibuDataset)
            m_FibuDS = value
        End Set
    End Property
    Public WriteOnly Property poolPath As String Implements iJournaldaten.poolPath
        Set(value As String)
            filePath = value
        End Set
    End Property

    ''' <summary>
    ''' When the caller sets this to True, SchreibeProtokoll shows a dialog about found errors once
    ''' and then sets it back to False.
    ''' </summary>
    Private Property DataCheckErrMsg As Boolean Implements iJournaldaten.DataCheckErrMsg

    Public Sub New(aPoolPath As String)
        ' Collapses a doubled backslash where the pool path already ends with one and SUB_PATH
        ' starts with one.
        filePath = (aPoolPath & SUB_PATH).Replace("\\", "\")
    End Sub
    Public Sub New()
        filePath = (RARuntime.Instance.RAPlatz.sPoolPath & SUB_PATH).Replace("\\", "\")
    End Sub
    'Gibt die Buchungsjahre zurück, für die ein Journal existiert
    Public Function listBuchungsjahre(theFilePath As String, Optional iStartjahr As Integer = 0) As String() Implements iJournaldaten.listBuchungsjahre
        Dim myjahre As New List(Of String)
        Dim myFiles() As String
        Dim applicationPath As String
        Dim myjahr As String
        ' The path is built from the argument, not from filePath, so years can be listed for any
        ' pool.
        applicationPath = (theFilePath & SUB_PATH).Replace("\\", "\")
        Try
            myFiles = IO.Directory.GetFiles(applicationPath, FILE_NAME)
        Catch ex As Exception
            MsgBox("Pfad zum Lesen der Buchungsjournal-Jahrgänge konnte nicht gefunden werden: " & applicationPath & vbCrLf & vbCrLf & ex.ToString)
            ' On an unreadable folder the result is a one-element array holding an empty string,
            ' not an empty array.
            Return {""}
        End Try
        For Each list In myFiles
            ' Maps the file name to a year, e.g. "dau23" becomes "2023"; names that are not four
            ' digits afterwards are dropped below.
            myjahr = System.IO.Path.GetFileName(list).ToUpper.Replace("DAU", "20")
            ' String comparison: "DAU85" gives "2085", which is above "2080" and becomes "1985".
            If myjahr > "2080" Then
                myjahr = myjahr.Replace("20", "19")
            End If
            If myjahr.Length = 4 And myjahr.All(AddressOf Char.IsDigit) And Val(myjahr) >= iStartjahr Then
                myjahre.Add(myjahr)
            End If
        Next
        Return myjahre.ToArray
    End Function
    ''' <summary>
    ''' Reads the journal file DAUyy of the year (seven lines a booking, as clsBuchenFile.Schreibebuchung writes
    ''' them) into JournalTab, numbering the rows in ID. With bDatenprüfen every booking is checked and the
    ''' errors are logged (SchreibeProtokoll). Group sums are formed by the reports, not here. False when the file is missing.
    ''' </summary>
    Public Function journalFillBinary(theBuchungsjahr As String, Optional bDatasetLöschen As Boolean = True, Optional bDatenprüfen As Boolean = False,
                          Optional bKeineMeldungOhneFehler As Boolean = True, Optional Gruppensumme As clsFunktionen.eJournalGruppensummen =
                          clsFunktionen.eJournalGruppensummen.Keine, Optional sAlternativerPoolPath As String = "") As Boolean Implements iJournaldaten.journalFillBinary
        ' A non-empty alternative pool path overrides filePath for this call only; it is also
        ' stored on each row in Poolpath.
        Dim sPfad As String = If(sAlternativerPoolPath.Length > 0, (sAlternativerPoolPath & SUB_PATH).Replace("\\", "\"), filePath)
        ' The file name uses the last two digits of the year, e.g. "2023" reads ...\steuer\DAU23.
        Dim sDatei As String = sPfad & "DAU" & theBuchungsjahr.RASubString(2, 2)
        If m_FibuDS Is Nothing Then m_FibuDS = New FibuDataset
        ' With bDatasetLöschen False, the new bookings are appended after the existing rows.
        If bDatasetLöschen Then m_FibuDS.JournalTab.Clear()
        m_Buchungsjahr = CInt(Val(theBuchungsjahr))
        ' The year and the dataset are set up before this check, so the table may already be
        ' cleared when False is returned.
        If Not RARuntime.Instance.RAFileExist(sDatei) Then Return False

        miFikoBereich = If(RARuntime.Instance.RADat(645).Contains("E"), 1299, 1099)
        m_iFehler = 0
        m_sProtokoll = String.Empty
        Dim sZeilen() As String = IO.File.ReadAllText(sDatei, System.Text.Encoding.Default).Split({vbCrLf}, StringSplitOptions.None)
        ' Starting from the current row count keeps IDs unique when rows are appended to an
        ' uncleared table.
        Dim iID As Integer = m_FibuDS.JournalTab.Count
        ' Only complete seven-line blocks are read; a trailing empty element after the final CRLF,
        ' or any other incomplete tail, is skipped. Example: 15 elements give blocks starting at 0
        ' and 7.
        For i As Integer = 0 To sZeilen.Length - 7 Step 7
            Dim sBuchung(6) As String
            Array.Copy(sZeilen, i, sBuchung, 0, 7)
            Dim neueZeile As FibuDataset.JournalTabRow = m_FibuDS.JournalTab.NewJournalTabRow
            iID += 1
            neueZeile.ID = iID
            ' i + 1 is the 1-based file line number of the booking's first line, used in the error
            ' log.
            bildeneueJournalrow(neueZeile, sBuchung, i + 1, theBuchungsjahr, bDatenprüfen, sAlternativerPoolPath)
            m_FibuDS.JournalTab.AddJournalTabRow(neueZeile)
        Next
        If bDatenprüfen Then
            ' The log is written; whether it is also shown, the caller's DataCheckErrMsg decides.
            If m_iFehler > 0 Then
                SchreibeProtokoll()
            ElseIf Not bKeineMeldungOhneFehler Then
                MsgBox("Bei der Prüfung wurden keine Fehler gefunden.", MsgBoxStyle.Information, "Journalüberprüfung")
            End If
        End If
        Return True
    End Function
    Private Function SplitZeile2(Zeile As String, ByRef mydatarow As FibuDataset.JournalTabRow) As Integer

        Dim c As Integer
        Dim v As String
        Dim mydata As String

        Try

            With mydatarow
                .sBetreffMandant = String.Empty
                .sBetreffGegner = String.Empty
                .sBetreffRSV = String.Empty
                .AktKurzBez = String.Empty
                .Aktennummer = String.Empty

                c = InStr(1, Zeile, "/")
                ' A slash at position 2 to 7 means one to six leading characters, which must be
                ' numeric to count as a file number.
                If c > 1 And c < 8 Then
                    If IsNumeric(Left(Zeile, c - 1)) Then

                        ' Chr(231) separates the file number from the text explicitly; the part
                        ' before it becomes Aktennummer, and the part left after a further split
                        ' at "-" feeds SortAkte.
                        If Zeile.Contains(Chr(231)) Then
                            mydata = Zeile
                            RARuntime.Instance.RASplitABC(mydata, Zeile, Chr(231))
                            Zeile = Zeile.TrimStart()
                            .Aktennummer = mydata
                            Dim kurzbez As String = ""
                            RARuntime.Instance.RASplitABC(mydata, kurzbez, "-")
                            .SortAkte = lAkteToLng(mydata)

                        ElseIf Zeile Like (New String("#", c - 1) & "/##*") Then
                            ' Extends the number by a "-nn" or "-n" suffix. Example: "123/23-05
                            ' Miete" has c = 4, the suffix raises c to 7, so Aktennummer is
                            ' "123/23-05" and the text is "Miete".
                            If Mid(Zeile, c + 3) Like "-##*" Then
                                c = c + 3
                            ElseIf Mid(Zeile, c + 3) Like "-#*" Then
                                c = c + 2
                            End If
                            .Aktennummer = Left(Zeile, c + 2)
                            .SortAkte = lAkteToLng(.Aktennummer)
                            Zeile = Mid(Zeile, c + 3).Trim
                        End If

                    End If
                End If

                If Zeile.Length > 0 Then
                    ' A leading character above code 223 is dropped before the text is converted
                    ' with RAToAnsi.
                    If Asc(Left(Zeile, 1)) > 223 Then
                        Zeile = Mid(Zeile, 2)
                    End If
                    Zeile = RARuntime.Instance.RAToAnsi(Zeile)
                End If

                v = Zeile.Replace(vbTab, Space(1))
                .Buchtext = v.TrimStart
                .Buchungstext_sicher = .Buchtext
            End With

        Catch ex As Exception
            MsgBox("Fehler Funktion: 'SplitRow_2'")
        End Try

    End Function
    Private Function SplitZeile3(Zeile As String, ByRef mydatarow As FibuDataset.JournalTabRow) As Integer

        Dim mydata As String
        Dim mydata2 As String
        Dim dBetrag As Decimal

        Try
            mydata = "" : mydata2 = ""
            If Zeile.Contains(Chr(255)) Then
                mydata = Zeile.RASubString(0, Zeile.IndexOf(Chr(255)))    'Betrag
                mydata2 = Zeile.RASubString(Zeile.IndexOf(Chr(255)) + 1)  'Kontoguid
            Else
                mydata = Zeile    'Betrag
            End If
            With mydatarow
                ' The last character (S or H) is cut off, and the decimal comma is turned into a
                ' point because Val only reads points.
                dBetrag = Val(mydata.Replace(",", ".").RASubString(0, mydata.Length - 1))
                .HabenSoll = mydata.RASubString(mydata.Length - 1, 1)
                .EinnahmeBrutto = 0
                .Ausgabebrutto = 0
                .Betragbrutto = dBetrag
                If mydata.Contains("S") Then
                    .Ausgabebrutto = dBetrag
                Else
                    .EinnahmeBrutto = dBetrag
                End If
                .AktenkontoGuid = String.Empty
                .AktenkontoGuid = mydata2
            End With

        Catch ex As Exception
            MsgBox("Fehler Funktion: 'SplitRow_3'")
        End Try

    End Function

    Private Function SplitZeile4(Zeile As String, ByRef mydatarow As FibuDataset.JournalTabRow) As Integer
        Dim konto As Integer

        Try

            With mydatarow
                .bSoziengebucht = False
                If Right(Zeile, 1) = Chr(152) Then
                    .bSoziengebucht = True
                    Zeile = Left(Zeile, Zeile.Length - 1)
                End If
                If Zeile.Contains(Chr(205)) Then
                    Zeile = Zeile.Replace(Chr(205), "Ö")
                End If
                If Zeile.Length > 4 Then
                    .SB = RARuntime.Instance.RAToAnsi(Left(Zeile, Zeile.Length - 4))
                    .Sako = Val(Right(Zeile, 4)).ToString("0000")
                Else
                    .SB = String.Empty
                    .Sako = Val(Zeile).ToString("0000")
                End If
                konto = CInt(Right(.Sako, 4))
                ' Bookings against the grain of the 8000–8999 and 4000–4999 account ranges are
                ' turned into negative amounts on the other side. Example: 50,00S on 8400 becomes
                ' -50 with H. SplitZeile6 later recomputes the income and expense columns from
                ' these values, so it must run after this method.
                If .HabenSoll = "S" And (konto >= 8000 And konto < 9000) Then
                    .Betragbrutto = -System.Math.Abs(.Betragbrutto)
                    .HabenSoll = "H"
                End If
                If .HabenSoll = "H" And (konto >= 4000 And konto < 5000) Then
                    .Betragbrutto = -System.Math.Abs(.Betragbrutto)
                    .HabenSoll = "S"
                End If
            End With
        Catch ex As Exception
            MsgBox("Fehler Funktion: 'SplitRow_4'")

        End Try

    End Function

    Private Function SplitZeile5(Zeile As String, ByRef mydatarow As FibuDataset.JournalTabRow) As Integer

        Dim c As Integer

        Try

            With mydatarow
                .Fiko = Val(Left(Zeile, 4)).ToString
                c = InStr(Zeile, Chr(253))
                If c > 0 Then
                    If Zeile.RASubString(c).Contains("ZM") Then
                        .ZM = Zeile.RASubString(c + 2)
                    End If
                    ' The ZM part is cut off first so that the Chr(254) search below only sees the
                    ' text before it.
                    Zeile = Left(Zeile, c - 1)
                Else
                    .ZM = ""
                End If
                c = InStr(Zeile, Chr(254))
                If c > 0 Then
                    ' Kept as a string with a decimal point, not converted to a number.
                    .Auszugbetrag = Mid(Zeile, c + 1).Replace(",", ".")
                Else
                    .Auszugbetrag = String.Empty
                End If

            End With

        Catch ex As Exception
            MsgBox("Fehler Funktion: 'SplitRow_5'")
        End Try

    End Function

    Private Function SplitZeile6(Zeile As String, ByRef mydatarow As FibuDataset.JournalTabRow) As Integer

        Try

            With mydatarow
                .sMwStKennzeichen = String.Empty              'sMwStKennzeichen
                If Zeile.Contains("P") Then                             'prozent
                    ' "P" marks a rate applied to the gross amount directly: with "19P" and a
                    ' gross of 100, the tax is 19 and the net is 81.
                    .MwStBetrag = .Betragbrutto * Val(Zeile) / 100
                    .Betragnetto = .Betragbrutto - .MwStBetrag
                    .MwStSatz = Zeile
                    .sMwStKennzeichen = "P"
                ElseIf Zeile.Contains("H") Then                             'herausgerechnet
                    ' "100H" marks the whole gross amount as tax; for other "H" rates, half of the
                    ' amount from GetMWStBetrag is taken.
                    If Zeile = "100H" Then
                        .MwStBetrag = .Betragbrutto
                    Else
                        .MwStBetrag = clsFunktionen.GetMWStBetrag(.Betragbrutto, Val(Zeile)) / 2
                        .Betragnetto = .Betragbrutto - .MwStBetrag
                    End If
                    .MwStSatz = Zeile
                    .sMwStKennzeichen = "H"
                Else                                            'ursprung
                    ' A leading Chr(253) carries an explicit tax amount instead of a rate, so
                    ' MwStSatz stays empty and becomes 0 below.
                    If Left(Zeile, 1) = Chr(253) Then
                        .MwStSatz = ""
                        .MwStBetrag = Val(Mid(Zeile, 2))
                    Else
                        .MwStSatz = Zeile
                        If .MwStSatz = "100" Then
                            .MwStBetrag = .Betragbrutto
                        Else
                            .MwStBetrag = clsFunktionen.GetMWStBetrag(.Betragbrutto, Val(.MwStSatz))
                        End If
                    End If
                    ' On accounts 4000 and 8000 the gross amount is tax only, so the net amount is
                    ' 0.
                    If .Sako <> "4000" And .Sako <> "8000" Then
                        .Betragnetto = .Betragbrutto - .MwStBetrag
                    Else
                        .Betragnetto = 0
                    End If
                End If
                .dmwstsatz = Val(.MwStSatz)
                ' Normalises the rate text to the numeric rate plus its flag, so the text form of
                ' every row is built the same way.
                .MwStSatz = .dmwstsatz.toStringN2 & .sMwStKennzeichen

                If .HabenSoll = "S" Then    'Ausgabe
                    If .Sako = "4000" Then
                        .MwStBetrag = .Betragbrutto
                        .Ausgabebrutto = .MwStBetrag
                        .Ausgabenetto = 0
                    Else
                        .Ausgabebrutto = .Betragbrutto
                        .Ausgabenetto = .Betragnetto
                    End If
                    .EinnahmeBrutto = 0
                    .Einnahmenetto = 0
                Else
                    If .Sako = "8000" Then
                        .MwStBetrag = .Betragbrutto
                        .EinnahmeBrutto = .MwStBetrag
                        .Einnahmenetto = 0
                    Else
                        .EinnahmeBrutto = .Betragbrutto
                        .Einnahmenetto = .Betragnetto
                    End If
                    .Ausgabebrutto = 0
                    .Ausgabenetto = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("Fehler Funktion: 'SplitRow_6'" & vbCrLf & "Inhalt: '" & Zeile & "'" & vbCrLf & vbCrLf & ex.ToString, "Journal lesen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    Private Function SplitZeile7(Zeile As String, ByRef mydatenrow As FibuDataset.JournalTabRow) As Integer

        Dim sr() As String
        Dim i As Integer
        Dim k As Integer
        Try

            i = InStr(Zeile, Chr(1))
            k = InStr(Zeile, Chr(178))        'statt 155
            With mydatenrow
                If i > 0 Then
                    sr = Split(Zeile, Chr(1))
                    .Beleg = sr(0)
                    If k > 0 Then
                        .Diktatzeichen = Left(UCase(RARuntime.Instance.RAToAnsi(sr(1))), InStr(sr(1), Chr(178)) - 1)
                    Else
                        .Diktatzeichen = UCase(RARuntime.Instance.RAToAnsi(sr(1)))
                    End If
                    If .Diktatzeichen.Contains(Chr(178)) Then
                        sr = Split(.Diktatzeichen, Chr(178))
                        .Diktatzeichen = sr(0)
                    End If
                Else
                    .Diktatzeichen = String.Empty
                End If
                ' Only an all-digit receipt is split, after padding it to six digits. From 2004
                ' on, "12345" becomes "012345", giving statement 12 and sheet 34; before 2004 the
                ' first four digits are the statement number and there is no sheet number.
                If .Beleg Like New String("#", .Beleg.Length) Then
                    .Beleg = Val(.Beleg).ToString("000000")
                    If m_Buchungsjahr < 2004 Then
                        .Auszugnummer = Val(Left(.Beleg, 4))
                        .Blattnummer = 0
                    Else
                        .Auszugnummer = Val(Left(.Beleg, 3))
                        .Blattnummer = Val(Mid(.Beleg, 4, 2))
                    End If
                Else
                    .Auszugnummer = 0
                    .Blattnummer = 0
                End If

            End With

        Catch ex As Exception

        End Try

    End Function
    'Akte: 99/xy -> 9999999x'
    Friend Shared Function lAkteToLng(sAktenNr As String, Optional ByRef lAktenNr As Integer = 0, Optional ByRef iAktenJg As Integer = 0) As Double

        Dim mywork() As String
        Dim sSubNr As String

        lAkteToLng = 0
        mywork = Split(sAktenNr, "/")
        If Not sAktenNr.Contains("/") Then
            Exit Function
        End If
        lAktenNr = Val(mywork(LBound(mywork)))
        ' The last "/" part is read with Val, which stops at "-", so "23-05" yields 23.
        iAktenJg = Val(mywork(UBound(mywork)))
        If iAktenJg < 100 Then
            iAktenJg = iAktenJg + If(iAktenJg < 50, 2000, 1900)
        End If
        lAkteToLng = CInt(CStr(iAktenJg) & lAktenNr.ToString("000000"))
        'Subnummer anfügen
        mywork = Split(sAktenNr, "-")
        If UBound(mywork) > 0 Then
            sSubNr = mywork(UBound(mywork))
            lAkteToLng = lAkteToLng + Val(sSubNr) / 100
        End If
    End Function

    ''' <summary>
    ''' Builds one journal row from a seven-line block. mylines is changed in place, and the row is
    ''' returned as well as filled.
    ''' </summary>
    Public Function bildeneueJournalrow(myDataRow As FibuDataset.JournalTabRow, mylines() As String, mylineNumber As Integer, theBuchungsjahr As String, bDatenprüfen As Boolean, sAlternativerPoolPath As String) As FibuDataset.JournalTabRow

        Dim cdy As New stm.cdy

        With myDataRow

            mylines(0) = mylines(0).Replace(Chr(0), "").Trim  'ggf. nur char 1 entfernen
            'Prüfe auf Druckbausteine und entferne sie
            If Left(mylines(1), 4) = "<CN>" Then
                mylines(1) = cdy.abc(mylines(1), "8@ght'*")
                mylines(2) = cdy.abc(mylines(2), "8@ght'*")
                mylines(3) = cdy.abc(mylines(3), "8@ght'*")
                mylines(4) = cdy.abc(mylines(4), "8@ght'*")
                mylines(5) = cdy.abc(mylines(5), "8@ght'*")
                mylines(6) = cdy.abc(Left(mylines(6), mylines(6).Length - 5), "8@ght'*")
            End If
            'Daten prüfen
            If bDatenprüfen Then
                PrüfeZeile0(mylines(0), mylineNumber)
                PrüfeZeile2(mylines(2), mylineNumber + 2)
                PrüfeZeile3(mylines(3), mylineNumber + 3)
                PrüfeZeile4(mylines(4), mylineNumber + 4)
                PrüfeZeile6(mylines(6), mylineNumber + 6)
            End If
            'Satz aufbauen
            .Datum = DateSerial(theBuchungsjahr, mylines(0).RASubString(2, 2), mylines(0).RASubString(0, 2))

            ' The order matters: SplitZeile6 relies on the amount, side and account that
            ' SplitZeile3 and SplitZeile4 set.
            SplitZeile2(mylines(1), myDataRow)   'sach, akte 
            SplitZeile3(mylines(2), myDataRow)   'betrag und soll/haben, kontoguid
            SplitZeile4(mylines(3), myDataRow)   'SimpleBuchung/sako
            SplitZeile5(mylines(4), myDataRow)   'Fiko,ZM,Auszugbetrag
            SplitZeile6(mylines(5), myDataRow)   'Mewerssteuer
            SplitZeile7(mylines(6), myDataRow)   'Belegnummer, Diktatzeichen

            .sortAsc = "W"
            .sortDesc = "W"
            .sJahrgang = Year(.Datum).ToString
            .Poolpath = sAlternativerPoolPath
        End With
        Return myDataRow
    End Function

    ''' <summary>
    ''' In Like, "[#]" matches a literal "#", so a valid date line is four digits followed by "#",
    ''' e.g. "0503#" for 5 March.
    ''' </summary>
    Private Sub PrüfeZeile0(zeile As String, iZeilenNummer As Integer)

        If zeile Like "####[#]" = False Then
            fehler_zusammenbauen("Datum fehlerhaft", zeile, iZeilenNummer)
            Exit Sub
        End If
        If zeile.Length <> 5 Then
            fehler_zusammenbauen("Zeile zu lang oder zu kurz", zeile, iZeilenNummer)
            Exit Sub
        End If
        ' Implicit string-to-integer conversion; the Like check above guarantees digits. Day 1–31
        ' and month 1–12 are checked independently of each other.
        Dim q As Integer = zeile.RASubString(0, 2)
        If q < 1 Or q > 31 Then
            fehler_zusammenbauen("Kein gültiger Tag", zeile, iZeilenNummer)
        End If
        Dim m As Integer = zeile.RASubString(2, 2)
        If m < 1 Or m > 12 Then
            fehler_zusammenbauen("Kein gültiger Monat", zeile, iZeilenNummer)
        End If

    End Sub
    Private Sub PrüfeZeile2(zeile As String, iZeilenNummer As Integer)

        'Prüfung des Sollbetrags
        On Error GoTo Fehler
        'Wenn Sondertext, dieses entfernen
        If InStr(zeile, Chr(255)) > 0 Then
            zeile = zeile.RASubString(0, InStr(zeile, Chr(255)) - 1)
        End If
        ' A missing S or H ends the check so that only one error is logged for the line.
        If Right(zeile, 1) <> "S" And Right(zeile, 1) <> "H" Then
            fehler_zusammenbauen("SOLL oder HABEN", zeile, iZeilenNummer)
            Exit Sub
        End If
        ' Val ignores the trailing S or H; amounts whose absolute value is below 0.01 count as
        ' zero.
        If Val(Replace(zeile, ",", ".")) > -0.01 And Val(Replace(zeile, ",", ".")) < 0.01 Then
            fehler_zusammenbauen("Betrag = 0", zeile, iZeilenNummer)
            Exit Sub
        End If
        Dim testdec As Decimal = Val(Replace(zeile, ",", "."))
        Exit Sub
' Reached when a conversion above raises, e.g. on a value too large for Decimal.
Fehler:
        fehler_zusammenbauen("Fehler in Betragszeile", zeile, iZeilenNummer)
    End Sub

    Private Sub PrüfeZeile3(zeile As String, iZeilenNummer As Integer)

        'Prüfung des Kontos
        'mit ? kommt Prüfung auf SNO-Teilbetrag
        If Right(zeile, 1) = Chr(152) Then
            ' The same trailing Chr(152) flag that SplitZeile4 removes.
            zeile = Left(zeile, Len(zeile) - 1)
        End If
        If Len(zeile) < 1 Or Len(zeile) > 6 Then
            fehler_zusammenbauen("Konto zu lang oder zu kurz", zeile, iZeilenNummer)
        End If
        ' Only the last four characters are checked as the account, e.g. "AB8400" is checked as
        ' "8400".
        If Len(zeile) > 4 Then
            zeile = Mid(zeile, Len(zeile) - 4 + 1)
        End If
        If zeile = "0000" Then
            fehler_zusammenbauen("Sachkonto '0000'", zeile, iZeilenNummer)
        End If
        For i = 1 To zeile.Length
            Dim mynumber As String = Mid(zeile, i, 1)
            If Asc(mynumber) < 48 Or Asc(mynumber) > 57 Then
                fehler_zusammenbauen("Konto ist keine Ziffer", zeile, iZeilenNummer)
                Exit Sub
            End If
        Next


    End Sub

    Private Sub PrüfeZeile4(zeile As String, iZeilenNummer As Integer)

        'Prüfung Finanzkonto'
        Dim konto As String
        Dim i As Integer
        ' Only the first four characters are checked. Valid ranges are 1000 to miFikoBereich and
        ' 1300 to 1399, so 1150 passes only when setting 645 contains "E".
        konto = Left(zeile, 4)
        For i = 1 To Len(konto)
            Dim mynumber As String = Mid(konto, i, 1)
            If Asc(mynumber) < 48 Or Asc(mynumber) > 57 Then
                fehler_zusammenbauen("Konto ist keine Ziffer", zeile, iZeilenNummer)
                Exit For
            End If
        Next
        Dim dKonto As Double = Val(konto)
        If dKonto < 1000 Or (dKonto > miFikoBereich And dKonto < 1300) Or dKonto > 1399 Then
            fehler_zusammenbauen("Konto ist kein Finanzkonto", zeile, iZeilenNummer)
        End If

    End Sub
    ''' <summary>
    ''' Repeats the Chr(1)/Chr(178) split of SplitZeile7 and logs an error only when a step raises.
    ''' Example: Chr(178) before Chr(1) makes the length given to Left negative.
    ''' </summary>
    Private Sub PrüfeZeile6(zeile As String, iZeilenNummer As Integer)

        On Error GoTo Fehler
        Dim i As Integer
        Dim k As Integer
        'Prüft Belegedatei/Dispodatei'
        i = InStr(zeile, Chr(1))
        k = InStr(zeile, Chr(178))        'statt 155
        Dim sr() As String
        Dim mydat As String
        If i > 0 Then
            'Dc, Dr oder Dd
            sr = Split(zeile, Chr(1))
            mydat = sr(0)
            If sr(0).Contains("D") Then
                mydat = "D"
            Else
                mydat = Nothing
            End If
            If k > 0 Then
                'Dispodatei'
                mydat = Left(UCase(RARuntime.Instance.RAToAnsi(sr(1))), InStr(sr(1), Chr(178)) - 1)
            Else
                mydat = UCase(RARuntime.Instance.RAToAnsi(sr(1)))
            End If
            If mydat.Contains(Chr(178)) Then
                'Beleg
                sr = Split(mydat, Chr(178))
                mydat = sr(0)
            End If
        Else
            mydat = zeile
            mydat = Nothing
            mydat = Nothing
        End If
        Exit Sub
Fehler:
        fehler_zusammenbauen("Fehler in Beleg-, Diktatzeichen-, Dispodateizeile", zeile, iZeilenNummer)
    End Sub
    ''' <summary>
    ''' Each entry holds the message, the offending line in brackets and its file line number,
    ''' followed by a blank line.
    ''' </summary>
    Private Sub fehler_zusammenbauen(fehlertext As String, zeile As String, izeilennummer As Integer)
        m_iFehler = 1
        m_sProtokoll += fehlertext & vbCrLf & "[" & zeile & "]" & vbCrLf & "Zeile: " & izeilennummer.ToString & vbCrLf & vbCrLf
    End Sub
    Private Sub SchreibeProtokoll()
        ' The log always goes to the station's own pool path, even when an alternative pool path
        ' was read.
        Dim prot As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Steuer\FIBUPROT.TXT"
        Try
            'Protokoll halten', wenn auf Festplatte gespeichert'    Ggf. lfd. Protokolle auf dem SER
            If RARuntime.Instance.RADat(288).Contains("H") Then
                FileIO.FileSystem.WriteAllText(prot, m_sProtokoll, False)
            End If
        Catch ex As Exception

        End Try
        If DataCheckErrMsg Then
            ' Offering to open the log in Notepad is only useful when the file was written, so
            ' both branches test setting 288 again.
            If RARuntime.Instance.RADat(288).Contains("H") Then
                If MessageBox.Show("Bei der Prüfung wurden Fehler gefunden." & vbCrLf &
                                    "Soll das Fehlerprotokoll jetzt angezeigt werden?", "Journalüberprüfung", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    Shell("notepad.exe " & prot, vbMaximizedFocus)
                End If
            Else
                MsgBox("Bei der Prüfung wurden Fehler gefunden." & vbCrLf &
                                    "Bitte nehmen Sie Kontakt mit dem SELVOLIO Programmsupport auf.", MsgBoxStyle.Exclamation, "Journalüberprüfung")
            End If
            DataCheckErrMsg = False
        End If

    End Sub

End Class
