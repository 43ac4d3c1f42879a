' Abstract base for one page of a document, with format-specific subclasses providing its rendered
' image, a PDF form, saving and creation. A shared factory chooses the subclass from a
' PreviewType. Thumbnail helpers build on AsImage and an optional black-and-white noise-reduction
' step taken from the image library. Dispose here only records that disposal happened; subclasses
' release their resources in their overrides.
Imports System.Drawing
Imports System.Drawing.Bitmap

Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.fileConversion.image

Namespace SplitAndMerge

    Public MustInherit Class SinglePageDoc
        Implements IDisposable

        ''' <summary>
        ''' Default thumbnail percentage when callers pass none.
        ''' </summary>
        Public Const SPD_THUMBNAIL_SIZE_PERCENT As Double = 50.0

        Protected _iWidth As Integer = 0
        Protected _iHeight As Integer = 0
        ''' <summary>
        ''' -1 means no page has been assigned yet.
        ''' </summary>
        Protected _iLogicalPgNr As Integer = -1

#Region "Public properties"
        Public MustOverride ReadOnly Property DefaultExt As String
        Public MustOverride ReadOnly Property FileType() As PreviewType
        Public MustOverride ReadOnly Property AsImage() As Image
        Public MustOverride ReadOnly Property AsPDF() As SimplePDFDocument
#End Region


#Region "Implementaion functions depend on the origin file format"
        Public MustOverride Function create() As SinglePageDoc

        Public MustOverride Sub saveToFile(ByVal sFilename As String)
#End Region

#Region "Public properties to access of the different attributes"
        Public Overridable ReadOnly Property Width As Integer
            Get
                Return _iWidth
            End Get
        End Property

        Public Overridable ReadOnly Property Height As Integer
            Get
                Return _iHeight
            End Get
        End Property

        Public Overridable ReadOnly Property LogicalPageNr As Integer
            Get
                Return _iLogicalPgNr
            End Get
        End Property
#End Region

#Region "Common public functionality"
        ''' <summary>
        ''' Consumer specifys the expected file type for a new document. This function will generate a new
        ''' single page object of the specified type and return it.
        ''' </summary>
        ''' <remarks>If function executed successfully the non-null return contains a new document, otherwise
        ''' the returned value is a nothing.</remarks>
        Shared Function create(ByVal fType As PreviewType) As SinglePageDoc
            ' Grafik yields a TIFF page and Text a PDF page; any other kind returns Nothing.
            Dim theNewObj As SinglePageDoc = Nothing
            Select Case fType
                Case PreviewType.Grafik
                    theNewObj = New TiffSinglePageDoc

                Case PreviewType.Text
                    theNewObj = New PDFSinglePageDoc

            End Select
            Return theNewObj
        End Function

        Public Overridable Function getThumbnail(Optional ByVal dPercent As Double = SPD_THUMBNAIL_SIZE_PERCENT) As Image
            Dim bmpThumb As Image = Nothing
            ' 50 percent becomes a factor of 0.5.
            Dim dFactor As Double = dPercent / 100

            Try
                ' The thumbnail is taken from AsImage; errors are reported and the result stays
                ' Nothing.
                bmpThumb = AsImage

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
            End Try

            Return bmpThumb
        End Function

        Public Overridable Function getThumbnailBW(Optional ByVal dPercent As Double = SPD_THUMBNAIL_SIZE_PERCENT) As Image

            Dim bmpThumb As Image = Nothing
            Try
                bmpThumb = getThumbnail(dPercent)
                If bmpThumb IsNot Nothing Then
                    Try
                        ' The cast requires AsImage to be a Bitmap; if it is not, or the filter
                        ' throws, the inner Catch reports it and the unfiltered image is returned.
                        Dim bmpFinal As Bitmap = process2NoiseReductionBW(DirectCast(bmpThumb, Bitmap))
                        ' The original image is disposed and replaced, so the caller owns only the
                        ' returned image.
                        bmpThumb.Dispose()
                        bmpThumb = bmpFinal

                    Catch ex As Exception
                        Call Helper.ErrorMessage(ex, True)
                    End Try
                End If

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
            End Try

            Return bmpThumb
        End Function

        Private Function thumbnailCallback() As Boolean
            Return False
        End Function

        Public Shared Function process2NoiseReductionBW(ByVal imgIn As Bitmap) As Bitmap
            Dim bmpOut As Bitmap = Nothing

            Try
                ' A new processing instance is created and disposed on every call; errors are
                ' reported and Nothing is returned.
                Using imProc As IImageProcessing = GeneralImageLib.createImageProcessingInstance("")
                    bmpOut = imProc.process2NoiseReductionBW(imgIn)
                End Using
            Catch ex As Exception
                Call Helper.ErrorMessage(ex)
            End Try

            Return bmpOut
        End Function

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The base class holds no resources of its own; only the flag is set.
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
