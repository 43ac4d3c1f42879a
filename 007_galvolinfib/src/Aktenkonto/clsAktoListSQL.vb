' Reads the booking lines of a file account from the SQL database and hands them to the owning
' clsAktoList, which holds the actual list, the filter and the file lookup; this class keeps no
' items of its own. Fill turns the joined header and detail rows of one file number into one list
' item per booking header, summing the detail amounts. GetBebuchteAkten lists the distinct file
' numbers within the filter's number range and optional date window, raising AddingAkte for each
' and Ready with the count. Save and SaveChanges throw NotImplementedException, and Dispose clears
' the parent's list.
Imports galvolin.common.helpers

Namespace Aktenkonto
''' <summary>
''' Liste der Buchungszeilen eines Aktenkontos
''' </summary>
Friend Class clsAktoListSQL
    Implements IAktoList, IDisposable

    Public Event ReadingFile As IAktoList.ReadingFileEventHandler Implements IAktoList.ReadingFile
    Public Event AddingAkte As IAktoList.AddingAkteEventHandler Implements IAktoList.AddingAkte
    Public Event Ready As IAktoList.ReadyEventHandler Implements IAktoList.Ready
    Public Event Testing As IAktoList.TestingEventHandler Implements IAktoList.Testing
    ''' <summary>
    ''' One database helper per instance, shared by Fill and GetBebuchteAkten.
    ''' </summary>
    Dim clsSql As New clsFunktionenAccess_SQL
    ''' <summary>
    ''' Das Aktenkonto Objekt, welchen zu dieser Liste gehört.
    ''' </summary>
    Dim _parent As clsAktoList
    Public Sub New(parent As clsAktoList)
        _parent = parent
    End Sub

    Dim m_alternativerDatenPath As String

    Public Sub New(ByVal parent As clsAktoList, ByVal alternativerDatenPath As String)
        _parent = parent

        m_alternativerDatenPath = alternativerDatenPath
    End Sub

    ''' <summary>
    ''' Die eigentliche Routine fürs Einlesen. Die Buchungen der Akte werden aus der Datenbank gelesen und in die Liste übernommen.
    ''' </summary>
    Sub Fill() Implements IAktoList.Fill
        ' Clears the parent list first, so a repeated Fill replaces the items instead of
        ' duplicating them.
        _parent.Clear()

        ' Only the lower bound of the file-number filter is used, with single quotes doubled;
        ' sBuchart > '' drops rows whose booking type is empty or NULL. Sorting by header ID and
        ' then detail ID keeps all detail rows of one header together, which the grouping loop
        ' below relies on.
        Dim Buchungen = clsSql.Fill_Data("SELECT * FROM " &
            "tblFibuHaupt INNER JOIN tblFibuteil ON tblfibuTeil.tblFibuHaupt_ID=tblfibuHaupt.ID " &
            "WHERE sBuchart>'' and sAktennummer='" & Replace(_parent.Filter.sAktenNr.von, "'", "''") & "' " &
            "ORDER BY tblfibuHaupt.ID, tblfibuTeil.ID")

        If Buchungen.HasRows Then
            Dim AlteID As Integer = 0
            Dim AktoListItem As clsAktoListItem = Nothing
            Dim Rechnungsnummer As String = String.Empty
            While Buchungen.Read
                ' A new item starts whenever the header ID changes: rows with header IDs 5, 5, 7
                ' give two items, the first collecting two detail rows. Date, text, total, booking
                ' type, account and dictation mark come from the first row of each group.
                If AktoListItem Is Nothing OrElse CInt(Buchungen("tblFiBuHaupt_ID")) <> AlteID Then
                    AktoListItem = New clsAktoListItem(Me)

                    AktoListItem.dtDatum = CDate((Buchungen("dtBuchungsdatum")))
                    AktoListItem.sText = Buchungen("sBuchungstext").ToString.Trim
                    AktoListItem.dBetrag = CDec(Buchungen("cGesamtbetrag"))
                    AktoListItem.sBuchArt = Buchungen("sBuchart").ToString
                    AktoListItem.sKonto = Buchungen("iFinanzKonto").ToString
                    AktoListItem.sDiktatzeichen = Buchungen("sDiktatzeichen").ToString
                    _parent.Add(AktoListItem)
                End If

                With AktoListItem
                    Rechnungsnummer = Buchungen("lRechnungsnummer").ToString
                    ' Prefixing "0" lets an empty invoice number parse as 0, so it is skipped.
                    ' With numbers 101 and 102 on two detail rows, the text gains " 101" and then
                    ' ", 102", and sRechnungsNr becomes "101|102". Contains is a substring test,
                    ' so a number already present in the text is not added again.
                    If Integer.Parse("0" & Rechnungsnummer) > 0 Then
                        If Not .sText.Contains(Rechnungsnummer) Then
                            .sText &= If(.sRechnungsNr.Length > 0, ", ", " ") & Rechnungsnummer
                        End If
                        .sRechnungsNr &= (If(.sRechnungsNr.Length > 0, "|", "")) & Rechnungsnummer
                    End If
                    ' Amounts are summed over all detail rows of the header, while fMwSt is
                    ' overwritten on each row, so the rate of the last detail row stays.
                    .dAuslagen += CDec(Buchungen("cAuslagen"))
                    .dGebuehren += CDec(Buchungen("cGebuehren"))
                    .dFremdgeld += CDec(Buchungen("cFremdgeld"))
                    .dVorschuss += CDec(Buchungen("cVorschussrechnung"))
                    .fMwSt = CSng(Buchungen("cMwStSatz"))
                End With
                AlteID = CInt(Buchungen("tblFiBuHaupt_ID"))
            End While
        End If

        Buchungen.Close()
    End Sub
    Function FindAktenClass(sAkte As String) As stm.clsAkte Implements IAktoList.FindAktenClass
        Return _parent.FindAktenClass(sAkte)
    End Function

    Private Function GesamtsaldenAktualisieren() As Boolean
        Return True
    End Function

    Function GetBebuchteAkten() As List(Of String) Implements IAktoList.GetBebuchteAkten
        Dim iVonJahr As Integer = 0
        Dim iBisJahr As Integer = 9999
        Dim lvon As Long = 0
        Dim lBis As Long = 999999
        Dim lAktenListe As New List(Of String)

        ' Without an upper bound, the range stays at year 0 to 9999 and numbers 0 to 999999.
        ' Otherwise Val takes the leading digits of each bound and the last two characters give
        ' the year: von "00012323" yields 12323 and year 2023.
        If _parent.Filter.sAktenNr.bis IsNot Nothing OrElse _parent.Filter.sAktenNr.bis IsNot Nothing Then
            lBis = CInt(Val(_parent.Filter.sAktenNr.bis))
            iBisJahr = iBildeaktenjahrgang(CInt(_parent.Filter.sAktenNr.bis.Substring(_parent.Filter.sAktenNr.bis.Length - 2)))
            lvon = CInt(Val(_parent.Filter.sAktenNr.von))
            iVonJahr = iBildeaktenjahrgang(CInt(_parent.Filter.sAktenNr.von.Substring(_parent.Filter.sAktenNr.von.Length - 2)))
        End If
        Dim sSQL As String = "SELECT sAktennummer, dAktennummer FROM tblFibuTeil "
        ' Nothing for a Date is its default value, so the date window is applied only when a start
        ' date is set. Both ends are inclusive, and the end date is used as given.
        If _parent.Filter.dtDatum.von > Nothing Then
            sSQL &= " INNER JOIN tblFibuHaupt ON tblFibuHaupt_ID=tblFibuHaupt.id WHERE "
            sSQL &= " dtBuchungsdatum >= " & convert_datum(_parent.Filter.dtDatum.von)
            sSQL &= " AND dtBuchungsdatum <= " & convert_datum(_parent.Filter.dtDatum.bis) & " AND"
        Else
            sSQL &= " WHERE "
        End If
        ' Each bound is the year followed by the six-digit number, so the example lower bound
        ' becomes 2023012323. The upper bound gets .99 appended, which admits fractional values up
        ' to it.
        sSQL &= " dAktennummer >= " & iVonJahr.ToString & lvon.ToString("000000") & " AND dAktennummer <= " & iBisJahr.ToString & lBis.ToString("000000") & ".99"
        sSQL &= " GROUP BY sAktennummer, dAktennummer"

        ' Any exception ends the read silently; the list keeps what was added before the failure,
        ' and Ready still reports that count.
        Try
            Using dr1 = clsSql.Fill_Data(sSQL)
                If dr1.HasRows Then
                    While (dr1.Read)
                        lAktenListe.Add(dr1("sAktennummer").ToString)
                        RaiseEvent AddingAkte(dr1("sAktennummer").ToString)
                    End While
                End If
                dr1.Close()
            End Using
        Catch ex As Exception

        End Try

        RaiseEvent Ready(lAktenListe.Count)
        Return lAktenListe
    End Function

    ''' <summary>
    ''' Two-digit years pivot at 50: 23 becomes 2023 and 87 becomes 1987, while values of 100 or
    ''' more pass through unchanged.
    ''' </summary>
    Private Function iBildeaktenjahrgang(iJahrgang As Integer) As Integer
        If iJahrgang < 100 Then
            If iJahrgang < 50 Then
                iJahrgang += 2000
            Else
                iJahrgang += 1900
            End If
        End If
        Return iJahrgang
    End Function

    ''' <summary>
    ''' Takes day, month and year from fixed positions 0, 3 and 6 of the formatted date, so
    ''' toStringDatum must give a dd.MM.yyyy layout; 05.03.2024 becomes convert(DATETIME,
    ''' '2024-03-05', 102) for SQL Server.
    ''' </summary>
    Private Function convert_datum(dtDatum As Date) As String
        Dim sDatum As String = toStringDatum(dtDatum)
        convert_datum = "convert(DATETIME, '" & sDatum.Substring(6, 4) & "-" & sDatum.Substring(3, 2) & "-" & sDatum.Substring(0, 2) & "', 102)"

    End Function

    Function Save() As Integer Implements IAktoList.Save
        Throw New NotImplementedException
    End Function

    Function AktenkontoDateiName(ByRef sAktennummer As String) As String Implements IAktoList.AktenkontoDateiName
        Return String.Empty
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Clears the parent list on the first call only; the disposing flag is not consulted.
        If Not Me.disposedValue Then
            _parent.Clear()
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public ReadOnly Property ListItems As List(Of clsAktoListItem) Implements IAktoList.ListItems
        Get
            Return _parent.ListItems
        End Get
    End Property

    ''' <summary>
    ''' The body is empty, so the function returns 0 and leaves text and icon untouched.
    ''' </summary>
    Function CheckDataSource(ByRef text As String, ByRef icon As MessageBoxIcon) As Integer Implements IAktoList.CheckDataSource

    End Function

    Public Function SaveChanges(lstChanged As List(Of clsAktoListItem)) As Integer Implements IAktoList.SaveChanges
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
