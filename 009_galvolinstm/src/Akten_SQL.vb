' Provides SQL Server data access for case files in tblAkten. The default indexer keeps running
' numbers per year and number range in tblAktenLaufendeNummern. On first use it loads them into a
' DataTable and, on request, writes changes back through a SqlDataAdapter. InitNummernkreise
' creates the table, adapter and connection together, and the indexer calls it before any read or
' write. Helper functions parse file numbers of the form "number/year-subfile" and short
' designations, look up a GUID, and build the parameterised INSERT and UPDATE text for tblAkten.
' Connections are built from the RAPLATZ server, authentication and path settings.
Imports System.Data.SqlClient
Imports talrevik.central.datenhaltung
Imports System.Text
Imports Selvolio.Adressen.Shared
Imports SELVOLIO.Shared
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Friend Partial Class Akten_SQL

    'Konstanten
    Private Const C_DATABASE As String = "SELVOLIO"

    ''' <summary>
    ''' Backing field of SetzeSB_Anlagenummernkreis; the shown code only stores and returns it.
    ''' </summary>
    Private m_SetzeSB_Anlagenummernkreis As String
    ''' <summary>
    ''' Column list for reading files: returns a constant 0 as AdrRelID and renames the columns to
    ''' the aliases that readers of the result expect. It is combined with FromAkte and a WHERE
    ''' clause.
    ''' </summary>
    Private Const SelectAkte As String = "SELECT iAktenjahrgang, iLaufendeNummer, yIDUnterakte, 0 AS AdrRelID, sAktenNummer AS AktenNr, sAktenKurzBezeichnung AS AktenKurz, sAktenBezeichnung AS AktenLang, sAktenSachbearbeiter AS Sachbearbeiter, iReferat AS Referat, dtAnlage AS dtAnlageDatum, sAktenKennzeichen AS KennZeichen "
    Private Const FromAkte As String = " FROM tblAkten "
    Private Const SQL_tblAkte As String = "Select * from tblAkten"
    Private m_Konvertierung As AdrrelDS.eKindofDB

    Public Event AktenGefunden As AktenGefundenEventHandler
    Public Event StarteJahrgang As StarteJahrgangEventHandler
    Public Event ZeigeProgressbar As ZeigeProgressbarEventHandler
    Public Event Abgebrochen As AbgebrochenEventHandler
    ''' <summary>
    ''' Data source for Get_GuidAkte, whose query goes through AdrAktDS.Fill_Data; it must be set
    ''' before that method runs.
    ''' </summary>
    Private AdrAktDS As AdrrelDS
    Private da As SqlClient.SqlDataAdapter
    Private tblAkten As DataTable
    Private m_bAbbruchlesen As Boolean
    Private mbKeineNeueTransaction As Boolean
    Private mbUnteraktenMitZusatzInformationen As Boolean

    Public Property SetzeSB_Anlagenummernkreis() As String
        Get
            Return m_SetzeSB_Anlagenummernkreis
        End Get
        Set(ByVal value As String)
            m_SetzeSB_Anlagenummernkreis = value
        End Set
    End Property

    ''' <summary>
    ''' The adapter, table and connection for running numbers are created together in
    ''' InitNummernkreise and stay alive for this object's lifetime, so later sets can write back
    ''' through the same adapter.
    ''' </summary>
    Private _daNummernkreise As SqlClient.SqlDataAdapter
    Private _dtNummernkreise As DataTable
    Private _nummernKreiseSqlConnection As SqlConnection
    Private _RMTrace As galvolin.common.xptrace.XPTrace

    ''' <summary>
    ''' Indexer keyed by year and number range. The value text is "running number/two-digit year";
    ''' the getter returns String.Empty when no row matches.
    ''' </summary>
    Default Friend Property NummernkreisAkte(iJahrgang As Integer, iNummernkreis As Integer, Optional bCommitTrans As Boolean = False) As String
        Get
            Dim value As String = String.Empty
            Dim dRow As DataRow
            ' Lazy load: the first read or write fills the table, so callers need no separate
            ' initialisation.
            If _dtNummernkreise Is Nothing Then InitNummernkreise()
            For Each dRow In _dtNummernkreise.Rows
                If CInt(dRow("iJahrgang")) = iJahrgang And
                   CInt(dRow("iNummernkreis")) = iNummernkreis Then
                    ' Takes the year text from its third character on, so year 1999 with running
                    ' number 17 gives "17/99". A year with fewer than three digits would throw
                    ' here.
                    value = CInt(dRow("lLaufendeNummer")) & "/" & iJahrgang.ToString.Substring(2)
                    Exit For
                End If
            Next
            Return value
        End Get
        Set(value As String)
            Dim dRowNew As DataRow
            Dim dRow As DataRow
            Dim gefunden As Boolean = False
            If _dtNummernkreise Is Nothing Then InitNummernkreise()
            For Each dRow In _dtNummernkreise.Rows
                ' Rows already marked for deletion are skipped, so a later set for the same key
                ' adds a fresh row instead of touching the deleted one.
                If dRow.RowState = DataRowState.Deleted Then Continue For
                If CInt(dRow("iJahrgang")) = iJahrgang And
                   CInt(dRow("iNummernkreis")) = iNummernkreis Then
                    ' Setting String.Empty removes the key. It only marks the row deleted; the
                    ' database delete happens on a commit.
                    If value = String.Empty Then
                        dRow.Delete()
                    Else
                        ' Only the part before "/" is stored; "42/99" stores 42 and the year
                        ' suffix is ignored. A value without "/" makes IndexOf return -1, and
                        ' Substring then throws ArgumentOutOfRangeException.
                        dRow("lLaufendeNummer") = CInt(value.Substring(0, value.IndexOf("/")))
                    End If
                    gefunden = True
                    Exit For
                End If
            Next
            ' An empty value for a missing key adds nothing.
            If Not gefunden And value.Length > 0 Then
                dRowNew = _dtNummernkreise.NewRow
                dRowNew("iJahrgang") = iJahrgang
                dRowNew("iNummernkreis") = iNummernkreis
                dRowNew("lLaufendeNummer") = CInt(value.Substring(0, value.IndexOf("/")))
                _dtNummernkreise.Rows.Add(dRowNew)
            End If
            ' Without bCommitTrans the change stays in memory only; a later committed set writes
            ' all pending inserts, updates and deletes at once.
            If bCommitTrans Then
                Try
                    _nummernKreiseSqlConnection.Open()
                    ' SqlCommandBuilder derives the update and delete commands from the adapter's
                    ' SELECT. This needs that SELECT to include a key column, here GuidLfdNummern.
                    Dim cb As SqlCommandBuilder = New SqlCommandBuilder(_daNummernkreise)
                    _daNummernkreise.UpdateCommand = cb.GetUpdateCommand
                    _daNummernkreise.DeleteCommand = cb.GetDeleteCommand
                    _daNummernkreise.Update(_dtNummernkreise)
                Catch ex As Exception
                Finally
                    _nummernKreiseSqlConnection.Close()
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loads all running-number rows into memory. If the table does not exist, it first creates it
    ''' by running a SQL script from the network path and then creating database logins.
    ''' </summary>
    Private Sub InitNummernkreise()
        Dim sSqlQuery As String
        Dim sqlNCmd As SqlCommand
        ' The connection is opened here and kept in a field; the Finally block closes it, and the
        ' indexer setter reopens it for each commit.
        _nummernKreiseSqlConnection = CreateOpenNetAdoConnection
        Try
            sqlNCmd = New SqlCommand("spFastTableExist", _nummernKreiseSqlConnection)
            sqlNCmd.CommandType = CommandType.StoredProcedure
            sqlNCmd.Parameters.AddWithValue("@nvcTableName", "tblAktenLaufendeNummern")
            sqlNCmd.Parameters.Add("@retval", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
            sqlNCmd.ExecuteNonQuery()
            ' A return value of 0 from spFastTableExist means the table is absent; any other value
            ' skips the creation script.
            If CInt(sqlNCmd.Parameters("@retval").Value) = 0 Then
                'Tabelle existiert nicht
                Dim mssql As New galvolin.common.database.MSSQLFunktionen
                Dim sReader As System.IO.StreamReader = New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\aktenlfd.SQL", System.Text.Encoding.Default)
                Dim sDBScript As New System.Text.StringBuilder(sReader.ReadToEnd)
                sReader.Close()
                mssql.ExecuteScript(sqlNCmd.Connection.Database, sDBScript.ToString)
                mssql.CreateDatabaseLogins(sqlNCmd.Connection.Database)
            End If
            sqlNCmd = Nothing
            sSqlQuery = "SELECT GuidLfdNummern,iNummernkreis,iJahrgang,lLaufendeNummer FROM tblAktenLaufendeNummern"
            _daNummernkreise = New SqlClient.SqlDataAdapter(sSqlQuery, _nummernKreiseSqlConnection)
            _dtNummernkreise = New DataTable("tblNummernkreise")
            _daNummernkreise.Fill(_dtNummernkreise)
        Finally
            _nummernKreiseSqlConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an already opened connection, and the caller must close it. The timeout is 300
    ''' seconds. Either integrated security or the configured user and password is appended,
    ''' depending on the authentication mode.
    ''' </summary>
    Private ReadOnly Property CreateOpenNetAdoConnection() As SqlConnection
        Get
            Dim sSQLServerConnectionString As String
            Dim sSQLServerConnection As New SqlConnection
            sSQLServerConnectionString = "Data Source=" & RAPLATZ.sSQLServerName & ";Initial Catalog=" & DBGetName() & ";Connection Timeout=300;"
            If RAPLATZ.SQLAuthentifizierungsMode = RASQLAuthentifizierung.Integrated Then
                sSQLServerConnectionString &= "Integrated Security=SSPI;Persist Security Info=False"
            Else
                sSQLServerConnectionString &= "Integrated Security=false;" & _
                                              "User ID=" & RAPLATZ.sSQLServerBenutzer & ";" & _
                                              "Password=" & RAPLATZ.sSQLServerPWD
            End If
            sSQLServerConnection = New SqlClient.SqlConnection(sSQLServerConnectionString)
            sSQLServerConnection.Open()
            Return sSQLServerConnection
        End Get
    End Property

    ''' <summary>
    ''' Gives the database name: C_DATABASE alone when the data path and the pool path are the same.
    ''' </summary>
    Private Function DBGetName() As String
        Dim sDBName As String
        sDBName = C_DATABASE
        ' The comparison ignores case. When the paths differ, the name is "SELVOLIO", "_" and
        ' RAStripPath of the pool path.
        If RAPLATZ.sDatPath.ToLower = RAPLATZ.sPoolPath.ToLower Then
            Return sDBName
        Else
            Return sDBName & "_" & RARuntime.Instance.RAStripPath(RAPLATZ.sPoolPath)
        End If
    End Function

    ''' <summary>
    ''' Looks up the number range of a clerk (SB) in the semicolon-separated file pr\ablnum.txt
    ''' under the pool path. It returns the year and passes the first and last running numbers back
    ''' by reference. The result is -1 when the lookup is off, no line matches or the year field is
    ''' not a number.
    ''' </summary>
    Private Function AnlageNummernkreisErmitteln(SB As String, ByRef ErsteLfdNummer As Integer, ByRef LetzteLfdNummer As Integer) As Integer
        Dim bGefunden As Boolean = False
        Dim iJahrgang As Integer = -1
        Dim methodenname As String = "AnlageNummernkreisErmitteln"
        Try

            ' Without "A" in RADat entry 649 nothing is read, -1 is returned and both ByRef
            ' numbers keep the caller's values.
            If RARuntime.Instance.RADat(649).Contains("A") Then

                If _RMTrace.RADebugFlag Then _RMTrace.Monitor(methodenname, "In", SB)

                Dim retryCount As Integer = 0

                Dim file As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "pr", "ablnum.txt")

                Dim content As String

                ' The read is retried while the file is locked (IOException): up to ten attempts
                ' with 100 ms pauses. After that, or on any other error, the content is treated as
                ' empty, so no line matches.
                While True

                    Try
                        content = IO.File.ReadAllText(file, System.Text.Encoding.GetEncoding(1252))
                        Exit While
                    Catch ioEx As IO.IOException
                        'Zugriff ist fehlgeschlagen
                        retryCount += 1
                        If retryCount < 10 Then
                            System.Threading.Thread.Sleep(100)
                        Else
                            content = String.Empty
                            If _RMTrace.RADebugFlag Then _RMTrace.Monitor(methodenname, "Error", "ReadAllText", "TimeOut", ioEx.Message)
                            Exit While
                        End If
                    Catch ex As Exception
                        content = String.Empty
                        If _RMTrace.RADebugFlag Then _RMTrace.Monitor(methodenname, "Error", "ReadAllText", ex.Message)
                        Exit While
                    End Try

                End While

                Dim rows As String() = content.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

                For Each row As String In rows
                    Dim items As String() = row.Split(";"c)
                    ' A line needs at least six fields, with the clerk in field 1, the year in
                    ' field 0 and the first and last numbers in fields 4 and 5. Only the first
                    ' matching line counts.
                    If (items.GetUpperBound(0) > 4 AndAlso items(1) = SB) Then

                        Dim sbJahrgang As Integer
                        If Not Int32.TryParse(items(0), sbJahrgang) Then
                            sbJahrgang = -1
                        End If

                        If sbJahrgang >= 0 Then
                            iJahrgang = sbJahrgang
                        End If

                        ' TryParse sets the ByRef value to 0 when the field is not a number.
                        Int32.TryParse(items(4), ErsteLfdNummer)
                        Int32.TryParse(items(5), LetzteLfdNummer)
                        Exit For
                    End If
                Next

                ' bGefunden only decides whether the "Out" trace is written; it does not affect
                ' the return value.
                bGefunden = True

            End If

        Catch ex As Exception

            If _RMTrace.RADebugFlag Then _RMTrace.Monitor(methodenname, "Error", ex.Message)
            bGefunden = True

        End Try

        If bGefunden AndAlso _RMTrace.RADebugFlag Then _RMTrace.Monitor(methodenname, "Out", iJahrgang.ToString(), ErsteLfdNummer.ToString(), LetzteLfdNummer.ToString())

        Return iJahrgang

    End Function

    ''' <summary>
    ''' Derives a four-digit year from the text after the first "/". Val reads leading digits only,
    ''' so "123/24-1" gives 24, then 2024. Two-digit values below 51 map to 2000+, others to 1900+
    ''' ("5/99" gives 1999). Four-digit years are kept, and three or more than four digits give 0.
    ''' </summary>
    Private Function lAktenJahrgang(sAktenNr As String) As Integer
        Try
            Dim lJahr As Integer
            Dim iPos As Integer = InStr(sAktenNr, "/")
            lJahr = Val(Mid(sAktenNr, iPos + 1))
            ' A value of 0 is only accepted when it was written as "00", which then becomes 2000.
            ' "5/ab" returns 0, and a single "0" returns 0 directly.
            If lJahr = 0 Then
                Dim sJ As String = Mid(sAktenNr, iPos + 1)
                If Len(sJ) > 1 Then
                    If Asc(sJ) <> Asc("0") Then
                        Return 0
                    Else
                        If Asc(Mid(sJ, 2, 1)) <> Asc("0") Then
                            Return 0
                        End If
                    End If
                Else
                    Return lJahr
                End If
            End If
            Dim s As String = CStr(lJahr)
            Select Case Len(s)
                Case 3, Is > 4
                    Return 0
                Case Is < 3
                    If lJahr < 51 Then
                        lJahr = 2000 + lJahr
                    Else
                        lJahr = 1900 + lJahr
                    End If
            End Select
            Return lJahr
        Catch ex As Exception
            ' After the message box the function ends without Return, so a VB Function yields 0.
            MsgBox(ex.Message.ToString() & vbNewLine & ex.StackTrace.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "lAktenjahrgang")
        End Try
    End Function

    ''' <summary>
    ''' Only True for a non-empty text made of single characters between "0" and "9"; an empty text
    ''' gives False.
    ''' </summary>
    Private Function ZiffernTest(ByVal sText As String) As Boolean
        Dim iLen, i As Integer
        Dim sZeichen As String
        Dim bIO As Boolean = False
        'Die Funktion soll einen Wert zurückliefern, der angibt, ob der 
        'übergebene Text reine Ziffern beinhaltet.
        'Ist das der Fall, wird True, andernfalls wird False zurückgegeben.
        iLen = sText.Length
        If iLen > 0 Then
            bIO = True
            For i = 0 To iLen - 1
                sZeichen = sText.Substring(i, 1)
                If sZeichen < "0" Or sZeichen > "9" Then
                    bIO = False
                    Exit For
                End If
            Next i
        End If
        ZiffernTest = bIO
    End Function

    Private Function GetRestrictedText(ByVal Value As String, ByVal MaxLength As Integer) As String
        Return GetRestrictedText(Value, MaxLength, True)
    End Function

    ''' <summary>
    ''' Truncates before trimming, so the result can be shorter than MaxLength: " abc " with length
    ''' 3 gives " ab", then "ab". Nothing or empty gives String.Empty.
    ''' </summary>
    Private Function GetRestrictedText(ByVal Value As String, ByVal MaxLength As Integer, ByVal Trim As Boolean) As String
        Dim sReturnValue As String = String.Empty
        If Not String.IsNullOrEmpty(Value) Then
            If Value.Length > MaxLength Then
                Value = Value.Substring(0, MaxLength)
            End If
            If Trim Then
                If Value.StartsWith(" ") OrElse Value.EndsWith(" ") Then Value = Value.Trim()
            End If
            sReturnValue = Value
        End If
        Return sReturnValue
    End Function

    ''' <summary>
    ''' Splits a short designation "client/opponent" at the first "/". A trailing " -digit" suffix
    ''' is removed first. Example: "A ./. B -2" becomes "A ./. B", then client "A ." loses its
    ''' trailing dot and opponent ". B" its leading dot, giving "A" and "B". It returns True in
    ''' every case.
    ''' </summary>
    Private Function TrenneMandantGegner(sAktenkurzbezeichnung As String, ByRef sMandant As String, ByRef sGegner As String) As Boolean
        sAktenkurzbezeichnung = sAktenkurzbezeichnung.Trim.Replace(vbNullChar, String.Empty)
        If Right(sAktenkurzbezeichnung, 3) Like " -#" Then
            sAktenkurzbezeichnung = sAktenkurzbezeichnung.Substring(0, sAktenkurzbezeichnung.Length - 3)
        End If

        Dim index As Integer = sAktenkurzbezeichnung.IndexOf("/")

        ' A "/" in the first position does not count as a separator (index > 0), so the whole text
        ' becomes the client and sGegner keeps the value the caller passed in.
        If index > 0 Then
            sMandant = sAktenkurzbezeichnung.RASubString(0, index)
            sGegner = sAktenkurzbezeichnung.RASubString(index + 1)
        Else
            sMandant = sAktenkurzbezeichnung
        End If

        If Right(sMandant, 1) = "." Then
            sMandant = sMandant.RASubString(0, sMandant.Length - 1).Replace("/", String.Empty)
        End If
        If Left(sGegner, 1) = "." Then
            sGegner = sGegner.RASubString(1)
        End If

        sMandant = sMandant.Trim
        sGegner = sGegner.Trim
        Return True
    End Function

    ''' <summary>
    ''' Turns a file number into year, number and subfile through Split_Akte and reads the matching
    ''' GUIDAkte. If several rows match, the last one read wins. With no match the function returns
    ''' Guid.Empty, the default of an unassigned Guid result.
    ''' </summary>
    Private Function Get_GuidAkte(sAktennummer As String) As Guid
        Dim oAkte As structAkte
        oAkte = Split_Akte(sAktennummer)
        Dim lUnterAkte As Integer = oAkte.Unterakte
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Try
            reader = AdrAktDS.Fill_Data("SELECT GUIDAkte FROM tblakten WHERE iaktenjahrgang=" & oAkte.Jahrgang.ToString & " and ilaufendenummer=" & oAkte.Nummer.ToString & " and yIDunterakte=" & lUnterAkte.ToString)
            If reader.HasRows Then
                Do While reader.Read
                    Get_GuidAkte = CType(reader.Item("GUIDAkte"), Guid)
                Loop
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & vbNewLine & ex.StackTrace.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "HoleGuidAkte")
        Finally
            reader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Parses "number/year-subfile": "123/24-2" gives number 123, subfile 2, file text "123/24" and
    ''' year 2024. Years up to 50 get 2000 added and other values below 1900 get 1900 added, so 85
    ''' becomes 1985. Text without "/" returns an empty structAkte.
    ''' </summary>
    Private Function Split_Akte(lsAkte As String) As structAkte
        Dim lsUnterakte As String = String.Empty
        If Not lsAkte.Contains("/") Then Return New structAkte 'error
        Dim lsPrefix As Int32 = Val(lsAkte)
        ' A "-" in the first position is not treated as a subfile separator; the subfile then
        ' stays 0.
        If lsAkte.IndexOf("-") > 0 Then
            lsUnterakte = lsAkte.Split("-"c)(1)
            lsAkte = lsAkte.Split("-"c)(0)
        End If
        Dim lsAktenunterkonto As Int32 = Val(lsUnterakte)
        Dim lJahr As Int32 = Val(Mid(lsAkte, InStr(lsAkte, "/") + 1))
        If lJahr <= 50 Then
            lJahr += 2000
        ElseIf lJahr < 1900 Then
            lJahr += 1900
        End If
        Return New structAkte(lsAkte, lJahr, lsPrefix, lsAktenunterkonto, Guid.Empty)
    End Function

    ''' <summary>
    ''' Turns a number written with "." as thousands separator and "," as decimal separator into SQL
    ''' notation. Under such a culture 1234.5 prints as "1.234,5" and returns "1234.5".
    ''' </summary>
    Private Function Decimal_ToString(Value As Decimal) As String
        Dim neueString As String

        neueString = Replace(Replace(Value.ToString, ".", String.Empty), ",", ".")
        Return neueString
    End Function

    ''' <summary>
    ''' DateTime.MinValue stands for "no date" and is written to the database as NULL.
    ''' </summary>
    Private Function ToDBNull(value As DateTime) As Object
        If value = DateTime.MinValue Then
            Return DBNull.Value
        End If

        Return value
    End Function

    ''' <summary>
    ''' Same check as ToDBNull, but a missing date becomes a fixed date string instead of NULL.
    ''' </summary>
    Private Function ToNullDatum(value As DateTime) As Object
        If value = DateTime.MinValue Then
            Return "30.12.1899"
        End If

        Return value
    End Function


    Private Function Get_UpdateAkteSQLstring() As String
        'Updatetext bei bereits bestehender Akte
        Dim UpdateSQL As String = "UPDATE tblAkten SET" _
        & " bAkteAusDatenImport= @bAkteAusDatenImport,caktenumsatz=@caktenumsatz,cSaldoForderungskonto=@cSaldoForderungskonto,cSaldoAktenkonto=@cSaldoAktenkonto" _
        & ",cGegenstandswert=@cGegenstandswert,sMandant=@sMandant,sGegner=@sGegner,dtablage=@dtablage,dtanlage=@dtanlage,iablagenummer=@iablagenummer" _
        & ",yaktenart=@yaktenart,yanzahlauftraggeber=@yanzahlauftraggeber,yMindestzeit=@yMindestzeit,sGerichtsstand=@sGerichtsstand,shonorarschlüssel=@shonorarschlüssel" _
        & ",sVerfahrensStatus=@sVerfahrensStatus,sInsolvensverfahrensstatus=@sInsolvensverfahrensstatus,sMandatsStatus=@sMandatsStatus,sAktenstand=@sAktenstand,sKünftigeAktion=@sKünftigeAktion" _
        & ",saktenkurzbezeichnung=@saktenkurzbezeichnung,saktenbezeichnung=@saktenbezeichnung,saktenkennzeichen=@saktenkennzeichen,sAktenNotiz=@sAktenNotiz,sAktensachbearbeiter=@sAktensachbearbeiter" _
        & ",ireferat=@ireferat,sAktenStandort=@sAktenStandort,sbemerkung=@sbemerkung,yonlineAufschlagart=@yonlineAufschlagart,bwebakte=@bwebakte,sDezernat=@sDezernat,sDiktatzeichenErsteller=@sDiktatzeichenErsteller" _
        & ",iFarbeAktennotiz=@iFarbeAktennotiz,bRSVDeckungszusage=@bRSVDeckungszusage,dtHonorarvereinbarung=@dtHonorarvereinbarung,bHonorarvereinbarung=@bHonorarvereinbarung,sWaehrung=@sWaehrung,sAktenBezeichnungZusatz=@sAktenBezeichnungZusatz,dtEAkteArchivierung=@dtEAkteArchivierung"

        UpdateSQL += ",lAufbewahrungsfrist=@lAufbewahrungsfrist"
        UpdateSQL += ",bLoeschschutz=@bLoeschschutz"
        UpdateSQL += ",lPruefungGwG=@lPruefungGwG"
        'At 25883 Passwort für Aktenschutz hinzugefügt
        If RARuntime.Instance.RADat(635).Contains("2023.03.24") Then
            UpdateSQL += ",sPasswort=@sPasswort"
        End If

        UpdateSQL += " WHERE Guidakte = @GuidAkte "

        Return UpdateSQL
    End Function

    ''' <summary>
    ''' The INSERT also sets the identity columns (GuidAkte, year, running number, subfile, file
    ''' number). The column list and the VALUES list must keep the same order and count.
    ''' </summary>
    Private Function Get_NewAkteSQLstring() As String
        'INSERT-Text bei Neuanlage der Akte:
        Dim InsertSQL As String = "INSERT INTO tblAkten(GuidAkte,bAkteAusDatenImport,caktenumsatz,cSaldoForderungskonto,cSaldoAktenkonto,cGegenstandswert,sMandant,sGegner,dtablage,dtanlage," _
                & "iablagenummer,iaktenjahrgang,yIDUnterakte,yaktenart,yanzahlauftraggeber,iLaufendeNummer,yMindestzeit,sGerichtsstand,shonorarschlüssel,sVerfahrensStatus," _
                & "sInsolvensverfahrensstatus,sMandatsStatus,sAktenstand,sKünftigeAktion,saktenkurzbezeichnung,saktenbezeichnung,saktenkennzeichen,sAktenNotiz,sAktensachbearbeiter," _
                & "ireferat,sAktenStandort,sAktennummer,sbemerkung,yonlineAufschlagart,bwebakte,sDezernat,sDiktatzeichenErsteller,iFarbeAktennotiz,bRSVDeckungszusage,dtHonorarvereinbarung,bHonorarvereinbarung,sWaehrung,sAktenBezeichnungZusatz,dtEAkteArchivierung,lAufbewahrungsfrist,bLoeschschutz,lPruefungGwG"

        'At 25883 Passwort für Aktenschutz hinzugefügt
        If RARuntime.Instance.RADat(635).Contains("2023.03.24") Then
            InsertSQL += ", sPasswort"
        End If

        InsertSQL += ")"

        InsertSQL += "VALUES(@GuidAkte, @bAkteAusDatenImport,@caktenumsatz,@cSaldoForderungskonto,@cSaldoAktenkonto,@cGegenstandswert,@sMandant,@sGegner,@dtablage,@dtanlage," _
                & "@iablagenummer,@iaktenjahrgang,@yIDUnterakte,@yaktenart,@yanzahlauftraggeber,@iLaufendeNummer,@yMindestzeit,@sGerichtsstand,@shonorarschlüssel,@sVerfahrensStatus," _
                & "@sInsolvensverfahrensstatus,@sMandatsStatus,@sAktenstand,@sKünftigeAktion,@saktenkurzbezeichnung,@saktenbezeichnung,@saktenkennzeichen,@sAktenNotiz,@sAktensachbearbeiter," _
                & "@ireferat,@sAktenStandort,@sAktennummer,@sbemerkung,@yonlineAufschlagart,@bwebakte,@sDezernat,@sDiktatzeichenErsteller,@iFarbeAktennotiz,@bRSVDeckungszusage,@dtHonorarvereinbarung,@bHonorarvereinbarung,@sWaehrung,@sAktenBezeichnungZusatz,@dtEAkteArchivierung,@lAufbewahrungsfrist,@bLoeschschutz,@lPruefungGwG"

        'At 25883 Passwort für Aktenschutz hinzugefügt
        If RARuntime.Instance.RADat(635).Contains("2023.03.24") Then
            InsertSQL += ", @sPasswort"
        End If

        InsertSQL += ")"

        Return InsertSQL
    End Function

End Class
