' Builds parameterized INSERT, UPDATE, SELECT and DELETE text commands on a given DbConnection.
' Table and column names are bracketed, and each parameter is named @ plus the CommandParameter's
' Name. Every SET or WHERE term comes from a template chosen by connection type and the
' parameter's operator, and _formatAdditionalWhere joins free-text criteria after those terms. The
' data-changing builders take an optional transaction, while the SELECT builders never set one.
Namespace Helper
    Friend Class CommandBuilder
        ''' <summary>
        ''' Templates are keyed by the connection's runtime type, then by operator; {0} receives the
        ''' bracketed column and {1} the @ parameter name. Only SqlConnection and OleDbConnection
        ''' are listed, so any other connection type, or an operator absent from the inner table,
        ''' makes the lookup throw KeyNotFoundException. The two tables differ only in their
        ''' NotEquals entry.
        ''' </summary>
        Private Shared _Comparsions As New Dictionary(Of Type, Dictionary(Of CommandComparsionOperator, String)) From {
            {GetType(System.Data.SqlClient.SqlConnection), New Dictionary(Of CommandComparsionOperator, String) From {
                         {CommandComparsionOperator.Equals, "{0}={1}"},
                         {CommandComparsionOperator.NotEquals, "{0} NOT LIKE {1}"},
                         {CommandComparsionOperator.Like, "{0} LIKE '%' + {1} + '%'"},
                         {CommandComparsionOperator.NotLike, "{0} NOT LIKE '%' + {1} + '%'"}
                     }},
            {GetType(System.Data.OleDb.OleDbConnection), New Dictionary(Of CommandComparsionOperator, String) From {
             {CommandComparsionOperator.Equals, "{0}={1}"},
             {CommandComparsionOperator.NotEquals, "{0}<>{1}"},
             {CommandComparsionOperator.Like, "{0} LIKE '%' + {1} + '%'"},
             {CommandComparsionOperator.NotLike, "{0} NOT LIKE '%' + {1} + '%'"}
         }}}

        Private Shared Function GetWhereClauseOnComparion(connection As System.Data.Common.DbConnection, p As CommandParameter) As String
            ' Example: Name City with Like on an OleDbConnection gives [City] LIKE '%' + @City +
            ' '%'; with Equals it gives [City]=@City.
            Return String.Format(_Comparsions(connection.GetType())(p.ComparsionOperator), String.Format("[{0}]", p.Name), String.Format("@{0}", p.Name))
        End Function

        Public Shared Function CreateInsertCommand(connection As System.Data.Common.DbConnection, transaction As System.Data.Common.DbTransaction, tableName As String, parameters As IEnumerable(Of CommandParameter)) As System.Data.Common.DbCommand

            Dim command As System.Data.Common.DbCommand = connection.CreateCommand()
            ' These projections are lazy and run inside String.Join, so parameters must yield the
            ' same items each time it is enumerated.
            Dim fieldNames As IEnumerable(Of String) = parameters.Select(Function(p) String.Format("[{0}]", p.Name))
            Dim fieldParams As IEnumerable(Of String) = parameters.Select(Function(p) "@" & p.Name)

            parameters.ForEach(Sub(p)
                                   command.AddParameter("@" & p.Name, p.Value)
                               End Sub)

            ' The Like pattern [[]*[]] matches text starting with [ and ending with ], so Orders
            ' becomes [Orders] while [Orders] stays unchanged.
            If Not tableName Like "[[]*[]]" Then
                tableName = String.Format("[{0}]", tableName)
            End If

            command.CommandText = String.Format(
                "INSERT INTO {0} ({1}) VALUES ({2})",
                tableName,
                String.Join(",", fieldNames),
                String.Join(",", fieldParams))

            command.CommandType = System.Data.CommandType.Text

            If transaction IsNot Nothing Then
                command.Transaction = transaction
            End If

            Return command

        End Function

        Public Shared Function CreateUpdateCommand(connection As System.Data.Common.DbConnection, transaction As System.Data.Common.DbTransaction, tableName As String, parameters As IEnumerable(Of CommandParameter), whereParameter As IEnumerable(Of CommandParameter), Optional additionalWhere As String = "") As System.Data.Common.DbCommand

            Dim command As System.Data.Common.DbCommand = connection.CreateCommand()
            ' SET terms reuse the comparison templates, so they read [Col]=@Col only while the
            ' parameter keeps the Equals operator.
            Dim fields As IEnumerable(Of String) = parameters.Select(Function(p) GetWhereClauseOnComparion(connection, p))
            Dim searchCriterion As IEnumerable(Of String) = whereParameter.Select(Function(p) GetWhereClauseOnComparion(connection, p))

            parameters.ForEach(Sub(p)
                                   ' SET parameters are tagged with the Original row version and
                                   ' WHERE parameters below with Current, on the parameter object
                                   ' AddParameter returns.
                                   command.AddParameter("@" & p.Name, p.Value).SourceVersion = DataRowVersion.Original
                               End Sub)


            whereParameter.ForEach(Sub(p)
                                       command.AddParameter("@" & p.Name, p.Value).SourceVersion = DataRowVersion.Current
                                   End Sub)
            command.CommandText = String.Format(
                "UPDATE [{0}] SET {1} WHERE {2}{3}",
                tableName,
                String.Join(",", fields),
                String.Join(" AND ", searchCriterion),
                _formatAdditionalWhere(additionalWhere, searchCriterion))

            command.CommandType = System.Data.CommandType.Text

            If transaction IsNot Nothing Then
                command.Transaction = transaction
            End If
            Return command

        End Function

        Public Shared Function CreateSelectCommand(con As System.Data.Common.DbConnection, tableName As String, fieldsToSelect As IEnumerable(Of String), whereParameter As IEnumerable(Of CommandParameter), top As Integer, Optional additionalWhere As String = "", Optional distinct As Boolean = False) As System.Data.Common.DbCommand
            Dim command As System.Data.Common.DbCommand = con.CreateCommand()
            Dim selectCommand As New System.Text.StringBuilder("SELECT ")

            If distinct Then
                selectCommand.Append("DISTINCT ")
            End If

            ' Zero or a negative top omits TOP, which is how the shorter overloads ask for all
            ' rows.
            If top > 0 Then
                selectCommand.AppendFormat("TOP {0} ", top)
            End If

            ' Nothing selects every column with *.
            If fieldsToSelect Is Nothing Then
                selectCommand.Append("* ")
            Else
                selectCommand.Append(
                    String.Join(",", fieldsToSelect.Select(Function(item) As String
                                                               If item Like "[[]*[]]" Then Return item
                                                               Return String.Format("[{0}]", item)
                                                           End Function)))
                selectCommand.Append(" ")
            End If

            If Not tableName Like "[[]*[]]" Then
                tableName = String.Format("[{0}]", tableName)
            End If
            selectCommand.AppendFormat("FROM {0} ", tableName)
            ' WHERE, its parameters and additionalWhere are emitted only when at least one where
            ' parameter exists; otherwise additionalWhere is ignored.
            If whereParameter IsNot Nothing AndAlso whereParameter.Any() Then
                Dim searchCriterion As IEnumerable(Of String) = whereParameter.Select(Function(p) GetWhereClauseOnComparion(con, p))

                additionalWhere = _formatAdditionalWhere(additionalWhere, searchCriterion)
                whereParameter.ForEach(Sub(p)
                                           command.AddParameter("@" & p.Name, p.Value)
                                       End Sub)
                ' FROM [T] already ends with a space, and the formatted additionalWhere brings its
                ' own leading space.
                selectCommand.AppendFormat("WHERE {0}", String.Join(" AND ", searchCriterion))
                If Not String.IsNullOrEmpty(additionalWhere) Then
                    selectCommand.Append(additionalWhere)
                End If
            End If

            command.CommandText = selectCommand.ToString
            command.CommandType = System.Data.CommandType.Text
            Return command
        End Function

        Public Shared Function CreateSelectCommand(con As System.Data.Common.DbConnection, tableName As String, whereParameter As IEnumerable(Of CommandParameter), Optional additionalWhere As String = "", Optional distinct As Boolean = False) As System.Data.Common.DbCommand
            ' Passes Nothing and 0, giving SELECT * with no TOP.
            Return CreateSelectCommand(con, tableName, Nothing, whereParameter, 0, additionalWhere, distinct)
        End Function

        Public Shared Function CreateSelectCommand(con As System.Data.Common.DbConnection, tableName As String, fieldsToSelect As IEnumerable(Of String), whereParameter As IEnumerable(Of CommandParameter), Optional additionalWhere As String = "", Optional distinct As Boolean = False) As System.Data.Common.DbCommand
            Return CreateSelectCommand(con, tableName, fieldsToSelect, whereParameter, 0, additionalWhere, distinct)
        End Function

        Public Shared Function CreateDeleteCommand(connection As System.Data.Common.DbConnection, transaction As System.Data.Common.DbTransaction, tableName As String, whereParameter As IEnumerable(Of CommandParameter), Optional additionalWhere As String = "") As System.Data.Common.DbCommand

            Dim command As System.Data.Common.DbCommand = connection.CreateCommand()
            Dim searchCriterion As IEnumerable(Of String) = whereParameter.Select(Function(p) GetWhereClauseOnComparion(connection, p))

            whereParameter.ForEach(Sub(p)
                                       command.AddParameter("@" & p.Name, p.Value)
                                   End Sub)

            If Not tableName Like "[[]*[]]" Then
                tableName = String.Format("[{0}]", tableName)
            End If
            command.CommandText = String.Format(
                "DELETE FROM {0} WHERE {1}{2}",
                tableName,
                String.Join(" AND ", searchCriterion),
                _formatAdditionalWhere(additionalWhere, searchCriterion))

            command.CommandType = System.Data.CommandType.Text

            If transaction IsNot Nothing Then
                command.Transaction = transaction
            End If

            Return command
        End Function

        ''' <summary>
        ''' The text is trimmed at the start; when terms exist it gets " AND " unless it begins with
        ''' AND or OR in any case, otherwise one space. Active=1 becomes " AND Active=1", and ORDER
        ''' BY Name also matches OR and becomes " ORDER BY Name". With no terms the trimmed text is
        ''' returned bare, and a Nothing value makes TrimStart throw.
        ''' </summary>
        Private Shared Function _formatAdditionalWhere(additionalWhere As String, sWhere As IEnumerable(Of String)) As String

            additionalWhere = additionalWhere.TrimStart()

            If sWhere.Any() Then
                If Not String.IsNullOrEmpty(additionalWhere) AndAlso
                    Not additionalWhere.StartsWith("AND", StringComparison.OrdinalIgnoreCase) AndAlso
                    Not additionalWhere.StartsWith("OR", StringComparison.OrdinalIgnoreCase) Then
                    additionalWhere = " AND " & additionalWhere
                Else
                    additionalWhere = " " & additionalWhere
                End If
            End If
            Return additionalWhere

        End Function

    End Class

    ''' <summary>
    ''' Name serves both as the bracketed column and as the @ parameter name, and ComparsionOperator
    ''' selects the template in _Comparsions.
    ''' </summary>
    Friend Structure CommandParameter

        Property Name As String
        Property Value As Object
        Property ComparsionOperator As CommandComparsionOperator

        Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
            ' Other operators must be assigned after construction.
            Me.ComparsionOperator = CommandComparsionOperator.Equals
        End Sub

        Public Overrides Function ToString() As String
            ' The doubled braces are literal, so Name Id with Value 5 prints {Id: 5}.
            Return String.Format("{{{0}: {1}}}", Me.Name, Me.Value)
        End Function

    End Structure

End Namespace
