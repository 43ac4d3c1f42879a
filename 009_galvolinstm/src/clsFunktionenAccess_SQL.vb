' Wraps one ADO.NET connection, command and data adapter, created through a DbProviderFactory, for
' either an Access file over OleDb or a SQL Server catalog over SqlClient, and runs SQL text
' against them. The constructors and ChangeConnection pick the provider and build the connection
' string from runtime settings. Every query method then reuses the single shared command and opens
' the connection when it is closed. BeginTransaktion sets a flag that keeps Insert_Data and
' Update_Data from closing the connection after each statement, and CommitTransaktion or
' RollbackTransaktion clear it and close. The data methods mostly show errors in a message box
' rather than throwing them.
Option Strict Off
Option Explicit On
Imports System.Data.Common
Imports galvolin.common.database
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class clsFunktionenAccess_SQL
    Dim oConn As DbConnection
    Dim oCmd As DbCommand
    Dim oTrans As DbTransaction
    Dim oParameter As DbParameter
	''' <summary>
	''' Holds the reader last returned by Fill_Data; if a later Fill_Data fails, this earlier reader
	''' is returned again.
	''' </summary>
	Public oDRDaten As DbDataReader
	Dim oDA As DbDataAdapter
    Dim m_Database As String
    Dim m_bBeginTrans As Boolean
    Dim m_Passwort As String
    Dim m_bExclusive As Boolean
    ''' <summary>
    ''' True selects SqlClient; only the parameterless constructor sets it, so the constructor
    ''' taking a database name always builds an OleDb connection.
    ''' </summary>
    Dim m_bSQL As Boolean


	Public ReadOnly Property DBConnection() As DbConnection
		Get
			DBConnection = oConn
		End Get
	End Property

	Friend ReadOnly Property CmdCommand() As DbCommand
		Get
			CmdCommand = oCmd
		End Get
	End Property

	Friend ReadOnly Property DBParameter() As DbParameter
		Get
			DBParameter = oParameter
		End Get
	End Property

	Friend ReadOnly Property DBData_Adapter() As DbDataAdapter
		Get
			DBData_Adapter = oDA
		End Get
	End Property

	Friend ReadOnly Property Get_Transaction() As DbTransaction
		Get
			Get_Transaction = oTrans
		End Get
	End Property

	''' <summary>
	''' Insert_Data and Update_Data read this flag: while it is True they leave the connection open
	''' so later statements can still use oTrans.
	''' </summary>
	Private Property Begin_Transaction() As Boolean
		Get
			Begin_Transaction = m_bBeginTrans
		End Get
		Set(ByVal Value As Boolean)
			m_bBeginTrans = Value
		End Set
	End Property

	Public Sub BeginTransaktion()
		If oConn.State <> ConnectionState.Open Then
			oConn.Open()
		End If
		' The transaction belongs to this connection; Delete_Data, Insert_Data and Update_Data
		' attach it to the shared command before executing.
		oTrans = oConn.BeginTransaction
		Begin_Transaction = True
	End Sub

	Public Sub CommitTransaktion()
		Try
			' If Commit fails, a rollback is attempted and only a failing rollback is shown;
			' either way the flag is reset and the connection closed afterwards.
			oTrans.Commit()
		Catch ex As Exception
			Try
				oTrans.Rollback()
			Catch ex2 As Exception
				MsgBox(ex2.ToString, , "CommitTransaktion")
			End Try
		End Try
		Begin_Transaction = False
		oConn.Close()
	End Sub

	Public Sub RollbackTransaktion()
		Try
			oTrans.Rollback()
		Catch ex As Exception
			MsgBox(ex.ToString, , "RollbackTransaktion")
		End Try
		Begin_Transaction = False
		oConn.Close()
	End Sub

    Private ReadOnly Property DatasourceMDB() As String
		Get
            Dim sResult As String
            sResult = m_Database
            Return sResult
		End Get
	End Property

    Private Property DatabaseName As String
        Get
            Return m_Database
        End Get
        Set(ByVal value As String)
            m_Database = value
        End Set
    End Property

    Private Property Passwort As String
        Get
            Return m_Passwort
        End Get
        Set(ByVal value As String)
            m_Passwort = value
        End Set
    End Property

    Private Property bExclusive As Boolean
        Get
            Return m_bExclusive
        End Get
        Set(ByVal value As Boolean)
            m_bExclusive = value
        End Set
    End Property


    Public Function PruefeErweitereDatenbankstruktur() As Boolean

        Dim oparam As System.Data.SqlClient.SqlParameter
        Dim scmd As DbCommand

        ' Runs spFastTableExist for tblFibuKonto; when its return value is 0, fibu.SQL from the
        ' network path is executed against the connection's database and database logins are
        ' created.
        If (oConn.State = ConnectionState.Closed) Then
            oConn.Open()
        End If

        oparam = New System.Data.SqlClient.SqlParameter()
        ' scmd is the same object as oCmd, so CommandType stays StoredProcedure after this method;
        ' of the other methods only Insert_Data sets it back to Text.
        scmd = oCmd
        scmd.Connection = oConn
        scmd.CommandType = CommandType.StoredProcedure
        scmd.CommandText = "spFastTableExist"

        oparam.ParameterName = "@nvcTableName"
        oparam.DbType = DbType.String
        oparam.Size = 100
        oparam.Direction = ParameterDirection.Input
        oparam.Value = "tblFibuKonto"
        scmd.Parameters.Add(oparam)
        oparam = Nothing

        oparam = New System.Data.SqlClient.SqlParameter()
        oparam.Direction = ParameterDirection.ReturnValue
        oparam.ParameterName = "@retval"
        oparam.DbType = DbType.Int32
        scmd.Parameters.Add(oparam)
        oparam = Nothing

        oCmd.ExecuteNonQuery()

        Dim res As Integer = oCmd.Parameters("@retval").Value
        If res = 0 Then
            Dim oMSSQL As galvolin.common.database.MSSQLFunktionen = New MSSQLFunktionen
            Dim osr As New System.IO.StreamReader(RARuntime.Instance.RAPlatz.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\fibu.SQL", System.Text.Encoding.Default)
            Dim sSQL As New System.Text.StringBuilder(osr.ReadToEnd)
            osr.Close()
            oMSSQL.ExecuteScript(scmd.Connection.Database, sSQL.ToString)
            oMSSQL.CreateDatabaseLogins(scmd.Connection.Database)
        End If

        ' The parameters are cleared because the shared command would otherwise carry them into
        ' the next statement.
        scmd.Parameters.Clear()
        scmd = Nothing

        ' Returns True on every path that does not throw; failures propagate as exceptions.
        Return True
    End Function

    Friend Function Get_Connectionstring_Access() As String
        ' A 64-bit process uses the ACE 12.0 provider and a 32-bit one uses Jet 4.0. Both strings
        ' add User ID=Admin and the Jet password only when a password is set, and add Mode=Share
        ' Exclusive when bExclusive is True.
        If Environment.Is64BitProcess Then
            Return "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & DatasourceMDB & ";" & (If(m_Passwort.Length > 0, "User ID=Admin;Jet OLEDB:Database Password=" & m_Passwort & ";", "")) & (If(bExclusive, "Mode=Share Exclusive;", ""))
        Else
            Return "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & DatasourceMDB & ";" & (If(m_Passwort.Length > 0, "User ID=Admin;Jet OLEDB:Database Password=" & m_Passwort & ";", "")) & (If(bExclusive, "Mode=Share Exclusive;", ""))
        End If
    End Function
	Friend Function Get_Connectionstring_SQL() As String
		Dim sConnection As String
		' Mode 1 uses Windows integrated security (SSPI) with empty user fields; any other value
		' logs in with the stored SQL Server user and password, and both forms target the catalog
		' from SQLCatalog.
		If RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = 1 Then
			sConnection = "Data Source=" & RARuntime.Instance.RAPlatz.sSQLServerName & ";Persist Security Info=False;User ID=;Password=;Integrated Security=SSPI;Initial Catalog=" & SQLCatalog
		Else
			sConnection = "Persist Security Info=False;User ID=" & RARuntime.Instance.RAPlatz.sSQLServerBenutzer & ";Password=" & RARuntime.Instance.RAPlatz.sSQLServerPWD & ";Initial Catalog=" & SQLCatalog & ";Data Source=" & RARuntime.Instance.RAPlatz.sSQLServerName
		End If
		Return sConnection
	End Function

    ''' <summary>
    ''' Sets m_Database to "selvolio" when it is empty. Examples: with pool name "X" this gives
    ''' "selvolio_X". With sPoolPath "...\Pool2" different from sDatPath, it gives "selvolio_Pool2".
    ''' </summary>
    Private ReadOnly Property SQLCatalog() As String
        Get
            ' Writing the default back into m_Database means DatabaseName also returns "selvolio"
            ' from then on.
            If m_Database.Length = 0 Then
                m_Database = "selvolio"
            End If

            ' A pool name set through ChangeConnection takes precedence over the path comparison.
            If m_NeuerPoolname.Length > 0 Then
                Return "selvolio_" & m_NeuerPoolname
            ElseIf RARuntime.Instance.RAPlatz.sPoolPath <> RARuntime.Instance.RAPlatz.sDatPath Then
                ' The suffix is the text after the last backslash; if sPoolPath has none,
                ' LastIndexOf gives -1, so Substring(0) appends the whole path.
                Return DatabaseName.Trim & "_" & RARuntime.Instance.RAPlatz.sPoolPath.Substring(RARuntime.Instance.RAPlatz.sPoolPath.LastIndexOf("\") + 1).Trim
            Else
                Return m_Database.Trim
            End If
        End Get
    End Property

	Private Sub Create_DBconnection()
		' Each call creates a fresh connection, command and adapter through InitAdapter before
		' assigning the connection string, replacing the earlier objects.
		If m_bSQL = True Then
			InitAdapter("System.Data.SqlClient")
			oConn.ConnectionString = Get_Connectionstring_SQL()
		Else
			InitAdapter("System.Data.OleDb")
			oConn.ConnectionString = Get_Connectionstring_Access()
		End If
	End Sub


	Private Sub InitAdapter(ByVal sProvider As String)
		If sProvider IsNot Nothing Then
			Dim oProvider As DbProviderFactory

			' GetFactory throws when the invariant name is not registered with
			' DbProviderFactories.
			oProvider = DbProviderFactories.GetFactory(sProvider)
				oConn = oProvider.CreateConnection()
				oCmd = oProvider.CreateCommand()
				oCmd.Connection = oConn
				oDA = oProvider.CreateDataAdapter()
				' With Passthrough, unmapped source columns keep their own names, and AddWithKey
				' makes the adapter also bring primary key information into the DataTable.
				oDA.MissingMappingAction = MissingMappingAction.Passthrough
				oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey
				oParameter = oProvider.CreateParameter
		End If
	End Sub


	Public Function Fill_Data(ByVal sSQL As String) As DbDataReader
		If oCmd.Connection Is Nothing Then
			Fill_Data = Nothing
			Exit Function
		End If
		Try
			With oCmd
				.CommandText = sSQL
				If oConn.State = ConnectionState.Closed Then
					oConn.Open()
				End If
				' The connection is left open for the reader; nothing here closes it, and no
				' transaction is attached.
				oDRDaten = .ExecuteReader()
			End With
		Catch ex As Exception
			MsgBox(ex.Message, , "Fill_Data")
		End Try
		' After a failure this returns the reader from an earlier call, or Nothing if there was
		' none.
		Fill_Data = oDRDaten
	End Function

	Public Function Fill_Schema(ByVal sSQL As String) As DataTable
		If oCmd.Connection Is Nothing Then
			Fill_Schema = Nothing
			Exit Function
		End If

		With oCmd
			.CommandText = sSQL
			If oConn.State = ConnectionState.Closed Then
				oConn.Open()
			End If

			Dim oDT As New DataTable
			oDA.SelectCommand = oCmd
            ' The returned DataTable holds only column schema, with keys because of AddWithKey,
            ' and no rows; errors here are not caught.
            Fill_Schema = oDA.FillSchema(oDT, SchemaType.Mapped)
		End With
	End Function

    Public Function Execute_Command(ByVal sSQL As String, Optional ByVal bOhneFehlermeldung As Boolean = False) As Boolean
        If oCmd.Connection Is Nothing Then
            Execute_Command = False
            Exit Function
        End If

        With oCmd
            Try
                .CommandText = sSQL
                If .Connection.State = ConnectionState.Closed Then
                    .Connection.Open()
                End If
                ' Returns True only when exactly zero rows are reported, so an UPDATE that changes
                ' 3 rows returns False; the connection is left open either way.
                Execute_Command = (.ExecuteNonQuery = 0)
            Catch ex As Exception
                If Not bOhneFehlermeldung Then
                    MsgBox(ex.Message & vbNewLine & sSQL, , "Execute_Command")
                End If
                Execute_Command = False
            End Try
        End With
    End Function

	Public Function Delete_Data(ByVal sSQL As String) As Integer
		Dim lAffected As Integer = 0
		If oCmd.Connection Is Nothing Then
			Delete_Data = lAffected
			Exit Function
		End If
		With oCmd
			Try
				.CommandText = sSQL
				.Transaction = oTrans
				If .Connection.State = ConnectionState.Closed Then
					.Connection.Open()
				End If
				' Unlike Update_Data, this does not close the connection afterwards, and on error
				' it returns 0.
				lAffected = .ExecuteNonQuery()
			Catch ex As Exception
				MsgBox(ex.Message, , "Delete_Data")
			End Try
		End With
		Delete_Data = lAffected
	End Function

    Public Function Insert_Data(ByVal sSQL As String, Optional ByVal bReturnIdentity As Boolean = True) As String
        Dim lAffected As Integer
        Dim sResult As String = ""
        Dim sqlcmd As System.Data.Common.DbCommand
        If oCmd.Connection Is Nothing Then
            Insert_Data = sResult
            Exit Function
        End If

        sqlcmd = oCmd
        With sqlcmd
            Try
                .CommandText = sSQL
                .CommandType = CommandType.Text
                .Transaction = oTrans
                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                lAffected = .ExecuteNonQuery()
                ' After a successful insert, @@Identity is read on the same command and
                ' connection. If one row is inserted and gets id 57, the method returns "57"; with
                ' bReturnIdentity False it returns the row count "1". On error the result stays
                ' "".
                If lAffected > 0 And bReturnIdentity Then
                    .CommandText = "Select @@Identity"

                    sResult = .ExecuteScalar.ToString()
                Else
                    sResult = lAffected.ToString()
                End If
            Catch ex As Exception
                MsgBox(ex.Message & vbNewLine & sSQL, , "Insert_Data")
            End Try
            ' Outside a transaction the connection is closed after every insert; inside one it
            ' stays open so oTrans remains usable.
            If Begin_Transaction = False Then
                oConn.Close()
            End If
            Insert_Data = sResult
        End With
    End Function

	Public Function Update_Data(ByVal sSQL As String) As Integer
		Dim lAffected As Integer = 0
		If oCmd.Connection Is Nothing Then
			Update_Data = lAffected
			Exit Function
		End If
		With oCmd
			Try
				.CommandText = sSQL
				.Transaction = oTrans
				If .Connection.State = ConnectionState.Closed Then
					.Connection.Open()
				End If
				lAffected = .ExecuteNonQuery
			Catch ex As Exception
				MsgBox(ex.Message, , "Update_Data")
			End Try
		End With
		' Closes the connection only when no transaction is running, the same rule Insert_Data
		' follows.
		If Begin_Transaction = False Then
			oConn.Close()
		End If
		Update_Data = lAffected
	End Function


	Friend Sub beenden()
		If oConn IsNot Nothing Then
			If oConn.State = ConnectionState.Open Then
				oConn.Close()
			End If
		End If
		' After this oConn is Nothing; ChangeConnection rebuilds the connection.
		oConn = Nothing
	End Sub


	Public Sub New(ByVal sDatabasename As String, Optional ByVal sPasswort As String = "", Optional ByVal bExclusiv As Boolean = False)
		MyBase.New()
		' sDatabasename becomes the Access Data Source, and the password and exclusive flag feed
		' Get_Connectionstring_Access.
		DatabaseName = sDatabasename
		Passwort = sPasswort
		bExclusive = bExclusiv
		Create_DBconnection()
	End Sub


    Private m_NeuerPoolname As String = String.Empty
    ''' <summary>
    ''' Rebuilds the connection so that SQLCatalog resolves to "selvolio_" plus this pool name.
    ''' </summary>
    Public WriteOnly Property ChangeConnection() As String
        Set(ByVal Value As String)
            If oConn IsNot Nothing Then
                If oConn.State = ConnectionState.Open Then
                    ' The old connection is closed first because Create_DBconnection replaces it
                    ' with a new object.
                    oConn.Close()
                End If
            End If
            m_NeuerPoolname = Value
            Create_DBconnection()
        End Set
    End Property
    ''' <summary>
    ''' Leaves DatabaseName empty, so SQLCatalog falls back to "selvolio".
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DatabaseName = String.Empty
        ' Setting m_bSQL before Create_DBconnection makes the connection string come from
        ' Get_Connectionstring_SQL.
        m_bSQL = True
        Create_DBconnection()
    End Sub
End Class
