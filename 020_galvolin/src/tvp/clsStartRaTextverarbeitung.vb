Namespace tvp

    ''' <summary>
    ''' Starts the office programs for the suite. Here: an Excel workbook turned into a PDF through
    ''' Excel's automation (late bound, "Excel.Application"); without Excel CreateObject throws.
    ''' </summary>
    Partial Public Class clsStartRaTextverarbeitung

        Private Const xlTypePDF As Integer = 0

        ''' <summary>Exports the workbook as a PDF (a temporary file) and returns its path.</summary>
        Public Function ConvertExcelToPDF(ByVal inputFile As String) As String
            Dim outputFile As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileNameWithoutExtension(inputFile) & "_" & Guid.NewGuid().ToString("N") & ".pdf")
            Dim excel As Object = CreateObject("Excel.Application")
            Try
                excel.DisplayAlerts = False
                Dim book As Object = excel.Workbooks.Open(Filename:=inputFile, ReadOnly:=True)
                Try
                    book.ExportAsFixedFormat(Type:=xlTypePDF, Filename:=outputFile)
                Finally
                    book.Close(SaveChanges:=False)
                End Try
            Finally
                excel.Quit()
            End Try
            Return outputFile
        End Function
    End Class
End Namespace
