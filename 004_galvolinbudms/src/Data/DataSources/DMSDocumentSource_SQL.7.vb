' Saves DMS document fields to the tblElo_AktenArchiv table, keeps Postkorb Verfügungen and their
' status and flag values, and manages the SQL connections and transactions those writes run on.
' Writes use the shared Connection and m_Transaction, so a caller connects with ConnectionConnect
' or WriteConnectionConnect, calls BeginTransaction, saves, then calls Commit or Rollback.
' SaveDMSFieldValues writes nothing unless both the connection and the transaction exist. Reads
' such as CheckDataUpdate and the count query open their own connections through
' CreatConnectionCreator. Connection strings are built per ConnectionOpenMode, and opening a
' connection retries until the configured timeout, then asks the user whether to retry.
Imports System.Data.Common
Imports galvolin.bu.dms.Data.DMSDocumentChanged
Imports System.Text
Imports System.Windows.Forms
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace Data.DataSources
Partial Friend Class DMSDocumentSource_SQL
    Inherits DMSDocumentDataSourceBase
    Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents
    Implements IDataSourceVB6Bridge
    Implements IAkteChangeInfo

#Region "Development Instance control"
#End Region

#Region "Save Document Fields and Changes"


    ''' <summary>
    ''' Works out the status to store from the document's open-Verfügung state and BenPostfach, and
    ''' adjusts the VerfuegID flag bits and Benutzer in place. The status is only returned, not
    ''' written back. A negative result marks open Verfügungen and a positive one marks none.
    ''' </summary>
    Private Function SavePostkorbStatus(DMSDocumentFields As DMSDocumentFields, status As Long) As Long
        With DMSDocumentFields
            ' Starts from the stored status, so a case that changes nothing below (for example
            ' BenPostfach = -3 with nothing open and nothing changed) returns it unchanged.
            Dim lStatus As Long = .DataSourceDependentProperty_Long(mcs_DSProp_Status)
            Dim lVerfuegID = .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID)

            ' Open Verfügungen always force a negative status, even when BenPostfach matches none
            ' of the cases below.
            If .HatUnerledigteVerfugungen Then
                ' A zero status becomes -1 so that it still reads as negative. Any other value
                ' becomes its negative magnitude: 3 and -3 both give -3.
                lStatus = If(status = 0, -1, -Math.Abs(status))

                ' Only -1, -2 and 0 to 250 touch the flags. Other values keep VerfuegID and
                ' Benutzer and only get the negative status.
                Select Case (.BenPostfach)
                    Case -1 'Wird zum blauen Bot
                        ' Clearing with And Not &HC removes the 4 and 8 bits together. For
                        ' example, 13 (binary 1101) becomes 1.
                        .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID) = lVerfuegID And (Not &HC)
                    Case -2 'Wehrtenden Bot
                        .DataSourceDependentProperty_Long(mcs_DSProp_Benutzer) = .Benutzer
                        ' Sets the 4 bit and stores the document's own Benutzer. For example,
                        ' VerfuegID 1 becomes 5.
                        .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID) = lVerfuegID Or &H4
                    Case 0 To 250 'Andere Benutzer
                        ' Sets the 8 bit and moves Benutzer to the target BenPostfach. For
                        ' example, VerfuegID 5 becomes 13.
                        .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID) = lVerfuegID Or &H8
                        .DataSourceDependentProperty_Long(mcs_DSProp_Benutzer) = .BenPostfach
                End Select
            Else
                ' A changed open-Verfügung flag counts like BenPostfach -1: the Postkorb is
                ' cleared and BenPostfach is reset to -1.
                If (.BenPostfach = -1) OrElse (._HatUnerledigteVerfugungenObject.DataChanged = True) Then
                    .BenPostfach = -1
                    .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID) = lVerfuegID And (Not &HC)
                    ' Only the stored status is made positive; the status argument is ignored on
                    ' this path.
                    lStatus = System.Math.Abs(lStatus)
                ElseIf (.BenPostfach >= 0) Then
                    ' A target user with no open Verfügung turns the document into an open one.
                    ' This path sets HatUnerledigteVerfugungen itself and gives the same status
                    ' and 8-bit result as the branch above.
                    lStatus = If(status = 0, -1, -Math.Abs(status))
                    .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID) = lVerfuegID Or &H8
                    .HatUnerledigteVerfugungen = True
                    .DataSourceDependentProperty_Long(mcs_DSProp_Benutzer) = .BenPostfach
                End If
            End If

            ' Negative values (-1 or -|status|) go with open Verfügungen, and positive values go
            ' with none.
            Return lStatus
        End With

    End Function

    Friend Overrides Sub UpdateDocumentVerfügungStatus(doc As DMSDocument)
        ' Folgendes Problem:
        ' Falls ein Dokument gelöscht und sofort wiederhergestellt wird gibt es 2 potentielle Anwortdebiele:
        '   -   Status=0, VerfuegID=-6, Benutzer 0
        '   - 	Status=-1, VerfuegID=-12, Benutzer 0
        ' welches ergibt sich basierend auf dem vorherigen Status 
        Dim oldFieldDocument = New DMSDocumentFields(doc) ' for the time being need to clone old values BCX-873

        ' The snapshot above is taken before PrepareForSaving and the save, so the listener gets
        ' the values as they were and can compare them with the saved ones.
        Me.PrepareForSaving(doc)

        Me.SaveDMSFieldValues(doc)

        If Not DataChangedListener Is Nothing Then
            DataChangedListener.DMSDocumentChanged(Me, oldFieldDocument, doc, New DMSDocumentChangedAttributes())
        End If
        ' Called only after the listener has run, so the listener can still see which properties
        ' changed. The listener is notified whatever SaveDMSFieldValues returned.
        doc.SetPropertiesAsUnchanged()
    End Sub

    ''' <summary>
    ''' Inserts or updates one tblElo_AktenArchiv row from the fields and returns True when a write
    ''' was issued. Any exception is logged and rethrown, and the trace-out in Finally runs on every
    ''' path.
    ''' </summary>
    Friend Overrides Function SaveDMSFieldValues(DMSDocumentFields As DMSDocumentFields) As Boolean

        oTrace.Trace(XPtraceSysDebug.TE_DmsDataSourceLowLowlevel, XPsubTraceDbmCommands.TE_DmsDataSource_CreateParams, _
            "SaveDMSFieldValues")

        Try

            ' Both an open shared Connection and an active m_Transaction are needed. Without them
            ' the method returns False and writes nothing, so BeginTransaction must come after
            ' ConnectionConnect.
            If Not (Me.Connection Is Nothing) AndAlso Not m_Transaction Is Nothing Then


                With DMSDocumentFields
                    ' Maps the owner for the column: 0 is stored as 255, -1 as 0, and any other
                    ' value as itself. For example, owner 0 gives 255 and owner 5 gives 5.
                    Dim lDocumentOwner As Short = .DocumentOwner
                    If .DocumentOwner = 0 Then lDocumentOwner = 255
                    If .DocumentOwner = -1 Then lDocumentOwner = 0

                    ' The pool is stored upper-case, and an empty pool is stored as a single
                    ' space.
                    Dim sShortPool = Main.GetShortPool(DatPath, .Akte.PoolPath).ToUpper()
                    If String.IsNullOrEmpty(sShortPool) Then sShortPool = " "
                    Dim sSachbearbeiter = prepareSachbearbeiterForSaving(DMSDocumentFields)
                    ' A RecordID of zero or less means the row is new: the insert's return value
                    ' becomes the RecordID, so a later save of the same fields updates that row.
                    If .RecordID <= 0 Then

                        ' The Status, VerfuegID and Benutzer values come from the data-source
                        ' properties as they are at this point, so any status and flag changes
                        ' must be made on the fields before this call.
                        .RecordID = tblElo_AktenArchiv_Insert(.Akte, .AbsenderEmpfaenger, .Bemerkung, sSachbearbeiter, .Diktatzeichen, .Dateiname, .DateinameOrg, .Rubrik, .Schlagwort, sShortPool, .DataSourceDependentProperty_Long(mcs_DSProp_Benutzer), .DataSourceDependentProperty_Long(mcs_DSProp_Quelle), .DataSourceDependentProperty_Long(mcs_DSProp_Status), 0, .Dokumentdatum, .Geaendert, MyBase.GetFilePath(.DateinameDruck, "", False, ""), .DataSourceDependentProperty_String(mcs_DSProp_NotizBenutzer), lDocumentOwner, .DataSourceDependentProperty_Long(mcs_DSProp_ArchivID), .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID), .DataSourceDependentProperty_String(mcs_DSProp_WDM_XML), .WebAkteAbgeholtGesendetVonBenutzer, .EinfuegeDatum, RAToInteger(.OrdnerID, 0), .DataSourceDependentProperty_Long(mcs_DSProp_UrQuell), .DDNr, 0, .ParentDocRecordID)
                    Else
                        tblElo_AktenArchiv_Update(.Akte, .AbsenderEmpfaenger, .Bemerkung, sSachbearbeiter, .Diktatzeichen, .Dateiname, .DateinameOrg, .Rubrik, .Schlagwort, sShortPool, .DataSourceDependentProperty_Long(mcs_DSProp_Benutzer), .DataSourceDependentProperty_Long(mcs_DSProp_Quelle), .DataSourceDependentProperty_Long(mcs_DSProp_Status), 0, .Dokumentdatum, .Geaendert, MyBase.GetFilePath(.DateinameDruck, "", False, ""), .DataSourceDependentProperty_String(mcs_DSProp_NotizBenutzer), lDocumentOwner, .DataSourceDependentProperty_Long(mcs_DSProp_ArchivID), .DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID), .DataSourceDependentProperty_String(mcs_DSProp_WDM_XML), .WebAkteAbgeholtGesendetVonBenutzer, .EinfuegeDatum, RAToInteger(.OrdnerID, 0), .DataSourceDependentProperty_Long(mcs_DSProp_UrQuell), .DDNr, 0, .ParentDocRecordID, .RecordID)
                    End If

                End With
                Return True
            End If

            Return False
        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw ex
        Finally
            oTrace.Trace(XPtraceSysDebug.TE_DmsDataSourceLowLowlevel, XPsubTraceDbmCommands.TE_DmsDataSource_CreateParams, "SaveDMSFieldValues", False)
        End Try

    End Function ' SaveDMSFieldValues

    ''' <summary>
    ''' Builds the Sachbearbeiter column value. When the data source supports Vertrauensstellung and
    ''' the document has one, the name is replaced by "@" plus one character coding the first
    ''' co-user id.
    ''' </summary>
    Protected Overridable Function prepareSachbearbeiterForSaving(DMSDocumentFields As DMSDocumentFields) As String

        ' Without support, or without a Vertrauensstellung on the document, the Sachbearbeiter is
        ' stored as it is.
        If Me.SupportsVertrauensStellung Then

            If Not DMSDocumentFields.HasVertrauensStellung Then
                Return DMSDocumentFields.Sachbearbeiter
            End If

            Dim sVTName = New StringBuilder("@")
            '  wenn benutzer gelöscht wurde
            ' dann wird sachbearbeiter "ausgelassen" aber vertrauensstelle vermerkt
            ' und wenn der benutzer, der die vertrauensstelle innehat
            ' ebenfalls gelöscht wird
            ' gibt es zu dieser cousernummer keinen user abwer die stele existiert noch
            ' der für byte = nummer % 255 aufgehoben wird

            Dim firstCoUser = DMSDocumentFields.VertrauenstellungCoUserIds?.FirstOrDefault()
            If firstCoUser.HasValue Then

                ' Two bytes form one UTF-16 little-endian character: the low byte is the id Mod
                ' 255 and the high byte stays 0. For example, id 300 gives 45, which is character
                ' code 45. Ids 255 apart give the same character.
                Dim bindata As Byte() = CType(Array.CreateInstance(GetType(Byte), 2), Byte())
                bindata(0) = firstCoUser.Value Mod 255
                sVTName.Append(System.Text.Encoding.Unicode.GetString(bindata))

            End If

            Return sVTName.ToString()

        Else
            Return DMSDocumentFields.Sachbearbeiter
        End If

    End Function

    ''' <summary>
    ''' Puts the document into BenPostfach's Postkorb by creating a Postkorb Verfügung, or by
    ''' redirecting the first open one. Nothing happens for BenPostfach below 0 or when
    ''' CheckDataUpdate finds no VERSION row for "D1.04".
    ''' </summary>
    Friend Overrides Sub AddToPostkorb(doc As DMSDocument)
        With doc
            ' Vorhandesn Verfügungen löschen wenn Ben_Postfach >= -1
            ' Informationen für wiedervorlagen werden bei BenWV = True gesetzt 	
            If (.BenPostfach >= 0) Then
                Dim sMsg = "D1.04"
                If Me.CheckDataUpdate(sMsg, False, "Data") Then
                    '2015-04-16 Der gleiche Code für VB6/DCOM und VB6/ra7const; Code soll nur mehr hier bleiben
                    ' Zuerst die DOC Feld Collection lesen, wenn keine Verfügung drinnen dann deaktivieren, bis auf Ben_Postfach >= -1
                    Dim VerfuegungCollection As IEnumerable(Of DMSDocumentVefuegungFields) = Nothing
                    ' Only stored records are queried. For a new record or RecordID 0 the filtered
                    ' collection stays Nothing, and a fresh Verfügung is created below.
                    If Not doc.IsANewRecord And doc.RecordID <> 0 Then

                        QueryVerfuegungen(New DMSDocumentFields() {doc})
                        If Not doc.VerfuegungCollection.IsNullOrEmpty Then
                            '2015-04-20    Ausgelassene Postkörbe
                            VerfuegungCollection = From item As DMSDocumentVefuegungFields In doc.VerfuegungCollection _
                                Where Not (item.Erledigt OrElse item.IsDeleted)
                        End If
                    End If

                    ' With no open, undeleted Verfügung, a new Postkorb entry is created for
                    ' BenPostfach with the current time.
                    If VerfuegungCollection.IsNullOrEmpty Then
                        Using Verfügung = New DMSDocumentVerfuegung(doc.DataSource)
                            Verfügung.ToUserID = .BenPostfach
                            Verfügung.Type = DMSDocumentVefuegungFields.EnumType.Postkorb
                            Verfügung.Date = Date.Now
                            Verfügung.DMSDocumentRecordID = .RecordID
                            Verfügung.Save(doc) 'Mndt-Aktenzugriff
                        End Using
                    Else
                        '2015-02-09	Bei Verfügungen vom Typ 'Kopie' sollte ein Postkorb ganz normal angelegt werden
                        For Each item In VerfuegungCollection
                            ' Only the first open Postkorb-type Verfügung is redirected and
                            ' redated. If the open ones are all of another type, such as Kopie,
                            ' nothing is created or changed.
                            If item.Type = DMSDocumentVefuegungFields.EnumType.Postkorb AndAlso item.Erledigt = False Then
                                Using Verfügung = New DMSDocumentVerfuegung(doc.DataSource, item)
                                    Verfügung.ToUserID = .BenPostfach
                                    Verfügung.Type = DMSDocumentVefuegungFields.EnumType.Postkorb
                                    Verfügung.Date = Date.Now
                                    Verfügung.Save(doc) 'Mndt-Aktenzugriff
                                End Using
                                Exit For
                            End If

                        Next
                    End If

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when exactly one row was deleted. Zero rows, several rows or any exception
    ''' give False, and the exception is not passed on.
    ''' </summary>
    Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
        Try
            Return 1 = tblElo_AktenArchiv_Delete(doc.RecordID)
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region


