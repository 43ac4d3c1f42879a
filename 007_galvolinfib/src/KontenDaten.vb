' Manages the chart of accounts (Sachkonten) of the bookkeeping. It reads and saves a year's
' account table and builds account lists with group subtotals. It also posts amounts to accounts,
' applies a new chart of accounts, carries closing balances into the next year and reconciles
' stored turnovers against the journal. Reading and saving are forwarded to an iKontenDaten
' implementation chosen at construction, either KontenDatenSQL or KontenDatenFile. Most operations
' load a FibuDataset with kontenFillBinary, change its KontoTab rows and write it back with
' kontenSave. putsachkonto and schreibeReferat instead write fixed-width records straight into
' files, retrying file access up to ten times with 500 ms pauses.
Imports talrevik.business.stammdaten
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports talrevik.central.generic.output
Imports talrevik.central.global.definitions.clsFunktionen
Imports talrevik.business.fib.Rechnungen
Imports talrevik.central.database.tier

Public Class KontenDaten
    Implements iKontenDaten

    Private Const FILE_NAME As String = "sach????.*"
    Private Const SUB_PATH As String = "\steuer"

    ' Der Pfad der Dateien

    Private filePath As String
    ''' <summary>
    ''' Backend that kontenFillBinary, kontenSave and listBuchungsjahre forward to. Every
    ''' constructor assigns it, either directly or through Init.
    ''' </summary>
    Private clsKontendaten As iKontenDaten

    ''' <summary>
    ''' The path is kept only for direct record writes; the backend picked by Init still uses its
    ''' own default location.
    ''' </summary>
    Public Sub New(ByVal aFilePath As String)
        filePath = aFilePath
        Init()
    End Sub

    Public Sub New()
        ' Without an argument, the workplace pool path from the runtime is used as the prefix.
        filePath = RARuntime.Instance.RAPlatz.sPoolPath
        Init()
    End Sub

    ''' <summary>
    ''' Chooses the backend explicitly instead of from the runtime conversion state. aFilePath goes
    ''' only to the backend, and bKonvertierung is used only by the SQL variant. filePath keeps its
    ''' default here.
    ''' </summary>
    Public Sub New(ByVal aFilePath As String, ByVal bSQL As Boolean, ByVal bKonvertierung As Boolean)

        If bSQL Then
            clsKontendaten = New KontenDatenSQL(aFilePath, bKonvertierung)
        Else
            clsKontendaten = New KontenDatenFile(aFilePath)
        End If
    End Sub

    Private Sub Init()
        ' The backend follows the runtime conversion state: SQL once the SQL stage is reached, the
        ' file-based reader otherwise.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.sql) Then
            clsKontendaten = New KontenDatenSQL()
        Else
            clsKontendaten = New KontenDatenFile()
        End If
    End Sub

#Region "Sach"


    ''' <summary>
    ''' Forwards unchanged to the backend; iStartjahr defaults to 0.
    ''' </summary>
    Public Function listBuchungsjahre(ByVal theFilePath As String, Optional ByVal iStartjahr As Integer = 0) As String() Implements iKontenDaten.listBuchungsjahre
        Return clsKontendaten.listBuchungsjahre(theFilePath, iStartjahr)
    End Function


    ''' <summary>
    ''' Liste der Sachkonten eines Buchungsjahrs.
    ''' </summary>
    ''' <param name="sbuchungsjahr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")> _
    Function holesachkonten(ByVal sbuchungsjahr As String, Optional ByVal minSachkonto As Integer = 1, Optional ByVal maxSachkonto As Integer = 9999) As List(Of KontenZeile)

        ' Shortcut with a new dataset: includes accounts without turnover, gross amounts, no EÜR
        ' view and no group rows.
        Return holesachkonten(Nothing, sbuchungsjahr, True, False, minSachkonto, maxSachkonto, False, False)

    End Function

    ''' <summary>
    ''' Liste der Sachkonten in einem Kontenbereich.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")> _
    Function holesachkonten(Optional ByVal Fibuds As FibuDataset = Nothing, Optional ByVal sbuchungsjahr As String = "", Optional ByVal bMitKontenOhneUmsatz As Boolean = True, _
                         Optional ByVal bUStNetto As Boolean = False, Optional ByVal minSachkonto As Integer = 1, Optional ByVal maxSachkonto As Integer = 9999, _
                         Optional ByVal bEUERechnung As Boolean = False, Optional ByVal bSaldenliste As Boolean = False) As List(Of KontenZeile)


        ' A caller can pass a dataset that already holds journal rows, which spares the journal
        ' load below.
        If Fibuds Is Nothing Then
            Fibuds = New FibuDataset
        End If

        Dim listSachkonten As List(Of KontenZeile)

        ' A load result of 0 counts as "nothing read". The method then returns Nothing rather than
        ' an empty list, so callers must test for Nothing.
        If kontenFillBinary(Fibuds, sbuchungsjahr) = 0 Then

            listSachkonten = Nothing

        Else

            ' The net VAT view needs the journal postings to convert amounts back. The journal is
            ' loaded into the same dataset only when JournalTab is still empty, so a
            ' caller-supplied journal is reused.
            If bUStNetto AndAlso Fibuds.JournalTab.Count = 0 Then

                ' in der Journalliste sind dann die Nettobuchungen
                ' brauchen wir zur Umrechnung in Rohwerte !!!

                Dim journal As New JournalDaten(RARuntime.Instance.RAPlatz.sPoolPath)
                journal.afibuds = Fibuds
                journal.journalFillBinary(sbuchungsjahr, True, False, True, eJournalGruppensummen.Keine, "")

                ' The dataset reference is taken back from the journal object, because the journal
                ' load may work on or replace it.
                Fibuds = journal.afibuds

            End If

            ' Liste der Sachkonten ausgeben

            If bSaldenliste AndAlso RARuntime.Instance.RADat(9).Contains("b") Then

                ' With a balance list requested and entry 9 of RADat containing "b", subtotal rows
                ' per two-digit prefix are merged in. For example, accounts 1200 and 1210 add
                ' "Summe Gruppe 12" with sort key "12G" plus a row keyed "12G1".
                listSachkonten = modSachkonten.queryKonten(Fibuds, bMitKontenOhneUmsatz, bUStNetto, minSachkonto, maxSachkonto, bEUERechnung)
                listSachkonten = queryKontenGruppen(listSachkonten, 2, "Summe Gruppe", False)


            Else

                listSachkonten = modSachkonten.queryKonten(Fibuds, bMitKontenOhneUmsatz, bUStNetto, minSachkonto, maxSachkonto, bEUERechnung)

            End If

        End If

        ' Nothing when no accounts were read, otherwise the account rows, optionally with group
        ' rows.
        Return listSachkonten

    End Function

    ''' <summary>
    ''' Finanzkonten mit Ihren Salden. Es sind jene Konten, die in der Komfort-version manuell mit der Bank-kontrolle abgeglichen werden können
    ''' </summary>
    ''' <param name="fibuDS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function queryFinanzKonten(ByVal fibuDS As FibuDataset) As List(Of KontenZeile)
        Dim konten As List(Of KontenZeile)

        ' Financial accounts are the range 1000 to 1299, including accounts without turnover, in
        ' gross amounts and without the EÜR view.
        konten = modSachkonten.queryKonten(fibuDS, True, False, 1000, 1299, False).ToList()
