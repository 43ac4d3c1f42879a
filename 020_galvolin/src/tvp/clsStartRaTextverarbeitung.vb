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

        ''' <summary>
        ''' Whether the document is no mail merge main document (has no data source attached). Word
        ''' 2007 files and RTF are read directly; other formats are asked through Word's automation.
        ''' </summary>
        Public Function DocumentWithoutDataSource(ByVal sDateiname As String) As Boolean
            Select Case IO.Path.GetExtension(sDateiname).ToLowerInvariant()
                Case ".docx", ".docm", ".dotx", ".dotm"
                    Using zip = IO.Compression.ZipFile.OpenRead(sDateiname)
                        Dim settings = zip.GetEntry("word/settings.xml")
                        If settings Is Nothing Then Return True
                        Using reader As New IO.StreamReader(settings.Open())
                            Return Not reader.ReadToEnd().Contains("<w:mailMerge")
                        End Using
                    End Using
                Case ".rtf"
                    Return Not IO.File.ReadAllText(sDateiname).Contains("\mailmerge")
            End Select
            Using tv As New Doc2PDF()
                Return tv.WithDocument(sDateiname, Function(doc) String.IsNullOrEmpty(CStr(doc.MailMerge.DataSource.Name)))
            End Using
        End Function

        ''' <summary>
        ''' The final version of a document: a copy beside the original (sAbsoluteOrgFilepath) whose
        ''' DATE fields are frozen to sDatum, and with bCreatePDF its PDF. Returns the copy's path and,
        ''' with bCreatePDF, the PDF's path.
        ''' </summary>
        Public Function ErstelleEndfassung(ByVal sInputFile As String, ByVal sAbsoluteOrgFilepath As String, ByVal sDatum As String, ByVal bCreatePDF As Boolean) As String()
            Dim sFolder = IO.Path.GetDirectoryName(If(String.IsNullOrEmpty(sAbsoluteOrgFilepath), sInputFile, sAbsoluteOrgFilepath))
            Dim sEndfassung = IO.Path.Combine(sFolder, IO.Path.GetFileNameWithoutExtension(sInputFile) & "_Endfassung_" & Guid.NewGuid().ToString("N").Substring(0, 8) & IO.Path.GetExtension(sInputFile))
            Using tv As New Doc2PDF()
                tv.WithDocument(sInputFile, Function(doc)
                                                Doc2PDF.FreezeDateFields(doc, sDatum)
                                                doc.SaveAs2(FileName:=sEndfassung)
                                                Return True
                                            End Function)
                If Not bCreatePDF Then Return {sEndfassung}
                Return {sEndfassung, tv.CreatePDF(sEndfassung, sDatum)}
            End Using
        End Function
    End Class
End Namespace