#Region "Connection-Member"

    ''' <summary>
    ''' Cache the Connection Strings
    ''' </summary>
    Protected Function GetConnectionString(ByVal cm As ConnectionOpenMode) As String
        Dim sRet As String = Nothing
        ' Each mode's string is built once and then served from _ConnectionStringDic. A later
        ' change of ServerName or SecurityToken is not picked up here, while _OpenConnection calls
        ' _GetConnectionString directly and gets a fresh string.
        If Not _ConnectionStringDic.TryGetValue(cm, sRet) Then
            sRet = _GetConnectionString(cm)
            _ConnectionStringDic.Add(cm, sRet)
        End If
        Return sRet

    End Function

    ''' <summary>
    ''' Builds the connection string from the security token, database name, resolved server and the
    ''' configured connect timeout. The mode only affects which default token is used.
    ''' </summary>
    Protected Overridable Function _GetConnectionString(ByVal cm As ConnectionOpenMode) As String
        Tracer.funcIn(cm.ToString())
        Dim ret As String = Nothing

        ' no ServerName change at runtime
        ' Change of servername will require to change the ADO connections
        ' for emitters, see AkteDefinitionen
        Dim sServer As String = ServerName

        Dim DrbSQLServerName As String

        ' Server fallback order: ServerName first, then the Servername entry read by
        ' DrbExperiment01_GetConnectionString, then the workstation's sSQLServerName.
        If (String.IsNullOrEmpty(sServer)) Then
            DrbSQLServerName = DrbExperiment01_GetConnectionString("", False)
            If String.IsNullOrEmpty(DrbSQLServerName) Then
                sServer = RARuntime.Instance.RAPlatz.sSQLServerName
            Else
                sServer = DrbSQLServerName
            End If
        End If

        ' An explicitly set SecurityToken is used for every mode. Only without one does
        ' ExclusiveWrite get the default admin token and the other modes get the default token.
        Dim sToken = SecurityToken
        If sToken Is Nothing Then
            If cm = ConnectionOpenMode.ExclusiveWrite Then
                sToken = GetDefaultAdminSecurityToken()
            Else
                sToken = GetDefaultSecurityToken()
            End If
        End If
        ret = $"{sToken.ToString()};Initial Catalog={DatabaseName};Data Source={sServer};Database={DatabaseName};Connect Timeout={Main.Settings.iConnectionTimeout};"
        ' No case adds mode-specific settings, so ReadOnly and WriteOnly produce the same string.
        Select Case cm
            Case ConnectionOpenMode.ReadOnly
            Case ConnectionOpenMode.WriteOnly
            Case ConnectionOpenMode.ExclusiveWrite
        End Select
        Tracer.funcOut("ConnectionString=""{0}""", ret)

        Return ret
    End Function

    ' DrbExperiment01 Mandantenbestimmung eines DMS welche per ServerName erfolgt
    Function DrbExperiment01_GetConnectionString(Optional DBName As String = "", Optional bAsAdmin As Boolean = False) As String
        ' Reads the Servername entry of section Global from sql.ini. It returns an empty string
        ' unless RADat(283) contains "LSQL" (case-sensitive). Both parameters are unused.
        Dim IniDateiName As String = ""
        Dim sServerName As String
        Dim sUser As String

        ' Appending "x" and then removing "winexe\x" drops a trailing WinExe folder. For example,
        ' "C:\App\WinExe" becomes "c:\app\benutzer\sql.ini". The whole path is lower-cased.
        IniDateiName = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "x").ToLower.Replace("winexe\x", "") & "benutzer\sql.ini"

        sUser = RARuntime.Instance.RADat(283)

        If Not sUser.Contains("LSQL") Then
            Return String.Empty
        End If

        sServerName = RARuntime.Instance.RAGetProfile("Global", "Servername", "", IniDateiName)

        Return sServerName
    End Function


    Protected Overridable ReadOnly Property DBProvider As String
        Get
            Return "System.Data.SqlClient"
        End Get
    End Property


    ''' <summary>
    ''' Opens the given connection if it is not open yet, retrying until it succeeds, the user
    ''' cancels, or the current operation is stopped. It returns the connection, or Nothing on
    ''' cancel or stop. A Nothing argument is returned as it is.
    ''' </summary>
    Protected Overridable Function Connect(con As DbConnection) As DbConnection
        If Not con Is Nothing Then


            Dim beginTime As Date = Date.Now
            '!!!!! Timeout-Error Tasten bedient
            Dim ConnectionTimeout As Integer = Main.Settings.iConnectionTimeout
            Dim bHasLogged As Boolean = False