#Region "Gruppensumme fürs Kassen */1000 dazu."

        ' Groups by the first character of the account number. With four-digit numbers in this
        ' range, every row falls into group 1, giving one total of opening, increase and decrease.
        Dim gruppensumme = From q In konten _
                           Group By konto = CInt(Val(q.sKontonummer.Substring(0, 1))) _
                           Into anfang = Sum(q.dAnfang), zugang = Sum(q.dZugang), abgang = Sum(q.dAbgang)

        ' Each group total becomes a "Zwischensumme" row with sort key "12S".
        Dim gruppenzeilen = (From ereignis In gruppensumme _
         Select New KontenZeile(" ", "Zwischensumme", ereignis.anfang, ereignis.zugang, _
            ereignis.abgang, "12S")).ToList

        ' Account 1300 is fetched separately. For each of its rows, one row carrying only the sort
        ' key "12Z" is built.
        Dim skrechnungsausgaenge = modSachkonten.queryKonten(fibuDS, True, False, 1300, 1300, False).ToList
        Dim ausgangszeilen = (From ausgaenge In skrechnungsausgaenge Select New KontenZeile("12Z")).ToList


        ' Accounts 1000 to 1300 are read once more and reduced below to first-digit totals only.
        Dim todebitor = modSachkonten.queryKonten(fibuDS, True, False, 1000, 1300, False)
#End Region
        ' bNurGruppe = True returns just the total rows, labelled "SUMMEN (brutto): 1" with key
        ' "1G".
        todebitor = queryKontenGruppen(todebitor, 1, "SUMMEN (brutto):", True)
        ' The parts are returned in this concatenation order; nothing is sorted here.
        Return konten.Concat(skrechnungsausgaenge).Concat(ausgangszeilen).Concat(gruppenzeilen).Concat(todebitor).ToList()
    End Function
