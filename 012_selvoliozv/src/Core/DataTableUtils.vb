Imports System.Data
Imports System.Runtime.CompilerServices

Namespace Core
''' <summary>
''' Every getter returns Nothing for DBNull. The conversion is chosen by the column's DataType, not
''' by the runtime value, and unsupported column types throw NotImplementedException.
''' </summary>
Public Module DataTableUtils

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den String-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsString(table As DataTable, rowIndex As Integer, columnIndex As Integer) As String
        ' A row index out of range throws from Rows.
        Return AsString(table.Rows(rowIndex), columnIndex)
    End Function

    ''' <summary>
    ''' Gibt das Feld der Row mit gegebenen column-Index, gecastet auf den String-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsString(row As DataRow, columnIndex As Integer) As String
        If row.IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = row.Table.Columns(columnIndex).DataType
            If fieldType Is GetType(String) Then
                ' Strings are trimmed. The numeric branches below format with the current culture,
                ' so under German culture the Double 1.5 gives "1,5". Boolean gives "True" or
                ' "False".
                Return row.Field(Of String)(columnIndex)?.Trim
            ElseIf fieldType Is GetType(Double) Then
                Return row.Field(Of Double)(columnIndex).ToString
            ElseIf fieldType Is GetType(Decimal) Then
                Return row.Field(Of Decimal)(columnIndex).ToString
            ElseIf fieldType Is GetType(Byte) Then
                Return row.Field(Of Byte)(columnIndex).ToString
            ElseIf fieldType Is GetType(Short) Then
                Return row.Field(Of Short)(columnIndex).ToString
            ElseIf fieldType Is GetType(Integer) Then
                Return row.Field(Of Integer)(columnIndex).ToString
            ElseIf fieldType Is GetType(Date) Then
                ' Fixed format that ignores culture and drops the time of day.
                Return row.Field(Of Date)(columnIndex).ToString("dd.MM.yyyy")
            ElseIf fieldType Is GetType(Boolean) Then
                Return row.Field(Of Boolean)(columnIndex).ToString
            Else
                Throw New NotImplementedException("GetFieldAsString: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Datumstyp zurück.
    ''' </summary>
    <Extension>
    Public Function AsDateTime(table As DataTable, rowIndex As Integer, columnIndex As Integer) As Date?
        Return AsDateTime(table.Rows(rowIndex), columnIndex)
    End Function

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Datumstyp zurück.
    ''' </summary>
    <Extension>
    Public Function AsDateTime(row As DataRow, columnIndex As Integer) As Date?
        If row.IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = row.Table.Columns(columnIndex).DataType
            If fieldType Is GetType(String) Then
                Dim dtStr As String = row.Field(Of String)(columnIndex)
                Dim result As Date
                Dim resultDouble As Double = 0
                ' Text is parsed first as a date in the current culture. Only if that fails is it
                ' read as a number of days in OLE Automation format.
                If Date.TryParse(dtStr, result) Then
                    Return result
                ElseIf Double.TryParse(dtStr, resultDouble) Then
                    Try
                        ' Values outside the OLE Automation range throw ArgumentException, which
                        ' is returned as Nothing.
                        Return Date.FromOADate(resultDouble)
                    Catch ex As ArgumentException
                        Return Nothing
                    End Try
                Else
                    Return Nothing
                End If
            ElseIf fieldType Is GetType(Date) Then
                Return row.Field(Of Date)(columnIndex)
            ElseIf fieldType Is GetType(Double) Then
                Try
                    Return Date.FromOADate(row.Field(Of Double)(columnIndex))
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                Throw New NotImplementedException("GetFieldAsDateTime: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function


    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Decimal-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsDecimal(table As DataTable, rowIndex As Integer, columnIndex As Integer) As Decimal?
        Return AsDecimal(table.Rows(rowIndex), columnIndex)
    End Function
    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Decimal-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsDecimal(row As DataRow, columnIndex As Integer) As Decimal?
        If row.IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = row.Table.Columns(columnIndex).DataType
            If fieldType Is GetType(Double) Then
                Dim val As Double = row.Field(Of Double)(columnIndex)
                ' Convert.ToDecimal keeps at most 15 significant digits of a Double. It throws
                ' OverflowException for NaN, infinity or values beyond the Decimal range.
                Return Convert.ToDecimal(val)
            ElseIf fieldType Is GetType(Decimal) Then
                Return row.Field(Of Decimal)(columnIndex)
            ElseIf fieldType Is GetType(Byte) Then
                Dim val As Byte = row.Field(Of Byte)(columnIndex)
                Return Convert.ToDecimal(val)
            ElseIf fieldType Is GetType(Short) Then
                Dim val As Short = row.Field(Of Short)(columnIndex)
                Return Convert.ToDecimal(val)
            ElseIf fieldType Is GetType(Integer) Then
                Dim val As Integer = row.Field(Of Integer)(columnIndex)
                Return Convert.ToDecimal(val)
            ElseIf fieldType Is GetType(String) Then
                Dim valStr As String = row.Field(Of String)(columnIndex)
                Dim result As Decimal = 0
                ' Parsed with the current culture, so under German culture "1.234,5" gives 1234.5.
                ' Unparsable text returns Nothing.
                If Decimal.TryParse(valStr, result) Then
                    Return result
                Else
                    Return Nothing
                End If
            Else
                Throw New NotImplementedException("GetFieldAsDecimal: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Double-Typ zurück. 
    ''' </summary>
    <Extension>
    Public Function AsDouble(table As DataTable, rowIndex As Integer, columnIndex As Integer) As Double?
        Return AsDouble(table.Rows(rowIndex), columnIndex)
    End Function

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Double-Typ zurück. 
    ''' </summary>
    <Extension>
    Public Function AsDouble(row As DataRow, columnIndex As Integer) As Double?
        If row.IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = row.Table.Columns(columnIndex).DataType
            If fieldType Is GetType(Decimal) Then
                Dim val As Decimal = row.Field(Of Decimal)(columnIndex)
                Return Convert.ToDouble(val)
            ElseIf fieldType Is GetType(Double) Then
                Return row.Field(Of Double)(columnIndex)
            ElseIf fieldType Is GetType(Byte) Then
                Dim val As Byte = row.Field(Of Byte)(columnIndex)
                Return Convert.ToDouble(val)
            ElseIf fieldType Is GetType(Short) Then
                Dim val As Short = row.Field(Of Short)(columnIndex)
                Return Convert.ToDouble(val)
            ElseIf fieldType Is GetType(Integer) Then
                Dim val As Integer = row.Field(Of Integer)(columnIndex)
                Return Convert.ToDouble(val)
            ElseIf fieldType Is GetType(String) Then
                Dim valStr As String = row.Field(Of String)(columnIndex)
                Dim result As Double
                If Double.TryParse(valStr, result) Then
                    Return result
                Else
                    ' Unlike the Decimal and Integer getters, text that Double.TryParse rejects is
                    ' passed on here instead of returning Nothing.
                    Return Utils.ConvertStrToVal(valStr)
                End If
            Else
                Throw New NotImplementedException("GetFieldAsDouble: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Byte-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsByte(table As DataTable, rowIndex As Integer, columnIndex As Integer) As Byte?
        Return AsByte(table.Rows(rowIndex), columnIndex)
    End Function

    ''' <summary>
    ''' Gibt das Feld der Tabelle mit gegebenen row- und column-Index, gecastet auf den Byte-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsByte(row As DataRow, columnIndex As Integer) As Byte?
        If row.IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = row.Table.Columns(columnIndex).DataType
            If fieldType Is GetType(Double) Then
                Dim val As Double = row.Field(Of Double)(columnIndex)
                ' Rounds to the nearest even value, so 2.5 gives 2 and 3.5 gives 4. Values outside
                ' 0 to 255 throw OverflowException. Unlike the other getters, bad values here
                ' throw rather than return Nothing.
                Return Convert.ToByte(val)
            ElseIf fieldType Is GetType(Byte) Then
                Return row.Field(Of Byte)(columnIndex)
            ElseIf fieldType Is GetType(Short) Then
                Dim val As Integer = row.Field(Of Short)(columnIndex)
                Return Convert.ToByte(val)
            ElseIf fieldType Is GetType(Integer) Then
                Dim val As Integer = row.Field(Of Integer)(columnIndex)
                Return Convert.ToByte(val)
            ElseIf fieldType Is GetType(String) Then
                Dim val As String = row.Field(Of String)(columnIndex)
                ' Non-numeric or empty text throws FormatException, and numbers above 255 throw
                ' OverflowException.
                Return Convert.ToByte(val)
            Else
                Throw New NotImplementedException("GetFieldAsByte: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function

    ''' <summary>
    ''' Gibt die Zelle einer datatable als integer zurück, bzw. nichts, wenn sich keine Zelle im table Objekt 
    ''' mit row- und column-Index befindet. Der Wert wird aus einer Zahl, Zeichen oder Zeichenfolge gewonnen.
    ''' </summary>
    <Extension>
    Public Function AsInteger(table As DataTable, rowIndex As Integer, columnIndex As Integer) As Integer?
        ' Duplicates the logic of the row overload instead of delegating to it, so any change must
        ' be made in both places.
        If table.Rows(rowIndex).IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = table.Columns(columnIndex).DataType
            If fieldType Is GetType(Double) Then
                Dim val As Double = table.Rows(rowIndex).Field(Of Double)(columnIndex)
                ' Convert.ToInt32 rounds half to even, so 2.5 gives 2. Values beyond the Integer
                ' range throw OverflowException.
                Return Convert.ToInt32(val)
            ElseIf fieldType Is GetType(Byte) Then
                Return table.Rows(rowIndex).Field(Of Byte)(columnIndex)
            ElseIf fieldType Is GetType(Short) Then
                Return table.Rows(rowIndex).Field(Of Short)(columnIndex)
            ElseIf fieldType Is GetType(Integer) Then
                Return table.Rows(rowIndex).Field(Of Integer)(columnIndex)
            ElseIf fieldType Is GetType(String) Then
                Dim val As String = table.Rows(rowIndex).Field(Of String)(columnIndex)
                Dim result As Integer = 0
                ' Decimal text such as "12.5" and out-of-range numbers both return Nothing.
                If Integer.TryParse(val, result) Then
                    Return result
                Else
                    Return Nothing
                End If
            Else
                Throw New NotImplementedException("GetFieldAsInteger: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function

    ''' <summary>
    '''  Gibt das Feld der Row mit gegebenen column-Index, gecastet auf den Integer-Typ zurück.
    ''' </summary>
    <Extension>
    Public Function AsInteger(row As DataRow, columnIndex As Integer) As Integer?
        If row.IsNull(columnIndex) Then
            Return Nothing
        Else
            Dim fieldType As Type = row.Table.Columns(columnIndex).DataType
            If fieldType Is GetType(Double) Then
                Dim val As Double = row.Field(Of Double)(columnIndex)
                Return Convert.ToInt32(val)
            ElseIf fieldType Is GetType(Byte) Then
                Return row.Field(Of Byte)(columnIndex)
            ElseIf fieldType Is GetType(Short) Then
                Return row.Field(Of Short)(columnIndex)
            ElseIf fieldType Is GetType(Integer) Then
                Return row.Field(Of Integer)(columnIndex)
            ElseIf fieldType Is GetType(String) Then
                Dim val As String = row.Field(Of String)(columnIndex)
                Dim result As Integer = 0
                If Integer.TryParse(val, result) Then
                    Return result
                Else
                    Return Nothing
                End If
            Else
                Throw New NotImplementedException("GetFieldAsInteger: Der Typ wird noch nicht unterstützt.")
            End If
        End If
    End Function

    ''' <summary>
    ''' Überprüft, ob eine DataRow nur leere Zellen enthält.
    ''' </summary>
    ''' <param name="row">Die zu überprüfende DataRow.</param>
    ''' <returns>True wenn alle Zellen leer sind.</returns>
    <Extension>
    Public Function IsEmpty(row As System.Data.DataRow) As Boolean
        If row Is Nothing Then Throw New ArgumentNullException(NameOf(row))

        Dim cells As Object() = row.ItemArray
        ' DBNull converts to an empty string, so it counts as empty, and so does whitespace-only
        ' text. A value of 0 is not empty. A row with no columns returns True.
        Return cells.All(Function(cell) String.IsNullOrWhiteSpace(cell?.ToString()))
    End Function
End Module
End Namespace
