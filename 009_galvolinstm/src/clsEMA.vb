''' <summary>
''' Loads a semicolon-separated list of postal codes and places from the "standard" folder under the
''' working data path into a two-column table, then answers lookups against it. A postal code that
''' appears in exactly one row counts as a hit on its own. A code that appears in several rows also
''' needs the place name to match.
''' </summary>
Public Class clsEMA
    Private Const emaFileName As String = "Sofort-EMA.txt"
    Private emaFilePath As String
    Private emaFullFileName As String
    Private emaDataTable As DataTable

    Public Sub New()
        Dim workingFolder As String = common.ramain.RARuntime.Instance.RAPlatz.WorkingDatPath
        emaFilePath = IO.Path.Combine(workingFolder, "standard")
        emaFullFileName = IO.Path.Combine(emaFilePath, emaFileName)

        ' The file is read once, here in the constructor. If it is missing, File.ReadAllLines
        ' throws and no instance is created.
        emaDataTable = ReadEmaData()
    End Sub

    Private Function ReadEmaData() As DataTable

        Dim emaDataSet As New DataTable

        Dim emaLines As String() = IO.File.ReadAllLines(emaFullFileName)
        Dim emaLinesArray As String()() =
            (From line In emaLines
             Let lineArr As String() = line.Split(";")
            Select lineArr).ToArray

        'Namen erstellen
        Dim plzColumn As New DataColumn
        plzColumn.DataType = Type.GetType("System.String")
        plzColumn.ColumnName = "PLZ"
        emaDataSet.Columns.Add(plzColumn)

        Dim nameColumn As New DataColumn
        nameColumn.DataType = Type.GetType("System.String")
        nameColumn.ColumnName = "ORT"
        emaDataSet.Columns.Add(nameColumn)

        'Kopfzeile Überspringen
        Dim lineNumber As Integer = 1
        For Each entry In emaLinesArray
            If lineNumber > 1 Then
                Dim row As DataRow = emaDataSet.NewRow
                ' Each line's fields fill PLZ and then ORT in order. A line with more than two
                ' fields makes the ItemArray assignment throw.
                row.ItemArray = entry
                emaDataSet.Rows.Add(row)
            End If
            lineNumber += 1
        Next

        Return emaDataSet
    End Function

    Public Function IsSofortEMA(sPLZ As String, sOrt As String) As Boolean
        'Erst auf PLZ suchen
        Dim foundRowsCount As Integer = (From row In emaDataTable.Select
                                         Let x = row.Item(0).ToString()
                                         Where x = sPLZ).Count

        ' Example: "12345" appears in the rows "Berg" and "Bergdorf". A place of "Berg" matches
        ' both rows by prefix and returns True, while "Tal" matches neither and returns False.
        If foundRowsCount > 1 Then
            'Bei Treffer auf Ort suchen
            Dim foundRows As Integer = (From row In emaDataTable.Select
                                        Let x = row
                                        Where x("PLZ").ToString = sPLZ AndAlso x("ORT").ToString.StartsWith(sOrt)).Count
            If foundRows >= 1 Then
                Return True
            Else
                Return False
            End If
        ElseIf foundRowsCount = 1 Then
            ' A single postal-code hit returns True whatever place was passed in.
            Return True
        Else
            Return False
        End If
    End Function
End Class