RetryConnection:
            If (con.State And ConnectionState.Open) <> ConnectionState.Open Then
                Try
                    con.Open()

                Catch ex As Exception
                    ' In this class HandleConnecionExceptions always returns False, so failures
                    ' are retried. An override returning True makes the exception propagate
                    ' instead.
                    If HandleConnecionExceptions(ex) Then
                        ErrorMessage(ex, True)
                        Throw
                    End If

                    ' Verbesserung für die Fehleranalyse nachträglich
                    ' aktivierbar machen
                    If (RARuntime.Instance.RADat(283).Contains("#conerror#")) Then
                        ' The first diagnostic call passes False and later ones pass True, because
                        ' bHasLogged is set after the first pass.
                        ErrorMessage(ex, bHasLogged)
                        If Not ex.InnerException Is Nothing Then
                            ErrorMessage(ex.InnerException, bHasLogged)
                        End If
                        bHasLogged = True
                    End If


                    ' The timeout counts from the first attempt or the last Retry. For example,
                    ' with 15 seconds, a failure after 3 s checks for a stop and loops, while a
                    ' failure after 16 s asks the user. Retry restarts the 15 s window.
                    If ((Date.Now - beginTime).TotalSeconds >= ConnectionTimeout) Then
                        ErrorMessage(ex, True)
                        If DialogResult.Cancel <> MessageBox.Show(String.Format("Fehler beim öffnen der Datenbank: {0}", ex.ToString()), "Öffnen der Datenbank", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) Then
                            beginTime = Date.Now
                        Else
                            Return Nothing
                        End If
                    Else
                        ' Between attempts inside the timeout, this call with 1000 is the only
                        ' pause and gives the only way out besides success.
                        If ExternCalls.ShouldStopCurrentOperation(1000) Then
                            Return Nothing
                        End If

                    End If

                    GoTo RetryConnection
                End Try
            End If
        End If

        Return con
    End Function

    ''' <summary>
    ''' Raises the internal-exception event for every failed open and returns False so that Connect
    ''' keeps retrying. Overrides decide which errors abort.
    ''' </summary>
    Protected Overridable Function HandleConnecionExceptions(ex As Exception) As Boolean
        FireOnInternalException(New galvolin.bu.dms.Exceptions.ExceptionEventArgs(ex))
        Return False
    End Function

    ''' <summary>
    ''' Gets a simple Connection Object.
    ''' </summary>
    Protected Overridable Function OpenConnection(con As DbConnection, Optional ByVal cm As ConnectionOpenMode = ConnectionOpenMode.ReadOnly) As DbConnection
        Return _OpenConnection(con, cm)
    End Function

    ''' <summary>
    ''' Creates the provider factory and a new connection on first use and passes it to Connect. A
    ''' passed-in connection keeps its existing connection string, so the mode only matters when con
    ''' is Nothing.
    ''' </summary>
    Private Function _OpenConnection(con As DbConnection, cm As ConnectionOpenMode) As DbConnection

        clsDebug().Trace(XPtraceSysDebug.TE_FunctionIn, "InitConnection")
        ' The counter is incremented on every open request and not decremented here, so the logged
        ' number counts opens, not live connections.
        If (Not _ConnectionLogger Is Nothing) Then
            _ConnectionLogger.logLine($"PID={System.Diagnostics.Process.GetCurrentProcess().Id} Anzahl Connections={System.Threading.Interlocked.Increment(_ConnectionCounter).ToString()} Stacktrace={System.Environment.StackTrace}")
        End If

        Try

            If con Is Nothing Then

                If Me.DBProviderFactory Is Nothing Then
                    DBProviderFactory = GetDBProviderFactory()
                End If


                Try
                    con = CreateConnection()
                    ' A fresh string is built here instead of taking the cached one from
                    ' GetConnectionString.
                    con.ConnectionString = _GetConnectionString(cm)
                Catch ex As Exception
                    ErrorMessage(ex, True)
                    Throw
                End Try

            End If
            Return Connect(con)

        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw
        Finally
            clsDebug().Trace(XPtraceSysDebug.TE_FunctionOut, "InitConnection")

        End Try

    End Function

    Protected Overridable Function GetDBProviderFactory() As DbProviderFactory
        ' Resolves the factory by its provider invariant name, which is System.Data.SqlClient
        ' unless DBProvider is overridden.
        Return DbProviderFactories.GetFactory(DBProvider)
    End Function

    Protected Overridable Function CreateConnection() As DbConnection
        Return DBProviderFactory.CreateConnection()
    End Function

    Public Overrides Function CanConnect() As Boolean
        Try
            ' Any failure to create or open a connection counts as not connectable, and the
            ' connection is disposed before returning.
            Using c = CreatConnectionCreator()
                Return c.Connection.State.HasFlag(ConnectionState.Open)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gets a simple Connection Object.
    ''' </summary>
    Friend Function OpenReadOnlyConnection() As DbConnection
        ' The caller owns the returned connection and should release it with CloseConnection.
        Dim c = OpenConnection(Nothing, ConnectionOpenMode.ReadOnly)
        SetDBLockingTimeout(c)

        Return c
    End Function

    ''' <summary>
    ''' Disposes the connection even if Disconnect throws. Nothing is a valid argument.
    ''' </summary>
    Friend Overridable Sub CloseConnection(con As DbConnection)
        Try
            Disconnect(con)
        Finally
            If Not con Is Nothing Then
                con.Dispose()
            End If

        End Try

    End Sub
    Public Overrides Function WriteConnectionConnect() As Boolean
        Return ConnectionConnect()
    End Function
    Protected Overridable Sub SetDBLockingTimeout(con As DbConnection)
        Using cmd = con.CreateCommand
            cmd.CommandType = CommandType.Text
            ' SET LOCK_TIMEOUT takes milliseconds and applies to the connection's session. For
            ' example, iCommandTimeout 30 gives 30000.
            cmd.CommandText = $"SET LOCK_TIMEOUT {Main.Settings.iCommandTimeout * 1000}"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Overrides Sub WriteConnectionDisconnect()
        ConnectionDisconnect()
    End Sub
    Protected Overridable Sub Disconnect(con As DbConnection)
        If Not con Is Nothing Then
            If Not (con.State.Equals(ConnectionState.Closed)) Then
                ' Waits for running commands, fetches and connection attempts to finish, polling
                ' every 50 ms with MyDoEvents, before Close is called.
                While con.State.Contains(ConnectionState.Executing) Or con.State.Contains(ConnectionState.Fetching) Or con.State.Contains(ConnectionState.Connecting)
                    MyDoEvents("Disconnect: Waiting to end active action", 50)
                End While
                Try
                    ' A Close error is only logged; the wait below still polls until the state is
                    ' Closed.
                    con.Close()
                Catch ex As Exception
                    ErrorMessage(ex, True)
                End Try
                While (con.State <> ConnectionState.Closed)
                    MyDoEvents("Disconnect: Waiting for disconnect", 50)
                End While
                EA_DeBug("Disconnect: disconnected")
            Else
                EA_DeBug("Disconnect: already disconnected")
            End If
        Else
            EA_DeBug("Disconnect: not connected at all")
        End If

    End Sub
