' Loads, filters, enriches and sorts open-item (OP) invoice records for listing, dunning and
' lookup, and converts file numbers, invoice numbers and dates between display and sortable forms.
' A constructor picks an SQL-backed or file-backed OPData store and scans the pool's OP year files
' for the available year range. Read_Rechnungen or Get_OPliste fill the shared listRechnungen
' through that store. They then narrow it with Set_Filter_Neu and with optional file and address
' lookups, which mark unwanted rows by setting RgNr to 0 so that Delete_invalidRG drops them.
' Lookups such as Get_MaxMahnstufe and Get_SumOffen read whatever listRechnungen currently holds,
' so they depend on an earlier read. Progress, Status and Report events let a form follow long
' reads.
Imports System.Text
Imports System.IO

Imports System.Collections.Generic
Imports System.Linq
Imports System.Linq.Enumerable
Imports System.Linq.Expressions
Imports System.ComponentModel
Imports galvolin.stm
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace OPliste
Public Class OPFunktionen

#Region "Properties"
    Public listTeilsatz As List(Of OPTeil)
    ''' <summary>
    ''' Selection criteria for every read method; Read_Rechnungen writes defaults back into it, and
    ''' Get_OPliste and both Get_HighestMSFromOP overloads replace it with a fresh filter.
    ''' </summary>
    Public OPFilter As Fibu.clsFilter

    ''' <summary>
    ''' Hauptliste aller zu druckenen Posten
    ''' </summary>
    ''' <remarks></remarks>
    Public listRechnungen As New List(Of COPSatz)

    ''' <summary>
    ''' Display mode of the last Read_Rechnungen call, handed on to the data store's Read_OPliste.
    ''' </summary>
    Private m_Anzeigeart As eAnzeigeart

    ''' <summary>
    ''' MinOP and MaxOP are the first and last OP years found by Get_Min_MaxOPJahr when the instance
    ''' is built; they stay 0 when the scan fails or finds no usable file.
    ''' </summary>
    Private m_MinOP As Integer
    ReadOnly Property MinOP As Integer
        Get
            Return m_MinOP
        End Get
    End Property

    Private m_MaxOP As Integer
    ReadOnly Property MaxOP As Integer
        Get
            Return m_MaxOP
        End Get
    End Property

    ''' <summary>
    ''' Record count of the MaxOP year's file, taken once at construction and not updated by later
    ''' saves.
    ''' </summary>
    Private m_maxOPRecCount As Integer
    ReadOnly Property MaxOPReccount As Integer
        Get
            Return m_maxOPRecCount
        End Get
    End Property

    ''' <summary>
    ''' Data store chosen in the constructor; every list read goes through its Read_OPliste and
    ''' every single-record read through its Get_OPsatz.
    ''' </summary>
    Dim clsOPData As OPData

    ''' <summary>
    ''' Rows with an empty invoice date, set aside by Set_Filter_Neu on each filter pass and
    ''' appended by Read_Rechnungen only when bMitLeerenEinträgen is set.
    ''' </summary>
    Private lstLeer As List(Of COPSatz)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Uses the SQL store when the runtime reports the SQLDAO conversion level and the file store
    ''' otherwise, then starts with an empty filter and scans the OP year files.
    ''' </summary>
    Sub New()

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQLDAO) Then
            clsOPData = New OPSQLData
        Else
            clsOPData = New OPFileData
        End If

        OPFilter = New Fibu.clsFilter
        Get_Min_MaxOPJahr()
    End Sub

    ''' <summary>
    ''' Works like the parameterless constructor, but passing True forces the file store even when
    ''' the SQL level is reached.
    ''' </summary>
    Public Sub New(ByVal bSQLAbgeschaltet As Boolean)
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.SQLDAO) And
           bSQLAbgeschaltet = False Then
            clsOPData = New OPSQLData
        Else
            clsOPData = New OPFileData
        End If

        OPFilter = New Fibu.clsFilter
        Get_Min_MaxOPJahr()
    End Sub

#End Region

    '' Events kommunizieren mit der GUI (zum Anzeigen eines Progressbars)
    Public Event Progress(ByRef Prozent As Integer)
    ''' <summary>
    ''' Status carries a short text and Progress a percentage; Read_Rechnungen clears both before
    ''' its lookups and again in its Finally block.
    ''' </summary>
    Public Event Status(ByRef Statustext As String)
    ''' <summary>
    ''' Raised by Get_OPliste instead of a message box when file or address details cannot be read.
    ''' </summary>
    Public Event Report(ByRef information As String)

