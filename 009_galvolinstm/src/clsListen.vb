' Builds address lists in a global temporary SQL Server table and hands them to callers as a
' disconnected ADODB recordset, a collection of address objects, or one address. CreateReport
' drops any leftover table, fills a new one with SELECT INTO from the View's select clause and the
' Filter's where clause, and can add a union with the main pool's court addresses through
' ToQueryGO. FillAggregateColumns then adds file counts and representative, contact and bank data.
' All SQL goes through ExecuteCommand, which puts in the table name and runs on the one cached
' connection from NetAdoConnection. The list overloads of FillAdressliste call CreateReport first
' and drop the table in Finally, while the single-address overload reads a table an earlier
' CreateReport left behind.
Imports galvolin.stm.clsListenView
Imports galvolin.common.contracts
Imports galvolin.stm.clsListenColumns
Imports System.Collections.ObjectModel

Public Class clsListen
    ''' <summary>
    ''' Base database name. DBGetName appends a pool suffix to it, and FillAggregateColumns uses its
    ''' length to cut that suffix back off.
    ''' </summary>
    Private Const C_DATABASE As String = "SELVOLIO"
    Private Const C_TABLENAME As String = "##tblAdressListe"

    ''' <summary>
    ''' Opened once by NetAdoConnection and then reused for every command. The temporary table
    ''' belongs to this session, so later calls can still see a table created by earlier ones.
    ''' </summary>
    Private m_cnAdressen As SqlClient.SqlConnection   ' mit SQL-Server Adressen
    Private m_sNetAdoConnstr As String                ' NetConnectionstring der oben angelegten Connection

    ''' <summary>
    ''' Raised with 0, 33, 66 and 100 as the list is built and read. The recordset overload also
    ''' raises it with 0 and the error text when reading fails.
    ''' </summary>
    Public Event Progress(yPercent As Byte, sText As String)
    ''' <summary>
    ''' Raised after the table has been filled and before the optional index is created. A handler
    ''' that sets bHandled to True makes CreateReport return False, so the list overloads of
    ''' FillAdressliste read nothing.
    ''' </summary>
    Public Event ReportCreated(sDBName As String, sTableName As String, ByRef bHandled As Boolean)

    Private _Filter As clsListenFilter
    Private _View As clsListenView

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Filterkriterien
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Public Property Filter() As clsListenFilter
        Get
            ' Created on first read, so the getter never returns Nothing. Assigning Nothing gives
            ' a fresh default filter on the next read.
            If _Filter Is Nothing Then
                _Filter = New clsListenFilter
            End If
            Return _Filter
        End Get
        Set(Value As clsListenFilter)
            _Filter = Value
        End Set
    End Property

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Ausgabespalten
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Public Property View() As clsListenView
        Get
            ' Same lazy creation as Filter. After Nothing is assigned, the next read returns a new
            ' default view.
            If _View Is Nothing Then
                _View = New clsListenView
            End If
            Return _View
        End Get
        Set(Value As clsListenView)
            _View = Value
        End Set
    End Property

    ''' <summary>
    ''' Rows affected by the SELECT INTO in CreateReport. The deletes and bulk inserts in
    ''' FillAggregateColumns do not update it.
    ''' </summary>
    Private m_count As Integer
    Public ReadOnly Property Count() As Integer
        Get
            Return m_count
        End Get
    End Property

    ''' <summary>
    ''' Pool suffix that DBGetName uses only when the pool path equals the data path. The empty
    ''' default keeps the base database name.
    ''' </summary>
    Private m_alternativesPoolKuerzel As String = ""
    Public WriteOnly Property alternativesPoolKuerzel() As String
        Set(value As String)
            m_alternativesPoolKuerzel = value
        End Set
    End Property

#Region "Adressliste erstellen"

    ''' <summary>
    ''' Builds the ORDER BY for the recordset overload. In the similar-address view, the sort keys
    ''' follow the chosen name-start criteria in the fixed order Nachname, Vorname, Ort, Telefon,
    ''' whatever their order in the list. For example, the list {"Ort","Nachname"} gives "ORDER BY
    ''' &lt;name column&gt;, &lt;city column&gt;, &lt;street column&gt;".
    ''' </summary>
    Private Function CreateOrderClause() As String
        Dim sOrderClause As String = String.Empty
        Select Case View.eViewType
            Case eViewTypes.AehnlicheAdressenListe
                If Filter.NameAnfangListe IsNot Nothing AndAlso Filter.NameAnfangListe.Count > 0 Then
                    With View.Columns
                        If Filter.NameAnfangListe.Contains("Nachname") Then
                            'order by feldname
                            sOrderClause +=
                                If(sOrderClause.Length = 0, "", ", ") & _
                                .getMappingName(eColTypes.ctAdrName)
                        End If
                        If Filter.NameAnfangListe.Contains("Vorname") Then
                            'order by feldname
                            sOrderClause +=
                                If(sOrderClause.Length = 0, "", ", ") & _
                                .getMappingName(eColTypes.ctAdrVorname)
                        End If
                        ' Choosing Ort also adds the street as a second key, so addresses in the
                        ' same city are grouped by street.
                        If Filter.NameAnfangListe.Contains("Ort") Then
                            'order by feldname
                            sOrderClause +=
                                If(sOrderClause.Length = 0, "", ", ") & _
                                .getMappingName(eColTypes.ctAdrOrt) & ", " & _
                                .getMappingName(eColTypes.ctAdrStrasse)
                        End If
                        If Filter.NameAnfangListe.Contains("Telefon") Then
                            'order by feldname
                            sOrderClause +=
                                If(sOrderClause.Length = 0, "", ", ") & _
                                .getMappingName(eColTypes.ctAdrTelefon)
                        End If
                    End With
                End If
            Case Else
                ' All other views sort by address number, the same order CreateReport uses.
                sOrderClause = "iAdressNummer"
        End Select
        Return "ORDER BY " & sOrderClause
    End Function

    ''' <summary>
    ''' rsData must already be a Recordset object, because it is opened in place. The return value
    ''' is its State: open after a successful read, otherwise the state it had before.
    ''' </summary>
    Public Function FillAdressliste(ByRef rsData As ADODB.Recordset) As Integer
        'einfach für rückwärtskompatibilität die rsdata als referenz
        RaiseEvent Progress(0, "Adressen werden gelesen...")

        Try
            Dim sSQL As String
            If CreateReport() = True Then
                RaiseEvent Progress(66, "Datenquelle wird initialisiert...")
                ' Unlike the collection overload, the order here depends on the view type through
                ' CreateOrderClause.
                sSQL = "SELECT * FROM @Table " & CreateOrderClause()
                sSQL = sSQL.Replace("@Table", sTempTableName)

                With rsData
                    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' Me(DBGetName) calls the default ADOConnection property, which opens a
                    ' second, read-only ADODB connection. That connection can see the table only
                    ' because its name starts with ## and so is global. The client cursor with
                    ' batch-optimistic locking allows the recordset to be detached.
                    .Open(sSQL, Me(DBGetName), ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ' Detaching keeps the client-side recordset usable after the Finally block
                    ' drops the table it was read from.
                    .ActiveConnection = Nothing
                End With
            End If
            RaiseEvent Progress(100, "Anzahl gefundener Adressen: " & rsData.RecordCount)

        Catch ex As Exception
            ' Errors go back to the caller as progress text and are not thrown.
            RaiseEvent Progress(0, "Fehler bei Adressen lesen: " & ex.Message)
        Finally
            'sicherstellen, dass Tabelle wieder weg ist
            ExecuteCommand(New SqlClient.SqlCommand, "IF OBJECT_ID('@Table') IS NOT NULL BEGIN DROP TABLE @Table End", False)
        End Try

        ' A caller checks this against ADODB's open state to tell whether data was loaded.
        Return rsData.State
    End Function

    ''' <summary>
    ''' füllt die übergebene Collection mit den Adressdaten
    ''' </summary>
    ''' <param name="colData">enthält nach Ende der Funktion die Adressdaten</param>
    ''' <returns>Anzahl gefüllter Adressen</returns>
    ''' <remarks>Adresse.Ort - With Postleitzahl and Adresse.Orstname</remarks>
    Public Function FillAdressliste(ByRef colData As Object) As Integer
        ' colData is late-bound, so any object with an Add method that accepts an Adresse will
        ' work. Exceptions are swallowed, and the table is dropped in Finally in every case.
        Try
            Dim sSQL As String
            If CreateReport() = True Then
                ' The order is fixed to address number here; CreateOrderClause is not used.
                sSQL = "SELECT * FROM @Table ORDER BY iAdressNummer"
                sSQL = sSQL.Replace("@Table", sTempTableName)

                ' The reader runs on the shared connection. Using closes it before the Finally
                ' block sends its DROP on that same connection, which could not run while the
                ' reader was still open.
                Using rd = ExecuteCommand(New SqlClient.SqlCommand, sSQL, True) 'reader deklarieren
                    While rd.Read 'lesen
                        ' A new object for each row, so every entry added to colData is a separate
                        ' address.
                        Dim adr As Object = New Adresse
                        FillAddressFromSqlReader(adr, rd) 'Daten füllen

                        colData.Add(adr) ' In zurück gelieferte Liste speichern
                    End While
                End Using
            End If
        Catch ex As Exception
        Finally
            ' Aufräumen: löschen der temporären "Tabelle" !
            ExecuteCommand(New SqlClient.SqlCommand, "IF OBJECT_ID('@Table') IS NOT NULL BEGIN DROP TABLE @Table End", False)
        End Try
    End Function

    ''' <summary>
    ''' Liest Daten für Adresse aus Datenbank
    ''' </summary>
    ''' <param name="iAdressnummer">zu lesende Adressnummer</param>
    ''' <returns>Gelesene Daten als Adresse</returns>
    ''' <remarks>Adresse.Ort -> with postleitzahl and Ortsname</remarks>
    Public Function FillAdressliste(iAdressnummer As Integer) As Adresse
        ' Does not call CreateReport and does not drop the table, so a table from an earlier
        ' CreateReport must still exist on the cached connection. If it does not, ExecuteCommand
        ' returns Nothing, reading HasRows throws, and the empty address is logged and returned.
        Dim adr As New Adresse
        Try
            Dim sSQL As String
            ' The number is an Integer rendered with ToString, so the concatenation can only add a
            ' numeric literal.
            sSQL = "SELECT * FROM @Table where iadressnummer=" & iAdressnummer.ToString
            sSQL = sSQL.Replace("@Table", sTempTableName)

            Using rd = ExecuteCommand(New SqlClient.SqlCommand, sSQL, True) 'reader deklarieren
                If rd.HasRows Then
                    While rd.Read 'lesen
                        ' FillAddressFromSqlReader overwrites Nr from the row. If the table holds
                        ' several rows for the number, as it can after FillAggregateColumns adds
                        ' contact or bank rows, the last row read wins.
                        adr.Nr = iAdressnummer.ToString
                        FillAddressFromSqlReader(adr, rd) 'Daten füllen
                    End While
                End If
            End Using

            Return adr
        Catch ex As Exception
            ' Logged and not rethrown, so the caller gets an address that may be empty or only
            ' partly filled.
            LogDatei("Fehler in FillAdressliste oder inneren: " & ex?.ToString, modMain_akten.LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
            Return adr
        End Try
    End Function

    ''' <summary>
    ''' Lese die Daten aus dem übergebenden Reader und befüllt das 
    ''' übergebene Adressobjekt
    ''' </summary>
    ''' <param name="adr">zu füllende Adresse</param>
    ''' <param name="reader">SqlReader mit Daten</param>
    Private Sub FillAddressFromSqlReader(ByVal adr As Adresse, ByVal reader As SqlClient.SqlDataReader)
        ' Every column read without a local Try must be in the reader, or the exception reaches
        ' the caller's Catch. Only Vertreter, the beA columns and Zustellungsverschluesselung are
        ' guarded.
        With adr
            .sErsteAdresszeile = reader("sErsteAdresszeile").ToString

            ' Adr1 is kept the same as the first address line.
            .Adr1 = .sErsteAdresszeile

            .Alkz = reader("sLänderkennzeichen").ToString
            ' sAnrede fills both Code and AnrSchl.
            .Code = reader("sAnrede").ToString
            .Bem = reader("sBemerkung").ToString
            .Ber = reader("sBeruf").ToString
            .fax = reader("sTelefax").ToString
            .GNam = reader("sGeburtsname").ToString
            ' NULL leaves GDat unset. 30 Dec 1899 is day zero of the OLE Automation date scale and
            ' is also treated as no date.
            If Not IsDBNull(reader("dtGeburtstag")) Then
                Dim dtGeb As Date = CType(reader("dtGeburtstag"), Date)
                If dtGeb <> DateSerial(1899, 12, 30) Then
                    ' Stored as text, for example 5 March 1980 becomes "05.03.1980".
                    .GDat = dtGeb.ToString("dd.MM.yyyy")
                End If
            End If
            .HandelRegisterNr = reader("sRegisterNummer").ToString

            .HomePage = reader("sHomepage").ToString
            .IAnr = reader("sBriefanrede").ToString
            .AnrSchl = reader("sAnrede").ToString

            .MAIL = reader("sEMail").ToString
            .Nam = reader("sNachname").ToString
            .Nr = reader("iAdressNummer").ToString
            .Notiz = AdressenClass.GBKIDOderSAFEIDVerwenden(.Nr.ToString, reader("sAdressNotiz").ToString.Trim)
            .OrtNam = reader("sOrt").ToString
            .PLZ = reader("sPLZ").ToString
            .Postfach_Nr = reader("sPostfachNummer").ToString
            .Postfach_Ort = reader("sPostfachOrt").ToString
            .Postfach_PLZ = reader("sPostfachPLZ").ToString
            .Registergericht = reader("sRegistergericht").ToString
            .RSV = reader("sVersicherungsNummer").ToString

            .sAdelsprädikat = reader("sAdelsprädikat").ToString
            .sAkademischerTitel = reader("sTitel").ToString

            .Sel = reader("sAdressKennzeichen").ToString
            .Selektion2 = reader("sAdressKennzeichen2").ToString
            .sGeburtsOrt = reader("sGeburtsOrt").ToString
            .sMobilTelefon = reader("sMobiltelefon").ToString
            .sInternetTelefon = reader("sInternettelefon").ToString
            .sRechtsform = reader("sRechtsform").ToString
            .sStaatangehörigkeit = reader("sStaatsangehörigkeit").ToString

            .Stra = reader("sStraße").ToString
            .Tel = reader("sTelefon").ToString
            .Tel_2 = reader("sTelefon2").ToString

            .Vor = reader("sVorname").ToString
            .sUSt_ID_Nummer = reader("sUStIdNR").ToString

            .sVermerkeZusaetze = reader("sVermerkeZusätze").ToString
            .Zus = reader("sAdresszusatz").ToString
            .sSteuernummer = reader("ssteuernummer").ToString

            .sKennzeichen3 = reader("sAdressKennzeichen3").ToString

            ' A NULL here leaves lRechtsschutzAdrNr at its existing value.
            Dim rsaIndex As Object = reader("iRechtsschutzAdresse")
            If Not IsDBNull(rsaIndex) Then
                .lRechtsschutzAdrNr = CInt(rsaIndex)
            End If

            .SetProperty("sCloudAccount", reader("sCloudAccount").ToString)
            ' Passed as the raw field value, unlike the neighbouring properties, so DBNull reaches
            ' SetProperty unchanged.
            .SetProperty("bNotifyCloudChanged", reader("iNotifyCloudChanged"))
            .SetProperty("sCloudService", reader("sCloudService").ToString)
            .SetProperty("bEMailAnfragenAutorisierung", reader("bEMailAnfragenAutorisierung").ToString)

            ' Vertreter is read only for the all-data view. If the column is missing, the Try
            ' skips it. When correspondence goes through the representative, an "A" is prefixed,
            ' so "17, 23" becomes "A17, 23".
            If View.eViewType = eViewTypes.AlleAdressdaten Then
                Try
                    .Ver = reader("Vertreter").ToString
                    If CType(reader("bKorrespondenzMitVertreter"), Boolean) = True Then
                        .Ver = "A" & .Ver
                    End If
                Catch ex As Exception
                End Try
            End If

            ' Same no-date rule as the birthday. DirectCast requires the field to hold an actual
            ' Date.
            Dim dtmp As Object = reader("dtZustellungGeaendert")
            If Not IsDBNull(dtmp) Then
                Dim hdtDate As Date = DirectCast(dtmp, Date)
                If hdtDate <> DateSerial(1899, 12, 30) Then
                    .SetProperty("dtZustellungGeaendert", hdtDate)
                End If
            End If
            ' This column and iZustellung below must not be NULL, because CInt of DBNull throws
            ' and the exception reaches the caller.
            .SetProperty("lBenutzerNrZustellungGeaendert", CInt(reader("lBenutzerNrZustellungGeaendert")))

            .Zustellung = CInt(reader("iZustellung"))

            dtmp = reader("bVorsteuerabzugsberechtigt")
            If Not IsDBNull(dtmp) Then
                .bVorsteuerabzug = DirectCast(dtmp, Boolean)
            End If

            ' Builds both display orders. With Vor "A" and Nam "B" the result is "B, A" and "A B".
            ' With only Vor "A", both are "A". With only Nam "B", both are "B".
            .Nach_Vorname = .Nam.Trim
            .Vor_Nachname = (.Vor & " " & .Nam).Trim
            If .Vor.Length > 0 Then
                If .Nach_Vorname.Length > 0 Then
                    .Nach_Vorname = (.Nach_Vorname & ", " & .Vor).Trim
                Else
                    .Nach_Vorname = .Vor.Trim
                End If
            End If

            ' The beA columns are optional; a missing column is ignored without logging.
            Try
                .BeaUser = reader("beAUser").ToString.Trim
                .BeaId = reader("beAID").ToString.Trim
            Catch ex As Exception
            End Try
            ' Unlike the beA columns, a failure here is logged, but loading still continues.
            Try
                .Zustellungsverschluesselung = reader("iZustellungsVerschluesselung")
            Catch ex As Exception
                LogDatei("Fehler beim Laden der Zustellungsverschluesselung für Adr: " & adr.Nr & ", ex: " & ex.ToString, modMain_akten.LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
            End Try

            ' Builds Ort as country-PLZ city. "D", "12345", "Stadt" gives "D-12345 Stadt". Without
            ' a country it gives "12345 Stadt". With a country but no PLZ it gives "D- Stadt".
            ' Trim removes the leading space when both are empty.
            Dim sort As String = String.Empty
            Dim land As String = .Alkz.Trim
            Dim plz As String = .PLZ.Trim
            If land.Length > 0 Then
                sort &= land & "-"
            End If
            If plz.Length > 0 Then
                sort &= plz
            End If
            sort &= " " & .OrtNam
            .Ort = sort.Trim
        End With
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' legt die Adressliste als temporäre SQL-Tabelle an
    ''' </summary>
    ''' <param name="bMitIndex">gibt an, ob auf dem Feld "iAdressnummer"
    ''' ein Index erzeugt werden soll oder nicht</param>
    ''' ---------------------------------------------------------------------------
    Public Function CreateReport(Optional ByVal bMitIndex As Boolean = False) As Boolean
        ' One command is used for the rest of the build and passed on to FillAggregateColumns.
        ' ExecuteCommand sets its Connection, which ReportCreated later reads.
        Dim command As New SqlClient.SqlCommand
        Dim sSQL As String
        Try
            ' Removes a table left over from an earlier run on this session. ## tables live in
            ' tempdb, so the name is qualified there.
            ExecuteCommand(New SqlClient.SqlCommand, "IF OBJECT_ID('tempdb..@Table') IS NOT NULL BEGIN DROP TABLE tempdb..@Table End", False)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' @View and @Filter are filled in below. @Table is replaced only inside ExecuteCommand.
        sSQL = "SELECT @View INTO @Table FROM tblAdressen WHERE @Filter"
        If bGerichteAusHauptpool Then
            ' ToQueryGO runs before the placeholders are replaced. The pool part therefore gets
            ' its own filter now, while @View is replaced in both parts below. Because ToQueryGO
            ' drops the INTO, only the first part creates the table.
            sSQL = "(" & sSQL & ") UNION (" & ToQueryGO(sSQL) & ")"
        End If
        ' Added after the union, so it sorts the combined result.
        sSQL = sSQL & " ORDER BY iAdressNummer"
        sSQL = sSQL.Replace("@View", View.CreateSelectClause)
        ' By now only the first part still contains @Filter, so the normal where clause goes
        ' there.
        sSQL = sSQL.Replace("@Filter", Filter.CreateWhereClause)
        If bGerichteAusHauptpool Then
            If View.eViewType = eViewTypes.AlleAdressdaten Then
                ' Matches only when the select clause is "tblAdressen.*" and ToQueryGO has
                ' prefixed the pool table. The pool side then selects the explicit column names
                ' that getAllFieldNames reads from the current database.
                sSQL = sSQL.Replace("tblAdressen.* FROM SELVOLIO.dbo.tblAdressen", getAllFieldNames("tblAdressen", command) & " FROM SELVOLIO.dbo.tblAdressen")
            End If
        End If
        ' m_count is passed ByRef and receives the number of rows inserted.
        ExecuteCommand(command, sSQL, False, m_count)

        ' FillAggregateColumns runs next, on the same command and connection, before handlers of
        ' ReportCreated see the table.
        RaiseEvent Progress(33, "Daten werden verarbeitet...")
        'danach die Spalten füllen, die jetzt gefüllt werden können
        FillAggregateColumns(command)

        Dim bHandled As Boolean = False
        ' Database is the catalog of the cached connection, that is, the DBGetName value at the
        ' time the connection was opened.
        RaiseEvent ReportCreated(command.Connection.Database, sTempTableName, bHandled)

        If bMitIndex Then
            'Hilfreich für größere Listen
            sSQL = "create index iadressnummer on [@Table]([iAdressnummer])"
            ExecuteCommand(command, sSQL, False)
        End If

        Return Not bHandled
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' schreibt die Daten in Spalten, die sich aus Aggregat-Funktionen oder anderen
    ''' Datenquellen speisen
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private Sub FillAggregateColumns(ByRef command As SqlClient.SqlCommand)
        ' Works in two independent parts. The first fills the file-count column and applies the
        ' with/without-files filter. The second runs unless representatives, contacts and bank
        ' accounts are all set to Ohne, and rebuilds the affected rows with those values.
        Dim sSQL As String = String.Empty

        If View.Columns.TypeExist(eColTypes.ctAdrAktVerkuepfung) Then
            'befüllen der Anzahl Akten-Spalte
            'über adressrelations (AS)
            If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.rak107) Then
                ' The inner joins mean that only addresses with at least one file get a row in
                ' #tblAktAdr. The UPDATE below leaves all other rows at whatever value the select
                ' clause gave the column.
                sSQL = "SELECT   @Table.GUIDAdresse, COUNT(tblAktenBeteiligte.GUIDAkte) AS Akten " &
                    "INTO     #tblAktAdr " &
                    "FROM         tblAktenBeteiligte INNER JOIN tblAkten ON tblAktenBeteiligte.GUIDAkte = tblAkten.GUIDAkte " &
                    "INNER JOIN @Table ON tblAktenBeteiligte.GUIDAdresse = @Table.GUIDAdresse " &
                    "GROUP BY @Table.GUIDAdresse"
            Else

                ' The count here is per address GUID, but the join to the list table goes through
                ' the address number.
                sSQL = "SELECT   @Table.GUIDAdresse, COUNT(RAADRRel.dbo.Akte.AktenNr) AS Akten " &
                    "INTO     #tblAktAdr " &
                    "FROM         RAADRRel.dbo.AdrRel INNER JOIN " &
                    "RAADRRel.dbo.Akte ON RAADRRel.dbo.AdrRel.ID = RAADRRel.dbo.Akte.AdrRelID " &
                    "INNER JOIN @Table ON RAADRRel.dbo.AdrRel.AdrNr = @Table.iAdressNummer " &
                    "GROUP BY @Table.GUIDAdresse"

                'wenn weitere relationsdatenbanken verwendet 
                If DBGetName.Length() > C_DATABASE.Length() Then
                    ' The suffix of the address database carries over: "SELVOLIO_P1" gives
                    ' "_P1", so RAADRRel becomes "RAADRRel_P1" everywhere in the query.
                    sSQL = sSQL.Replace("RAADRRel", "RAADRRel" & DBGetName.Substring(C_DATABASE.Length()))
                End If
            End If

            ExecuteCommand(command, sSQL, False)

            ' Copies each count into the view's file-count column, matching rows by GUID.
            sSQL = "UPDATE    @Table " &
                "SET              @Table.@ColumnAktAdr = [#tblAktAdr].Akten " &
                "FROM         @Table INNER JOIN [#tblAktAdr] ON @Table.GUIDAdresse = [#tblAktAdr].GUIDAdresse"
            sSQL = sSQL.Replace("@ColumnAktAdr", View.Columns.getMappingName(eColTypes.ctAdrAktVerkuepfung))
            ExecuteCommand(command, sSQL, False)

            'Anwendung des Filters Adressen mit/ohne Akten
            If _Filter.AktenBezug <> clsListenFilter.eOhneMitNur.Mit Then
                sSQL = "DELETE FROM @Table WHERE " &
                View.Columns.getMappingName(eColTypes.ctAdrAktVerkuepfung) &
                If(_Filter.AktenBezug = clsListenFilter.eOhneMitNur.Nur, " = 0", " > 0")
                ExecuteCommand(command, sSQL, False)
            End If
        End If

        ' The block runs unless all three settings are Ohne.
        If Not (Filter.Vertreter = clsListenFilter.eOhneMitNur.Ohne And Filter.Ansprechpartner = clsListenFilter.eOhneMitNur.Ohne And Filter.Bankverbindung = clsListenFilter.eOhneMitNur.Ohne) Then
            'Temporäre Tabelle für die Zweifachnennungen
            Dim sGUIDsDoppelnnungen As String =
                   "(SELECT DISTINCT tblAdressenVertreter.GUIDAdresse " &
                    "FROM          tblAdressen INNER JOIN tblAdressenVertreter ON tblAdressen.GUIDAdresse = tblAdressenVertreter.GUIDAdresse " &
                    "WHERE @Filter) " &
                    "UNION " &
                    "(SELECT DISTINCT tblAdressenAnsprechpartner.GUIDAdresse " &
                    "FROM          tblAdressen INNER JOIN tblAdressenAnsprechpartner ON tblAdressen.GUIDAdresse = tblAdressenAnsprechpartner.GUIDAdresse " &
                    "WHERE @Filter) " &
                    "UNION " &
                    "(SELECT DISTINCT tblAdressenBankverbindungen.GUIDAdresse " &
                    "FROM          tblAdressen INNER JOIN tblAdressenBankverbindungen ON tblAdressen.GUIDAdresse = tblAdressenBankverbindungen.GUIDAdresse " &
                    "WHERE @Filter)"

            ' The pool union is added while @Filter is still present, so ToQueryGO fills in the
            ' pool filter and the Replace below fills in the rest.
            If bGerichteAusHauptpool = True Then
                sGUIDsDoppelnnungen = "(" & sGUIDsDoppelnnungen & ") UNION (" & ToQueryGO(sGUIDsDoppelnnungen) & ")"
            End If

            sGUIDsDoppelnnungen = sGUIDsDoppelnnungen.Replace("@Filter", Filter.CreateWhereClause)

            ' Copies the current list rows of every address that has at least one representative,
            ' contact or bank account into dtTemp, in address order. dtTemp takes the table's
            ' column layout, which the later bulk copy writes back.
            sSQL = "SELECT    @Table.* " &
                   "FROM      @Table " &
                   "WHERE     GUIDAdresse IN (" & sGUIDsDoppelnnungen & ")" &
                   "ORDER BY  @Table.iAdressNummer"
            sSQL = sSQL.Replace("@Table", sTempTableName)
            ' Runs on the cached, already open connection. Fill leaves a connection it did not
            ' open itself open.
            Dim dAdapterTemp As New SqlClient.SqlDataAdapter(sSQL, Me.NetAdoConnection)
            Dim dtTemp As New DataTable
            Try
                ' If Fill fails, dtTemp stays without columns. The Contains checks further down
                ' then return False.
                dAdapterTemp.Fill(dtTemp)
            Catch ex As Exception
            End Try

            ' The left joins multiply, giving one row for each combination of bank account,
            ' contact and representative of an address. For example, 2 accounts, 3 contacts and 1
            ' representative give 6 rows.
            sSQL = "SELECT     @Table.GUIDAdresse, @Table.iAdressNummer, tblAdressenVertreter.iIDVertreter, " &
                                     "tblVertreterAdressen.iAdressNummer AS iVertrAdrNr, " &
                                     "tblVertreterAdressen.sVorname + ' ' + tblVertreterAdressen.sNachname AS VertreterName, " &
                                     "tblAdressenAnsprechpartner.iIDAnsprechpartner, tblAdressenAnsprechpartner.sVorname, " &
                                     "tblAdressenAnsprechpartner.sNachname, " &
                                     "tblAdressenAnsprechpartner.sVorname + ' ' + tblAdressenAnsprechpartner.sNachname AS AnsprechpartnerName, " &
                                     "tblAdressenAnsprechpartner.sTelefon, tblAdressenAnsprechpartner.sTelefon2, " &
                                     "tblAdressenAnsprechpartner.sMobiltelefon, tblAdressenBankverbindungen.iIDBankverbindung, " &
                                     "tblAdressenBankverbindungen.sGeldinstitut, tblAdressenBankverbindungen.sBLZ, tblAdressenBankverbindungen.sKontonummer, " &
                                     "tblAdressenBankverbindungen.sGeldinstitut + ', BLZ ' + tblAdressenBankverbindungen.sBLZ + ', Kto-Nr. ' + tblAdressenBankverbindungen.sKontonummer AS Bankverbindung, " &
                                     "tblAdressenBankverbindungen.bStandardBankverbindung " &
                        "FROM       @Table LEFT OUTER JOIN tblAdressenBankverbindungen ON @Table.GUIDAdresse = tblAdressenBankverbindungen.GUIDAdresse " &
                                     "LEFT OUTER JOIN tblAdressenAnsprechpartner ON @Table.GUIDAdresse = tblAdressenAnsprechpartner.GUIDAdresse " &
                                     "LEFT OUTER JOIN tblAdressen AS tblVertreterAdressen INNER JOIN tblAdressenVertreter ON tblVertreterAdressen.GUIDAdresse = tblAdressenVertreter.GUIDAdresseVertreter " &
                                     "ON @Table.GUIDAdresse = tblAdressenVertreter.GUIDAdresse"

            If bGerichteAusHauptpool = True Then
                sSQL = "(" & sSQL & ") UNION (" & ToQueryGO(sSQL) & ")"
            End If

            ' The grouping loop below notices a new address only when it differs from the previous
            ' row, so this sort order is required.
            sSQL = sSQL & " ORDER BY   @Table.iAdressNummer, tblAdressenVertreter.iIDVertreter, tblAdressenAnsprechpartner.iIDAnsprechpartner, tblAdressenBankverbindungen.iIDBankverbindung"
            ' In each entry, element 0 is the address number as text and the later elements are
            ' the values to display.
            Dim dlVertreter As New List(Of String())
            Dim dlAnsprechpartner As New List(Of String())
            Dim dlKonto As New List(Of String())

            ' Per-address buffers. Slot 0 always exists and holds the current address number.
            Dim sVertreters() = {String.Empty}
            Dim sAnsprechpartners() = {String.Empty}
            Dim sBankverbindungen() = {String.Empty}

            Using dreader = ExecuteCommand(command, sSQL, True)

                'Spalten und Grids füllen
                Dim lVorherigeAdresse As Integer = 0
                ' Starts at 0, so the first row with data counts as a change of address.
                Dim lAktuelleAdresse As Integer = 0
                Dim lVorherigerIndex As Integer = 0
                Dim lVorherigerIndexBank As Integer = 0

                While dreader.Read
                    ' Rows with no representative, contact or bank account are skipped completely
                    ' and do not update the previous address.
                    If Not (IsDBNull(dreader("iIDVertreter")) And IsDBNull(dreader("iIDAnsprechpartner")) And IsDBNull(dreader("iIDBankverbindung"))) Then
                        'Daten auch wirklich nur beim ersten Vorkommen der Adressnummer eintragen
                        'Beim Wechsel einer Adress werden die Listen aufgeteilt
                        lAktuelleAdresse = CInt(dreader("iAdressNummer"))
                        ' On a change of address, any buffer holding values is saved to its list.
                        ' Resizing to 1 keeps slot 0, which is overwritten just below.
                        If Not lVorherigeAdresse.Equals(lAktuelleAdresse) Then
                            If sVertreters.Length > 1 Then
                                dlVertreter.Add(sVertreters)
                                Array.Resize(sVertreters, 1)
                            End If
                            If sAnsprechpartners.Length > 1 Then
                                dlAnsprechpartner.Add(sAnsprechpartners)
                                Array.Resize(sAnsprechpartners, 1)
                            End If
                            If sBankverbindungen.Length > 1 Then
                                dlKonto.Add(sBankverbindungen)
                                Array.Resize(sBankverbindungen, 1)
                            End If
                            sVertreters(0) = lAktuelleAdresse.ToString
                            sAnsprechpartners(0) = lAktuelleAdresse.ToString
                            sBankverbindungen(0) = lAktuelleAdresse.ToString
                            lVorherigerIndex = 0
                            lVorherigerIndexBank = 0
                        End If

                        If Not IsDBNull(dreader("iIDVertreter")) Then
                            ' A representative who appears on several joined rows is added only
                            ' once.
                            If Not sVertreters.Contains(dreader("iVertrAdrNr").ToString) Then
                                Array.Resize(sVertreters, sVertreters.Length + 1)
                                sVertreters(sVertreters.Length - 1) = dreader("iVertrAdrNr").ToString
                            End If
                        End If

                        ' With the contact filter set to Mit, one extra row is added per contact.
                        ' The rows come ordered by contact id inside each representative, so the
                        ' greater-than test skips repeats. For example, contacts 4 and 7 with two
                        ' bank accounts give rows 4, 4, 7, 7 and add 4 and 7 once each.
                        If Not IsDBNull(dreader("iIDAnsprechpartner")) Then
                            'Nur neue Ansprechpartner eintragen und nur beim ersten Mal
                            If Filter.Ansprechpartner = clsListenFilter.eOhneMitNur.Mit AndAlso
                                (Not lAktuelleAdresse = lAktuelleAdresse Or CInt(dreader("iIDAnsprechpartner")) > lVorherigerIndex) Then

                                ' The new row gets only the address number, the GUID and the
                                ' contact's name and phone columns; every other column is left
                                ' empty.
                                Dim drNewRow As DataRow = dtTemp.NewRow
                                drNewRow("iAdressNummer") = lAktuelleAdresse
                                drNewRow("GUIDAdresse") = dreader("GUIDAdresse").ToString
                                If dtTemp.Columns.Contains(View.Columns.getMappingName(eColTypes.ctAdrNr)) Then
                                    drNewRow(View.Columns.getMappingName(eColTypes.ctAdrNr)) = lAktuelleAdresse
                                End If
                                If View.Columns.TypeExist(eColTypes.ctAnsprecherID) Then drNewRow(View.Columns.getMappingName(eColTypes.ctAnsprecherID)) = dreader("iIDAnsprechpartner")
                                drNewRow(View.Columns.getMappingName(eColTypes.ctAdrName)) = dreader("sNachname").ToString
                                drNewRow(View.Columns.getMappingName(eColTypes.ctAdrVorname)) = dreader("sVorname").ToString
                                drNewRow(View.Columns.getMappingName(eColTypes.ctAdrTelefon)) = dreader("sTelefon").ToString
                                drNewRow(View.Columns.getMappingName(eColTypes.ctAdrTelefon2)) = dreader("sTelefon2").ToString
                                drNewRow(View.Columns.getMappingName(eColTypes.ctAdrMobil)) = dreader("sMobiltelefon").ToString
                                dtTemp.Rows.Add(drNewRow)
                                lVorherigerIndex = CInt(dreader("iIDAnsprechpartner"))
                            End If
                            ' Only the first contact's name goes into the Ansprechpartner column.
                            If sAnsprechpartners.Length = 1 Then
                                'Die Liste nur nach dem ersten mal befüllen
                                Array.Resize(sAnsprechpartners, 2)
                                sAnsprechpartners(1) = dreader("AnsprechpartnerName").ToString
                            End If
                        End If

                        If Not IsDBNull(dreader("iIDBankverbindung")) Then
                            ' Rows per bank account are added only with the Nur bank filter and
                            ' when the view has a bank-id column. A row is added whenever the bank
                            ' id differs from that of the previous bank row of the address.
                            If Filter.Bankverbindung = clsListenFilter.eOhneMitNur.Nur _
                                AndAlso View.Columns.TypeExist(eColTypes.ctBankVerbdgID) Then
                                'Neue Zeile einfügen wenn es einen neuen AP/Bankverbindung
                                'gibt. Eine Neue Zeile wird nur beim Filter "NUR Bankverbindung"
                                'eingefügt. Ansonsten muss das Spaltennamensschema nicht geändert werden
                                If Not lAktuelleAdresse = lAktuelleAdresse _
                                   Or Not CInt(dreader("iIDBankverbindung")) = lVorherigerIndexBank Then
                                    Dim drNewRow As DataRow = dtTemp.NewRow
                                    drNewRow("iAdressNummer") = lAktuelleAdresse
                                    drNewRow(("GUIDAdresse")) = dreader("GUIDAdresse").ToString
                                    If dtTemp.Columns.Contains(View.Columns.getMappingName(eColTypes.ctAdrNr)) Then
                                        drNewRow(View.Columns.getMappingName(eColTypes.ctAdrNr)) = lAktuelleAdresse
                                    End If
                                    If View.Columns.TypeExist(eColTypes.ctBankVerbdgID) Then
                                        drNewRow(View.Columns.getMappingName(eColTypes.ctBankVerbdgID)) = dreader("iIDBankverbindung")
                                    End If
                                    If View.Columns.TypeExist(eColTypes.ctBankName) Then
                                        drNewRow(View.Columns.getMappingName(eColTypes.ctBankName)) = dreader("sGeldinstitut").ToString
                                    End If
                                    If View.Columns.TypeExist(eColTypes.ctBankBLZ) Then
                                        drNewRow(View.Columns.getMappingName(eColTypes.ctBankBLZ)) = dreader("sBLZ").ToString
                                    End If
                                    If View.Columns.TypeExist(eColTypes.ctBankKonto) Then
                                        drNewRow(View.Columns.getMappingName(eColTypes.ctBankKonto)) = dreader("sKontonummer").ToString
                                    End If
                                    If View.Columns.TypeExist(eColTypes.ctBankStandard) Then
                                        drNewRow(View.Columns.getMappingName(eColTypes.ctBankStandard)) = dreader("bStandardBankverbindung")
                                    End If
                                    dtTemp.Rows.Add(drNewRow)
                                    lVorherigerIndexBank = CInt(dreader("iIDBankverbindung"))
                                End If
                            End If
                            'Bankverbindung einfügen wenn es das erste Mal ist oder wenn es die Standard Bankverbindung ist
                            If sBankverbindungen.Length = 1 Or CBool(dreader("bStandardBankverbindung")) Then
                                'Die Liste nur nach dem ersten mal befüllen
                                Array.Resize(sBankverbindungen, 2)
                                sBankverbindungen(1) = dreader("Bankverbindung").ToString
                            End If
                        End If
                        ' Set only for rows with data, so skipped rows do not count as a change of
                        ' address.
                        lVorherigeAdresse = lAktuelleAdresse
                    End If
                End While

                'Die letzte Liste ganz zum Schluss in die Liste einfügen
                If sVertreters.Length > 1 Then
                    ' Saves the last address's buffers, because no further change of address
                    ' triggers it.
                    dlVertreter.Add(sVertreters)
                End If
                If sAnsprechpartners.Length > 1 Then
                    dlAnsprechpartner.Add(sAnsprechpartners)
                End If
                If sBankverbindungen.Length > 1 Then
                    dlKonto.Add(sBankverbindungen)
                End If

                dreader.Close()
            End Using

            'Doppelte Adressen aus der temp Tabelle entfernen
            sSQL = "DELETE FROM @Table " &
                    "WHERE @Table.GUIDAdresse IN (" + sGUIDsDoppelnnungen + ")"
            ' Deletes the original rows of the addresses copied into dtTemp. The bulk copy below
            ' writes them back with the list columns filled, together with any added contact or
            ' bank rows.
            ExecuteCommand(command, sSQL, False)

            'Überprüfen ob die Spalten überhaupt vorhanden sind
            Dim bVertr As Boolean = dtTemp.Columns.Contains(View.Columns.getMappingName(eColTypes.ctAdrVertreter))
            Dim bAnspr As Boolean = dtTemp.Columns.Contains(View.Columns.getMappingName(eColTypes.ctAdrAnsprecher))
            Dim bBank As Boolean = dtTemp.Columns.Contains(View.Columns.getMappingName(eColTypes.ctAdrBankverbdg))
            'Für jede neue AdressNr iAdressNummer die Werte eintragen
            Dim iVerlauf As Integer = 0
            Dim iVerlaufAp As Integer = 0
            Dim iVerlaufBank As Integer = 0
            ' Each list keeps its own index and moves on only when it matches, so the first dtTemp
            ' row for an address takes the values. The copied rows come first, in address order.
            ' The added contact or bank rows come after them, by which point each index has moved
            ' past their address, so those rows get no list values.
            For Each drTemp As DataRow In dtTemp.Rows 'Die neuen Daten in tblAdressliste_Temp eintragen
                Try
                    If bVertr AndAlso iVerlauf < dlVertreter.Count Then
                        If dlVertreter(iVerlauf)(0).Equals(drTemp.Item("iAdressNummer").ToString) Then
                            'Die Werte als einziger seperierte Liste aus der Multidimensionalen Liste auslesen
                            drTemp.Item("Vertreter") = String.Join(", ", dlVertreter(iVerlauf), 1, dlVertreter(iVerlauf).Length - 1)
                            iVerlauf += 1
                        End If
                    End If
                    If bAnspr AndAlso iVerlaufAp < dlAnsprechpartner.Count Then
                        If dlAnsprechpartner(iVerlaufAp)(0).Equals(drTemp.Item("iAdressNummer").ToString) Then
                            ' Only element 1, the single contact name kept per address.
                            drTemp.Item("Ansprechpartner") = dlAnsprechpartner(iVerlaufAp)(1)
                            iVerlaufAp += 1
                        End If
                    End If
                    If bBank AndAlso iVerlaufBank < dlKonto.Count Then
                        If dlKonto(iVerlaufBank)(0).Equals(drTemp.Item("iAdressNummer").ToString) Then
                            drTemp.Item("Konto") = dlKonto(iVerlaufBank)(1)
                            iVerlaufBank += 1
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

            ' No column mappings are added, so columns are matched by position. This works because
            ' dtTemp was filled from this same table.
            Using bulkcopy As New SqlClient.SqlBulkCopy(Me.NetAdoConnection)
                bulkcopy.DestinationTableName = Me.sTempTableName
                bulkcopy.WriteToServer(dtTemp)
                bulkcopy.Close()
            End Using

            'Entfernen der nicht passenden Bankverbindungen wenn mit Bankverbindungen
            If Filter.Bankverbindung = clsListenFilter.eOhneMitNur.Nur AndAlso View.Columns.TypeExist(eColTypes.ctBankVerbdgID) Then
                'Nur die Reinen Adressen aus der Liste entfernen
                sSQL = "DELETE FROM @Table" &
                    " WHERE @Table." & View.Columns.getMappingName(eColTypes.ctBankVerbdgID) & " = 0"
                ExecuteCommand(command, sSQL, False)
            End If
        End If
    End Sub

    Private ReadOnly Property bGerichteAusHauptpool As Boolean
        Get
            ' The first comparison is evaluated as (pool path = data path) = False, which means
            ' the two paths differ, ignoring case. The filter setting counts when it is non-zero.
            ' And evaluates both sides every time.
            Return CBool(Filter.Gerichtsorteadressen) And (galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToUpper = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToUpper = False)
        End Get
    End Property

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' gibt, falls einzelne Adressen aus dem globalen Adressbestand geholt werden, die
    ''' entsprechenden Queries für die einzelnen Datenquellen zurück
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private Function ToQueryGO(sQuery As String) As String
        ' Rewrites a query to run against the main pool's SELVOLIO tables, for the second part of
        ' a UNION.
        Dim sTmp As String = sQuery
        ' The surrounding spaces are part of the match, so a table name only gets the
        ' SELVOLIO.dbo prefix where it stands as a separate word.
        sTmp = sTmp.Replace(" tblAdressen ", " SELVOLIO.dbo.tblAdressen ")
        sTmp = sTmp.Replace(" tblAdressenVertreter ", " SELVOLIO.dbo.tblAdressenVertreter ")
        sTmp = sTmp.Replace(" tblAdressenAnsprechpartner ", " SELVOLIO.dbo.tblAdressenAnsprechpartner ")
        sTmp = sTmp.Replace(" tblAdressenBankverbindungen ", " SELVOLIO.dbo.tblAdressenBankverbindungen ")
        ' Only the first part of a union may create the table, so the INTO is removed here.
        sTmp = sTmp.Replace(" INTO @Table", "")

        If sTmp.Contains("@Filter") Then
            ' Works on a clone so that the caller's Filter keeps its court-address setting. The
            ' clone is forced to Nur for the pool part.
            Dim f As clsListenFilter = CType(Filter.Clone, clsListenFilter)
            f.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Nur
            sTmp = sTmp.Replace("@Filter", f.CreateWhereClause)
            f = Nothing
        End If
        Return sTmp
    End Function


    ''' <summary>
    ''' Ermttelt alle Feldnamen aus der als Parameter übergebenen Tabelle
    ''' Feldnamen werden durch Komma getrennt in einen String zurückgegeben
    ''' </summary>
    Private Function getAllFieldNames(sTableName As String, ByRef command As SqlClient.SqlCommand) As String
        ' An upper bound of -1 gives an empty array. A table that is not found gives an empty
        ' string.
        Dim sAllFieldNames(-1) As String
        Dim sSQL As String = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.Columns where TABLE_NAME ='" & sTableName & "'"

        ' Reads the column names of the current database. With columns a, b and c the result is
        ' "a,b,c".
        Using dreader As SqlClient.SqlDataReader = ExecuteCommand(command, sSQL, True)

            While dreader.Read
                Array.Resize(sAllFieldNames, sAllFieldNames.Length + 1)
                sAllFieldNames(sAllFieldNames.Length - 1) = dreader.Item("COLUMN_NAME").ToString
            End While

            dreader.Close()
        End Using
        Return String.Join(",", sAllFieldNames)
    End Function

    ''' <summary>
    ''' Methode leifert letzten Datenreader
    ''' </summary>
    Private Function ExecuteCommand(ByRef command As SqlClient.SqlCommand, sQuery As String, bReturnReader As Boolean, Optional ByRef Anzahl As Integer = 0) As SqlClient.SqlDataReader

        ' Every SQL statement in the class passes through here. Exceptions are caught. The
        ' function then returns Nothing and Anzahl keeps its previous value, so callers that need
        ' a reader get Nothing back.
        Try
            With command
                ' Assigned on every call, so every command in the class runs on the one cached
                ' connection.
                .Connection = Me.NetAdoConnection
                .CommandType = CommandType.Text
                ' This is the single place where @Table is replaced. It also covers the literal
                ' inside OBJECT_ID('@Table').
                command.CommandText = sQuery.Replace("@Table", sTempTableName)

                If bReturnReader = True Then
                    Return .ExecuteReader
                Else
                    Anzahl = .ExecuteNonQuery
                End If
            End With
        Catch ex As Exception

        End Try
    End Function