#End Region

#Region "Transaction-Member"

    ''' <summary>
    ''' Transactions nest through the counter. Only the outermost call starts a real ReadUncommitted
    ''' transaction, and only if the shared Connection is already open.
    ''' </summary>
    Public Overrides Sub BeginTransaction()

        _IncrementTransactionCounter()
        _BeginTransactions()


        ' When RAdat(680) contains "N", no database transaction is used: writes run without
        ' m_Transaction, and SaveDMSFieldValues then returns False.
        If Not RARuntime.Instance.RAdat(680).Contains("N") Then
            If m_Transaction Is Nothing Then
                If Not Me.Connection Is Nothing Then
                    m_Transaction = Me.Connection.BeginTransaction(IsolationLevel.ReadUncommitted)
                End If

            End If

        End If


    End Sub

    Public Overrides Sub Commit()
        _DecrementTransactionCounter()

        If Not RARuntime.Instance.RAdat(680).Contains("N") Then
            ' Only the commit that brings the counter to 0 commits. For example, two
            ' BeginTransaction calls followed by one Commit leave the counter at 1 and commit
            ' nothing; the second Commit does.
            If Not m_Transaction Is Nothing And TrasactionCounter = 0 Then
                m_Transaction.Commit()
                m_Transaction.Dispose()
                m_Transaction = Nothing

            End If

        End If
        _CommitTransactions()

    End Sub

    ''' <summary>
    ''' Unlike Commit, this rolls back the whole database transaction at once, whatever the nesting
    ''' depth.
    ''' </summary>
    Public Overrides Sub Rollback()
        _ResetTransactionCounter()

        If Not RARuntime.Instance.RAdat(680).Contains("N") Then
            If Not m_Transaction Is Nothing Then
                m_Transaction.Rollback()
                m_Transaction.Dispose()
                m_Transaction = Nothing
            End If

        End If
        _RollbackTransactions()


    End Sub