#Region "Public Function"

    ''' <summary>
    ''' Ermittelt die letzte Rechnungsnummer eines Jahres.
    ''' </summary>
    ''' <returns>Liefert die Anzahl der vorhandenen OP-Einträge des angegebenen Jahres zurück.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Get_MaxOP_Reccount(Jahr As Integer) As Integer
        Dim Count As Integer = 0
        Try
            ' Always counts from the pool file, whichever data store the instance uses, treating
            ' each record as 128 bytes, so a 12,800-byte OP-2013 file yields 100. A missing file
            ' or any I/O error returns 0, and CInt rounds a partial trailing record to the nearest
            ' whole count.
            Dim fi As New FileInfo(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe\OP-" & Jahr.ToString)
            If fi.Exists Then
                Count = CInt(fi.Length / 128)
            End If
        Catch ex As Exception
            ex.ToString()
        End Try
        Return Count
    End Function

#Region "Lesemethoden"

    ''' <summary>
    ''' Rechnungsnummer je OPJahr erstellen.
    ''' </summary>
    ''' <returns>7stellige Rechnungsnummer aus Jahreszahl und 5 stelliger lfdNr.</returns>
    ''' <remarks>LfdNr = Anzahl der OP-Einträge des Jahres
    ''' </remarks>
    '''<code>
    ''' Dim OPFunktion as new galvolin.fib.OPliste.OPFunktionen
    ''' Dim RGNr as string = OPfunktion.Get_MaxRgNr(Now.Year)
    '''</code>
    Public Function Get_MaxRgNr(ByVal Jahr As Integer) As String
        Dim Count As Integer = 0
        Dim sRgnr As String

        ' Years up to 1950 give the all-zero number. Otherwise the year's digits from index 2 are
        ' followed by the record count padded to five digits, so 2013 with 92 records joins '13'
        ' and '00092' into '1300092'. A count above 99999 is not cut and makes the number longer
        ' than seven characters.
        If Jahr > 1950 Then
            Count = Get_MaxOP_Reccount(Jahr)
            Try
                sRgnr = Jahr.ToString.RASubString(2) & Count.ToString.PadLeft(5, "0"c)
            Catch ex As Exception
                sRgnr = "0000000"
            End Try
        Else
            sRgnr = "0000000"
        End If
        Return sRgnr
    End Function

    Public Function Get_MaxMahnstufe(ByVal Akte As String) As Integer
        Dim MS As Integer = 0

        Try
            Dim tmpList As IEnumerable(Of COPSatz)
            ' Works only on rows already loaded into listRechnungen. The file number is converted
            ' with Aktennummerrevers and matched against each row's SortAkte, so '92/13' matches
            ' rows whose SortAkte is 2013000092. Val turns a non-numeric Mahnstufe into 0, and an
            ' empty list, no match or any error returns 0.
            If listRechnungen IsNot Nothing AndAlso listRechnungen.Count > 0 Then
                tmpList = (From R In listRechnungen
                           Where R.SortAkte = Aktennummerrevers(Akte)
                           Select R)

                If tmpList IsNot Nothing AndAlso tmpList.Count > 0 Then
                    MS = tmpList.Max(Function(OPl) Val(OPl.Mahnstufe))
                End If
            End If
        Catch ex As Exception
            Return 0
        End Try

        Return MS
    End Function

    ''' <summary>
    ''' Ermitteln der Summe der offenen Beträge zu einer Akte.
    ''' </summary>
    ''' <param name="Akte">Zu suchende Akte</param>
    ''' <returns>Summe der offenen Beträge der Akte</returns>
    ''' <remarks>
    ''' Voraussetzung: Die zu suchende Akte muss in der OPFilter.sAktenNr.von liegen.
    ''' Das gleiche gilt auch für die Jahresspanne. Diese muss in der 
    ''' OPFilter.iJahrgang.von und .bis stehen.
    ''' 
    ''' Der Suchvorgang soll davon ausgehen, das alle Rechnungen der angegebenen Akte 
    ''' herangezogen werden. 
    ''' </remarks>
    Public Function Get_SumOffen(ByVal Akte As String) As Double
        Dim dSum As Decimal = 0.00

        Try
            Dim tmpList As IEnumerable(Of COPSatz)
            ' Sums BetragOffen over the loaded rows whose SortAkte equals the converted file
            ' number; the Decimal total is widened to Double on return, and an empty list, no
            ' match or any error gives 0.
            If listRechnungen IsNot Nothing AndAlso listRechnungen.Count > 0 Then
                tmpList = (From R In listRechnungen
                           Where R.SortAkte = Aktennummerrevers(Akte)
                           Select R)

                If tmpList IsNot Nothing AndAlso tmpList.Count > 0 Then
                    dSum = tmpList.Sum(Function(OPl) OPl.BetragOffen)
                End If
            End If

        Catch ex As Exception
            Return 0.00
        End Try

        Return dSum
    End Function
#End Region

#Region "Vergabe neue Rechnungsnummer"

    ''' <summary>
    ''' Ermittelt die letzte Rechnungsnummer eines Jahres. Um die neue Rechnungsnummer zu erhalten
    ''' muss zum Rückgabewert 1 addiert werden.
    ''' Gegebenenfalls sind mit dem Rückgabewert ungültige Saetze einzufügen.
    ''' </summary>
    ''' <returns>Liefert die Anzahl der vorhandenen OP-Einträge des angegebenen Jahres zurück.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Set_NewRGNr(ByVal Jahr As Integer, neueLfdNr As Integer) As Integer
        Dim Count As Integer = 0
        Dim OP As New OPBuchSatz
        Dim RGNr As New CRgNr

        RGNr.lfdNr = neueLfdNr
        RGNr.Jahr = Jahr

        Try
            ' For years after 1950 and a neueLfdNr above the current record count, saves one
            ' placeholder record with the default invoice number and today's date for each index
            ' from Count + 1 to neueLfdNr. With 90 records and neueLfdNr 92, two placeholders are
            ' saved. The count is then read again from the year file, so the returned value
            ' reflects what the file really holds; a neueLfdNr at or below the count writes
            ' nothing.
            If Jahr > 1950 Then
                Count = Get_MaxOP_Reccount(Jahr)

                If neueLfdNr > Count Then
                    For index = Count + 1 To neueLfdNr
                        Dim RG As String
                        Dim OPNew As New OPBuchSatz With {.RgNr = OPBuchSatz.RGNR_DEFAULT, .RgDatum = Today.ToShortDateString}
                        RG = OPNew.Save_NewRechnung
                        If RG <> OPBuchSatz.RGNR_DEFAULT Then
                            Count = index
                        End If
                    Next
                End If
                Count = Get_MaxOP_Reccount(Jahr)
            End If
        Catch ex As Exception
            ' Errors are shown to the user and the count known at that point is returned.
            Windows.Forms.MessageBox.Show(ex.ToString)
        End Try
        Return Count
    End Function

#End Region

#Region "LastMahnrun_UNDO"
    ''' <summary>
    ''' Macht den letzten Mahnlauf rückgängig.
    ''' </summary>
    ''' <remarks>
    ''' Die Datei wird gelesen und die Mahnstufen mit den
    ''' gesicherten Werten abgeglichen und überschrieben.
    ''' 
    ''' </remarks>
    Public Sub LastMahnlauf_Undo()
        Dim sMahnlauf As String
        Dim check() As String = New String((4)) {}

        Dim sRGSatz As String
        Dim sRgNummer As String = ""
        Dim sRG_error As String = ""
        ' The dunning settings decide whether each restored invoice also gets an entry in its
        ' file's info.
        Dim MS As New CMahneinstellung
        Dim MahnungInAkte As Boolean
        ' A separate instance does the record reads and saves; its constructor picks its own data
        ' store and scans the year files again.
        Dim Undo As New OPFunktionen
        Dim opl As OPBuchSatz

        Dim cAusmaske As New clsAktenroutinen

        Dim iTeilSatz As Integer = 0

        MS.LeseEinstellungMahnung()

        If MS.MahnungInAkteninfo = True Then
            MahnungInAkte = True
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        ' The undo data lives in Mahnlauf.txt in the pool's PR\Opliste folder; its last write time
        ' is shown as the date of the dunning run in the confirmation dialog.
        sMahnlauf = RARuntime.Instance.RAPlatz.sPoolPath
        sMahnlauf &= "\pr\Opliste\Mahnlauf.txt"

        Try
            If Not RARuntime.Instance.RAFileExist([String].Format("{0}", sMahnlauf)) = 0 Then
                Dim fi As New System.IO.FileInfo(sMahnlauf)
                Dim Mahnlaufdatum As String = fi.LastWriteTime.ToShortDateString

                If Windows.Forms.MessageBox.Show(
                                   "Der letzte Mahnlauf vom " & Mahnlaufdatum & " wird rückgängig gemacht.", "Letzter Mahnlauf rückgängig",
                                    Windows.Forms.MessageBoxButtons.YesNo,
                                    Windows.Forms.MessageBoxIcon.Question,
                                    Windows.Forms.MessageBoxDefaultButton.Button1,
                                    Windows.Forms.MessageBoxOptions.ServiceNotification) = Windows.Forms.DialogResult.Yes Then

                    Dim ItemNo As Integer = 0


#Region "Eigentlicher Dateizugriff"

                    ' The file is read in blocks: a line starting with '#' carries an invoice
                    ' number, and the following lines, stored in check(1) to check(4), carry the
                    ' Mahnstufe, the last dunning date and the first and second dunning dates to
                    ' restore. A block is written back when the next '#' line arrives, and ItemNo
                    ' counts the lines collected for the current block.
                    Dim aFile = IO.File.ReadAllLines(sMahnlauf)

                    For Each l As String In aFile

                        If l.ToString.RALeft(1) = "#" Then

                            ' The first '#' line only opens a block, because nothing has been
                            ' collected yet to restore.
                            If ItemNo = 0 Then
                                check(0) = l.Trim.Replace("#", "")
                                opl = New OPBuchSatz()
                                sRgNummer = check(0).Trim.Replace("#", "")
                                Dim iRg As Integer

                                If sRgNummer.Length = 7 Then
                                    If IsNumeric(sRgNummer) Then
                                        Dim sJahr As String = check(0).RASubString(0, 2)
                                        iRg = check(0).RASubString(2)
                                    End If
                                End If
                                ItemNo += 1

                            Else
                                Try
                                    ' Reads the stored record for the open block's invoice number;
                                    ' a missing record or one carrying the default number is
                                    ' passed over without an error entry.
                                    Dim test As OPBuchSatz = Undo.Get_OPsatz(sRgNummer)
                                    'Selbstschutz (vor Korrupten Mahnläufen)
                                    If test IsNot Nothing Then
                                        If test.RgNr <> OPBuchSatz.RGNR_DEFAULT Then
                                            ' A number containing 'R' switches to partial record
                                            ' index 1, while the index starts at 0; Get_OPsatz
                                            ' strips the 'R' before reading.
                                            If InStr(sRgNummer, "R") > 0 Then
                                                iTeilSatz = 1
                                            End If
                                            Dim op = test.listOPBuchTeilSatz(iTeilSatz)
                                            ' CDate throws on an empty or malformed date line, and
                                            ' the catch then adds the invoice number to the
                                            ' failure list.
                                            op.Mahnstufe = check(1)
                                            op.LetzteMahnung = CDate(check(2))
                                            op.Mahnung1 = CDate(check(3))
                                            op.Mahnung2 = CDate(check(4))

                                            ' A failed save adds the number to sRG_error; a
                                            ' successful one writes a file info entry when dunning
                                            ' info in files is enabled.
                                            If Not Undo.Save_OP(test) Then
                                                sRG_error &= sRgNummer & ","
                                            ElseIf MahnungInAkte Then
                                                ' Akteninfo setzen
                                                cAusmaske.SetInfo(test.listOPBuchTeilSatz(iTeilSatz).Akte, 0, 0, 56,
                                                                                Today.ToShortDateString)
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    sRG_error &= sRgNummer & ","
                                Finally
                                    ' Whatever happened, the block is closed here and the current
                                    ' '#' line then opens the next block with ItemNo set to 1.
                                    opl = Nothing
                                    ItemNo = 0
                                End Try

                                check(0) = l.Trim.Replace("#", "")
                                opl = New OPBuchSatz()
                                sRgNummer = check(0).Trim.Replace("#", "")

                                Dim iPos As Integer
                                If sRgNummer.Length = 7 Then
                                    If IsNumeric(sRgNummer) Then
                                        Dim sjahr As String = check(0).RASubString(0, 2)
                                        iPos = check(0).RASubString(2)
                                    End If
                                End If
                                ItemNo = 1
                            End If
                        Else
                            ' Non-'#' lines fill check in order; more than four data lines in one
                            ' block run past the five-slot array and end the whole run in the
                            ' outer catch.
                            check(ItemNo) = l
                            ItemNo += 1
                        End If
                    Next

#End Region


                    ' The undo file is deleted only when no invoice was recorded as failed, so a
                    ' partly failed run can be started again.
                    If sRG_error <> "" Then
                        Windows.Forms.MessageBox.Show(
                            "Für die Rechnungen " & sRG_error & " konnte der Mahnlauf nicht rückgängig gemacht werden.", "Mahnlauf rückgängig",
                            Windows.Forms.MessageBoxButtons.OK,
                            Windows.Forms.MessageBoxIcon.Exclamation)
                    Else
                        Windows.Forms.MessageBox.Show(
                            "Mahnlauf wurde rückgängig gemacht.", "Mahnlauf rückgängig",
                            Windows.Forms.MessageBoxButtons.OK,
                            Windows.Forms.MessageBoxIcon.Information)

                        fi.Delete()
                    End If
                End If
            Else
                Windows.Forms.MessageBox.Show(
                    "Es wurde noch kein Mahnlauf durchgeführt.", "Mahnlauf rückgängig",
                    Windows.Forms.MessageBoxButtons.OK,
                    Windows.Forms.MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.ToString)
        End Try

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

#End Region

#Region "Functions_Shared"

    ''' <summary>
    ''' Gibt die Aktennummer formatiert aus, in der Schreibweise "Nummer/JJ-Rest"
    ''' </summary>
    ''' <param name="SortAkte">Sortierbare Aktennummer (Jahr * 1000000 + Nummer, Rest als Nachkommastellen)</param>
    ''' <returns>Formatierte Aktennummer</returns>
    ''' <remarks>Wird verwendet zur Sortierung und für die filtrierung bei der 
    ''' Erstellung der benötigten Druckliste</remarks>
    ''' <history>
    ''' Shared, Auswertung des Selektiervorgang [List(OF COPSatz)].Foreach(ONE)
    ''' </history>
    Public Shared Function Aktennummer_Avers(ByVal SortAkte As Decimal) As String
        Dim Rest As Decimal
        Dim dyear As Integer
        Dim sAktennummer As String = ""

        ' Zero, which Aktennummerrevers returns for unparsable input, formats as an empty string.
        If SortAkte = 0 Then
            Return ""
        End If

        Try
            ' The two decimal places hold the suffix: 2013000092.02 * 100 Mod 100 gives 2,
            ' appended as '-2', while a whole value gets no suffix.
            Rest = SortAkte * 100 Mod 100
            ' The first four digits of the text form are the year, of which only the last two are
            ' printed; the digits after the year pass through Val to drop leading zeros before the
            ' '/'.
            dyear = SortAkte.ToString.RALeft(4).RAToInteger(0)
            sAktennummer = SortAkte.ToString.RAMid(4, 6)
            sAktennummer = Val(sAktennummer).ToString & "/" & dyear.ToString.RARight(2)
            If Rest > 0 Then sAktennummer = sAktennummer & "-" & Rest.ToString
        Catch ex As Exception
            Return ""
        End Try
        Return sAktennummer
    End Function

    ''' <summary>
    ''' Funktionsweise nicht mehr gewünscht. Wird nur noch bei der Vorschusskorrektur angewandt
    ''' </summary>
    ''' <param name="sAkte">Akte, string format. Wird zur Sortierung verwandt</param>
    ''' <returns>Akte, Decimal</returns>
    ''' <remarks>
    ''' 2011-07-25
    ''' </remarks>
    ''' <history>
    ''' Shared, Auswertung des Selektiervorgang [List(OF COPSatz)].Access_all
    ''' </history>
    Public Shared Function Aktennummerrevers(ByVal sAkte As String) As Decimal
        Dim dJahr As Decimal
        If sAkte.Trim = "" Then
            Return 0
        End If

        Try
            Dim sJahr As String = Strings.Trim(sAkte)
            Dim ipos As Integer = InStr(sJahr, "/")

            If ipos > 0 Then
                ' Builds year * 1000000 + number + suffix / 100. For '92/13-2' the two characters
                ' after '/' are 13, which is at most 49 and so becomes 2013, while 50 and above
                ' become 19xx; then 2013000000 + 92 + 2/100 gives 2013000092.02.
                dJahr = CDec(If(CDbl(Mid(sJahr, ipos + 1, 2)) > 49, CDbl(Mid(sJahr, ipos + 1, 2)) + 1900, CDbl(Mid(sJahr, ipos + 1, 2)) + 2000))
                dJahr = dJahr * 1000000
                dJahr = dJahr + Val(Strings.Mid(sJahr, 1, ipos - 1))
                ipos = InStr(sJahr, "-")
                If ipos > 0 Then
                    dJahr = dJahr + Val(Strings.Mid(sJahr, ipos + 1)) / 100
                End If
                ' Rounds to two decimals so the suffix lines up with the * 100 Mod 100 read in
                ' Aktennummer_Avers.
                dJahr = CDec(FormatNumber(dJahr, 2))
            Else
                ' Text without '/', and any parse error, yields 0, which Aktennummer_Avers formats
                ' as an empty string.
                dJahr = 0
            End If
        Catch ex As Exception
            dJahr = 0
        End Try
        Return dJahr

    End Function

    ''' <summary>
    ''' Jahresangabe aus 4stellig richten
    ''' </summary>
    ''' <param name="Expression">Jahr Max 2stellig</param>
    ''' <returns>Integer, 4stellige Jahresangabe</returns>
    ''' <remarks>
    ''' Erstellt für die Rechnungserstellung
    ''' </remarks>
    ''' <history>
    ''' Shared, Auswertung des Selektiervorgang [List(OF COPSatz)].Access_all
    ''' </history>
    Public Shared Function get_Year_4digitNumbers(ByVal Expression As String) As Integer
        ' datum zum lesen in 4 stelliges Jahr konvertieren
        Dim iYear As Integer
        ' Only two-character input is converted: '50' to '99' become 19xx and the rest 20xx, so
        ' '13' gives 2013 and '75' gives 1975, the joined text being converted to Integer on
        ' assignment. Any other length returns 0, which Save_OP rejects as a year below 1950.
        If Expression.Length = 2 Then
            If Val(Expression) >= 50 And Val(Expression) <= 99 Then
                iYear = "19" & Expression
            ElseIf Val(Expression) >= 0 Then
                iYear = "20" & Expression
            End If

        End If

        Return iYear
    End Function

    ''' <summary>
    ''' Tranformiert ungültige Eingabefelder in gültige Werte
    ''' </summary>
    ''' <param name="dtValue">Datumswert</param>
    ''' <returns>Gültiger String</returns>
    ''' <remarks>
    ''' <para>
    ''' Shared
    ''' </para>
    ''' </remarks>
    Public Shared Function DisplayDate(dtValue As Date) As String

        ' The string literal is converted to a Date in the current culture for the comparison;
        ' dates before 1 January 1960, including the default Date value, display as empty.
        Return If(dtValue < "01.01.1960", "", dtValue.ToShortDateString)

    End Function

    Public Shared Function GetDateValue(ByVal Value As String) As Date
        ' An empty string returns Nothing, which for Date is the default 01.01.0001, so undated
        ' rows compare as earlier than any real filter bound; other text goes through CDate and
        ' throws when it cannot be parsed.
        If Value = "" Then
            Return Nothing
        End If
        Return CDate(Value)
    End Function

    Public Shared Function ConvertString_ToByteArray(ByVal Ausdruck As String, ByVal Anzahl As Integer) As Byte()
        Dim bReturn() As Byte = Nothing
        Dim j As Integer = 0

        j = Ausdruck.Length

        If j = 0 And Anzahl = 0 Then Return Nothing

        ' Always produces exactly Anzahl bytes: the text is cut to Anzahl characters and padded
        ' with spaces (32), so 'AB' with 4 gives 65, 66, 32, 32 and empty text gives Anzahl
        ' spaces. Empty text with Anzahl 0 returns Nothing.
        If j > Anzahl Then
            j = Anzahl
        ElseIf j = 0 Then
            j = Anzahl
            Ausdruck = Space(Anzahl)
        End If
        ReDim bReturn(Anzahl - 1)
        Try
            For i As Integer = 0 To j - 1
                ' Asc gives each character's code in the current ANSI code page; a conversion
                ' error is shown and the partly filled array is returned.
                bReturn(i) = CByte(Asc(Ausdruck.Substring(i, 1)))
            Next i

            If j < Anzahl Then
                For i As Integer = j To Anzahl - 1
                    bReturn(i) = 32S
                Next i
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Umwandeln eines Datumsstrings in einem Double Wert
    ''' </summary>
    ''' <param name="Ausdruck">Datum als String</param>
    ''' <returns>Double Wert (im Excel Format)</returns>
    ''' <remarks>
    ''' Sollte mal eine Transformation in den Excel Tabellen stattfinden ...
    ''' </remarks>    
    Public Shared Function convertDateString_toBinaryDouble(Ausdruck As String) As Double
        Dim dReturn As Double
        Try

            ' Empty text and the string form of Date.MinValue give 0, as do dates before 1900 and
            ' text CDate cannot parse. Other dates become OLE automation day numbers, so
            ' 01.01.1900 gives 2.
            If Ausdruck.Trim <> "" AndAlso Ausdruck <> Date.MinValue.ToString Then

            Else
                Return 000000000000000.0D
            End If

            If Ausdruck.Trim.Length > 0 AndAlso CDate(Ausdruck) < CDate("01.01.1900") Then
                Return 000000000000000.0D
            Else
                dReturn = CDate(Ausdruck).ToOADate()
            End If

        Catch ex As Exception
            dReturn = 000000000000000.0D
        End Try

        Return dReturn
    End Function

#End Region

#Region "Filezugriff"

    ''' <summary>
    ''' Array initialisieren
    ''' </summary>
    ''' <param name="Dimension">Dimensionierung des Arrays gemäß externer Definition</param>
    ''' <returns>Array, dimensioniert</returns>
    ''' <remarks>
    ''' Bis zum 21.07.2013 überflüssig, jetzt gebraucht
    ''' </remarks>
    Private Function Bytearray_Init(ByVal Dimension As Integer) As Byte()

        ' VB sizes the array by its upper bound, so Dimension 127 yields 128 zero bytes.
        Dim ret(Dimension) As Byte

        For Each b In ret
        Next

        Return ret
    End Function

#End Region

#End Region

#Region "Routtine für den Mahnlauf"

    Public Function Get_Mahnstufentexte() As String()
        Dim text() As String = {vbCrLf}
        ' Reads the dunning level text file from the pool's Standard folder in the system's
        ' default ANSI encoding, passes it through RAToAnsi and splits it on CRLF, one entry per
        ' line; a trailing CRLF yields a final empty entry.
        Return RARuntime.Instance.RAToAnsi(FileIO.FileSystem.ReadAllText(RARuntime.Instance.RAPlatz.sPoolPath & "\Standard\mstlist.txt", System.Text.Encoding.Default)).Split(text, StringSplitOptions.None)
    End Function

#End Region


#Region "Rechnungsliste ohne Rechnungspositionen"
    Public Function Read_Rechnungen(Optional Anzeigeart As eAnzeigeart = eAnzeigeart.OffenePosten) As Integer

        Dim Prozent As Double
        Dim ret As Integer
        Dim RGNr As New CRgNr
        Dim RG_Ende As New CRgNr
        ' Clears the store's item list and records the display mode before any filter defaults are
        ' filled in.
        clsOPData.listOPItem.Clear()
        m_Anzeigeart = Anzeigeart

        Try

            ' An open year range ends at the current year, and a single address without an upper
            ' bound becomes a one-address range.
            If OPFilter.iJahrgang.bis = 0 Then
                OPFilter.iJahrgang.bis = Date.Today.Year
            End If

            If OPFilter.iAdressNr.von > 0 And OPFilter.iAdressNr.bis = 0 Then
                OPFilter.iAdressNr.bis = OPFilter.iAdressNr.von
            End If

            ' Abbrechen wenn zwischen dem Selektionstyp Akte und Rechnungsnummer 
            If OPFilter.iAdressNr.von <> 0 And
               (OPFilter.iAdressNr.bis = 0 Or OPFilter.iAdressNr.von = OPFilter.iAdressNr.bis) And
               Not m_Anzeigeart = eAnzeigeart.Mahnung Then

                ' Adressnummer zu langsam
                If OPFilter.iJahrgang.von = 0 Then
                    ' A single-address read outside dunning mode starts five years back when no
                    ' start year is given and always ends at the current year.
                    OPFilter.iJahrgang.von = DateAndTime.Year(Now) - 5
                End If
                OPFilter.iJahrgang.bis = DateAndTime.Year(Now)

                ' The store applies the filter, and its row count becomes the provisional result.
                listRechnungen = clsOPData.Read_OPliste(OPFilter, m_Anzeigeart)
                ret = listRechnungen.Count

            ElseIf OPFilter.sAktenNr.von <> "" And
               (OPFilter.sAktenNr.bis = "" Or (OPFilter.sAktenNr.von = OPFilter.sAktenNr.bis)) Then

                ' Aktennummer zu langsam
                If OPFilter.iJahrgang.von = 0 Then
                    ' For a single file number without a start year, the start year is the first
                    ' four digits of its sortable form, so '92/13' starts at 2013.
                    OPFilter.iJahrgang.von = CDec(Aktennummerrevers(OPFilter.sAktenNr.von)).ToString.Substring(0, 4)
                    OPFilter.iJahrgang.bis = DateAndTime.Year(Now)
                End If

                listRechnungen = clsOPData.Read_OPliste(OPFilter, m_Anzeigeart)
                ret = listRechnungen.Count

            Else

                ' When both invoice number bounds are set and a start year is given, both numbers
                ' are split and their running numbers are copied into the filter's lfdRgNr range
                ' only when the RGNummer parts of both are equal.
                If OPFilter.Rechnung.sRgNummer.von Is Nothing Or OPFilter.Rechnung.sRgNummer.bis Is Nothing Then
                    RGNr.lfdNr = 1
                    RG_Ende.lfdNr = Get_MaxOP_Reccount(OPFilter.iJahrgang.bis)
                ElseIf OPFilter.iJahrgang.von <> 0 Then
                    RGNr = CRgNr.Split_RgNr(OPFilter.Rechnung.sRgNummer.von.ToString)
                    RG_Ende = CRgNr.Split_RgNr(OPFilter.Rechnung.sRgNummer.bis.ToString)
                    If RGNr.RGNummer.Equals(RG_Ende.RGNummer) Then
                        OPFilter.Rechnung.lfdRgNr.von = RGNr.lfdNr
                        OPFilter.Rechnung.lfdRgNr.bis = RG_Ende.lfdNr
                    End If
                End If
                listRechnungen = clsOPData.Read_OPliste(OPFilter, m_Anzeigeart)
                ret = listRechnungen.Count

            End If
            If ret > 0 Then
                ' Narrows the stored rows by invoice date, OP mark and selection type; in dunning
                ' mode only rows with a Mahnstufe up to 3 remain.
                listRechnungen = Set_Filter_Neu()

                ret = listRechnungen.Count

                If Anzeigeart = eAnzeigeart.Mahnung Then
                    If listRechnungen IsNot Nothing Then
                        listRechnungen = Set_MahnFilter_neu()
                        ret = 0
                        If listRechnungen IsNot Nothing Then
                            ret = listRechnungen.Count
                        End If
                    End If
                End If
            End If
            ' Progress Events setzen 
            RaiseEvent Status("")
            ' Progress is reset before the optional lookups raise their own progress values.
            RaiseEvent Progress(0)

            If ret > 0 Then

                If OPFilter.Optionen.bMitAktenAdressangaben Then
                    ' Each lookup marks rows to drop by setting RgNr to 0, and Delete_invalidRG
                    ' removes them only after a lookup reports success; Get_Aktenangaben reports
                    ' success even after showing an error.
                    If Not Get_Aktenangaben() Then
                        MsgBox("Aktenangaben nicht lesbar")
                    Else
                        listRechnungen = Delete_invalidRG()
                    End If
                End If

                ' Adressdaten lesen

                If OPFilter.Optionen.MitAdressangaben Then
                    If Not Get_Adressendaten() Then
                        MsgBox("Adressen nicht lesbar")
                    Else
                        listRechnungen = Delete_invalidRG()
                    End If
                End If

                ' Undated rows set aside by Set_Filter_Neu are appended after the lookups, so they
                ' are neither enriched nor removed by them.
                If OPFilter.Optionen.bMitLeerenEinträgen And (lstLeer IsNot Nothing AndAlso lstLeer.Count > 0) Then
                    listRechnungen.AddRange(lstLeer)
                End If

                ret = listRechnungen.Count

                ' Sortieren
                If OPFilter.Spezial.sSortfeld.Length > 0 Then
                    ' Sorting by the named COPSatz property has to come before the subtotal pass,
                    ' which inserts a subtotal row after each run of equal values.
                    listRechnungen = SortList(OPFilter.Spezial.sSortfeld, OPFilter.Spezial.eSortDirection = ComponentModel.ListSortDirection.Ascending)
                End If

                ' Zwischensummen
                If OPFilter.Optionen.bZwischensummen Then
                    listRechnungen = GetZwSum(OPFilter.Spezial.sSortfeld)
                End If
            End If
            Return ret

        Catch ex As Exception

            ' Any error is shown and counted as zero rows; the Finally block still announces the
            ' count and resets progress.
            Windows.Forms.MessageBox.Show(ex.ToString, "Read_Rechnungen")
            ret = 0
            Return ret

        Finally
            ' Status Anzeige - abbauen
            RaiseEvent Status(ret & " Rechnungen ")
            RaiseEvent Progress(0)
        End Try

    End Function

#End Region

#Region "Rechnungsliste eines Mandanten"
    ''' <summary>
    ''' Listet alle OP's die für die Adresse in Frage kommen
    ''' </summary>
    ''' <param name="Aktennummer">Akte des Mandanten</param>
    ''' <param name="Adressnummer">Mandantennummer</param>
    ''' <returns>Anzahl der Einträge in listRechnungen</returns>
    ''' <remarks></remarks>
    ''' <code>
    ''' Dim OP as new galvolin.fib.OPliste.OPFunktionen
    ''' dim index as integer = OP.Get_OPliste("2013/92", 48478)
    ''' if index > 0 then
    '''   lst.DataSource = OP.listRechnungen
    ''' End If
    ''' </code>
    Public Function Get_OPliste(ByVal Aktennummer As String, ByVal Adressnummer As Integer) As Integer

        ' Sicherung der Aktennummer
        Dim sAkten As String = Aktennummer
        Dim ret As Integer = 0

        ' Starts from a fresh filter for one address, ending at the current year, with Adresse as
        ' the selection type so Set_Filter_Neu keeps only that address.
        OPFilter = New Fibu.clsFilter

        With OPFilter
            .iJahrgang.von = CDec(Aktennummerrevers(OPFilter.sAktenNr.von)).ToString.Substring(0, 4)
            .iJahrgang.bis = DateAndTime.Year(Now)
            .iAdressNr.von = Adressnummer
            .iAdressNr.bis = .iAdressNr.von
            ' The general date range runs from 1 January of the start year to 31 December of the
            ' end year.
            .dtDatum.von = CDate("01.01." & .iJahrgang.von)
            .dtDatum.bis = CDate("31.12." & .iJahrgang.bis)
            .Spezial.eSelection = Fibu.clsFilter.eSelectiontyp.Adresse
        End With

        ' Filterung, Reihenfolge beachten

        Try
            listRechnungen = clsOPData.Read_OPliste(OPFilter, eAnzeigeart.OffenePosten)
            If listRechnungen IsNot Nothing AndAlso listRechnungen.Count > 0 Then
                ret = listRechnungen.Count
            End If

            If ret > 0 Then
                ' Rows marked with RgNr 0 by either lookup are dropped after each successful
                ' lookup; a failed lookup raises Report instead of stopping the read.
                listRechnungen = Set_Filter_Neu()
                ret = listRechnungen.Count
                If ret > 0 Then
                    ' Aktenangaben lesen
                    If Not Get_Aktenangaben() Then
                        RaiseEvent Report("Aktenangaben nicht lesbar.")
                    Else
                        listRechnungen = Delete_invalidRG()
                    End If

                    '' Ein Satz in der Liste (Rechnungen), der die Information zu einer allfälligen Zuordnung einer 
                    '' Rechnungsnummer trägt, wird gelöscht.

                    ' Adressdaten lesen
                    If Not Get_Adressendaten() Then
                        RaiseEvent Report("Adressangaben nicht lesbar.")
                    Else
                        listRechnungen = Delete_invalidRG()
                    End If
                End If

            End If

        Catch ex As Exception
            ' Errors reach the caller as an ApplicationException carrying only the original
            ' message.
            Throw New ApplicationException(ex.Message)
        End Try
        Return ret
    End Function

    Public Function Get_OPsatz(Rgnummer As String) As OPBuchSatz
        Dim opl As New OPBuchSatz


        ' Removes every 'R' and keeps the first seven characters, so 'R1300092' and '1300092R'
        ' both read record 1300092; any store error returns Nothing.
        Rgnummer = Rgnummer.Replace("R", "").Trim()

        Rgnummer = Rgnummer.RALeft(7)
        Try
            opl = clsOPData.Get_OPsatz(Rgnummer)
        Catch
            Return Nothing
        End Try

        Return opl
    End Function

    Public Function Save_OP(OP As OPBuchSatz) As Boolean
        Dim ret As Boolean = False
        Dim jahr As Integer = DateAndTime.Year(Now.Date)

        Try
            ' The year comes from the invoice date for placeholder records and from the first two
            ' digits of the number otherwise, so '1300092' checks 2013; years before 1950 or after
            ' the current year are refused without saving.
            If OP.RgNr.Trim = OPBuchSatz.RGNR_DEFAULT Then
                jahr = DateAndTime.Year(OP.RgDatum)
            Else
                jahr = get_Year_4digitNumbers(OP.RgNr.Trim.Substring(0, 2))
            End If

            If jahr < 1950 Or jahr > DateAndTime.Year(Now.Date) Then Return False

            ' Saving counts as successful when Save_NewRechnung returns anything but the default
            ' number; errors are shown and yield False.
            ret = (OPBuchSatz.RGNR_DEFAULT <> OP.Save_NewRechnung)

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message & Chr(13) & Chr(10) & ex.StackTrace,
                                         "Funktion: Save_OP",
                                        Windows.Forms.MessageBoxButtons.OK,
                                        Windows.Forms.MessageBoxIcon.Error)
        End Try
        Return ret
    End Function

#End Region


    Public Function Get_HighestMSFromOP(ByVal Aktennummer As String) As Integer
        Dim Jahr As Integer = Date.Today.Year
        Dim VonJahr As Integer = 0
        Dim DB As Integer = 0

        ' alle Rechnungen vorhanden
        OPFilter = New Fibu.clsFilter    'Init

        Try
            ' Without '/' the result is 0. The start year is read from the two characters after
            ' '/' but goes back at most ten years, so '92/13' starts at 2013 unless that lies more
            ' than ten years back; a longer tail such as '13-2' is not two characters, converts to
            ' 0 and so starts ten years back.
            If Aktennummer.Contains("/") Then
                Jahr = get_Year_4digitNumbers(Aktennummer.RASubString(Aktennummer.IndexOf("/") + 1))
                Jahr = Math.Max(Date.Today.Year - 10, Jahr)

                ' Replaces the instance's filter and, on the next read, listRechnungen, so results
                ' loaded earlier are lost.
                With OPFilter
                    .sAktenNr.von = Aktennummer
                    .sAktenNr.bis = Aktennummer
                    .iJahrgang.von = Jahr
                    .iJahrgang.bis = Date.Today.Year
                End With

                ' Filterung, Reihenfolge beachten 

                listRechnungen = clsOPData.Read_OPliste(OPFilter, eAnzeigeart.OffenePosten)

                DB = 0
                If listRechnungen IsNot Nothing AndAlso
                    listRechnungen.Count > 0 Then
                    ' When the highest level exceeds 4, the result is the highest level among rows
                    ' from 1 to 4; when no row is in that range, or the highest level is 4 or
                    ' below, the overall highest level is returned.
                    VonJahr = listRechnungen.Max(Function(OPl) Val(OPl.Mahnstufe))
                    If VonJahr > 4 Then

                        Dim lstMS As List(Of COPSatz) = (From R In listRechnungen
                                                          Where R.Mahnstufe.RAToDouble() <= 4 And
                                                                R.Mahnstufe.RAToDouble() > 0
                                                          Select R).ToList()
                        If lstMS IsNot Nothing AndAlso lstMS.Count > 0 Then
                            DB = lstMS.Max(Function(OPl) Val(OPl.Mahnstufe))
                        End If
                    End If

                    ' A diagnostic box appears only when RADat(270) contains 'MS'.
                    If RARuntime.Instance.RADat(270).Contains("MS") Then
                        Windows.Forms.MessageBox.Show("Akte:" & Aktennummer & "  MaxMS: " & VonJahr & "  MaxMS(1-4): " & DB)
                    End If


                    If DB = 0 Then DB = VonJahr

                End If
            End If

        Catch ex As Exception
            If RARuntime.Instance.RADat(270).Contains("MS") Then
                Windows.Forms.MessageBox.Show(ex.Message, "Get_HighestMSFromString(" & Aktennummer & ")",
                Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End If
            Return 0
        End Try
        Return DB
    End Function


    Private Function Read_OPliste(ByVal sAkte As String, ByVal VonJahr As Integer, lfdRgNr As Integer) As Integer

    End Function

    Public Function Get_HighestMSFromOP(ByVal Adresse As Integer) As Integer
        Dim Jahr As Integer = Date.Today.Year
        Dim VonJahr As Integer = 0
        Dim DB As Integer = 0

        ' alle Rechnungen vorhanden
        OPFilter = New Fibu.clsFilter    'Init

        Try
            ' Jahr already holds the current year, so Max leaves it unchanged and only the current
            ' year's records are read.
            Jahr = Math.Max(Date.Today.Year - 10, Jahr)

            With OPFilter
                .iAdressNr.von = Adresse
                .iAdressNr.bis = Adresse
                .iJahrgang.von = Jahr
                .iJahrgang.bis = Date.Today.Year
            End With

            ' Filterung, Reihenfolge beachten 

            listRechnungen = clsOPData.Read_OPliste(OPFilter, eAnzeigeart.OffenePosten)

            DB = 0
            If listRechnungen IsNot Nothing AndAlso
                listRechnungen.Count > 0 Then
                VonJahr = listRechnungen.Max(Function(OPl) Val(OPl.Mahnstufe))
                If VonJahr > 4 Then

                    ' Unlike the file number overload, this subset also keeps level 0; when it is
                    ' empty, Max throws and the catch returns 0.
                    DB = (From R In listRechnungen
                          Where R.Mahnstufe.RAToDouble() <= 4
                          Select R).ToList().Max(Function(OPl) Val(OPl.Mahnstufe))
                End If
                If DB = 0 Then DB = VonJahr

            End If

        Catch ex As Exception
            Return 0
        End Try
        Return DB
    End Function


#Region "Private Functions"

    Private Function Set_MahnFilter_neu() As List(Of COPSatz)
        Dim liRGSortkey As List(Of COPSatz)

        ' Keeps rows whose Mahnstufe converts to 3 or less, level 0 included; errors are rethrown
        ' to Read_Rechnungen, which shows them.
        Try
            ' Filter MS

            liRGSortkey = (From R In listRechnungen
                           Where R.Mahnstufe.RAToDouble() <= 3
                           Select R).ToList

        Catch ex As Exception
            Throw ex
        End Try

        Return liRGSortkey
    End Function

    Private Function toDate(ByVal dt As String) As Date
        ' An empty text maps to the default Date so Set_Filter_Neu can single out undated rows;
        ' other text is parsed with CDate.
        If dt = "" Then Return Nothing
        Return CDate(dt)
    End Function

    Private Function Set_Filter_Neu() As List(Of COPSatz)

        Dim liRGSortkey As List(Of COPSatz)
        Dim iVon As Integer
        Dim iBis As Integer

        Try


            ' Captures undated rows into lstLeer before the date filter, which drops them unless
            ' the lower date bound is itself the default Date.
            lstLeer = (From R In listRechnungen
                       Where toDate(R.RgDatum) = Nothing
                       Select R).ToList

            ' Es wird erwartet daß wohl offene wie auch geschlossene Posten kommen!!!
            liRGSortkey = (From R In listRechnungen
                           Where toDate(R.RgDatum) >= OPFilter.Rechnung.dtRgDatum.von And
                                 toDate(R.RgDatum) <= OPFilter.Rechnung.dtRgDatum.bis
                           Select R).ToList
            ' With an OP mark set, only rows whose Kennzeichen equals the trimmed mark stay.
            If OPFilter.Rechnung.OPKennzeichen <> "" Then
                liRGSortkey = (From R In liRGSortkey
                               Where R.Kennzeichen = OPFilter.Rechnung.OPKennzeichen.Trim
                               Select R).ToList
            End If


            '  Filterung des Selektionstyps

            Select Case OPFilter.Spezial.eSelection
                ' Address numbers are compared numerically through Val, so '048478' falls inside a
                ' range that contains 48478.
                Case Fibu.clsFilter.eSelectiontyp.Adresse

                    Return (From R In liRGSortkey
                            Where Val(R.Adresse) >= OPFilter.iAdressNr.von And
                                  Val(R.Adresse) <= OPFilter.iAdressNr.bis
                            Select R).ToList

                ' File numbers are compared in sortable form, so '92/13' to '100/13' spans
                ' 2013000092 to 2013000100 regardless of how the texts would sort.
                Case Fibu.clsFilter.eSelectiontyp.Akte

                    Return (From R In liRGSortkey
                            Where R.SortAkte >= Aktennummerrevers(OPFilter.sAktenNr.von.ToString) And
                                  R.SortAkte <= Aktennummerrevers(OPFilter.sAktenNr.bis.ToString)
                            Select R).ToList

                ' An empty last dunning date becomes the default Date and falls outside any range
                ' that starts later.
                Case Fibu.clsFilter.eSelectiontyp.Mahndatum

                    Return (From R In liRGSortkey
                            Where GetDateValue(R.LetzteMahnung) >= OPFilter.Rechnung.sMahnDatum.von And
                                  GetDateValue(R.LetzteMahnung) <= OPFilter.Rechnung.sMahnDatum.bis
                            Select R).ToList

                ' Mahnstufe is compared as text against the text bounds, and with an address set
                ' the row's address must equal it exactly as text.
                Case Fibu.clsFilter.eSelectiontyp.MS

                    If OPFilter.iAdressNr.von <> 0 Then
                        Return (From R In liRGSortkey
                                Where R.Mahnstufe >= OPFilter.Rechnung.sMahnStufe.von And
                                      R.Mahnstufe <= OPFilter.Rechnung.sMahnStufe.bis And
                                      R.Adresse = OPFilter.iAdressNr.von.ToString
                                Select R).ToList
                    Else
                        Return (From R In liRGSortkey
                                Where R.Mahnstufe >= OPFilter.Rechnung.sMahnStufe.von And
                                      R.Mahnstufe <= OPFilter.Rechnung.sMahnStufe.bis
                                Select R).ToList
                    End If

                ' Open amounts are compared as Double against the filter's amount range.
                Case Fibu.clsFilter.eSelectiontyp.OffBetrag

                    Return (From R In liRGSortkey
                            Where Convert.ToDouble(R.BetragOffen) >= OPFilter.Rechnung.dRgOffenerBetrag.von And
                                  Convert.ToDouble(R.BetragOffen) <= OPFilter.Rechnung.dRgOffenerBetrag.bis
                            Select R).ToList

                ' Invoice amounts are compared as Double against the filter's invoice amount
                ' range.
                Case Fibu.clsFilter.eSelectiontyp.RGBetrag

                    Return (From R In liRGSortkey
                            Where Convert.ToDouble(R.RgBetrag) >= OPFilter.Rechnung.dRgBetrag.von And
                                  Convert.ToDouble(R.RgBetrag) <= OPFilter.Rechnung.dRgBetrag.bis
                            Select R).ToList

                ' Same date rule as the Mahndatum case, applied to the invoice date.
                Case Fibu.clsFilter.eSelectiontyp.Rgdatum

                    Return (From R In liRGSortkey
                            Where GetDateValue(R.RgDatum) >= OPFilter.Rechnung.dtRgDatum.von And
                                  GetDateValue(R.RgDatum) <= OPFilter.Rechnung.dtRgDatum.bis
                            Select R).ToList

                ' Invoice numbers become year * 1000000 + running number, so '1300092' gives
                ' 2013000092, compared with SortRGNr. This case draws from listRechnungen itself,
                ' so the date and mark filters above do not apply to advances.
                Case Fibu.clsFilter.eSelectiontyp.Vorschuss
                    iVon = get_Year_4digitNumbers(OPFilter.Rechnung.sRgNummer.von.Trim.RASubString(0, 2)) * 1000000 +
                           CInt(OPFilter.Rechnung.sRgNummer.von.Trim.RASubString(2))
                    iBis = get_Year_4digitNumbers(OPFilter.Rechnung.sRgNummer.bis.Trim.RASubString(0, 2)) * 1000000 +
                           CInt(OPFilter.Rechnung.sRgNummer.bis.Trim.RASubString(2))

                    Return (From R In listRechnungen
                            Where R.Typ = OPTyp.optVorschuss And
                                  (R.SortRGNr >= iVon And
                                   R.SortRGNr <= iBis)
                            Select R).ToList

                ' Same numeric range as for advances, but taken from the date- and mark-filtered
                ' rows.
                Case Fibu.clsFilter.eSelectiontyp.Gutschrift

                    iVon = get_Year_4digitNumbers(OPFilter.Rechnung.sRgNummer.von.Trim.RASubString(0, 2)) * 1000000 +
                           CInt(OPFilter.Rechnung.sRgNummer.von.Trim.RASubString(2))
                    iBis = get_Year_4digitNumbers(OPFilter.Rechnung.sRgNummer.bis.Trim.RASubString(0, 2)) * 1000000 +
                           CInt(OPFilter.Rechnung.sRgNummer.bis.Trim.RASubString(2))

                    Return (From R In liRGSortkey
                            Where R.Typ = OPTyp.optGutschrift And
                                  (R.SortRGNr >= iVon And
                                   R.SortRGNr <= iBis)
                            Select R).ToList

                ' Any other selection type keeps the date- and mark-filtered rows as they are.
                Case Else
                    Return liRGSortkey

            End Select
        Catch ex As Exception
            ' Any error, such as a missing invoice number bound, returns the stored list
            ' unfiltered.
            Return listRechnungen
        End Try

    End Function

    Public Function Get_SummenRGBetraginMahnstufen(ByVal listRechnungen As List(Of COPSatz)) As IEnumerable(Of Object)

        ' Works on the passed list, not the instance field. Mahnstufe is compared as text between
        ' '0' and '9', and only main records (TeilsatzID 0) that are not settled count, grouped
        ' per level with their summed RgBetrag; each result is an anonymous object with Mahnstufe
        ' and Sum, hence the Object element type.
        Return (From R In listRechnungen
                Where R.Mahnstufe >= 0.ToString And
                    R.Mahnstufe <= 9.ToString And R.TeilsatzID = 0 And
                    R.Status <> OPStatus.verrechnet
                Group By Mahnstufe = R.Mahnstufe Into Sum(R.RgBetrag)).ToList

    End Function

    Public Function SortList(ByVal Feld As String, ByVal SortAscending As Boolean) As List(Of COPSatz)

        ' Expression Builder
        Const Cname = "property"
        Try
            ' Builds a lambda that reads the named COPSatz property and boxes it to Object, so a
            ' property of any type can be the sort key; an unknown name makes Expression.Property
            ' throw an ArgumentException, which is rethrown.
            Dim oParam As ParameterExpression = Expression.Parameter(GetType(COPSatz), Cname)
            Dim lambdaSort As Expression(Of Func(Of COPSatz, Object)) = Expression.Lambda(Of Func(Of COPSatz, Object))(Expression.Convert(Expression.[Property](oParam, Feld), GetType(Object)), oParam)


            If SortAscending = True Then

                ' Sorting yields a new list; listRechnungen keeps its order until the caller
                ' assigns the result to it.
                Return listRechnungen.AsQueryable().OrderBy(lambdaSort).ToList()

            Else
                Return listRechnungen.AsQueryable().OrderByDescending(lambdaSort).ToList()

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function GetZwSum(ByVal Feld As String) As List(Of COPSatz)

        Const Cname = "property"
        Try
            Dim oParam As ParameterExpression = Expression.Parameter(GetType(COPSatz), Cname)
            Dim lambdaSort As Expression(Of Func(Of COPSatz, Object)) = Expression.Lambda(Of Func(Of COPSatz, Object))(Expression.Convert(Expression.[Property](oParam, Feld), GetType(Object)), oParam)

            Dim Ofs As Integer = 0
            Dim BO As Decimal = 0
            Dim RgB As Decimal = 0
            ' GroupBy lists groups in order of first appearance while Ofs adds up group sizes, so
            ' a subtotal lands right after its group only when equal keys sit next to each other,
            ' which the preceding SortList call provides. With groups of 3 and 2 rows, subtotals
            ' go to index 3 and then 6.
            Dim tmpRGList As List(Of IGrouping(Of Object, COPSatz)) = listRechnungen.AsQueryable().GroupBy(lambdaSort).ToList()

            ' Einschub der Summenfelder
            ' Nach jedem Durchlauf entspricht e(x) um einen Eintrag mehr! 

            Dim CoRg As COPSatz

            For Each e In tmpRGList
                CoRg = New COPSatz()
                ' BetragOffen sums every row of the group, while RgBetrag counts only main records
                ' that are not settled, the same rule as Get_SummenRGBetraginMahnstufen.
                BO = (From R In e).Sum(Function(OPl) OPl.BetragOffen)
                RgB = (From R In e).Where(Function(opl) opl.TeilsatzID = 0 And
                                                        opl.Status <> OPStatus.verrechnet).Sum(Function(OPl) OPl.RgBetrag)
                Ofs += e.Count
                CoRg.BetragOffen = BO
                CoRg.RgBetrag = RgB
                ' The subtotal row is recognisable by this RgNr text, an empty address and an
                ' undefined status.
                CoRg.RgNr = "Zwischensumme:"
                CoRg.Adresse = ""
                CoRg.Status = OPStatus.nicht_definiert
                ' Inserts into listRechnungen itself, so the field and the returned list are one
                ' and the same object.
                listRechnungen.Insert(Ofs, CoRg)
                Ofs += 1

            Next
            Return listRechnungen

        Catch ex As Exception
            ' An empty or unknown field name makes the expression build throw, and the list comes
            ' back without subtotals.
            Return listRechnungen

        End Try
    End Function

    ''' <summary>
    ''' Bereinigungsprozedur: löscht die Zwischenzeile mit; invalidRG=0 leerRG (Adresse - all) = -1 oder einen Satz mit RgNummer =0 bzw "" (Adresse selected) = 0 , welche zuvor angehängt wurden.
    ''' </summary>
    Private Function Delete_invalidRG() As List(Of COPSatz)
        ' Keeps rows whose RgNr is not '0'; the lookups mark excluded rows by assigning 0, which
        ' compares as '0' here. A new list is returned, which callers assign back to
        ' listRechnungen.
        Return (From R In listRechnungen
                Where R.RgNr <> CStr(0)
                Select R).ToList
    End Function

    ''' <summary>
    ''' Allfällige leere/ungültige Rgnr Einträge werden entfernt
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Delete_RgNr_0() As List(Of COPSatz)
        Return Delete_invalidRG()
    End Function

    ''' <summary>
    ''' Programm soll beim Aufruf den ersten und letzten OP-bereich lesen. Und den Rest prüfen.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Get_Min_MaxOPJahr()
        Dim OPList As New List(Of String)

        Try
            ' Scans the PR\OPListe folder for files named OP- plus four characters and keeps those
            ' holding at least one 128-byte record whose four characters read as a year of 1970 or
            ' later.
            Dim files() As String = IO.Directory.GetFiles(RARuntime.Instance.RAPlatz.sPoolPath & "\PR\OPListe", "OP-????")

            For j As Integer = 0 To files.Length - 1

                Dim fi As New IO.FileInfo(files(j))

                If fi.Length >= 128 And
                    files(j).RASubString(InStr(UCase(files(j)), "OP-") + 2, 4).RAToInteger(0) >= 1970 Then

                    OPList.Add(files(j).RASubString(InStr(UCase(files(j)), "OP-") + 2, 4).ToString)

                End If
            Next

            ' The first and last kept names, in the order Directory.GetFiles returned them, give
            ' MinOP and MaxOP; when no file qualifies, Item(0) throws and the catch sets all three
            ' values to 0.
            If OPList IsNot Nothing Then
                m_MinOP = Val(OPList.Item(0))
                m_MaxOP = Val(OPList.Item(OPList.Count - 1))
                m_maxOPRecCount = Get_MaxOP_Reccount(m_MaxOP)
            End If

        Catch ex As Exception
            m_MinOP = 0
            m_MaxOP = 0
            m_maxOPRecCount = 0
        End Try
    End Sub

    Private Function Get_Aktenangaben() As Boolean
        Dim iCount As Integer = 0
        Dim sAkte As String = "xxx"
        Dim wert As Double = Now.TimeOfDay.TotalSeconds           ' ZV , Speicher freigeben, bei jeder Akte 

        Dim Betreff As String = ""

        Dim cAusmaske As New clsAktenroutinen            ' Akteninfo abholen, Bruchteil der Aktenzerlegung
        Dim akteLesen As Short = 0           ' Ausblenden

        Dim Akte As clsAkte = Nothing       ' 2012-03-11 Akteninfo für raof ( Projekt Offene Posten)
        Dim rabAktenLesen As Integer = 2     ' 2012-03-11 Akteninfo für raof ( Projekt Offene Posten) , ZVAkteninitialisieren 


        Dim ProzentZRg As Integer = 0

        Try
            ' Lock aus einigen reports entfernt.
            ' Hier umgehen.
            ' Könnte durch die Verschachtlunge "alles" dauern, Aber nur im Parallelbetrieb.
#Region "Aktenangaben_Optimierung"

            ' Reads file data without record locks and announces the step through Status.
            cAusmaske.AktenDLL_KeinenDatensatzLock = True
            RaiseEvent Status("Aktenangaben lesen...")

            listRechnungen.OrderBy(Function(Z) Z.SortAkte())

            ' Rows are grouped by sortable file number so each file is read once and all of its
            ' rows share the result.
            Dim OrderedID = From OpI In listRechnungen.GroupBy(Function(R) R.SortAkte())

            ' Flag 32 is added to the read options only when a Betreff line for client or opponent
            ' is wanted.
            If OPFilter.Optionen.bMitBetreffGegner Or OPFilter.Optionen.bMitBetreffMandant Then
                rabAktenLesen = rabAktenLesen + 32  'agd
            End If

            For Each aktenGruppe In OrderedID

                ' The file number is taken from the group's first row; numbers containing '<' are
                ' not looked up.
                sAkte = aktenGruppe.ElementAtOrDefault(0).Akte
                ' Abfangen der NOt-Operationen die sich später erledigen
                If Not sAkte.Contains("<") Then

                    Akte = cAusmaske.getakte_net(sAkte, rabAktenLesen, False)    'Aktenangaben

                    iCount = iCount + 1

                    ' Akte z.T. gelöscht?
                    If Akte.sAktennummer IsNot Nothing AndAlso Akte.sAktennummer.Length > 0 Then
                        ' akteLesen decides per group: 1 drops all rows by setting RgNr to 0, 0
                        ' copies file details into them and 2 keeps them unchanged. A file outside
                        ' the chosen Referate, Sachbearbeiter, file mark or file type (notary or
                        ' lawyer) is dropped; the Referat is matched as two digits followed by
                        ' ';', for example '07;'.
                        If OPFilter.AktenDetails.sReferate <> "" AndAlso Not OPFilter.AktenDetails.sReferate.Contains("Alle") Then
                            If Not OPFilter.AktenDetails.sReferate.Contains(Akte.lReferat.ToString("00") & ";") Then
                                akteLesen = 1
                            End If
                        End If
                        If OPFilter.AktenDetails.sSachbearbeiter <> "" AndAlso Not OPFilter.AktenDetails.sSachbearbeiter.Contains("Alle") AndAlso Not OPFilter.AktenDetails.sSachbearbeiter.Contains(Akte.sAktensachbearbeiter.Trim & ";") Then
                            akteLesen = 1
                        End If
                        If OPFilter.AktenDetails.sAktenkennzeichen.Trim <> "" AndAlso OPFilter.AktenDetails.sAktenkennzeichen.Trim <> Akte.sAktenkennzeichen.Trim Then
                            akteLesen = 1
                        ElseIf OPFilter.AktenDetails.bMitNotar = False And Akte.lAktenTyp = clsAkte.EnumAktentyp.Notariat Then
                            akteLesen = 1
                        ElseIf OPFilter.AktenDetails.bMitAnwalt = False And Akte.lAktenTyp = clsAkte.EnumAktentyp.Anwalt Then
                            akteLesen = 1
                        End If
                    Else
                        ' When the file cannot be read, its rows stay untouched only if no file
                        ' filter is set or both Referate and Sachbearbeiter are set to 'Alle';
                        ' otherwise they are dropped.
                        If OPFilter.AktenDetails.sReferate.Contains("Alle") And OPFilter.AktenDetails.sSachbearbeiter.Contains("Alle") Or
                        OPFilter.AktenDetails.sSachbearbeiter = "" And OPFilter.AktenDetails.sReferate = "" And OPFilter.AktenDetails.sAktenkennzeichen.Trim = "" Then
                            akteLesen = 2
                        Else
                            akteLesen = 1
                        End If
                    End If

                    ' Progress is raised whenever the rounded percentage is a multiple of 20, so
                    ' five files report 20, 40, 60, 80 and 100.
                    ProzentZRg = iCount / OrderedID.Count() * 100
                    If ProzentZRg Mod 20 = 0 Then
                        RaiseEvent Progress(ProzentZRg)
                    End If

                ElseIf OPFilter.AktenDetails.sReferate <> "" Or OPFilter.AktenDetails.sSachbearbeiter <> "" Or OPFilter.AktenDetails.sAktenkennzeichen.Trim <> "" Then
                    ' A '<' file number is dropped whenever any file filter is set, because it
                    ' cannot be checked against it.
                    akteLesen = 1
                End If

                For Each row In aktenGruppe

                    If akteLesen = 1 Then
                        row.RgNr = 0
                    ElseIf akteLesen = 0 Then
                        If Not sAkte.Contains("<") Then
                            ' Kontrollierte Zusammenführung der Akteninformationen und der 
                            ' Einzelbetragsinformationen

                            If Akte.sAktenkennzeichen.Length > 0 Then
                                ' The file mark is appended to the file number only when it starts
                                ' with a letter.
                                If System.Char.IsLetter(Akte.sAktenkennzeichen.ToCharArray()(0)) Then
                                    row.Akte &= " " & Akte.sAktenkennzeichen
                                End If
                            End If
                            row.Aktenbezeichnung = Akte.sAktenkurzbezeichnung
                            row.SB = Akte.sAktensachbearbeiter
                            row.Ref = Akte.lReferat.ToString

                            ' Betreffszeilen für Mandant oder Gegner
                            ' mit Gegner funktioniert bei nichtvorhandenem Gegner nicht (sonder lesen aller weiteren Betreffzeilen)
                            If OPFilter.Optionen.bMitBetreffMandant Then
                                ' Betreff lines are taken from the first client or opponent
                                ' participant of the file.
                                row.Betreff_Mandant = Akte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.rabaMandant, 1).sBetreffzeile1
                            End If
                            If OPFilter.Optionen.bMitBetreffGegner Then
                                row.Betreff_Gegner = Akte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.rabaGegner, 1).sBetreffzeile1
                            End If

                        End If

                    End If

                Next
                ' Reset so the next group starts from the enrich decision.
                akteLesen = 0
            Next
