' Reads and writes recurring payment templates through one interface, with two storage backends.
' cWiederzahlung picks the SQL backend or the per-directory Access file backend in its
' constructor. It then forwards every call to that backend. Both backends sort on read and, on
' write, walk the list and act on each item's bNeu and bGeaendert flags. Only the file backend
' also deletes rows flagged bGeloescht and can create its database.
Imports talrevik.central.routines.ramain

Public Class cWiederzahlung
Implements iWiederkehrendeZahlungen

    ''' <summary>
    ''' The choice is made once here. Without an argument the file backend is used.
    ''' </summary>
    Public Sub New(Optional bSql As Boolean = False)
        If bSql Then
            Wiederzahlung = New WiederkehrendeZahlungenSql
        Else
            Wiederzahlung = New WiederkehrendeZahlungenFile
        End If
    End Sub

    Private Wiederzahlung As iWiederkehrendeZahlungen

    Public Function AnlegenWZahlungFile(aFilePath As String) As Boolean Implements iWiederkehrendeZahlungen.AnlegenWZahlungFile
        Return Wiederzahlung.AnlegenWZahlungFile(aFilePath)
    End Function

    Public Function lesewiederzahlung(aFilepath As String) As List(Of clsWiederZahlung) Implements iWiederkehrendeZahlungen.lesewiederzahlung
        Return Wiederzahlung.lesewiederzahlung(aFilepath)
    End Function

    Public Function SchreibeWiederzahlung(aFilepath As String, lstWiederZahlung As List(Of clsWiederZahlung)) As Boolean Implements iWiederkehrendeZahlungen.SchreibeWiederzahlung
        Return Wiederzahlung.SchreibeWiederzahlung(aFilepath, lstWiederZahlung)
    End Function
End Class

Public Class WiederkehrendeZahlungenSql

    Implements iWiederkehrendeZahlungen

    ''' <summary>
    ''' Doubles apostrophes so that values fit inside SQL string literals; for example O'Brien
    ''' becomes O''Brien. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal sWert As String) As String
        If sWert Is Nothing Then Return String.Empty
        Return sWert.Replace("'", "''")
    End Function

    Private Function lesewiederzahlung(aFilepath As String) As List(Of clsWiederZahlung) Implements iWiederkehrendeZahlungen.lesewiederzahlung
        Dim lstWiederzahlung As New List(Of clsWiederZahlung)

        Dim FunktionenAccess As New clsFunktionenAccess_SQL
        ' The connection is switched only when the given path differs from the workstation data
        ' path, ignoring case.
        If aFilepath.ToLower <> galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower() Then
            FunktionenAccess.ChangeConnection = galvolin.common.ramain.RARuntime.Instance.RAStripPath(aFilepath)
        End If
        ' The default orders by the last two characters of the trimmed name, with a space in
        ' front. A one-character name "7" becomes " 7" and so sorts before "12". If the SortWieder
        ' profile entry is true, which is also its default, the plain name is used.
        Dim sSortiert As String = "right(' ' + trim(tblFibuWiederzahlung.sBezeichnung),2)"
        If galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean("Allgemein", "SortWieder", True, galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath & "\benutzer\32fibu.ini") = True Then
            sSortiert = "tblFibuWiederzahlung.sBezeichnung"
        End If
        Dim strSelect As String = "select * from tblFibuWiederzahlung order by " & sSortiert

        Using reader As System.Data.Common.DbDataReader = FunktionenAccess.Fill_Data(strSelect)
            With reader
                If .HasRows Then
                    Do While .Read
                        ' The constructor arguments are amount, name, booking text, VAT rate,
                        ' account and sSB, in that order. CDec converts the amount column.
                        lstWiederzahlung.Add(New clsWiederZahlung(CDec(reader.Item("cBetrag")), reader.Item("sBezeichnung").ToString, reader.Item("sBuchungstext").ToString, reader.Item("sMwsatz").ToString, reader.Item("ssachkonto").ToString, reader("sSB").ToString))
                    Loop
                End If
            End With
        End Using
        Return lstWiederzahlung

    End Function

    Private Function SchreibeWiederzahlung(aFilepath As String, lstWiederZahlung As List(Of clsWiederZahlung)) As Boolean Implements iWiederkehrendeZahlungen.SchreibeWiederzahlung
        Dim strUpdate As String = String.Empty
        Dim FunktionenAccess As New clsFunktionenAccess_SQL
        If aFilepath.ToLower <> galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower() Then
            FunktionenAccess.ChangeConnection = galvolin.common.ramain.RARuntime.Instance.RAStripPath(aFilepath)
        End If
        For Each Wieder As clsWiederZahlung In lstWiederZahlung
            ' Rows are matched by sBezeichnung, so the name acts as the key. Items that are both
            ' new and changed go only to the insert below.
            If Wieder.bGeaendert And Not Wieder.bNeu Then
                strUpdate = "Update tblFibuWiederzahlung set "
                ' The comma is replaced so that a German-formatted decimal becomes a SQL number;
                ' 12,50 becomes 12.50.
                strUpdate = strUpdate & "cBetrag=" & Wieder.cBetrag.ToString.Replace(",", ".")
                strUpdate = strUpdate & ",sBuchungstext='" & SqlText(Wieder.sBuchungstext) & "'"
                strUpdate = strUpdate & ",sSB='" & SqlText(Wieder.sSB) & "'"
                strUpdate = strUpdate & ",sSachkonto='" & SqlText(Wieder.sSachkonto) & "'"
                strUpdate = strUpdate & ",sMwSatz='" & SqlText(Wieder.sMwStSatz) & "'"
                strUpdate = strUpdate & " where sBezeichnung='" & SqlText(Wieder.sBezeichnung) & "'"
                FunktionenAccess.Update_Data(strUpdate)
            End If
            If Wieder.bNeu Then
                strUpdate = "Insert into tblFibuWiederzahlung (sBezeichnung,cBetrag,sBuchungstext,sSB,sSachkonto,sMwSatz) values('"
                strUpdate = strUpdate & SqlText(Wieder.sBezeichnung) & "'," & Wieder.cBetrag.ToString.Replace(",", ".") & ",'" & SqlText(Wieder.sBuchungstext) & "','"
                strUpdate = strUpdate & SqlText(Wieder.sSB) & "','"
                strUpdate = strUpdate & SqlText(Wieder.sSachkonto) & "','"
                strUpdate = strUpdate & SqlText(Wieder.sMwStSatz) & "')"
                FunktionenAccess.Insert_Data(strUpdate, True)
            End If
        Next
    End Function

    Public Function AnlegenWZahlungFile(aFilePath As String) As Boolean Implements iWiederkehrendeZahlungen.AnlegenWZahlungFile

    End Function