#End Region

    Public Overrides Function WriteConnectionIsConnected() As Boolean
        Return ConnectionIsConnected()
    End Function

    Public Function ConnectionIsConnected() As Boolean
        If Me.Connection IsNot Nothing Then
            Return (Me.Connection.State And ConnectionState.Open) = ConnectionState.Open
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Opens or reopens the shared write connection in WriteOnly mode and sets its lock timeout. If
    ''' the user cancels, the previous Connection object is kept and False is returned.
    ''' </summary>
    Public Function ConnectionConnect() As Boolean
        Dim nCon As DbConnection = OpenConnection(Connection, ConnectionOpenMode.WriteOnly)
        If Not nCon Is Nothing Then
            Connection = nCon
            SetDBLockingTimeout(nCon)
        End If

        Return Not nCon Is Nothing
    End Function
    ''' <summary>
    ''' m_Transaction is only dropped here, not committed or rolled back, so Commit or Rollback must
    ''' come first.
    ''' </summary>
    Public Sub ConnectionDisconnect()
        Disconnect(Connection)
        If Not Connection Is Nothing Then
            Connection.Dispose()
            Connection = Nothing
        End If
        m_Transaction = Nothing
    End Sub

#Region "Fake-Data-Update"

    ''' <summary>
    ''' Implemented to ensure ra7webakte allows to work with new dmsapplication
    ''' </summary>
    Friend Function CheckDataUpdate(ByRef sVersionData As String, Optional bSet As Boolean = False, Optional sScriptName As String = "Data") As Boolean

        oTrace.Trace(XPtraceSysDebug.TE_FunctionIn, "CheckDataUpdate", bSet.ToString())

        Dim _CheckDataUpdate As Boolean = False
        Try


            ' The cached shortcut only applies to scripts other than "Data" and compares with the
            ' cached "Data" version. "Data" checks always query the table.
            If Not bSet AndAlso Not String.IsNullOrEmpty(_sVersionData) AndAlso Not sScriptName.Equals("Data") Then
                _CheckDataUpdate = sVersionData = _sVersionData
                Return _CheckDataUpdate
            End If

            _CheckDataUpdate = False
            ' An empty version returns False without touching the database.
            If Not String.IsNullOrEmpty(sVersionData) Then


                Using c = CreatConnectionCreator()
                    Using cmd = c.CreateCommand()
                        With cmd
                            ' Looks for the first matching row; with a match, sVersionsNr and liD
                            ' are read from it below.
                            .CommandText = $"{getSelectWith_TOP_Clause("sVersionsNr, liD FROM VERSION WHERE (sScriptName=@sScriptName) AND (sVersionsNr=@sVersionsNr)", 1, False)};"
                            AddNewParameter(.Parameters, "@sScriptName", DbType.String, , , "sScriptName", DataRowVersion.Original, sScriptName)
                            AddNewParameter(.Parameters, "@sVersionsNr", DbType.String, 255, , "sVersionsNr", DataRowVersion.Original, sVersionData)

                            Using dt = GetDataTable(cmd)
                                If bSet Then
                                    'ind Tabelle Version einfügen  INSERT INTO VERSION (sScriptName, sVersionsNr, dtDatum) VALUES ('Data', '1.DF1.9', #6/17/2005#);
                                    If dt.Rows.Count = 0 Then
                                        ' Inserts go through the shared write connection and join
                                        ' m_Transaction when one is active, so a later Rollback
                                        ' also removes the row.
                                        If WriteConnectionConnect() Then
                                            Using XX = Me.Connection.CreateCommand()
                                                With XX
                                                    .CommandText = "INSERT INTO VERSION (sScriptName, sVersionsNr, dtDatum) VALUES (@sScriptName, @sVersionsNr, @dtDatum);"
                                                    AddNewParameter(.Parameters, "@sScriptName", DbType.String, , , "sScriptName", DataRowVersion.Original, sScriptName)
                                                    AddNewParameter(.Parameters, "@sVersionsNr", DbType.String, 255, , "sVersionsNr", DataRowVersion.Original, sVersionData)
                                                    AddNewParameter(.Parameters, "@dtDatum", DbType.DateTime, 0, , "dtDatum", DataRowVersion.Original, DateTime.Now.ToString())
                                                    If Not Me.m_Transaction Is Nothing Then
                                                        .Transaction = m_Transaction
                                                    End If

                                                    _CheckDataUpdate = .ExecuteNonQuery() > 0

                                                End With 'XX
                                            End Using 'XX

                                        End If
                                    Else
                                        ' A found row counts as success even if the following date
                                        ' update affects no row, because _CheckDataUpdate is then
                                        ' set from that update.
                                        sVersionData = dt.Rows(0).GetValue("sVersionsNr", "")
                                        _CheckDataUpdate = True

                                        If _CheckDataUpdate Then
                                            If WriteConnectionConnect() Then
                                                Using XX = Me.Connection.CreateCommand()
                                                    With XX
                                                        ' liD comes from the row just read and is embedded
                                                        ' in the SQL as text, with 0 when missing.
                                                        .CommandText = $"UPDATE VERSION SET dtDatum=@dtDatum WHERE liD={dt.Rows(0).GetValue("liD", 0)};"
                                                        AddNewParameter(.Parameters, "@dtDatum", DbType.DateTime, 0, , "dtDatum", DataRowVersion.Original, DateTime.Now.ToString())

                                                        If Not Me.m_Transaction Is Nothing Then
                                                            .Transaction = m_Transaction
                                                        End If
                                                        _CheckDataUpdate = .ExecuteNonQuery() > 0
                                                    End With 'XX
                                                End Using 'XX
                                            End If


                                        End If
                                    End If

                                Else
                                    ' Read-only checks report only whether the pair exists and
                                    ' copy back the stored version.
                                    _CheckDataUpdate = dt.Rows.Count > 0
                                    If _CheckDataUpdate Then sVersionData = dt.Rows(0).GetValue("sVersionsNr", "")

                                End If

                            End Using 'ds

                        End With

                    End Using
                End Using
            End If

            If _CheckDataUpdate Then
                ' Only "Data" results are cached in _sVersionData for the shortcut above.
                If sScriptName.Equals("Data") Then _sVersionData = sVersionData

            End If

            Return _CheckDataUpdate

        Finally
            oTrace.Trace(XPtraceSysDebug.TE_FunctionOut, "CheckDataUpdate", $"{sVersionData}, {_CheckDataUpdate.ToString()}")

        End Try
    End Function

#End Region

    ''' <summary>
    ''' Adds a parameter only when its name is not present yet. A duplicate name is ignored, so the
    ''' first value wins. A size of -1 leaves the provider's default size.
    ''' </summary>
    Protected Sub AddNewParameter(Parameters As DbParameterCollection, parameterName As String,
                                Optional ByVal dbType As DbType = DbType.String,
                                   Optional ByVal size As Integer = -1,
                                   Optional ByVal direction As ParameterDirection = ParameterDirection.Input,
                                Optional ByVal sourceColumn As String = "",
                                Optional SourceVersion As DataRowVersion = DataRowVersion.Default,
                                Optional Value As Object = Nothing
                                   )
        If Parameters.Contains(parameterName) = False Then
            Dim a = DBProviderFactory.CreateParameter()
            a.ParameterName = parameterName
            a.DbType = dbType
            If size > -1 Then a.Size = size
            a.Direction = direction
            a.SourceColumn = sourceColumn
            a.SourceVersion = SourceVersion
            a.SourceColumnNullMapping = False
            a.Value = Value
            Parameters.Add(a)
        End If
    End Sub
    ''' <param name="tableName"></param>
    ''' <param name="parameters">The upddateables with Name=SourceColumn and Value=value</param>
    Protected Friend Function CreateInsertCommand(tableName As String, ParamArray parameters() As CommandBuilder.CommandParameter) As DbCommand
        ' Commands from these helpers use the shared Connection and m_Transaction, so they join
        ' the current transaction.
        Return CommandBuilder.CreateInsertCommand(Me.Connection, Me.m_Transaction, tableName, parameters)
    End Function
    ''' <param name="tableName"></param>
    ''' <param name="parameters">The upddateables with Name=SourceColumn and Value=value</param>
    Protected Friend Function CreateUpdateCommand(tableName As String,
                                                  parameters() As CommandBuilder.CommandParameter,
                                                  ParamArray whereParameter() As CommandBuilder.CommandParameter) As DbCommand
        Return CommandBuilder.CreateUpdateCommand(Me.Connection, Me.m_Transaction, tableName, parameters, whereParameter, "")
    End Function

    ''' <param name="tableName"></param>
    ''' <param name="whereParameter">The wherables with Name=SourceColumn and Value=value</param>
    Protected Friend Function CreateDeleteCommand(tableName As String, ParamArray whereParameter() As CommandBuilder.CommandParameter) As DbCommand
        Return CommandBuilder.CreateDeleteCommand(Connection, m_Transaction, tableName, whereParameter, "")
    End Function
    ''' <summary>
    ''' führt ein SELECT SCOPE_IDENTITY() bei datenbank aus und returniert den wert
    ''' </summary>
    ''' <remarks>
    ''' ACHTUNG falls cmd.connection Nothing, dann wird Connection und Transaction verwendet.
    '''     Falls eins von beiden Nothing -> exception
    '''</remarks>
    Protected Function SelectIDentity(cmd As DbCommand) As Integer
        ' Replaces the command text and clears the parameters, so cmd must already have run its
        ' insert. SCOPE_IDENTITY only sees inserts in the same session and scope.
        With cmd
            .CommandText = SelectIdentityCommandString()
            .CommandType = CommandType.Text
            .Parameters.Clear()
            Try
                If Not Me.m_Transaction Is Nothing Then
                    .Transaction = m_Transaction
                End If
                ' When no identity exists, SCOPE_IDENTITY returns NULL, CInt fails, and the method
                ' returns 0 after logging.
                Return CInt(.ExecuteScalar())
            Catch ex As Exception
                ErrorMessage(ex, True)
                Return 0
            End Try
        End With
    End Function

    Protected Overridable Function SelectIdentityCommandString() As String
        Return "SELECT SCOPE_IDENTITY();"

    End Function