#End Region

    ''' <summary>
    ''' Adds subtotal rows per account-number prefix of length iGruppierenNachStelle. Lengths
    ''' outside 1 to 4 return the input list itself, unchanged.
    ''' </summary>
    Friend Shared Function queryKontenGruppen(ByVal theQuery As List(Of KontenZeile), ByVal iGruppierenNachStelle As Integer, Optional ByVal thegruppentext As String = "Summe Gruppe", Optional ByVal bNurGruppe As Boolean = False) As List(Of KontenZeile)

        If (iGruppierenNachStelle < 1) Or (iGruppierenNachStelle > 4) Then Return theQuery

        Dim List = theQuery.ToList


        ' Rows with an empty account number are left out of the totals. Every other number needs
        ' at least iGruppierenNachStelle characters, or Substring throws.
        Dim summegruppe = From g In List _
                Where g.sKontonummer <> "" _
                Group By konto = g.sKontonummer.Substring(0, iGruppierenNachStelle) _
                Into anfang = Sum(g.dAnfang), ein = Sum(g.dZugang), aus = Sum(g.dAbgang)

        ' Each prefix yields a row with the text plus the prefix and sort key prefix + "G". For
        ' example, prefix "84" gives "Summe Gruppe 84" with key "84G".
        Dim newRows = (From ereignis In summegruppe _
         Select New KontenZeile(" ", thegruppentext + " " + ereignis.konto, ereignis.anfang, ereignis.ein, ereignis.aus, ereignis.konto.ToString + "G")).ToList

        ' With bNurGruppe, only the total rows are returned, ordered by their sort key.
        If bNurGruppe Then
            Return newRows.OrderBy(Function(q) q.sSortier).ToList

        Else
            ' The second grouping uses only its group keys. It yields one extra row per prefix,
            ' built from the key prefix + "G1" alone, which sorts right after the matching "G"
            ' row.
            Dim summeganz = From g In theQuery.ToList _
                 Where g.sKontonummer <> "" _
                 Group By konto = g.sKontonummer.Substring(0, iGruppierenNachStelle) _
                 Into anfang = Sum(g.dAnfang)

            Dim GroupnewRows = (From ereignis In summeganz _
                Select New KontenZeile(ereignis.konto.ToString + "G1")).ToList

            ' Original rows, total rows and "G1" rows are merged into a new list and ordered by
            ' sSortier, so the input list itself is not changed.
            Return theQuery.Select(Function(q) q).ToList _
       .Concat(newRows.ToList.Select(Function(g) g)) _
       .Concat(GroupnewRows.ToList.Select(Function(g) g)) _
       .OrderBy(Function(q) q.sSortier).ToList

        End If

    End Function


    ''' <summary>
    ''' Die Sachkonten in ein Dataset einlesen.
    ''' </summary>
    ''' <param name="theDS">Dataset mit allen Sachkonten.</param>
    ''' <param name="sBuchungsJahr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function kontenFillBinary(ByRef theDS As FibuDataset, Optional ByVal sBuchungsJahr As String = "") As Integer Implements iKontenDaten.kontenFillBinary

        ' Forwards to the backend. theDS is ByRef, so the backend may hand back a different
        ' dataset. Callers treat a return of 0 as "nothing read".
        kontenFillBinary = clsKontendaten.kontenFillBinary(theDS, sBuchungsJahr)

    End Function

    Public Function GetSachkonto(ByVal sNr As Integer, ByRef sk As KontenZeile, ByVal sJahr As String) As Boolean
        ' Reads one account record for the given year through the module function; sk is filled
        ' through ByRef.
        Return modSachkonten.GetSachkonto_intern(sNr, sk, sJahr)
    End Function
#Region "Buchungen"

    ''' <summary>
    ''' Schreiben eines Sadama ins Jahresabfluß- oder Zufluß-Konto. Es wird gesucht, ob es Kassen- oder Bankkonto ist. Element 4 sch??44.4??
    ''' </summary>
    ''' <param name="sFinanzkonto">SK, auf das gebucht wird</param>
    ''' <param name="sSachkonto">SK, auf das gebucht wird</param>
    ''' <param name="cAbgang">Soll der Abgang erhöht werden</param>
    ''' <param name="cZugang">Soll der Zugang erhöht werden?</param>
    ''' <param name="Datum">Für das Feld Wertsttellung</param>
    ''' <returns>true, wenn es geklappt hat. 
    ''' Fehler sind, wenn 1. das Konto nicht gefunden wurde oder 2. ein Schreibfehler auftritt.</returns>
    ''' <remarks></remarks>
    Private Function schreibezuabgang(ByVal sFinanzkonto As String, ByVal sSachkonto As String, _
                                      ByVal cAbgang As Decimal, ByVal cZugang As Decimal, ByVal Datum As Date) As Boolean

        ' Loads the account table of Datum's year. Both account numbers are matched as exact
        ' strings against sSachkonto.
        Dim fibuds As New FibuDataset
        Dim i As Integer
        Dim nb As Integer
        Dim buchzeile As FibuDataset.KontoTabRow
        Dim lcalt, lcNeu As Decimal

        kontenFillBinary(fibuds, Datum.Year.ToString)
        For nb = 0 To (fibuds.KontoTab.Count - 1)

            buchzeile = fibuds.KontoTab.Item(nb)

            ' Balance before and after is opening + increase − decrease. For example, 100 + 50 −
            ' 20 = 130, and an increase of 10 makes it 140.
            If buchzeile.sSachkonto = sFinanzkonto Then
                ' Das Finanzkonto, entwerder Kasse oder Bank
                lcalt = buchzeile.dAnfang + buchzeile.dZugang - buchzeile.dAbgang
                buchzeile.dZugang = buchzeile.dZugang + cZugang
                buchzeile.dAbgang = buchzeile.dAbgang + cAbgang
                lcNeu = buchzeile.dAnfang + buchzeile.dZugang - buchzeile.dAbgang
                i = i + 1
            End If

            ' If both numbers are equal, the same row passes both tests: it receives the amounts
            ' twice and i reaches 2 on that row.
            If buchzeile.sSachkonto = sSachkonto Then
                buchzeile.dZugang = buchzeile.dZugang + cZugang
                buchzeile.dAbgang = buchzeile.dAbgang + cAbgang
                i = i + 1
            End If

            ' i counts matching tests, not distinct rows; the loop ends after two matches.
            If i = 2 Then Exit For

            buchzeile = Nothing
        Next

        ' The table is saved even if no row matched. The save result is not evaluated, and the
        ' function returns True after it.
        kontenSave(fibuds, Datum.Year.ToString)

        ' The protocol is written only when entry 194 of RADat contains "t". If the financial
        ' account was not found, lcalt and lcNeu stay 0.
        If RARuntime.Instance.RADat(194).Contains("t") Then SchreibFinprot(Datum, sFinanzkonto, cZugang - cAbgang, lcalt, lcNeu)
        Return True

