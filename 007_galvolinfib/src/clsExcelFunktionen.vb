' Exports the contents of a DataGridView-based grid into a Microsoft Excel worksheet, which is
' driven through late-bound COM automation. The constructor starts Excel and keeps it in a field.
' ExportToExcel then picks or creates a workbook and sheet, writes an optional merged title,
' writes the visible column headers, and hands the rows to gridToExcel. It finally adds an
' optional merged footer below the data. RemoveEmptyCols maps grid display positions to worksheet
' columns so that hidden columns leave no gaps, and SpaltenName turns a column number into Excel
' letters for the merge ranges.
Imports galvolin.common.ramain


Public Class clsExcelFunktionen

    ''' <summary>
    ''' The Excel application and the current workbook are kept between calls, so a later
    ''' ExportToExcel with bMultitabs can add a sheet to the workbook of an earlier export.
    ''' </summary>
    Dim oXL, oBook

    ''' <summary>
    ''' Writes every visible, non-DBNull cell of every row into oSheet. Grid row r lands on
    ''' worksheet row startIndex + r + 1, and its column comes from RemoveEmptyCols + 1. Strings
    ''' that do not parse as Decimal are written as text, while other cells are formatted per export
    ''' kind by display index. On return startIndex has grown by the row count, which moves the
    ''' caller's running row.
    ''' </summary>
    Private Sub gridToExcel(ByVal grd As DataGridView, ByVal oSheet As Object, ByRef startIndex As Integer, ByVal artExcelübergabe As clsFunktionen.eFibuIFunktionsart)
        ' The prefix chosen inside the With block is reused by the final write after it. That
        ' write replaces the value with prefix & raw value but keeps any numberformat that was
        ' set.
        Dim sExcelformat = String.Empty
        Dim decValue As Decimal
        ' Counts the rows written so startIndex can be advanced at the end.
        Dim lngRn As Integer = 0

        For Each rw As DataGridViewRow In grd.Rows
            lngRn += 1

            For Each aZelle As DataGridViewCell In rw.Cells

                'nicht sichtbare Spalten ignorieren
                If aZelle.OwningColumn.Visible Then

                    'keine Leeren Zellen ausgeben (z.B. Werte aus dem Hintergrund)
                    If aZelle.Value Is DBNull.Value Then Continue For

                    'Zellwerte zuweisen
                    With oSheet.Cells(startIndex + aZelle.RowIndex + 1, RemoveEmptyCols(grd.Columns, aZelle.OwningColumn.DisplayIndex) + 1)

                        'Werte die keine Zahlen sind, als String übergeben (z.B. Buchungsnummern 08/2011)
                        If aZelle.ValueType Is GetType(System.String) And Not (Decimal.TryParse(aZelle.Value, decValue)) Then
                            ' A leading apostrophe makes Excel store the cell as text, so values
                            ' such as 08/2011 are not turned into dates or numbers.
                            sExcelformat = "'"
                            .Value = sExcelformat & aZelle.Value
                        Else
                            'negative Zahlen ausgeben:
                            Select Case artExcelübergabe

                                Case clsFunktionen.eFibuIFunktionsart.EAusgangsrechnung
                                    Select Case aZelle.OwningColumn.DisplayIndex
                                        ' For outgoing invoices only display columns 4 and 5 are
                                        ' handled. Other columns get no special value or format
                                        ' here.
                                        Case 4
                                            sExcelformat = "'" 'nur der Rechnung:
                                            .Value = aZelle.Value
                                        Case 5
                                            sExcelformat = String.Empty
                                            ' The amount passes through RAZahlr, and the sheet
                                            ' uses thousands grouping with two decimals.
                                            .Value = RARuntime.Instance.RAZahlr(aZelle.Value)
                                            .numberformat = "###.###.##0,00"
                                    End Select

                                Case clsFunktionen.eFibuIFunktionsart.Kontoauszüge
                                    Select Case aZelle.OwningColumn.DisplayIndex
                                        ' Display columns 1 to 4 and 7 stay text. Every other
                                        ' column is treated as an amount.
                                        Case 1 To 4, 7
                                            sExcelformat = "'" 'Nur Konto, Blatt, lfdNr., lfdNrSaldo, Buchungsnummer 
                                            .Value = aZelle.Value
                                        Case Else
                                            sExcelformat = String.Empty
                                            .Value = RARuntime.Instance.RAZahlr(aZelle.Value)
                                            .numberformat = "###.###.##0,00"
                                    End Select

                                Case clsFunktionen.eFibuIFunktionsart.Kassenbuch
                                    Select Case aZelle.OwningColumn.DisplayIndex
                                        ' Blatt is written as text and also given a four-digit
                                        ' number format.
                                        Case 6 'Blatt
                                            sExcelformat = "'"
                                            .Value = aZelle.Value
                                            .numberformat = "0000"
                                        Case 0 'Kennung
                                            sExcelformat = "'"
                                            .Value = aZelle.Value
                                        ' Display columns 0 to 3, 6, 7 and 10 are written as text,
                                        ' while the remaining columns are amounts.
                                        Case 1 To 3, 7, 10
                                            sExcelformat = "'"
                                            .Value = aZelle.Value
                                        Case Else
                                            sExcelformat = String.Empty
                                            .Value = RARuntime.Instance.RAZahlr(aZelle.Value)
                                            .numberformat = "###.###.##0,00"
                                    End Select

                                ' The balance list and the two alt kinds share one layout: the
                                ' account number in column 0 as text, and amounts everywhere else.
                                Case clsFunktionen.eFibuIFunktionsart.Saldenliste, clsFunktionen.eFibuIFunktionsart.alts, clsFunktionen.eFibuIFunktionsart.altf
                                    Select Case aZelle.OwningColumn.DisplayIndex
                                        Case 0 'Kontonummer zuerst
                                            sExcelformat = "'"
                                            .Value = aZelle.Value
                                            .numberformat = "0000"
                                        Case Else
                                            sExcelformat = String.Empty
                                            .Value = RARuntime.Instance.RAZahlr(aZelle.Value)
                                            .numberformat = "###.###.##0,00"
                                    End Select

                                Case clsFunktionen.eFibuIFunktionsart.Journal, clsFunktionen.eFibuIFunktionsart.AktenkontoBuchung
                                    Select Case aZelle.OwningColumn.DisplayIndex
                                        ' Display columns 0 and 9 get text plus a four-digit
                                        ' format, and 1 and 2 are plain text.
                                        Case 0, 9
                                            sExcelformat = "'" 'Blattnummer, Buchungsnummer, Belegnummer
                                            .Value = aZelle.Value
                                            .numberformat = "0000"
                                        Case 1, 2
                                            sExcelformat = "'"
                                            .Value = aZelle.Value
                                        Case Else
                                            sExcelformat = String.Empty
                                            .Value = RARuntime.Instance.RAZahlr(aZelle.Value)
                                            .numberformat = "###.###.##0,00"
                                    End Select
                            End Select
                        End If

                        'Ausrichtung Kopfzeile
                        Select Case aZelle.OwningColumn.DefaultCellStyle.Alignment
                            ' -4108, -4131 and -4152 are Excel's centre, left and right horizontal
                            ' alignment constants. Alignments other than these three middle ones
                            ' leave Excel's default.
                            Case DataGridViewContentAlignment.MiddleCenter : .HorizontalAlignment = -4108
                            Case DataGridViewContentAlignment.MiddleLeft : .HorizontalAlignment = -4131
                            Case DataGridViewContentAlignment.MiddleRight : .HorizontalAlignment = -4152
                        End Select

                    End With

                    'gespeicherten Text jetzt eintragen !!
                    oSheet.Cells(startIndex + aZelle.RowIndex + 1, RemoveEmptyCols(grd.Columns, aZelle.OwningColumn.DisplayIndex) + 1).Value = sExcelformat & aZelle.Value

                End If

            Next

        Next

        ' With header at row 1 and i = 2 passed in, a grid of 10 rows leaves i = 12 for the footer
        ' logic.
        startIndex += lngRn
    End Sub

    ''' <summary>
    ''' Does nothing if Excel was not started. Rows are laid out as: optional title in row 1, column
    ''' headers, then data from gridToExcel, then an optional footer two rows below the running
    ''' index.
    ''' </summary>
    Sub ExportToExcel(ByVal xpgrid1 As galvolin.ui.XPGrid,
                      ByVal artExcelübergabe As clsFunktionen.eFibuIFunktionsart,
                      Optional ByVal bMultitabs As Boolean = False,
                      Optional ByVal sName As String = "",
                      Optional ByVal sHeader As String = "",
                      Optional ByVal sFooter As String = "")

        Dim oSheet

        'noch nicht alle Spalten möglich
        Dim i As Integer = 1

        If oXL IsNot Nothing Then

            ' Reuses the first workbook only when a workbook already exists from an earlier call.
            ' Otherwise a new workbook is created and cut down to a single sheet.
            If bMultitabs And Not oBook Is Nothing Then 'mehrere Seiten in einem Arbeitsbuch
                oBook = oXL.workbooks.item(1)
                oSheet = oBook.Worksheets.Add 'neues Blatt hinzufügen
            Else ' für eine Seite einmal alles löschen
                oBook = oXL.Workbooks.Add
                ' Deletes the first sheet repeatedly until exactly one remains.
                Do While Not oBook.Worksheets.Count = 1 : oBook.Worksheets(1).Delete() : Loop
                oSheet = oBook.Worksheets(1)
            End If

            If sName.Length > 0 Then oSheet.name = sName

            oXL.Visible = True

            'Wenn Überschrift vorhanden, kann es nach unten gehen:
            If sHeader.Length > 0 Then
                With oSheet
                    ' Merges row 1 from A to the letter of ColumnCount - 1, e.g. 5 columns give
                    ' A1:D1. The title then pushes the headers down to row 3.
                    .Range("A1:" & SpaltenName(xpgrid1.ColumnCount - 1) & "1").Mergecells = True
                    .Cells(1, 1).value = sHeader
                End With
                i += 2
            End If

            For Each clm As DataGridViewColumn In xpgrid1.Columns
                If clm.Visible Then
                    ' Headers go into the same compacted columns that gridToExcel uses for the
                    ' data.
                    oSheet.Cells(i, RemoveEmptyCols(xpgrid1.Columns, clm.DisplayIndex) + 1).Value = clm.HeaderText
                End If
            Next

            i += 1

            'Tabelleninhalt exportieren
            gridToExcel(xpgrid1, oSheet, i, artExcelübergabe)

            If sFooter.Length > 0 Then
                ' The footer row is two below the advanced index, e.g. 12 becomes 14.
                i += 2
                With oSheet
                    .Range("A" & i & ":" & SpaltenName(xpgrid1.ColumnCount - 1) & i).Mergecells = True
                    .Cells(i, 1).value = sFooter
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts a 1-based column number into Excel letters by counting whole blocks of 26 for a
    ''' first letter. For example 28 leaves 2 after one subtraction, giving "AB", while 26 stays
    ''' "Z".
    ''' </summary>
    Private Function SpaltenName(ByVal Spaltennummer As Integer) As String

        Dim lngBuchstabe As Integer

        While Spaltennummer > 26
            Spaltennummer -= 26
            lngBuchstabe += 1
        End While

        If lngBuchstabe > 0 Then
            Return Chr(64 + lngBuchstabe) & Chr(64 + Spaltennummer)
        Else
            Return Chr(64 + Spaltennummer)
        End If
    End Function

    ''' <summary>
    ''' Returns the zero-based position of a display index among the visible columns by counting the
    ''' visible columns before it. For example, with display 0 hidden and 1 and 2 visible, display
    ''' index 2 gives 1, i.e. Excel column 2.
    ''' </summary>
    Private Function RemoveEmptyCols(ByRef Cols As DataGridViewColumnCollection, ByVal DisplayIndex As Integer) As Integer
        'Spaltennummer anpassen
        RemoveEmptyCols = 0
        For Each Col As DataGridViewColumn In Cols
            If Col.Visible And Col.DisplayIndex < DisplayIndex Then RemoveEmptyCols += 1
        Next
    End Function

    Public Sub New()
        'instanzieren
        oXL = Nothing
        ' Starts an Excel instance through late binding. All later calls go through this object.
        oXL = CreateObject("Excel.Application")
    End Sub

End Class