#Region "tblElo_AktenArchiv"
#Region "Get"


    ''' <summary>
    ''' Counts at most firstCount rows with Quelle &gt;= 0, using the limited inner select from
    ''' getSelectWith_TOP_Clause. For example, with firstCount 100 and 250 matching rows it returns
    ''' 100. Any error gives 0.
    ''' </summary>
    Private Function tblElo_AktenArchiv_GetCountUndeleted(firstCount As Integer) As Integer
        Using c = CreatConnectionCreator()
            Using cmd = c.CreateCommand()
                With cmd
                    .CommandText = $"SELECT Count(A.Nr) AS AnzahlvonNr FROM ({getSelectWith_TOP_Clause("tblElo_AktenArchiv.Nr FROM tblElo_AktenArchiv WHERE (tblElo_AktenArchiv.Quelle>=0)", firstCount, False)}) AS A;"
                    .CommandType = CommandType.Text

                    Try

                        Return CInt(.ExecuteScalar())

                    Catch ex As Exception
                        Return 0
                    End Try


                End With 'cmd
            End Using 'c
        End Using 'c
    End Function

    Private Function tblElo_AktenArchiv_GetRecordDataTable(RecordID As Integer) As DataTable
        ' RecordID is an Integer, so the embedded value is always a plain number. The table may be
        ' empty if no row has that Nr.
        Return GetDataTable($"SELECT * FROM tblElo_AktenArchiv WHERE (Nr={RecordID});")
    End Function
#End Region
#End Region

End Class '[DMSDocumentSource_SQL]
End Namespace