#End Region
        Catch ex As Exception
            ' After an error the method still returns True, so rows marked up to that point are
            ' removed by the caller while later groups stay as they were.
            MsgBox(ex.ToString)
            Windows.Forms.MessageBox.Show("Betreff von Akte " & sAkte & ": " & Betreff)
        End Try
        cAusmaske = Nothing
        Return True
    End Function

    Private Function Get_Adressendaten() As Boolean
        Dim iCount As Integer = 0

        Dim sAdress As String = "xxx"
        Dim wert As Double = Now.TimeOfDay.TotalSeconds           ' ZV , Speicher freigeben, bei jeder Akte 

        Dim Adresse As New Adresse
        Dim ADR() As String = New String(99) {}
        Dim GOADR() As String = New String(99) {}
        Dim AdressenClass As New AdressenClass
        Dim AktenNr As Integer = 0

        ' Holen der Adresse, nur die benötigte.

        Dim akteLesen As Short = 0           ' Ausblenden

        Dim ProzentZRg As Integer = 0
        Dim Key As String

        Try

            RaiseEvent Status("Adressangaben lesen...")
            RaiseEvent Progress(0)
            ' Loads all group and base addresses into the two 100-slot arrays first; if either
            ' load fails, no row is changed and True is returned.
            If AdressenClass.LeseGOAdrAll(GOADR) = True Then
                If AdressenClass.LeseAdrAll(ADR) = True Then
                    Dim OrderedID2 = From G In listRechnungen.GroupBy(Function(R) R.Adresse)
                    For Each adrGruppe In OrderedID2
                        akteLesen = 0
                        ' Rows are grouped by address number, and each address is read once using
                        ' the group's first row.
                        Key = adrGruppe.ElementAtOrDefault(0).Adresse

                        ' Falls eine Adressnummer beim Import geschrieben wurde:
                        ' Dort feststellen/Adresse -10 falsch geschrieben
                        If CLng(Key) > 80000 And CLng(Key) < 200000 Then
                            ' Numbers between 80000 and 200000 are resolved against GOADR and all
                            ' others against ADR; a non-numeric key makes CLng throw, and the
                            ' method then returns False.
                            AdressenClass.GetAdresseNeu(Key, Adresse, GOADR, True)
                        Else
                            ' GrundAdresse Lesen. Es geht hier um Rechnungen.
                            ' Oder um Einträge im Mahnlauf/Zahlungseingang.
                            ' Also für die Zahlung die Grundadresse notwendig.
                            ' Keine Firmenadressen
                            AdressenClass.GetAdresseNeu(Key, Adresse, ADR, True)
                        End If

                        iCount = iCount + 1


                        ' The fax-only, email-only or combined options drop addresses lacking the
                        ' required contact detail; with neither option set, every address found is
                        ' kept.
                        If Adresse.Nr IsNot Nothing AndAlso Adresse.Nr.Length > 0 Then
                            If OPFilter.Optionen.bFaxOnly = True And OPFilter.Optionen.bEmailOnly = False Then
                                If Adresse.fax = "" Then
                                    akteLesen = 1
                                End If
                            ElseIf OPFilter.Optionen.bEmailOnly = True And OPFilter.Optionen.bFaxOnly = False Then

                                If Adresse.MAIL.Trim = "" Then
                                    akteLesen = 1

                                End If
                            ElseIf OPFilter.Optionen.bEmailOnly = True And OPFilter.Optionen.bFaxOnly = True Then
                                If Adresse.fax = "" Or Adresse.MAIL.Trim = "" Then
                                    akteLesen = 1
                                End If
                            End If

                            ' As in Get_Aktenangaben, progress is raised at rounded multiples of
                            ' 20 percent.
                            ProzentZRg = iCount / OrderedID2.Count() * 100
                            If ProzentZRg Mod 20 = 0 Then
                                RaiseEvent Progress(ProzentZRg)
                            End If
                        End If
                        For Each row In adrGruppe

                            ' Kept rows get 'name,place' text and a Fax column of 'F', 'E' or
                            ' 'FE'; rows whose address number is 0 or missing show '<Adresse
                            ' ungültig>'.
                            If akteLesen = 1 Then
                                row.RgNr = 0
                            ElseIf akteLesen = 0 Then
                                If Val(Adresse.Nr) > 0 Then
                                    row.Adressdaten = Adresse.Vor_Nachname & "," & Adresse.Ort
                                    If Adresse.fax <> "" Then row.Fax = "F"
                                    If Adresse.MAIL.Trim <> "" Then row.Fax &= "E"
                                Else
                                    row.Adressdaten = "<Adresse ungültig>"
                                End If
                            End If
                        Next
                    Next

                End If
            End If
            Return True

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.ToString())
            Return False
        End Try
    End Function

#End Region

#Region "Enumerations"
    ''' <summary>
    ''' Display modes passed to Read_Rechnungen and on to the store; Mahnung also limits results to
    ''' Mahnstufe up to 3 and bypasses the single-address branch.
    ''' </summary>
    Public Enum eAnzeigeart
        OffenePosten = 0
        Rechnungssummenliste = 1
        Suchen = 2
        Mahnung = 3          ' Funktion noch nicht als Report programmiert
        Rechnungssuche = 4
        Zahlung = 5
    End Enum

#End Region

End Class

End Namespace
