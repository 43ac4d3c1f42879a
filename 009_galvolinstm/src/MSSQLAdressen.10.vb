' Reads address data from SQL Server: the address number behind an address GUID, the address
' history, the representatives linked to an address, and its bank connections. Most reads come in
' two forms that build the same SQL. One uses ADODB recordsets on m_adoconAdressen or
' m_adoconGOAdressen, the other uses ADO.NET readers from a DBManager. Address numbers enter the
' SQL through Val with invariant formatting, and GUIDs enter as quoted literals with doubled
' single quotes. When the pool and data paths differ, the GUID lookup retries against a second
' database and the representative query is widened to include it. Most methods catch errors and
' answer with a message box, Nothing, 0 or False, but the list form of the history read lets
' exceptions through.
Imports System.Globalization
Imports ADODB

Partial Friend Class MSSQLAdressen

    ''' <summary>
    ''' Returns the iAdressnummer of the first tblAdressen row whose GUIDAdresse equals sGUID. The
    ''' first query runs on the default database of m_adoconAdressen. If it finds nothing, the
    ''' recordset is reopened, with tblAdressen qualified by C_DATABASE when pool and data paths
    ''' differ and with the unchanged SQL otherwise. A miss on the second try throws, and the
    ''' method's own Catch turns that, like any SQL or connection error, into 0. Callers therefore
    ''' cannot tell "not found" from "failed".
    ''' </summary>
    Private Function AdresseNrZuGuiD(sGUID As String) As Integer
        Try
            Dim rstRecAdresse As ADODB.Recordset = New ADODB.Recordset

            rstRecAdresse.ActiveConnection = m_adoconAdressen
            rstRecAdresse.LockType = ADODB.LockTypeEnum.adLockOptimistic
            ' A client-side cursor makes RecordCount hold the real row count, which the If below
            ' relies on; a server-side forward-only cursor reports -1 instead.
            rstRecAdresse.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rstRecAdresse.CursorType = ADODB.CursorTypeEnum.adOpenKeyset

            ' The space after tblAdressen is what the later Replace searches for, so it must stay
            ' when the SQL is edited.
            Dim sSQL As String = "SELECT TOP 1 iAdressnummer FROM tblAdressen WHERE GUIDAdresse = '" & Replace(sGUID, "'", "''") & "'"

            rstRecAdresse.Open(sSQL)

            If rstRecAdresse.RecordCount > 0 Then
                Return CType(rstRecAdresse.Fields("iAdressnummer").Value, Integer)
            Else
                ' An ADODB recordset has to be closed before Open can be called on it again.
                rstRecAdresse.Close()

                ' ToUpper on both sides makes the comparison case-insensitive, so paths that
                ' differ only in letter case count as equal and no database prefix is added.
                If Not galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToUpper = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToUpper Then
                    'Abfrage auf richtige Datenbank wenn Pool und Dat nicht übereinstimmen
                    sSQL = sSQL.Replace("tblAdressen ", "" & C_DATABASE & ".dbo.tblAdressen ")
                End If
                rstRecAdresse.Open(sSQL)
                If rstRecAdresse.RecordCount > 0 Then
                    Return CType(rstRecAdresse.Fields("iAdressnummer").Value, Integer)
                Else
                    Throw New Exception("Adressnummer zur GUID " & sGUID & " konnte nicht ermittelt werden!")
                End If
            End If

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' ADO.NET form of AdresseNrZuGuiD, with the same two-step lookup and the same 0 for a miss or
    ''' an error. con is passed to GetDataReader so the Finally block can hand any connection it set
    ''' up to dbManager.CloseConnection. That block also runs after either Return, once the value
    ''' has been read.
    ''' </summary>
    Private Function AdresseNrZuGuiDADONET(dbManager As DBManager, sGUID As String) As Integer
        Dim con As System.Data.IDbConnection = Nothing
        Dim reader As System.Data.IDataReader = Nothing
        Try
            Dim sql As String = "SELECT TOP 1 iAdressnummer FROM tblAdressen WHERE GUIDAdresse = '" & Replace(sGUID, "'", "''") & "'"

            reader = dbManager.GetDataReader(sql, CommandType.Text, Nothing, con)
            If reader.Read Then
                Return reader("iAdressnummer")
            End If
            ' The first reader is closed before the second query is issued through the same
            ' dbManager.
            reader.Close()

            If Not galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToUpper = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToUpper Then
                'Abfrage auf richtige Datenbank wenn Pool und Dat nicht übereinstimmen
                sql = sql.Replace("tblAdressen ", "" & C_DATABASE & ".dbo.tblAdressen ")
            End If

            reader = dbManager.GetDataReader(sql, CommandType.Text, Nothing, con)
            If reader.Read Then
                Return reader("iAdressnummer")
            End If

            Throw New Exception("Adressnummer zur GUID " & sGUID & " konnte nicht ermittelt werden!")
        Catch ex As Exception
            Return 0
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If con IsNot Nothing Then
                dbManager.CloseConnection(con)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns one clsAdressHistorieDaten for each history row of the address, joined to
    ''' tblAdressen over GUIDAdresse. AdrAktDS is created against C_DATABASE on first use and kept
    ''' for later calls. An address with no history gives an empty list, not Nothing.
    ''' </summary>
    Friend Function GetAdressHistorieMSSQL(ByVal sAdressNummer As String) As List(Of clsAdressHistorieDaten)

        If (AdrAktDS Is Nothing) Then
            AdrAktDS = New AdrrelDS(C_DATABASE, "", False, True, True)
        End If

        ' The aliases give the umlaut and ß columns, and the address number, the names the loop
        ' reads. Val keeps only the leading number: "00042" and "42a" both become 42, and a
        ' non-numeric string becomes 0. No ORDER BY is given, so entries arrive in the order the
        ' server returns them.
        Dim sql As String = "SELECT tblAdressenHistorie.[sStraße] as sStrasse, tblAdressenHistorie.[sLänderkennzeichen] as sLKZ, tblAdressenHistorie.sPLZ, tblAdressenHistorie.sOrt, tblAdressenHistorie.sPostfachNummer as sPostfachNr, " &
            "tblAdressenHistorie.sPostfachPLZ, tblAdressenHistorie.sPostfachOrt, tblAdressenHistorie.sBemerkung, tblAdressenHistorie.[dtÄnderung] as dtDatum, tblAdressenHistorie.sDiktatzeichen,tblAdressen.iAdressNummer as sAdressnummer " &
            " FROM tblAdressen INNER JOIN tblAdressenHistorie ON tblAdressen.GUIDAdresse = tblAdressenHistorie.GUIDAdresse" &
            " WHERE tblAdressen.iAdressNummer = " & Val(sAdressNummer).ToString(CultureInfo.InvariantCulture)

        Dim results As New List(Of clsAdressHistorieDaten)

        Using reader = AdrAktDS.Fill_Data(sql)
            If reader.HasRows Then
                While reader.Read
                    Dim oData = New clsAdressHistorieDaten()
                    ' The other columns go through ToString, which turns a database NULL into an
                    ' empty string. The change date goes through CDate instead, so it must not be
                    ' NULL.
                    oData.dtDatum = CDate(reader("dtDatum"))
                    oData.sAdressnummer = reader("sAdressnummer").ToString
                    oData.sBemerkung = reader("sBemerkung").ToString
                    oData.sDiktatzeichen = reader("sDiktatzeichen").ToString
                    oData.sLKZ = reader("sLKZ").ToString
                    oData.sOrt = reader("sOrt").ToString
                    oData.sPLZ = reader("sPLZ").ToString
                    oData.sPostfachNr = reader("sPostfachNr").ToString
                    oData.sPostfachOrt = reader("sPostfachOrt").ToString
                    oData.sPostfachPLZ = reader("sPostfachPLZ").ToString
                    oData.sStrasse = reader("sStrasse").ToString
                    results.Add(oData)
                End While
            End If

        End Using
        Return results
    End Function

    ''' <summary>
    ''' ADODB form of the history read. It opens the caller's recordset with the same SQL on
    ''' m_adoconAdressen and returns that same object, so the caller owns it and closes it. Any
    ''' error shows the message and stack trace and returns Nothing.
    ''' </summary>
    Public Function GetAdressHistorieMSSQL(ByVal sAdressNummer As String, adorsZiel As ADODB.Recordset) As Recordset
        Try

            Dim sql As String = "SELECT tblAdressenHistorie.[sStraße] as sStrasse, tblAdressenHistorie.[sLänderkennzeichen] as sLKZ, tblAdressenHistorie.sPLZ, tblAdressenHistorie.sOrt, tblAdressenHistorie.sPostfachNummer as sPostfachNr, " &
            "tblAdressenHistorie.sPostfachPLZ, tblAdressenHistorie.sPostfachOrt, tblAdressenHistorie.sBemerkung, tblAdressenHistorie.[dtÄnderung] as dtDatum, tblAdressenHistorie.sDiktatzeichen,tblAdressen.iAdressNummer as sAdressnummer " &
            " FROM tblAdressen INNER JOIN tblAdressenHistorie ON tblAdressen.GUIDAdresse = tblAdressenHistorie.GUIDAdresse" &
            " WHERE tblAdressen.iAdressNummer = " & Val(sAdressNummer).ToString(CultureInfo.InvariantCulture)

            adorsZiel.ActiveConnection = m_adoconAdressen
            adorsZiel.LockType = ADODB.LockTypeEnum.adLockOptimistic
            adorsZiel.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            adorsZiel.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
            adorsZiel.Open(sql)

            Return adorsZiel


        Catch e1 As Exception
            MsgBox(e1.Message.ToString & vbNewLine & e1.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.GetAdressHistorieMSSQL")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the history row or rows with the newest change date for the address. The subquery
    ''' takes MAX(dtÄnderung) over that address's history, and the outer query keeps rows whose date
    ''' is in that one-value set. Two entries with the same newest timestamp are both returned.
    ''' Unlike GetAdressHistorieMSSQL, errors give Nothing without a message box.
    ''' </summary>
    Public Function GetLastHistorieEntryMSSQL(ByVal sAdressNummer As String, adorsZiel As ADODB.Recordset) As Recordset
        Try

            ' The address number goes in twice, for the outer filter and inside the subquery, and
            ' both times through the same Val conversion, so both name the same address.
            Dim sql As String = "Select tblAdressenHistorie.[sStraße] As sStrasse, tblAdressenHistorie.[sLänderkennzeichen] As sLKZ, tblAdressenHistorie.sPLZ, tblAdressenHistorie.sOrt, " &
                "tblAdressenHistorie.sPostfachNummer As sPostfachNr, tblAdressenHistorie.sPostfachPLZ, tblAdressenHistorie.sPostfachOrt, tblAdressenHistorie.sBemerkung, " &
                "tblAdressenHistorie.[dtÄnderung] As dtDatum, tblAdressenHistorie.sDiktatzeichen, tblAdressen.iAdressNummer as sAdressnummer " &
            " From tblAdressen INNER Join tblAdressenHistorie On tblAdressen.GUIDAdresse = tblAdressenHistorie.GUIDAdresse Where tblAdressen.iAdressNummer = " & Val(sAdressNummer).ToString(CultureInfo.InvariantCulture) &
                " And tblAdressenHistorie.[dtÄnderung] in ( select max([dtÄnderung]) As Date From tblAdressenHistorie INNER Join tblAdressen On tblAdressenHistorie.GUIDAdresse = tblAdressen.GUIDAdresse" &
                " Where tblAdressen.iAdressNummer = " & Val(sAdressNummer).ToString(CultureInfo.InvariantCulture) & ")"


            adorsZiel.ActiveConnection = m_adoconAdressen
            adorsZiel.LockType = ADODB.LockTypeEnum.adLockOptimistic
            adorsZiel.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            adorsZiel.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
            adorsZiel.Open(sql)

            Return adorsZiel


        Catch e1 As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' ADO.NET form of the history read; it returns the DataTable that dbManager.GetDataTable
    ''' builds from the same SQL, and Nothing after an error message.
    ''' </summary>
    Public Function GetAdressHistorieMSSQLADONET(dbManager As DBManager, ByVal sAdressNummer As String, zielTabelle As System.Data.DataTable) As System.Data.DataTable
        Try

            Dim sql As String = "SELECT tblAdressenHistorie.[sStraße] as sStrasse, tblAdressenHistorie.[sLänderkennzeichen] as sLKZ, tblAdressenHistorie.sPLZ, tblAdressenHistorie.sOrt, tblAdressenHistorie.sPostfachNummer as sPostfachNr, " &
            "tblAdressenHistorie.sPostfachPLZ, tblAdressenHistorie.sPostfachOrt, tblAdressenHistorie.sBemerkung, tblAdressenHistorie.[dtÄnderung] as dtDatum, tblAdressenHistorie.sDiktatzeichen,tblAdressen.iAdressNummer as sAdressnummer " &
            " FROM tblAdressen INNER JOIN tblAdressenHistorie ON tblAdressen.GUIDAdresse = tblAdressenHistorie.GUIDAdresse" &
            " WHERE tblAdressen.iAdressNummer = " & Val(sAdressNummer).ToString(CultureInfo.InvariantCulture)

            Return dbManager.GetDataTable(sql, CommandType.Text, Nothing)

        Catch e1 As Exception
            MsgBox(e1.Message.ToString & vbNewLine & e1.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.GetAdressHistorieMSSQL")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Kürzt den angegebenen Text auf die angegebene Zeichenzahl
    ''' </summary>
    ''' <param name="sText">Der zu kürzende Text</param>
    ''' <param name="iMaxLength">Die Höchstlänge des Textes</param>
    ''' <returns>Der gekürzte Text</returns>
    ''' <remarks>Wird für komplette Textfelder aus den Adressstammdaten verwendet</remarks>
    Private Function GetRestrictedText(ByVal sText As String, ByVal iMaxLength As Integer) As String
        ' Nothing becomes an empty string, so a string always comes back. For example,
        ' "Hauptstrasse" with iMaxLength 5 becomes "Haupt", and shorter text is returned
        ' unchanged. A negative iMaxLength makes Substring throw.
        If sText Is Nothing Then
            sText = String.Empty
        ElseIf sText.Length > iMaxLength Then
            sText = sText.Substring(0, iMaxLength)
        End If
        Return sText
    End Function

    ''' <summary>
    ''' Keeps only the leading run of spaces and digits, then trims it. For example, " 12 34/5a" is
    ''' cut at "/" and returned as "12 34", and "A123" gives an empty string.
    ''' </summary>
    Private Shared Function MahnbescheidsKennziffernSauebern(ByVal sText As String) As String
        For i As Integer = 0 To sText.Length - 1
            sText.Substring(i, 1)

            If Not " 0123456789".Contains(sText.Substring(i, 1)) Then
                ' The For bound was fixed from the original length, so the loop must stop here;
                ' the next Substring would otherwise run past the shortened text.
                sText = sText.Substring(0, i)
                Exit For
            End If
        Next
        MahnbescheidsKennziffernSauebern = sText.Trim
    End Function

    ''' <summary>
    ''' Lesen der Vertreter der jeweiligen Adresse und verdichten in eine Datensatzeigenschaft. 
    ''' </summary>
    ''' <param name="clsAdresse">Eigenschaften der Adresse</param>
    ''' <param name="sGUIDAdresse">GUID Referenz zur Adresse</param>
    Private Sub VertreterEinlesen(ByVal clsAdresse As Adresse, sGUIDAdresse As String, lbVertreterAlleLesen As Boolean)
        ' Builds a comma list of the address numbers of all representatives linked to
        ' sGUIDAdresse, ordered by iIDVertreter, and adds it to clsAdresse.Ver. With
        ' lbVertreterAlleLesen set, every link is loaded once into the cached
        ' m_rstadoVertreterAdressen and each call filters a clone of it. Otherwise one query per
        ' address runs. Errors are shown in a message box.
        Dim rstadoVertreterAdressen As ADODB.Recordset = New ADODB.Recordset
        Dim sVertreterAdressnummern As String = String.Empty

        Try
            ' The join goes over GUIDAdresseVertreter, so iAdressNummer is the representative's
            ' own number. GUIDAdresse stays the represented address and is what the filter uses.
            Dim sSQL As String = "SELECT tblAdressenVertreter.GUIDAdresse,tblAdressen.iAdressNummer,tblAdressenVertreter.iIDVertreter " &
                "FROM tblAdressen INNER JOIN tblAdressenVertreter ON tblAdressen.GUIDAdresse = tblAdressenVertreter.GUIDAdresseVertreter"

            If lbVertreterAlleLesen Then
                ' State 1 is adStateOpen, so the full link list is queried only while the cache is
                ' not open, and later calls reuse it.
                If Not m_rstadoVertreterAdressen.State = 1 Then
                    m_rstadoVertreterAdressen = New ADODB.RecordsetClass
                    m_rstadoVertreterAdressen.ActiveConnection = m_adoconAdressen
                    m_rstadoVertreterAdressen.LockType = ADODB.LockTypeEnum.adLockReadOnly
                    m_rstadoVertreterAdressen.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    m_rstadoVertreterAdressen.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                    m_rstadoVertreterAdressen.Open(sSQL)
                End If
                ' The clone shares the cached rows but has its own Filter, Sort and position, so
                ' the cache stays unfiltered for the next address. Sort by iIDVertreter takes the
                ' place of the ORDER BY used in the other branch.
                rstadoVertreterAdressen = m_rstadoVertreterAdressen.Clone((ADODB.LockTypeEnum.adLockUnspecified))
                rstadoVertreterAdressen.Filter = "GUIDAdresse = '" & sGUIDAdresse & "'"
                rstadoVertreterAdressen.Sort = "iIDVertreter"
            Else
                sSQL &= " WHERE tblAdressenVertreter.GUIDAdresse = '" & Replace(sGUIDAdresse, "'", "''") & "'" &
                    " ORDER BY iIDVertreter"
                rstadoVertreterAdressen.ActiveConnection = m_adoconAdressen
                rstadoVertreterAdressen.LockType = ADODB.LockTypeEnum.adLockReadOnly
                rstadoVertreterAdressen.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rstadoVertreterAdressen.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                rstadoVertreterAdressen.Open(sSQL)
            End If

            Do While Not rstadoVertreterAdressen.EOF
                If sVertreterAdressnummern.Length > 0 Then
                    sVertreterAdressnummern &= ","
                End If
                sVertreterAdressnummern &= rstadoVertreterAdressen.Fields("iAdressNummer").Value.ToString
                rstadoVertreterAdressen.MoveNext()
            Loop
            ' Closing a clone leaves the recordset it came from open, so the cache survives.
            rstadoVertreterAdressen.Close()

            ' The list is appended to the existing Ver text with no separator added. For example,
            ' links with iIDVertreter 1 and 2 pointing to addresses 501 and 733 turn an empty Ver
            ' into "501,733". With no links, a non-empty Ver is cleared.
            If sVertreterAdressnummern.Length > 0 Then
                clsAdresse.Ver += sVertreterAdressnummern
            ElseIf clsAdresse.Ver.Length > 0 Then
                clsAdresse.Ver = String.Empty
            End If

        Catch e1 As Exception
            MsgBox(e1.Message.ToString & vbNewLine & e1.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.VertreterEinlesen")
        End Try
    End Sub

    ''' <summary>
    ''' ADO.NET form of VertreterEinlesen without the cache. It runs one query per address,
    ''' optionally joined by UNION with the second database, and updates Address.Ver the same way.
    ''' </summary>
    Private Sub VertreterEinlesenADONET(dbManager As DBManager, Address As Adresse, GUIDAddress As String)

        Dim con As System.Data.IDbConnection = Nothing
        Dim reader As System.Data.IDataReader = Nothing

        Dim sql As String = "SELECT tblAdressen.iAdressNummer, iIDVertreter " &
            "FROM tblAdressen INNER JOIN tblAdressenVertreter " &
            "ON tblAdressen.GUIDAdresse = tblAdressenVertreter.GUIDAdresseVertreter " &
            "WHERE tblAdressenVertreter.GUIDAdresse = '" & Replace(GUIDAddress, "'", "''") & "' "

        ' The trailing space of sql keeps it apart from the "UNION " or "ORDER BY" text appended
        ' next.
        Dim sqlWithUnion As String = sql
        ' Only when pool and data paths differ, ignoring case, is the same query against SELVOLIO
        ' added. That literal must match C_DATABASE. Only the FROM table is prefixed, so the join
        ' still uses the current database's tblAdressenVertreter. UNION drops rows identical in
        ' both results, so a link found twice is listed once.
        If Not galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.Equals(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, StringComparison.OrdinalIgnoreCase) Then
            'Abfrage auf richtige Datenbank wenn Pool und Dat nicht übereinstimmen
            sqlWithUnion &= "UNION " & sql.Replace("FROM tblAdressen", "FROM SELVOLIO.dbo.tblAdressen") & " "
        End If
        ' A single ORDER BY after the UNION sorts the combined rows, so numbers from both
        ' databases are merged by iIDVertreter. This is also why iIDVertreter is selected.
        sqlWithUnion &= "ORDER BY iIDVertreter ASC"

        Try
            reader = dbManager.GetDataReader(sqlWithUnion, CommandType.Text, Nothing, con)
            Dim sVertreterAdressnummern As String = String.Empty
            Do While reader.Read
                If sVertreterAdressnummern.Length > 0 Then
                    sVertreterAdressnummern &= ","
                End If
                sVertreterAdressnummern &= reader("iAdressNummer").ToString
            Loop
            If sVertreterAdressnummern.Length > 0 Then
                Address.Ver += sVertreterAdressnummern
            ElseIf Address.Ver.Length > 0 Then
                Address.Ver = String.Empty
            End If
        Catch ex As Exception
            MsgBox(ex.Message & Environment.NewLine & ex.StackTrace, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.VertreterEinlesen")
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If con IsNot Nothing Then
                dbManager.CloseConnection(con)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Auslesen der Bankverbindungen der angegebenen Adressachse
    ''' </summary>
    ''' <param name="colbank">Zielcollection der Bankverbindungen</param>
    ''' <param name="sadressnummer">Angegebene Adressnummer</param>
    Public Function leseBankverbindungenMSSQL(ByRef colbank As colBankverbindung, ByVal sadressnummer As String) As Boolean
        ' Adds each bank connection of the address to colbank in iIDBankverbindung order and
        ' returns True. Numbers with Val above 89000 and below 200000 use m_adoconGOAdressen on
        ' C_DATABASE; for example, 150000 goes there, while 89000 and 200000 stay local on
        ' DBGetName. Either connection is opened first if it is Nothing or closed. On error a
        ' message box appears and the function yields False, and rows already added stay in
        ' colbank.
        Try
            Dim rs As ADODB.Recordset = New ADODB.Recordset
            Dim rsf As ADODB.Fields
            Dim cbank As clsBankverbindung

            'Entscheiden, ob lokale oder GO-Connection für die Daten
            If Val(sadressnummer) > 89000 And Val(sadressnummer) < 200000 Then
                If m_adoconGOAdressen Is Nothing OrElse Not m_adoconGOAdressen.State = 1 Then
                    DBOpen(m_adoconGOAdressen, C_DATABASE)
                End If
                rs.ActiveConnection = m_adoconGOAdressen
            Else
                If m_adoconAdressen Is Nothing OrElse Not m_adoconAdressen.State = 1 Then
                    DBOpen(m_adoconAdressen, DBGetName)
                End If
                rs.ActiveConnection = m_adoconAdressen
            End If

            rs.LockType = ADODB.LockTypeEnum.adLockReadOnly
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
            ' The join maps the address number to the GUID that the bank rows are keyed by; a
            ' non-numeric number becomes 0 through Val.
            rs.Open("SELECT tblAdressenBankverbindungen.* FROM tblAdressenBankverbindungen inner join tbladressen on tbladressen.guidadresse=tblAdressenbankverbindungen.guidadresse WHERE iadressnummer=" & Val(sadressnummer).ToString(CultureInfo.InvariantCulture) & " ORDER BY iIDBankverbindung")

            Do While Not rs.EOF
                rsf = rs.Fields
                cbank = New clsBankverbindung
                ' DirectCast needs a boxed Boolean, whereas the CBool below also converts numbers
                ' and strings. A NULL in either column sends control to the Catch.
                cbank.bStandardwert = DirectCast(rsf("bstandardbankverbindung").Value, Boolean)
                cbank.sBankleitzahl = rsf("sBLZ").Value.ToString.Trim
                cbank.sBankname = rsf("sGeldinstitut").Value.ToString.Trim
                cbank.sBankOrt = rsf("sGeldinstitutOrt").Value.ToString.Trim
                cbank.sBIC = rsf("sBIC").Value.ToString.Trim
                cbank.sIBAN = rsf("sIBAN").Value.ToString.Trim
                cbank.sKontoinhaber = rsf("sKontoInhaber").Value.ToString.Trim
                cbank.sKontonummer = rsf("sKontoNummer").Value.ToString.Trim
                cbank.sBemerkung = rsf("sBemerkung").Value.ToString.Trim
                cbank.sMandatsRefNr = rsf("sMandatsRefNr").Value.ToString.Trim
                cbank.sMandatsDatum = rsf("sMandatsDatum").Value.ToString.Trim
                cbank.bFirmenlastschrift = CBool(rsf("bFirmenlastschrift").Value)
                colbank.Add(cbank)
                rsf = Nothing
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
            Return True

        Catch e1 As Exception
            MsgBox(e1.Message.ToString & vbNewLine & e1.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.lesebankverbindungMSSQL")
        End Try
    End Function


    ''' <summary>
    ''' Same reading as leseBankverbindungenMSSQLADONET with the same number ranges, but the
    ''' DBManager is taken from dbManagerList after DBFillList for the chosen database. It is stored
    ''' in the dbManager member, so it stays selected after the call. Errors show a message box and
    ''' yield False, and rows already added stay in colbank.
    ''' </summary>
    Public Function leseBankverbindungenMSSQLADONETOlga(ByRef colbank As colBankverbindung, ByVal sadressnummer As String) As Boolean
        Dim con As System.Data.IDbConnection = Nothing
        Dim reader As System.Data.IDataReader = Nothing

        Try
            If Val(sadressnummer) > 89000 And Val(sadressnummer) < 200000 Then
                DBFillList(C_DATABASE)
                dbManager = dbManagerList(C_DATABASE)
            Else
                DBFillList(DBGetName)
                dbManager = dbManagerList(DBGetName)
            End If

            reader = dbManager.GetDataReader("SELECT tblAdressenBankverbindungen.* FROM tblAdressenBankverbindungen inner join tbladressen on tbladressen.guidadresse=tblAdressenbankverbindungen.guidadresse WHERE iadressnummer=" & Val(sadressnummer).ToString(CultureInfo.InvariantCulture) & " ORDER BY iIDBankverbindung", CommandType.Text, Nothing, con)

            Dim cbank As clsBankverbindung
            Do While reader.Read
                cbank = New clsBankverbindung
                cbank.bStandardwert = DirectCast(reader("bstandardbankverbindung"), Boolean)
                cbank.sBankleitzahl = reader("sBLZ").ToString.Trim
                cbank.sBankname = reader("sGeldinstitut").ToString.Trim
                cbank.sBankOrt = reader("sGeldinstitutOrt").ToString.Trim
                cbank.sBIC = reader("sBIC").ToString.Trim
                cbank.sIBAN = reader("sIBAN").ToString.Trim
                cbank.sKontoinhaber = reader("sKontoInhaber").ToString.Trim
                cbank.sKontonummer = reader("sKontoNummer").ToString.Trim
                cbank.sBemerkung = reader("sBemerkung").ToString.Trim
                cbank.sMandatsRefNr = reader("sMandatsRefNr").ToString.Trim
                cbank.sMandatsDatum = reader("sMandatsDatum").ToString.Trim
                cbank.bFirmenlastschrift = CBool(reader("bFirmenlastschrift"))
                colbank.Add(cbank)
            Loop

            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.lesebankverbindungMSSQLADONET")
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If con IsNot Nothing Then
                dbManager.CloseConnection(con)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Auslesen der Bankverbindungen der angegebenen Adressachse über ADO.NET
    ''' </summary>
    ''' <param name="colbank">Zielcollection der Bankverbindungen</param>
    ''' <param name="sadressnummer">Angegebene Adressnummer</param>
    Public Function leseBankverbindungenMSSQLADONET(ByRef colbank As colBankverbindung, ByVal sadressnummer As String) As Boolean
        ' ADO.NET form of leseBankverbindungenMSSQL with the same ranges and column mapping.
        ' DBOpen is called on the matching ADODB connection every time, without the open-state
        ' check of the ADODB form, before the manager for that database is stored in the dbManager
        ' member. The Finally block closes the reader and connection on success and on error.
        Dim con As System.Data.IDbConnection = Nothing
        Dim reader As System.Data.IDataReader = Nothing

        Try
            'Entscheiden, ob lokale oder GO-Connection für die Daten
            If Val(sadressnummer) > 89000 And Val(sadressnummer) < 200000 Then
                DBOpen(m_adoconGOAdressen, C_DATABASE)
                dbManager = dbManagerList(C_DATABASE)
            Else
                DBOpen(m_adoconAdressen, DBGetName)
                dbManager = dbManagerList(DBGetName)
            End If

            reader = dbManager.GetDataReader("SELECT tblAdressenBankverbindungen.* FROM tblAdressenBankverbindungen inner join tbladressen on tbladressen.guidadresse=tblAdressenbankverbindungen.guidadresse WHERE iadressnummer=" & Val(sadressnummer).ToString(CultureInfo.InvariantCulture) & " ORDER BY iIDBankverbindung", CommandType.Text, Nothing, con)

            Dim cbank As clsBankverbindung
            Do While reader.Read
                cbank = New clsBankverbindung
                cbank.bStandardwert = DirectCast(reader("bstandardbankverbindung"), Boolean)
                cbank.sBankleitzahl = reader("sBLZ").ToString.Trim
                cbank.sBankname = reader("sGeldinstitut").ToString.Trim
                cbank.sBankOrt = reader("sGeldinstitutOrt").ToString.Trim
                cbank.sBIC = reader("sBIC").ToString.Trim
                cbank.sIBAN = reader("sIBAN").ToString.Trim
                cbank.sKontoinhaber = reader("sKontoInhaber").ToString.Trim
                cbank.sKontonummer = reader("sKontoNummer").ToString.Trim
                cbank.sBemerkung = reader("sBemerkung").ToString.Trim
                cbank.sMandatsRefNr = reader("sMandatsRefNr").ToString.Trim
                cbank.sMandatsDatum = reader("sMandatsDatum").ToString.Trim
                cbank.bFirmenlastschrift = CBool(reader("bFirmenlastschrift"))
                colbank.Add(cbank)
            Loop

            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.lesebankverbindungMSSQLADONET")
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If con IsNot Nothing Then
                dbManager.CloseConnection(con)
            End If
        End Try
    End Function


End Class
