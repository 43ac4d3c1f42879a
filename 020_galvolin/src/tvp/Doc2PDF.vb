Namespace tvp

    ''' <summary>
    ''' Turns a Word document into a PDF through Word's automation (late bound, "Word.Application"):
    ''' the document is opened read-only, DATE fields are frozen to a given date where one is given,
    ''' and it is exported as PDF next to a temporary name. Word is started on first use and quit on
    ''' Dispose. Without Word (no automation server) CreatePDF throws.
    ''' </summary>
    Public Class Doc2PDF
        Implements IDisposable

        Private Const wdFormatPDF As Integer = 17
        Private Const wdDoNotSaveChanges As Integer = 0
        Private Const wdFieldDate As Integer = 31
        Private _word As Object

        Private ReadOnly Property Word As Object
            Get
                If _word Is Nothing Then
                    _word = CreateObject("Word.Application")
                    _word.Visible = False
                    _word.DisplayAlerts = 0
                End If
                Return _word
            End Get
        End Property

        Public Function CreatePDF(ByVal inputFile As String) As String
            Return CreatePDF(inputFile, Nothing)
        End Function

        ''' <summary>Returns the path of the new PDF (a temporary file).</summary>
        Public Function CreatePDF(ByVal inputFile As String, ByVal dateReplacement As String) As String
            Dim outputFile As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileNameWithoutExtension(inputFile) & "_" & Guid.NewGuid().ToString("N") & ".pdf")
            WithDocument(inputFile, Function(doc)
                                        FreezeDateFields(doc, dateReplacement)
                                        doc.ExportAsFixedFormat(OutputFileName:=outputFile, ExportFormat:=wdFormatPDF)
                                        Return True
                                    End Function)
            Return outputFile
        End Function

        ''' <summary>Opens the document read-only, runs work on it and closes it without saving.</summary>
        Friend Function WithDocument(Of T)(ByVal inputFile As String, ByVal work As Func(Of Object, T)) As T
            Dim doc As Object = Word.Documents.Open(FileName:=inputFile, ConfirmConversions:=False, ReadOnly:=True, AddToRecentFiles:=False, Visible:=False)
            Try
                Return work(doc)
            Finally
                doc.Close(SaveChanges:=wdDoNotSaveChanges)
            End Try
        End Function

        ''' <summary>Replaces the DATE fields by the given text (none when it is Nothing).</summary>
        Friend Shared Sub FreezeDateFields(ByVal doc As Object, ByVal dateReplacement As String)
            If dateReplacement Is Nothing Then Return
            For Each fld As Object In doc.Fields
                If CInt(fld.Type) = wdFieldDate Then
                    fld.Result.Text = dateReplacement
                    fld.Unlink()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _word IsNot Nothing Then
                Try
                    _word.Quit(SaveChanges:=wdDoNotSaveChanges)
                Finally
                    _word = Nothing
                End Try
            End If
        End Sub
    End Class
End Namespace