error01:
        MsgBox("Fehler: " & Err.Number & " bei Funktion Schreibezuabgang" & vbCr & Err.Description, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        Resume Next
    End Function


    Private Sub SchreibFinprot(ByVal Datum As Date, ByVal sFinanzkonto As String, _
                                ByVal Betrag As Decimal, ByVal lcalt As Decimal, ByVal lcNeu As Decimal)
        Dim dat As String
        Dim j As Integer
        Dim sFinProt As String

        ' One protocol file per month under the pool path's STEUER\TMP. The name is the month
        ' number without zero padding plus the last two year digits of the current date.
        sFinProt = RARuntime.Instance.RAPlatz.sPoolPath & "\STEUER\TMP\FPRO" & Month(Now).ToString & Right(Year(Now).ToString, 2) & ".TXT"
        dat = Now.ToString 'ergibt 23.04.17 12:05:30
        ' Each entry holds the timestamp, posting date, user number, dictation code and account
        ' between bars, followed by the old balance, the amount and the new balance.
        dat = dat & " " & toStringDatum(Datum) & Str(RARuntime.Instance.RABenutzer.lNummer) & " " & RARuntime.Instance.RABenutzer.sDiktatzeichen & " |" & sFinanzkonto & " |"
        dat = dat & toStringN2(lcalt)
        dat = dat & toStringN2(Betrag)
        dat = dat & toStringN2(lcNeu)
        j = 0
        ' Up to ten attempts 500 ms apart. After the tenth failure, only a message is shown and no
        ' exception leaves the method.
        Do While j < 10
            Try
                FileIO.FileSystem.WriteAllText(sFinProt, dat, True)
                j = 10
            Catch ex As Exception
                j = j + 1
                If j < 10 Then
                    Call RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox("Finprot.txt konnte nicht gespeichert werden", MsgBoxStyle.Information)
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Posting entry point. cAusgabe is applied as a decrease and cEinnahme as an increase, each to
    ''' both the financial account and the other account.
    ''' </summary>
    Public Function SakoAdd(ByVal dtDatum As Date,
                            ByVal cEinnahme As Decimal,
                            ByVal cAusgabe As Decimal,
                            ByVal iFinanzkonto As Integer,
                            ByVal iSachkonto As Integer) As Boolean
        Dim sk As KontenZeile = Nothing
        Dim fa As KontenZeile = Nothing

        ' In the SQL stage, True is returned at once without posting anything.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.sql) Then
            Return True
        ElseIf dtDatum.Year > 2008 And dtDatum.Year < 2070 Then
            ' Years 2009 to 2069 go through the dataset path; all other years read and write
            ' single records.
            Return schreibezuabgang(CStr(iFinanzkonto), CStr(iSachkonto), cAusgabe, cEinnahme, dtDatum)
        Else
            Dim clskontendaten = New KontenDatenFile(RARuntime.Instance.RAPlatz.sPoolPath)

            ' If either account cannot be read, False is returned before anything is written.
            If Not GetSachkonto_intern(iSachkonto, sk, dtDatum.Year.ToString) Then
                Return False
            End If


            If Not GetSachkonto_intern(iFinanzkonto, fa, dtDatum.Year.ToString) Then
                Return False
            End If

            Dim lcalt As Decimal
            Dim lcNeu As Decimal

            ' Only one amount is applied: a nonzero cAusgabe wins, and cEinnahme is then ignored.
            ' Here lcalt and lcNeu hold the changed field before and after, not the balance.
            If cAusgabe <> 0 Then
                sk.dAbgang = sk.dAbgang + cAusgabe
                lcalt = fa.dAbgang
                fa.dAbgang = fa.dAbgang + cAusgabe
                lcNeu = fa.dAbgang
            ElseIf cEinnahme <> 0 Then
                sk.dZugang = sk.dZugang + cEinnahme
                lcalt = fa.dZugang
                fa.dZugang = fa.dZugang + cEinnahme
                lcNeu = fa.dZugang
            End If

            ' The other account is written first. If the financial account write then fails, the
            ' first change stays in the file.
            If Not putsachkonto(sk, dtDatum.Year.ToString) Then
                Return False
            End If


            If Not putsachkonto(fa, dtDatum.Year.ToString) Then
                Return False
            End If


            ' Unlike schreibezuabgang, this path reads the setting through RADatDollar, and the
            ' logged amount is the sum of both inputs.
            If RARuntime.Instance.RADatDollar(194).Contains("t") Then SchreibFinprot(dtDatum, CStr(iFinanzkonto), cAusgabe + cEinnahme, lcalt, lcNeu)

            Return True
        End If
    End Function

    ''' <summary>
    ''' Übernimmt die Änderungen eines neuen Kontenplans in die Sachkonten eines Jahrgangs.
    ''' </summary>
    ''' <param name="NeuerKontenplan">Der neue Kontenplan</param>
    ''' <param name="listAenderungen">Die geänderten Kontonummern</param>
    ''' <param name="iJahrgang">Der Jahrgang, zweistellig oder vierstellig</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Sachkonten, die im neuen Kontenplan fehlen, werden gelöscht.
    ''' </remarks>
    Public Function AendereSachkonten(ByVal NeuerKontenplan As List(Of KontenZeile), ByVal listAenderungen As List(Of KontoAenderung), ByVal iJahrgang As Integer) As Boolean

        ' Two-digit years are widened: below 50 to 20xx, 50 to 99 to 19xx. For example, 7 becomes
        ' 2007 and 85 becomes 1985. Values of 100 or more stay as given.
        If iJahrgang < 100 Then
            If iJahrgang < 50 Then
                iJahrgang = iJahrgang + 2000
            Else
                iJahrgang = iJahrgang + 1900
            End If
        End If

        ' The load goes through a new instance whose backend follows the runtime state, while the
        ' save at the end uses this instance's backend.
        Dim clskontendaten = New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)

        Dim fibuds As New FibuDataset
        clskontendaten.kontenFillBinary(fibuds, iJahrgang.ToString)
        For i = 0 To listAenderungen.Count - 1
            Dim sKontonummer = listAenderungen(i).sKontonummer

            ' Entries whose number is not numeric or is 0 are skipped.
            If (Val(sKontonummer)) > 0 Then

                Dim listKontenplan = NeuerKontenplan.FindAll(Function(c As KontenZeile) c.sKontonummer = sKontonummer)
                Dim dv As DataView = fibuds.KontoTab.DefaultView
                ' The filter on the shared DefaultView is replaced on every iteration and stays
                ' set after the loop.
                dv.RowFilter = "sSachkonto='" & sKontonummer & "'"
                ' An account missing from the new plan loses its first matching row. Its Referat
                ' record is blanked, which schreibeReferat does only for 8001 to 8099.
                If (listKontenplan.Count = 0) Then

                    If dv.Count > 0 Then
                        dv.Item(0).Row.Delete()
                        schreibeReferat(sKontonummer)
                    End If


                Else

                    Dim sBezeichnung = listKontenplan(0).sBezeichnung
                    ' ",00" is stripped from the VAT text, so "19,00" becomes "19".
                    Dim sMwSt = listKontenplan(0).sMwSt.Replace(",00", "")
                    Dim dAnfang = listKontenplan(0).dAnfang

                    ' The Referat record is rewritten for both existing and new accounts before
                    ' the table row is touched.
                    schreibeReferat(sKontonummer, sBezeichnung, sMwSt)

                    ' Existing rows get name, VAT and opening balance from the plan; increase and
                    ' decrease are kept.
                    If dv.Count > 0 Then
                        Dim buchzeile As FibuDataset.KontoTabRow = dv.Item(0).Row

                        buchzeile.sBezeichnung = sBezeichnung
                        buchzeile.sMwSt = sMwSt
                        buchzeile.dAnfang = dAnfang

                    Else
                        ' Neuanlage eines Sachkontos
                        Dim buchzeile As FibuDataset.KontoTabRow = fibuds.KontoTab.NewKontoTabRow
                        ' A new account starts with zero turnover and the plan's opening balance.
                        buchzeile.dAbgang = 0
                        buchzeile.dAnfang = dAnfang
                        buchzeile.dZugang = 0
                        buchzeile.sBezeichnung = sBezeichnung
                        buchzeile.sSachkonto = sKontonummer
                        buchzeile.sMwSt = sMwSt
                        fibuds.KontoTab.AddKontoTabRow(buchzeile)
                    End If

                End If
                listKontenplan = Nothing

            End If
        Next

        ' All changes are saved once, after the loop.
        kontenSave(fibuds, iJahrgang.ToString)

    End Function


    ''' <summary>
    ''' Schreiben eines einzelnen Kontos
    ''' </summary>
    '''<param name="sk">Ein Sachkonto Objekt der Klasse KontenZeile.</param>
    '''<remarks></remarks>
    Private Function putsachkonto(ByVal sk As KontenZeile, ByVal sjahrgang As String) As Boolean
        ' The account number is the record index, so account n starts at byte (n − 1) × 80; for
        ' example, 1200 starts at 95,920. A non-numeric number throws here, before any file is
        ' opened.
        Dim lUbertrag As Integer

        lUbertrag = CType(sk.sKontonummer, Integer)

        Dim fs As IO.FileStream = Nothing
        Dim bw As IO.BinaryWriter = Nothing
        Dim ods As String

        ods = RARuntime.Instance.RABildeSachKoName(sjahrgang)
        ods = filePath & ods
        putsachkonto = False
        Dim ITemp As Integer

        While ITemp < 10
            Try
                ' OpenOrCreate with FileShare.ReadWrite lets other readers and writers keep the
                ' file open. Ten attempts 500 ms apart, then a message and False.
                fs = New IO.FileStream(ods, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                ITemp = 10
            Catch e As Exception
                ITemp = ITemp + 1
                If ITemp < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(e.ToString)
                    Return False
                End If
            End Try
        End While


        ITemp = 0
        Dim bwvb6 = New BinaryWriterVB6
        Do While ITemp < 10
            Try
                bw = New IO.BinaryWriter(fs)
                ' Record layout: 24 characters of name + "*" + VAT (comma turned into a dot), then
                ' three FormatiereBetrag amounts, padded to 80 and converted to the OEM code page.
                bw.BaseStream.Position = (lUbertrag - 1) * 80
                Dim temp As String
                If sk.sBezeichnung.Trim.Length > 0 Then
                    ' Left cuts to 24 characters, so a long name also cuts off the VAT part.
                    temp = Left((sk.sBezeichnung.Trim & "*" & sk.sMwSt.Trim.Replace(",", ".")).PadRight(24, " "c), 24)
                    temp = temp & modSachkonten.FormatiereBetrag(sk.dAnfang)
                    temp = temp & modSachkonten.FormatiereBetrag(sk.dZugang)
                    temp = temp & modSachkonten.FormatiereBetrag(sk.dAbgang).PadRight(80, " "c)
                    temp = RARuntime.Instance.RAToOem(temp)
                Else
                    ' A blank name writes 80 spaces, which clears the record.
                    temp = New String(" "c, 80)
                End If
                ' Exactly 80 bytes are written, so neighbouring records are not touched.
                bw.Write(modSachkonten.ConvertString_ToByteArray(temp, 80))
                bw.Flush()
                putsachkonto = True
                ITemp = 10
            Catch e As Exception
                ITemp = ITemp + 1
                If ITemp < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(e.ToString)
                    Return False
                End If
            Finally
                ' Writer and stream are closed after every attempt, whether it succeeded or not.
                bw.Close()
                fs.Close()
            End Try
        Loop
    End Function

    Public Function schreibeNeuesSachkonto(ByVal sk As KontenZeile, ByVal iJahrgang As Integer) As Boolean


        ' Same widening of two-digit years as in AendereSachkonten.
        If iJahrgang < 100 Then
            If iJahrgang < 50 Then
                iJahrgang = iJahrgang + 2000
            Else
                iJahrgang = iJahrgang + 1900
            End If
        End If


        ' Years before 2009 outside the SQL stage write the single record directly; otherwise the
        ' whole table is loaded and saved.
        If iJahrgang < 2009 And Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.sql) Then
            Return putsachkonto(sk, iJahrgang.ToString)
        Else
            Dim fibuds As New FibuDataset
            kontenFillBinary(fibuds, iJahrgang.ToString)

            Dim dv As DataView = fibuds.KontoTab.DefaultView
            ' Insert or update by account number. An update keeps the number and replaces the
            ' amounts, name and VAT.
            dv.RowFilter = "sSachkonto='" & sk.sKontonummer & "'"

            If dv.Count = 0 Then
                ' Neuanlage eines Sachkontos
                Dim buchzeile As FibuDataset.KontoTabRow = fibuds.KontoTab.NewKontoTabRow
                buchzeile.dAbgang = sk.dAbgang
                buchzeile.dAnfang = sk.dAnfang
                buchzeile.dZugang = sk.dZugang
                buchzeile.sBezeichnung = sk.sBezeichnung
                buchzeile.sSachkonto = sk.sKontonummer
                buchzeile.sMwSt = sk.sMwSt
                fibuds.KontoTab.AddKontoTabRow(buchzeile)
            Else
                ' aktualisieren des Sachkontos
                Dim buchzeile As FibuDataset.KontoTabRow = dv.Item(0).Row
                buchzeile.dAbgang = sk.dAbgang
                buchzeile.dAnfang = sk.dAnfang
                buchzeile.dZugang = sk.dZugang
                buchzeile.sBezeichnung = sk.sBezeichnung
                buchzeile.sMwSt = sk.sMwSt
                dv.RowFilter = ""
            End If

            ' Returns the backend's save result.
            Return kontenSave(fibuds, iJahrgang.ToString)

        End If

    End Function

    ''' <summary>
    ''' Returns the account ranges whose balances must not be carried into the next year.
    ''' </summary>
    Private Function welcheSaldenNichtVortragen() As List(Of SaldenNichtfortschreiben)

        Dim liste = New List(Of SaldenNichtfortschreiben)

        Dim ErgebnisPath As String = RARuntime.Instance.RAPlatz.sPoolPath & "\standard\sachfort.txt"

        ' If sachfort.txt is missing or empty, the defaults 1800–1999, 4000–4999 and 8000–8999
        ' apply.
        If (RARuntime.Instance.RAFileExist(ErgebnisPath) = 0 OrElse FileIO.FileSystem.GetFileInfo(ErgebnisPath).Length = 0) Then
            liste.Add(New SaldenNichtfortschreiben(1800, 1999))
            liste.Add(New SaldenNichtfortschreiben(4000, 4999))
            liste.Add(New SaldenNichtfortschreiben(8000, 8999))
            Return liste
        Else
            Dim filesString As String = FileIO.FileSystem.ReadAllText(ErgebnisPath)
            Dim bereich As String() = Split(filesString, vbNewLine)

            For i = bereich.GetLowerBound(0) To bereich.GetUpperBound(0)
                Try
                    ' Each line yields a range from RASubString at offsets 0 and 5 with length 4.
                    ' Lines that fail conversion, such as a trailing empty line, are skipped
                    ' silently.
                    liste.Add(New SaldenNichtfortschreiben(CInt(RARuntime.Instance.RASubString(bereich(i), 0, 4)), CInt(RARuntime.Instance.RASubString(bereich(i), 5, 4))))

                Catch ex As Exception
                    ' Ausmörsern von Fehlern

                End Try
            Next

            Return liste
        End If

    End Function


    ''' <summary>
    ''' Speichert die Sachkonten eines Jahrgangs.
    ''' </summary>
    ''' <param name="myFibuDS">Das Dataset mit allen Sachkonten.</param>
    ''' <param name="sjahrgang">Das Buchungsjahr als String.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function kontenSave(ByVal myFibuDS As FibuDataset, ByVal sjahrgang As String) As Boolean Implements iKontenDaten.kontenSave

        ' Forwards unchanged to the backend chosen at construction.
        Return clsKontendaten.kontenSave(myFibuDS, sjahrgang)

    End Function


    Private Sub schreibeReferat(ByVal skontonummer As String, Optional ByVal sBezeichnung As String = "", _
                                Optional ByVal sMwSt As String = "")

        Dim i As Integer
        ' Val reads the leading numeric part; a non-numeric number gives 0 and nothing is written.
        i = CType(Val(skontonummer), Integer)

        ' Only accounts 8001 to 8099 have a Referat record; the record index is the number minus
        ' 8000.
        If (i > 8000 And i < 8100) Then

            i = i - 8000

            Dim fs As IO.FileStream = Nothing
            Dim bw As IO.BinaryWriter = Nothing
            Dim ITemp As Integer

            While ITemp < 10
                Try
                    ' Ten attempts 500 ms apart to open the Referat file for writing.
                    fs = New IO.FileStream(RARuntime.Instance.RAPlatz.sPoolPath & RARuntime.Instance.RABildeReferateName(), IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
                    ITemp = 10
                Catch e As Exception
                    ITemp = ITemp + 1
                    If ITemp < 10 Then
                        RARuntime.Instance.RABSleep(500)
                    Else
                        MsgBox(e.ToString)
                    End If
                End Try
            End While

            ITemp = 0

            Do While ITemp < 10
                Try
                    bw = New IO.BinaryWriter(fs)
                    With bw
                        ' Appends blank 30-byte records until record i exists. For example, a
                        ' 300-byte file (10 records) with i = 19 gets records 10 to 18 appended,
                        ' reaching 570 bytes.
                        For q As Integer = CInt(fs.Length \ 30) To (i - 1)
                            .BaseStream.Position = fs.Length
                            .Write(modSachkonten.ConvertString_ToByteArray(Space(30), 30))
                            .Flush()
                        Next

                        ' Record i starts at (i − 1) × 30; for example, account 8019 starts at
                        ' byte 540. It holds 24 bytes of OEM name and 6 bytes of VAT.
                        .BaseStream.Position = (i - 1) * 30
                        .Write(modSachkonten.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(sBezeichnung.PadRight(24)), 24))
                        .Write(modSachkonten.ConvertString_ToByteArray(sMwSt.PadRight(6), 6))
                        .Flush()
                    End With

                    ITemp = 10
                Catch e As Exception
                    ' Any write error shows a message and ends the method, so this loop does not
                    ' retry.
                    MsgBox(e.ToString)
                    Return
                Finally
                    bw.Close()
                    fs.Close()
                End Try

            Loop
        End If
    End Sub
    ''' <summary>
    ''' Die Salden zum Jahresende übernehmen und ins darauffolgende Jahr übernehmen. NUR die Sachkonten-Datei wird bearbeitet.
    ''' </summary>
    ''' <param name="sJahrvon">Das alte Buchungsjahr als String, aus dem die Werte übernommen werden</param>
    ''' <returns>true, wenn alles geklappt hat.</returns>
    ''' <remarks></remarks>
    Public Function JahresAnfangsbeständeVortragen(ByVal sJahrvon As String) As Boolean

        ' Excluded ranges are read once and used for both loops below.
        Dim sperrtxt = welcheSaldenNichtVortragen()
        Dim dsvon = New FibuDataset
        Dim dsNach = New FibuDataset

        ' in dsvon die Werte aus dem alten Jahr
        If Me.kontenFillBinary(dsvon, sJahrvon) > 0 Then
            ' The target year is sJahrvon + 1 as a number; both years must load, or a message is
            ' shown and False returned.
            Dim sJbis As Integer = CType(sJahrvon, Integer) + 1
            If Me.kontenFillBinary(dsNach, sJbis.ToString) > 0 Then
                With dsNach.KontoTab
                    ' Every account already in the target year gets the old year's closing dSaldo
                    ' as its opening balance. It gets 0 if the account is in an excluded range or
                    ' missing in the old year, so existing opening balances are always
                    ' overwritten.
                    For hin = 0 To .Count - 1
                        ' Die Schleife ist für die eingesetzten Sachkonten im Folgejahr.

                        Dim anfangskonto As Integer = CInt(.Item(hin).sSachkonto)
                        Dim anfangssaldo As Decimal = 0
                        ' Falls der Anfangssaldo nicht gefunden werden kann, bleibt er 0.

                        If sperrtxt.FindAll(Function(c As SaldenNichtfortschreiben) (anfangskonto >= c.KontoVon And anfangskonto <= c.KontoBis)).Count = 0 Then
                            Dim dv As DataView = dsvon.KontoTab.DefaultView
                            dv.RowFilter = "sSachkonto='" & .Item(hin).sSachkonto & "'"
                            ' With the defaults, 1200 with a closing balance of 530 opens at 530,
                            ' while 4400 opens at 0 whatever its old balance.
                            If dv.Count > 0 Then anfangssaldo = CType(dv.Item(0).Row, FibuDataset.KontoTabRow).dSaldo

                        End If

                        .Item(hin).dAnfang = anfangssaldo

                    Next
                End With

                ' Die Schleife ist für die Sachkonten, die es im Folgejahr noch nicht gibt.
                With dsvon.KontoTab
                    ' Old-year accounts missing from the target year are added, but only if they
                    ' are not excluded and their closing balance is not 0.
                    For hin = 0 To .Count - 1

                        Dim anfangskonto As Integer = CInt(.Item(hin).sSachkonto)

                        Dim dv As DataView = dsNach.KontoTab.DefaultView
                        dv.RowFilter = "sSachkonto='" & .Item(hin).sSachkonto & "'"

                        If dv.Count = 0 Then


                            ' gibts im Folgejahr nicht
                            ' Liste der Sachkonten, die nicht übernommen werden dürfen.
                            If sperrtxt.FindAll(Function(c As SaldenNichtfortschreiben) (anfangskonto >= c.KontoVon And anfangskonto <= c.KontoBis)).Count = 0 Then
                                If .Item(hin).dSaldo <> 0 Then
                                    Dim buchzeile As FibuDataset.KontoTabRow = dsNach.KontoTab.NewKontoTabRow
                                    buchzeile.dAbgang = 0
                                    buchzeile.dZugang = 0
                                    buchzeile.sSachkonto = .Item(hin).sSachkonto
                                    buchzeile.sBezeichnung = .Item(hin).sBezeichnung
                                    buchzeile.sMwSt = .Item(hin).sMwSt
                                    ' The new row opens with the old closing balance and zero
                                    ' turnover.
                                    buchzeile.dAnfang = .Item(hin).dSaldo

                                    dsNach.KontoTab.AddKontoTabRow(buchzeile)
                                End If
                            End If

                        End If


                    Next
                End With

                ' Only the target year's table is saved; the old year is left unchanged.
                Return kontenSave(dsNach, CStr(CInt(sJahrvon) + 1))

            Else
                MsgBox("Sachkonten " & CStr(CInt(sJahrvon) + 1) & " können nicht gelesen werden.", MsgBoxStyle.Information)
                Return False
            End If
        Else
            MsgBox("Sachkonten " & sJahrvon & " können nicht gelesen werden.", MsgBoxStyle.Information)
            Return False
        End If


    End Function

    Public Function sachkontensaldenlisteabstimmen(ByVal sBuchungsjahr As String, ByVal fibuds As FibuDataset) As Boolean

        ' In the SQL stage, True is returned without reconciling anything.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.sql) Then

            Return True
        Else

            If fibuds Is Nothing Then fibuds = New FibuDataset

            ' False when no accounts could be read for the year.
            If kontenFillBinary(fibuds, sBuchungsjahr) = 0 Then

                Return False

            Else
                ' Journal füllen, um den Saldo zu errechnen
                If fibuds.JournalTab.Count = 0 Then

                    ' The journal is loaded only when the dataset does not yet hold journal rows;
                    ' the computed balances are based on it.
                    Dim journal As New JournalDaten(RARuntime.Instance.RAPlatz.sPoolPath)
                    journal.afibuds = fibuds

                    journal.journalFillBinary(sBuchungsjahr, True, False, True, eJournalGruppensummen.Keine, "")

                    fibuds = journal.afibuds

                End If
                ' Computersaldenliste machen
                Dim neueUmsätze = modSachkonten.queryKonten(fibuds, True, True, 0, 9999, True)
                ' The list computed from the journal (range 0 to 9999, net and EÜR flags set) is
                ' compared with the stored accounts.
                Return SaldenAbstimmen(neueUmsätze, sBuchungsjahr)

            End If
        End If

    End Function


    Private Function SaldenAbstimmen(ByVal neueUmsätze As List(Of KontenZeile), ByVal sBuchungsjahr As String) As Boolean


        ' Always reads through the file backend, whatever this instance's backend is.
        Dim clsKontendaten = New KontenDatenFile(RARuntime.Instance.RAPlatz.sPoolPath)

        Dim fibuds As New FibuDataset
        clsKontendaten.kontenFillBinary(fibuds, sBuchungsjahr.ToString)

        ' Each stored account gets its increase and decrease from the first computed row with the
        ' same number; opening balance, name and VAT are kept.
        For i = 0 To fibuds.KontoTab.Count - 1

            Dim aktuellesSachkonto = fibuds.KontoTab(i).sSachkonto

            Dim listKontenplan = neueUmsätze.FindAll(Function(c As KontenZeile) c.sKontonummer = aktuellesSachkonto)
            If (listKontenplan.Count = 0) Then
                Dim buchzeile As FibuDataset.KontoTabRow = fibuds.KontoTab.NewKontoTabRow
                buchzeile.dAbgang = 0
                buchzeile.dZugang = 0
                buchzeile.sSachkonto = listKontenplan(i).sKontonummer
                buchzeile.sBezeichnung = "ohne Bezeichnung"
                buchzeile.sMwSt = String.Empty
                buchzeile.dAnfang = 0

                fibuds.KontoTab.AddKontoTabRow(buchzeile)
            End If

            fibuds.KontoTab(i).dZugang = listKontenplan(0).dZugang
            fibuds.KontoTab(i).dAbgang = listKontenplan(0).dAbgang

            listKontenplan = Nothing

        Next

        ' Returns True only when the save succeeds; otherwise the function's default False is
        ' returned.
        If kontenSave(fibuds, sBuchungsjahr) Then SaldenAbstimmen = True

    End Function
#End Region

End Class
