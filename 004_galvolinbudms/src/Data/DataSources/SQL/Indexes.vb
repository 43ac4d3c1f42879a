' Adapters let code written against IDataRowReader read named values, with a fallback default,
' from either an open IDataReader or a DataRow. Plain index and column descriptions turn into SQL
' text through ToString. Indexes compare by Name, ignoring case.
Option Strict On
Option Explicit On
Imports ADODB
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain

Namespace Data.DataSources.SQL
    ''' <summary>
    ''' Reads values from the current record of an IDataReader. With the parameterless constructor,
    ''' DataReader must be set before GetValue is called.
    ''' </summary>
    Friend Class DataRowReaderForDatareader
        Implements IDataRowReader
        Private _reader As IDataReader
        Public Sub New(ByVal reader As IDataReader)
            _reader = reader
        End Sub
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Hands the name and default to the IDataReader GetValue extension.
        ''' </summary>
        Public Function GetValue(Of T)(ByVal name As String, ByVal [default] As T) As T Implements IDataRowReader.GetValue
            Return _reader.GetValue(name, [default])
        End Function

        Public Property DataReader() As IDataReader
            Get
                Return _reader
            End Get
            Set(ByVal value As IDataReader)
                _reader = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Reads values from a DataRow. A single instance can be pointed at one row after another.
    ''' </summary>
    Friend Class DataRowReaderForDataRow
        Implements IDataRowReader
        Private _row As DataRow
        Public Sub New(ByVal row As DataRow)
            _row = row
        End Sub
        Public Sub New()
        End Sub

        Public Function GetValue(Of T)(ByVal name As String, ByVal [default] As T) As T Implements IDataRowReader.GetValue
            Return _row.GetValue(name, [default])
        End Function

        ''' <summary>Reads the given row from now on (DataRow's setter); returns this reader.</summary>
        Public Function AttachToRecord(ByVal row As DataRow) As DataRowReaderForDataRow
            _row = row
            Return Me
        End Function

        Public Property DataRow() As DataRow
            Get
                Return _row
            End Get
            Set(ByVal value As DataRow)
                _row = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Describes one index column. The sort order starts as Ascending.
    ''' </summary>
    Friend Class IndexColumn

        Public Sub New()
            SortOrder = SortOrder.Ascending
        End Sub
        Public Property Name() As String
        Public Property SortOrder() As SortOrder

        ''' <summary>
        ''' Renders the column as "Name ASC" or "Name DESC". Any other sort order gives the bare
        ''' name; for example, Name "Col1" with Descending yields "Col1 DESC".
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case SortOrder
                Case SortOrder.Ascending
                    Return String.Format("{0} ASC", Name)

                Case SortOrder.Descending
                    Return String.Format("{0} DESC", Name)

                Case Else
                    Return String.Format("{0}", Name)
            End Select

        End Function
    End Class
    ''' <summary>
    ''' Describes an index. Two indexes are equal when their names match, ignoring case, so "IX_A"
    ''' equals "ix_a".
    ''' </summary>
    Friend Class Index
        Implements IEquatable(Of [Index])
        Public Sub New()
            IndexNulls = AllowNullsEnum.IndexNullsDisallow
        End Sub
        Public Property Name() As String
        Public Property PrimaryKey() As Boolean
        Public Property IndexNulls() As AllowNullsEnum
        Public Property Unique() As Boolean

        Public Property Clustered() As Boolean
        Public Property Columns() As IEnumerable(Of IndexColumn)

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As [Index] = TryCast(obj, [Index])
            Return If((other IsNot Nothing), String.Equals(Name, other.Name, StringComparison.InvariantCultureIgnoreCase), False)
        End Function

        ''' <summary>
        ''' Lowercases the name, so names that are equal except for case hash the same. Name must be
        ''' set before an Index is used as a hash key.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Name.ToLower().GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
        Public Overloads Function Equals(ByVal other As [Index]) As Boolean Implements IEquatable(Of [Index]).Equals
            Return If((other IsNot Nothing), String.Equals(Name, other.Name, StringComparison.InvariantCultureIgnoreCase), False)
        End Function
    End Class
End Namespace