End Class

Public Class WiederkehrendeZahlungenFile

    Implements iWiederkehrendeZahlungen

    Private Shared Function SqlText(ByVal sWert As String) As String
        If sWert Is Nothing Then Return String.Empty
        Return sWert.Replace("'", "''")
    End Function

    Private Function lesewiederzahlung(aFilepath As String) As List(Of clsWiederZahlung) Implements iWiederkehrendeZahlungen.lesewiederzahlung
        Dim lstWiederzahlung As New List(Of clsWiederZahlung)

        ' Each data directory has its own database under steuer\wzahlung.mdb.
        Dim FunktionenAccess As New clsFunktionenAccess_SQL(aFilepath & "\steuer\wzahlung.mdb", "", False)
        ' Same sort rule as the SQL backend. sBezeichnung is created with a width of 2, so the
        ' two-character suffix normally covers the whole name.
        Dim sSortiert As String = "right(' ' + trim(tblWiederzahlung.sBezeichnung),2)"
        If galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean("Allgemein", "SortWieder", True, galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath & "\benutzer\32fibu.ini") = True Then
            sSortiert = "tblWiederzahlung.sBezeichnung"
        End If
        Dim strSelect As String = "select * from tblWiederzahlung order by " & sSortiert

        Using reader As System.Data.Common.DbDataReader = FunktionenAccess.Fill_Data(strSelect)
            With reader
                If .HasRows Then
                    Do While .Read
                        lstWiederzahlung.Add(New clsWiederZahlung(CDec(reader.Item("cBetrag")), reader.Item("sBezeichnung").ToString, reader.Item("sBuchungstext").ToString, reader.Item("sMwsatz").ToString, reader.Item("ssachkonto").ToString, reader("sSB").ToString))
                    Loop
                End If
            End With

        End Using
        Return lstWiederzahlung

    End Function

    Private Function SchreibeWiederzahlung(aFilepath As String, lstWiederZahlung As List(Of clsWiederZahlung)) As Boolean Implements iWiederkehrendeZahlungen.SchreibeWiederzahlung
        Dim strUpdate As String = String.Empty
        Dim FunktionenAccess As New clsFunktionenAccess_SQL(aFilepath & "\steuer\wzahlung.mdb", "", False)

        For Each Wieder As clsWiederZahlung In lstWiederZahlung
            ' Deleted items are removed by name and skip the update and insert branches.
            If Wieder.bGeloescht Then
                FunktionenAccess.Update_Data(String.Format("DELETE FROM tblWiederzahlung WHERE sBezeichnung='{0}'", SqlText(Wieder.sBezeichnung)))
            Else
                If Wieder.bGeaendert And Not Wieder.bNeu Then
                    strUpdate = "Update tblWiederzahlung set "
                    strUpdate = strUpdate & "cBetrag=" & Wieder.cBetrag.ToString.Replace(",", ".")
                    strUpdate = strUpdate & ",sBuchungstext='" & SqlText(Wieder.sBuchungstext) & "'"
                    strUpdate = strUpdate & ",sSB='" & SqlText(Wieder.sSB) & "'"
                    strUpdate = strUpdate & ",sSachkonto='" & SqlText(Wieder.sSachkonto) & "'"
                    strUpdate = strUpdate & ",sMwSatz='" & SqlText(Wieder.sMwStSatz) & "'"
                    ' Updates always blank sBewirtung and sSachkontoPrivat, because
                    ' clsWiederZahlung has no values for these columns.
                    strUpdate = strUpdate & ",sBewirtung=''"
                    strUpdate = strUpdate & ",sSachkontoPrivat='' where sBezeichnung='" & SqlText(Wieder.sBezeichnung) & "'"
                    FunktionenAccess.Update_Data(strUpdate)
                End If
                If Wieder.bNeu Then
                    strUpdate = "Insert into tblWiederzahlung (sBezeichnung,cBetrag,sBuchungstext,sSB,sSachkonto,sMwSatz,sBewirtung,sSachkontoPrivat) values('"
                    strUpdate = strUpdate & SqlText(Wieder.sBezeichnung) & "'," & Wieder.cBetrag.ToString.Replace(",", ".") & ",'" & SqlText(Wieder.sBuchungstext) & "','"
                    strUpdate = strUpdate & SqlText(Wieder.sSB) & "','"
                    strUpdate = strUpdate & SqlText(Wieder.sSachkonto) & "','"
                    ' The last two values are empty strings for sBewirtung and sSachkontoPrivat,
                    ' so new rows match what updates write.
                    strUpdate = strUpdate & SqlText(Wieder.sMwStSatz) & "','','')"
                    FunktionenAccess.Insert_Data(strUpdate, True)
                End If
            End If
        Next
    End Function

    Private Function AnlegenWZahlungFile(aFilePath As String) As Boolean Implements iWiederkehrendeZahlungen.AnlegenWZahlungFile

        ' An existing file is left alone and counts as success, so repeated calls change nothing.
        If System.IO.File.Exists(aFilePath & "\steuer\wzahlung.mdb") Then AnlegenWZahlungFile = True : Exit Function

        Dim FunktionenAccess As New clsFunktionenMDB
        ' The table is created only if the database was created, and the fields only if the table
        ' was. The field sizes match the widths the reader expects: 2 characters for the name and
        ' sSB, 4 for the account and 6 for the VAT rate.
        If FunktionenAccess.NeueDatenbank(aFilePath & "\steuer\wzahlung.mdb", "") = True Then
            If FunktionenAccess.TabelleErstellen("tblWiederzahlung") = True Then

                ''''''''''''''''''''''''''''''''''''
                'tblWiederzahlung

                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sBezeichnung", clsFunktionenMDB.eDatentypen.adText, 2, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "cBetrag", clsFunktionenMDB.eDatentypen.adCurrency, 0, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sBuchungstext", clsFunktionenMDB.eDatentypen.adText, 64, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sSB", clsFunktionenMDB.eDatentypen.adText, 2, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sSachkonto", clsFunktionenMDB.eDatentypen.adText, 4, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sMWSatz", clsFunktionenMDB.eDatentypen.adText, 6, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sBewirtung", clsFunktionenMDB.eDatentypen.adText, 1, False)
                FunktionenAccess.FieldErstellen("tblWiederzahlung", "sSachkontoPrivat", clsFunktionenMDB.eDatentypen.adText, 4, False)

            End If
        End If

        ' The result of the creation calls is not passed on; True is returned at the end.
        Return True
    End Function

End Class
