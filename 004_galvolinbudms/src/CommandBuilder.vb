' Builds parameterized INSERT, UPDATE, SELECT and DELETE commands on any DbConnection from a table
' name and a list of CommandParameter values. Each builder brackets table and column names, writes
' an @Name placeholder per parameter and binds a matching DbParameter through AddParameter.
' Conditions come from GetWhereClauseOnComparion, which looks up a format string in _Comparsions
' by the connection's runtime type, so conditions can only be built for SqlConnection and
' OleDbConnection; any other type throws KeyNotFoundException. Free-text extra conditions are
' joined to the generated ones by _formatAdditionalWhere.
Option Strict On
Option Explicit On

Module CommandBuilder
    Private _Comparsions As New Dictionary(Of Type, Dictionary(Of CommandComparsionOperator, String)) From {
        {
            GetType(SqlClient.SqlConnection),
            New Dictionary(Of CommandComparsionOperator, String) From {
                {CommandComparsionOperator.Equals, "{0}={1}"},
                {CommandComparsionOperator.NotEquals, "{0} NOT LIKE {1}"},
                {CommandComparsionOperator.Like, "{0} LIKE '%' + {1} + '%'"},
                {CommandComparsionOperator.NotLike, "{0} NOT LIKE '%' + {1} + '%'"},
                {CommandComparsionOperator.LessThan, "{0} < {1}"},
                {CommandComparsionOperator.LessThanOrEqual, "{0} <= {1}"},
                {CommandComparsionOperator.GreaterThan, "{0} > {1}"},
                {CommandComparsionOperator.GreaterThaOrEqual, "{0} >= {1}"},
                {CommandComparsionOperator.AsIs, "{0}"}
            }
        },
        {
            GetType(OleDb.OleDbConnection),
            New Dictionary(Of CommandComparsionOperator, String) From {
                {CommandComparsionOperator.Equals, "{0}={1}"},
                {CommandComparsionOperator.NotEquals, "{0}<>{1}"},
                {CommandComparsionOperator.Like, "{0} LIKE '%' + {1} + '%'"},
                {CommandComparsionOperator.NotLike, "{0} NOT LIKE '%' + {1} + '%'"},
                {CommandComparsionOperator.LessThan, "{0} < {1}"},
                {CommandComparsionOperator.LessThanOrEqual, "{0} <= {1}"},
                {CommandComparsionOperator.GreaterThan, "{0} > {1}"},
                {CommandComparsionOperator.GreaterThaOrEqual, "{0} >= {1}"},
                {CommandComparsionOperator.AsIs, "{0}"}
            }
        }
    }

    Public Enum CommandComparsionOperator
        Equals
        NotEquals
        [Like]
        NotLike
        LessThan
        GreaterThan
        LessThanOrEqual
        GreaterThaOrEqual
        ''' <summary>
        ''' AsIs puts the parameter's Name into the SQL unchanged as the whole condition; the UPDATE
        ''' and SELECT builders bind no parameter for it.
        ''' </summary>
        AsIs
    End Enum

    ''' <summary>
    ''' Describes one column by its bare name (no brackets, no @), its value and the operator used
    ''' when it appears in a SET or WHERE list. AddParameter copies only Name and Value onto the
    ''' DbParameter, so Type and Size are not passed to the provider by this module.
    ''' </summary>
    Friend Structure CommandParameter
        Public Property Name As String
        Public Property Value As Object
            Get
                Return _Value
            End Get
            Set(value As Object)
                _Value = value
            End Set
        End Property
        Public Type As DbType
        Public Size As Integer
        Public Property ComparsionOperator As CommandComparsionOperator
            Get
                Return _ComparsionOperator
            End Get
            Set(ByVal value As CommandComparsionOperator)
                _ComparsionOperator = value
            End Set
        End Property

        ''' <summary>
        ''' Value stays Nothing; Size is set only for Int32 (4), String (255) and Boolean (1), and
        ''' any other type leaves it at 0.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As DbType)
            Me.Name = name
            Me.Type = type
            Select Case type
                Case DbType.Int32 : Me.Size = 4
                Case DbType.String : Me.Size = 255
                Case DbType.Boolean : Me.Size = 1
            End Select
        End Sub

        Public Sub New(ByVal name As String, ByVal type As DbType, ByVal size As Integer)
            Me.Name = name
            Me.Size = size
            Me.Type = type
        End Sub

        ''' <summary>
        ''' A string value with an explicit size; the type is always String.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As String, ByVal size As Integer)
            Me.Name = name
            Me.Value = value
            Me.Size = size
            Me.Type = DbType.String
        End Sub

        ''' <summary>
        ''' A string value with the default size of 255.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Value = value
            Me.Size = 255
            Me.Type = DbType.String
        End Sub

        ''' <summary>
        ''' An integer value; the type is Int32 and the size 4.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As Integer)
            Me.Name = name
            Me.Value = value
            Me.Size = 4
            Me.Type = DbType.Int32
        End Sub

        Private _Value As Object

        ''' <summary>
        ''' Doubled braces emit literal braces, so name Id with value 5 gives {Id: 5}.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{{{0}: {1}}}", Me.Name, Me.Value)
        End Function

        Private _ComparsionOperator As CommandComparsionOperator
    End Structure

    ''' <summary>
    ''' The command's CreateParameter returns the provider's own parameter type, so the same call
    ''' works for SqlCommand and OleDbCommand. The parameter is returned so callers can set more
    ''' properties, such as SourceVersion.
    ''' </summary>
    Public Function AddParameter(cmd As System.Data.Common.DbCommand, parameterName As String, parameterValue As Object) As System.Data.Common.DbParameter
        Dim parameter As System.Data.Common.DbParameter = cmd.CreateParameter
        parameter.ParameterName = parameterName
        parameter.Value = parameterValue
        cmd.Parameters.Add(parameter)
        Return parameter
    End Function

    ''' <summary>
    ''' Enumerates source at once, which forces the lambdas that add parameters to run before the
    ''' command text is built.
    ''' </summary>
    Public Sub ForEach(Of T)(source As IEnumerable(Of T), action As Action(Of T))
        For Each item As T In source
            action(item)
        Next
    End Sub

    Private Function GetWhereClauseOnComparion(connection As System.Data.Common.DbConnection, p As CommandParameter) As String
        If p.ComparsionOperator = CommandComparsionOperator.AsIs Then
            Return String.Format(_Comparsions(connection.GetType)(p.ComparsionOperator), String.Format("{0}", p.Name))
        Else
            Return String.Format(_Comparsions(connection.GetType)(p.ComparsionOperator), String.Format("[{0}]", p.Name), String.Format("@{0}", p.Name))
        End If

    End Function

    Public Function CreateInsertCommand(ByVal connection As System.Data.Common.DbConnection, ByVal transaction As System.Data.Common.DbTransaction, ByVal tableName As String, ByVal parameters As IEnumerable(Of CommandParameter)) As System.Data.Common.DbCommand
        Dim cmd As System.Data.Common.DbCommand = connection.CreateCommand
        Dim sFields = (From p In parameters Select String.Format("[{0}]", p.Name))
        Dim sValues = (From p In parameters Select String.Format("@{0}", p.Name))
        ForEach(parameters, Sub(p) AddParameter(cmd, String.Format("@{0}", p.Name), p.Value))
        ' The pattern matches text that begins with [ and ends with ], so Kunden becomes [Kunden]
        ' and [Kunden] is left unchanged.
        If Not tableName Like "[[]*[]]" Then tableName = String.Format("[{0}]", tableName)
        cmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", tableName, String.Join(",", sFields), String.Join(",", sValues))
        cmd.CommandType = CommandType.Text
        ' Without a transaction the command runs outside one, on the connection alone.
        If transaction IsNot Nothing Then
            cmd.Transaction = transaction
        End If
        Return cmd
    End Function

    Public Function CreateUpdateCommand(connection As System.Data.Common.DbConnection, transaction As System.Data.Common.DbTransaction, tableName As String, parameters As IEnumerable(Of CommandParameter), whereParameter As IEnumerable(Of CommandParameter), Optional ByVal additionalWhere As String = "") As System.Data.Common.DbCommand
        Dim cmd As System.Data.Common.DbCommand = connection.CreateCommand

        Dim sFields = (From p In parameters Select GetWhereClauseOnComparion(connection, p))
        Dim sWhere = (From p In whereParameter Select GetWhereClauseOnComparion(connection, p))

        ' SET parameters are bound before WHERE parameters, matching their order in the text. AsIs
        ' entries are skipped because their text holds no placeholder.
        ForEach(parameters, Sub(p) If p.ComparsionOperator <> CommandComparsionOperator.AsIs Then AddParameter(cmd, String.Format("@{0}", p.Name), p.Value).SourceVersion = DataRowVersion.Original)
        ForEach(whereParameter, Sub(p) If p.ComparsionOperator <> CommandComparsionOperator.AsIs Then AddParameter(cmd, String.Format("@{0}", p.Name), p.Value).SourceVersion = DataRowVersion.Current)

        ' The table name is always wrapped in brackets here, with no check for existing brackets.
        ' With no where parameters the text ends in WHERE followed only by the trimmed
        ' additionalWhere.
        cmd.CommandText = String.Format("UPDATE [{0}] SET {1} WHERE {2}{3}", tableName, String.Join(",", sFields), String.Join(" AND ", sWhere), _formatAdditionalWhere(additionalWhere, sWhere))
        cmd.CommandType = CommandType.Text
        If transaction IsNot Nothing Then
            cmd.Transaction = transaction
        End If
        Return cmd
    End Function

    ''' <summary>
    ''' Creates the command from the connection and leaves it without a transaction.
    ''' </summary>
    Public Function CreateSelectCommand(con As System.Data.Common.DbConnection, tableName As String, fieldsToSelect As IEnumerable(Of String), whereParameter As IEnumerable(Of CommandParameter), top As Integer, Optional ByVal additionalWhere As String = "", Optional ByVal distinct As Boolean = False) As System.Data.Common.DbCommand
        Dim cmd As System.Data.Common.DbCommand = con.CreateCommand
        Return _CreateSelectCommand(con, tableName, fieldsToSelect, whereParameter, top, additionalWhere, distinct, cmd)
    End Function

    ''' <summary>
    ''' The creator supplies the command, and its Connection's type chooses the comparison
    ''' templates.
    ''' </summary>
    Public Function CreateSelectCommand(con As galvolin.bu.dms.Data.DataSources.SQL.IConnectionCreator, tableName As String, fieldsToSelect As IEnumerable(Of String), whereParameter As IEnumerable(Of CommandParameter), top As Integer, Optional ByVal additionalWhere As String = "", Optional ByVal distinct As Boolean = False) As System.Data.Common.DbCommand
        Dim cmd As System.Data.Common.DbCommand = con.CreateCommand
        Return _CreateSelectCommand(con.Connection, tableName, fieldsToSelect, whereParameter, top, additionalWhere, distinct, cmd)
    End Function

    ''' <summary>
    ''' A Nothing field list selects *, and top &gt; 0 adds TOP n. The WHERE clause is emitted only
    ''' when at least one where parameter exists, so additionalWhere on its own is not added.
    ''' </summary>
    Private Function _CreateSelectCommand(con As System.Data.Common.DbConnection, ByRef tableName As String, fieldsToSelect As IEnumerable(Of String), whereParameter As IEnumerable(Of CommandParameter), top As Integer, ByRef additionalWhere As String, ByVal distinct As Boolean, ByRef cmd As System.Data.Common.DbCommand) As System.Data.Common.DbCommand
        Dim sb As New Text.StringBuilder("SELECT ")
        If distinct Then
            sb.Append("DISTINCT ")
        End If
        If top > 0 Then
            sb.AppendFormat("TOP {0} ", top)
        End If
        If fieldsToSelect Is Nothing Then
            sb.Append("* ")
        Else
            ' A field is bracketed unless it already is or contains "(", so Name becomes [Name]
            ' while MAX(Id) passes through unchanged.
            sb.Append(String.Join(",", From item As String In fieldsToSelect
                                  Select If(Not item Like "[[]*[]]" AndAlso Not item.Contains("("), String.Format("[{0}]", item), item)))
            sb.Append(" ")
        End If

        If Not tableName Like "[[]*[]]" Then tableName = String.Format("[{0}]", tableName)
        sb.AppendFormat("FROM {0} ", tableName)

        ' Unlike the other builders, this one accepts Nothing for whereParameter.
        If whereParameter IsNot Nothing AndAlso whereParameter.Any Then
            Dim sWhere = (From p In whereParameter Select GetWhereClauseOnComparion(con, p))
            ' Gives the extra text its " AND " or " " prefix before it is appended after the
            ' generated conditions.
            additionalWhere = _formatAdditionalWhere(additionalWhere, sWhere)

            For Each p In whereParameter
                If p.ComparsionOperator <> CommandComparsionOperator.AsIs Then AddParameter(cmd, String.Format("@{0}", p.Name), p.Value)
            Next

            sb.AppendFormat("WHERE {0}", String.Join(" AND ", sWhere))
            If Not String.IsNullOrEmpty(additionalWhere) Then
                sb.Append(additionalWhere)
            End If
        End If

        cmd.CommandText = sb.ToString
        cmd.CommandType = CommandType.Text
        Return cmd
    End Function

    ''' <summary>
    ''' Selects all columns with no TOP limit.
    ''' </summary>
    Public Function CreateSelectCommand(con As System.Data.Common.DbConnection, tableName As String, whereParameter As IEnumerable(Of CommandParameter), Optional ByVal additionalWhere As String = "", Optional ByVal distinct As Boolean = False) As System.Data.Common.DbCommand
        Return CreateSelectCommand(con, tableName, Nothing, whereParameter, 0, additionalWhere, distinct)
    End Function

    ''' <summary>
    ''' The explicit field list is kept, with no TOP limit.
    ''' </summary>
    Public Function CreateSelectCommand(con As System.Data.Common.DbConnection, tableName As String, fieldsToSelect As IEnumerable(Of String), whereParameter As IEnumerable(Of CommandParameter), Optional ByVal additionalWhere As String = "", Optional ByVal distinct As Boolean = False) As System.Data.Common.DbCommand
        Return CreateSelectCommand(con, tableName, fieldsToSelect, whereParameter, 0, additionalWhere, distinct)
    End Function

    ''' <summary>
    ''' Unlike UPDATE and SELECT, this builder binds a parameter for every where entry, including
    ''' AsIs ones.
    ''' </summary>
    Public Function CreateDeleteCommand(connection As System.Data.Common.DbConnection, transaction As System.Data.Common.DbTransaction, ByVal tableName As String,
                                        whereParameter As IEnumerable(Of CommandParameter),
                                        Optional ByVal additionalWhere As String = "") As System.Data.Common.DbCommand
        Dim cmd As System.Data.Common.DbCommand = connection.CreateCommand
        Dim sWhere = (From p In whereParameter Select GetWhereClauseOnComparion(connection, p))
        ForEach(whereParameter, Sub(p) AddParameter(cmd, String.Format("@{0}", p.Name), p.Value))
        If Not tableName Like "[[]*[]]" Then tableName = String.Format("[{0}]", tableName)
        cmd.CommandText = String.Format("DELETE FROM {0} WHERE {1}{2}", tableName, String.Join(" AND ", sWhere), _formatAdditionalWhere(additionalWhere, sWhere))
        cmd.CommandType = CommandType.Text
        If transaction IsNot Nothing Then
            cmd.Transaction = transaction
        End If
        Return cmd
    End Function

    ''' <summary>
    ''' Trims leading spaces. When generated conditions exist, the text gets " AND " unless it
    ''' already starts with AND or OR, in which case it gets one space: Deleted=0 becomes " AND
    ''' Deleted=0" and OR Id=1 becomes " OR Id=1". Without generated conditions the trimmed text
    ''' comes back with no prefix. TrimStart needs a non-Nothing argument.
    ''' </summary>
    Private Function _formatAdditionalWhere(additionalWhere As String, sWhere As IEnumerable(Of String)) As String
        additionalWhere = additionalWhere.TrimStart
        If sWhere.Any Then
            If Not String.IsNullOrEmpty(additionalWhere) AndAlso Not additionalWhere.StartsWith("AND", StringComparison.OrdinalIgnoreCase) AndAlso Not additionalWhere.StartsWith("OR", StringComparison.OrdinalIgnoreCase) Then
                additionalWhere = " AND " & additionalWhere
            Else
                additionalWhere = " " & additionalWhere
            End If
        End If
        Return additionalWhere
    End Function

End Module