#End Region

#Region "SQL-Server Adress-Connection für Adressen-Tabellen"
    ''' <summary>
    ''' The ## prefix makes the table global, so the ADODB connection in the recordset overload can
    ''' read it too. User number and process id are joined together, for example user 12 and process
    ''' 4711 give "##tblAdressListe_124711".
    ''' </summary>
    Private ReadOnly Property sTempTableName() As String
        Get
            Return "##tblAdressListe_" & common.ramain.RARuntime.Instance.RABenutzer.lNummer & Process.GetCurrentProcess().Id.ToString()
        End Get
    End Property

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' returns a connection object on the SQL-Server database used to store the
    ''' address-table
    ''' if connection to the database already exists, it is reused
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private ReadOnly Property NetAdoConnection() As System.Data.SqlClient.SqlConnection
        Get
            ' The connection is built once, from the runtime's server name and authentication
            ' mode, with the DBGetName catalog and a 300-second connect timeout.
            If m_cnAdressen Is Nothing Then
                Dim cnNet As New SqlClient.SqlConnection
                Dim sConnstr As String = "Data Source=" & common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName & ";Initial Catalog=" & DBGetName() & ";Connection Timeout=300;"
                ' Windows authentication uses SSPI. Otherwise the stored SQL login and password
                ' are appended.
                If common.ramain.RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.WindowsAuthentifizierung Then
                    sConnstr &= "Integrated Security=SSPI;Persist Security Info=False"
                Else
                    sConnstr &= "Integrated Security=false" &
                    ";User ID=" & common.ramain.RARuntime.Instance.RAPlatz.sSQLServerBenutzer &
                    ";Password=" & common.ramain.RARuntime.Instance.RAPlatz.sSQLServerPWD
                End If

                cnNet = New SqlClient.SqlConnection(sConnstr)
                ' Opened right away and kept open. Temporary tables and readers depend on this one
                ' open session.
                cnNet.Open()
                m_cnAdressen = cnNet
                m_sNetAdoConnstr = sConnstr
            End If

            Return m_cnAdressen
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(name) calls it. Each access opens a new read-only ADODB connection
    ''' with 300-second timeouts, and the caller owns it.
    ''' </summary>
    Default Friend ReadOnly Property ADOConnection(sDatabaseName As String) As ADODB.Connection
        Get
            Dim cnADO As New ADODB.Connection
            With cnADO
                .ConnectionString = common.ramain.RARuntime.Instance.RAPlatz.SQLConnectionString(sDatabaseName)
                .CommandTimeout = 300
                .ConnectionTimeout = 300
                .Mode = ADODB.ConnectModeEnum.adModeRead
                .Open()
            End With

            Return cnADO
        End Get
    End Property

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Name der Datenbank
    ''' Funkion hier, da konsequent von "Adressen" ausgegangen wird, was heute (7.2) aber
    ''' nicht mehr zutrifft.
    ''' Dient zur Rückwärtskompatibilität
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private Function DBGetName() As String
        ' Adds a suffix to the base name. If the pool path differs from the data path, the suffix
        ' is what RAStripPath returns for the pool path, for example "SELVOLIO_P1". Otherwise the
        ' alternative code set through alternativesPoolKuerzel is used.
        Dim sDatabasename As String
        sDatabasename = C_DATABASE
        'ggf. ADRPool berücksichtigen
        If common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToUpper = common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToUpper = False Then
            Dim sPoolKuerzel As String
            sPoolKuerzel = common.ramain.RARuntime.Instance.RAStripPath(common.ramain.RARuntime.Instance.RAPlatz.sPoolPath)
            If sPoolKuerzel.Length > 0 Then
                sDatabasename &= "_" & sPoolKuerzel
            End If
        Else
            If m_alternativesPoolKuerzel.Length > 0 Then
                sDatabasename &= "_" & m_alternativesPoolKuerzel
            End If
        End If
        Return sDatabasename
    End Function
#End Region
End Class
