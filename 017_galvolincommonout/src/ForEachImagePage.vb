''' <summary>
''' One page of an image file handed to an ImagePageOperation: the page's bitmap (disposed by
''' ForEachImagePage after the call), its zero-based number and the file's page count.
''' </summary>
Friend Class ImagePageOperationArgs
    Inherits EventArgs

    Public ReadOnly Property Image As System.Drawing.Image
    Public ReadOnly Property PageIndex As Integer
    Public ReadOnly Property PageCount As Integer

    Public Sub New(ByVal image As System.Drawing.Image, ByVal pageIndex As Integer, ByVal pageCount As Integer)
        Me.Image = image
        Me.PageIndex = pageIndex
        Me.PageCount = pageCount
    End Sub
End Class

''' <summary>
''' Runs an operation on every page (frame) of an image file, in page order.
''' </summary>
Friend Module ForEachImagePage

    Public Sub InvokeForEachPageImage(ByVal filename As String, ByVal operation As ImagePageOperation, ByVal userdata As Object)
        Using src As System.Drawing.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(filename)))
            Dim count As Integer = 1
            Try
                count = src.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
            Catch ex As Exception
                count = 1
            End Try
            For i As Integer = 0 To count - 1
                If count > 1 Then src.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i)
                Using page As New System.Drawing.Bitmap(src)
                    page.SetResolution(src.HorizontalResolution, src.VerticalResolution)
                    operation(New ImagePageOperationArgs(page, i, count), userdata)
                End Using
            Next
        End Using
    End Sub

End Module
