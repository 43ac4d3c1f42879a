' Turns printed pages into one multi-page TIFF file. The base metafile controller records each
' page as a metafile. After each page, OnEndPage rasterizes the oldest recorded metafile at the
' configured resolution, and AddImage converts it to the pixel format and compression chosen by
' the document properties. The first page creates the file and later pages are appended as frames.
' OnEndPrint flushes the file, and CleanUp releases the kept first-page bitmap and the encoder
' parameters, which are the state shared across these calls. The calls must arrive in print order:
' OnStartPrint caches the TIFF encoder that the first save needs, and the flush needs a page to
' have been saved first.
Imports galvolin.common.contracts
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports galvolin.common.[out].BitonalConverter
Imports galvolin.common.[out].FileConversion
Imports galvolin.common.ramain

Namespace Printing.PrintController
Public Class TiffPrintController
    Inherits MetafileCollectionPrintController

#Region "Fields"
    Private Const CFactor As Single = 1.0F
    Private m_sDestinationFilename As String
    ''' <summary>
    ''' Holds the first page's converted bitmap, which is the image the TIFF file was opened from;
    ''' every later frame and the final flush go through it, and it stays alive until CleanUp.
    ''' </summary>
    Private m_PagesImage As System.Drawing.Bitmap = Nothing
    ''' <summary>
    ''' Looked up in OnStartPrint and reused; AddImage passes it only to the first Save of a print
    ''' job.
    ''' </summary>
    Private m_TiffImageCodecInfo As ImageCodecInfo = Nothing
    ''' <summary>
    ''' Created on the first page with two slots, save flag and compression; later pages rewrite
    ''' only the save flag, so the compression chosen for the first page applies to every frame.
    ''' </summary>
    Private m_EncoderParameters As EncoderParameters = Nothing
    ''' <summary>
    ''' Created per instance so the constructors can set CompressionType on it; the public setter
    ''' replaces the whole object, and with it the compression chosen at construction.
    ''' </summary>
    Private m_DocumentProperties As New TiffDocumentProperties
    Private m_bMakeTransparent As Boolean = True ' If the pages have to be set to transparent to save disk space (optional - default = True)
#End Region

#Region "Properties"
    Friend Property UseTransparentBit As Boolean
        Get
            Return m_bMakeTransparent
        End Get

        Set(ByVal value As Boolean)
            m_bMakeTransparent = value
        End Set
    End Property
#End Region

#Region "ctor"
    ''' <summary>
    ''' Erzeugt einen TiffPrintController
    ''' </summary>
    ''' <param name="sDestinationFilename"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sDestinationFilename As String)
        ' Defaults to 32 bpp LZW; the base controller is created without a reference device
        ' context.
        Me.New(sDestinationFilename, TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp)
    End Sub

    ''' <summary>
    ''' Erzeugt einen TiffPrintController
    ''' </summary>
    ''' <param name="sDestinationFilename"></param>
    ''' <param name="ReferenceHdc"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sDestinationFilename As String, ByVal ReferenceHdc As IntPtr)
        ' Same default compression as above, but the given device context is handed on to the base
        ' controller.
        Me.New(sDestinationFilename, ReferenceHdc, TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp)
    End Sub

    ''' <summary>
    ''' Erzeugt einen TiffPrintController
    ''' </summary>
    ''' <param name="sDestinationFilename"></param>
    ''' <param name="CompressionType">Konfiguriert welche Art Bild als Sourcematerial verwendet wird um das PTIF zu erstellen</param>
    ''' <remarks>Da ein Tiff am Ende unabhängig von seinem Sourcematerial keine Alphawerte aufweisen sollte, 
    ''' werden bei einem Source von 24bpp 16bpp32 (bildgröße sonst doppelt) nur der RGB-Anteil als Source benutzt</remarks>
    Public Sub New(ByVal sDestinationFilename As String, ByVal CompressionType As TiffDocumentProperties.TiffCompressionType)
        MyBase.New()
        m_sDestinationFilename = sDestinationFilename
        m_DocumentProperties.CompressionType = CompressionType
    End Sub

    ''' <summary>
    ''' Erzeugt einen TiffPrintController
    ''' </summary>
    ''' <param name="sDestinationFilename"></param>
    ''' <param name="ReferenceHdc"></param>
    ''' <param name="CompressionType">Konfiguriert welche Art Bild als Sourcematerial verwendet wird um das PTIF zu erstellen</param>
    ''' <remarks>Da ein Tiff am Ende unabhängig von seinem Sourcematerial keine Alphawerte aufweisen sollte, 
    ''' werden bei einem Source von 24bpp 16bpp32 (bildgröße sonst doppelt) nur der RGB-Anteil als Source benutzt</remarks>
    Public Sub New(ByVal sDestinationFilename As String, ByVal ReferenceHdc As IntPtr, ByVal CompressionType As TiffDocumentProperties.TiffCompressionType)
        MyBase.New(ReferenceHdc)
        m_sDestinationFilename = sDestinationFilename
        m_DocumentProperties.CompressionType = CompressionType
    End Sub
#End Region

#Region "override auto start print/page methods/properties"
    Public Property DocumentProperties As TiffDocumentProperties
        Get
            Return m_DocumentProperties
        End Get
        Set(ByVal value As TiffDocumentProperties)
            m_DocumentProperties = value
        End Set
    End Property

    Public ReadOnly Property DestinationFilename As String
        Get
            Return m_sDestinationFilename
        End Get
    End Property

    Public Overrides Sub OnStartPrint(document As System.Drawing.Printing.PrintDocument, e As PrintEventArgs)
        If clsDebug.RADebugFlag(XPtraceSysDebug.Enter) Then clsDebug.Monitor("TiffPrintController", "OnStartPrint", "DPI=" & CStr(m_DocumentProperties.Resolution) & "x" & CStr(m_DocumentProperties.Resolution))
        Try
            ' The encoder lookup happens once per instance and is kept for later print jobs; it is
            ' done before the base starts its own setup.
            If m_TiffImageCodecInfo Is Nothing Then m_TiffImageCodecInfo = GetEncoder(Imaging.ImageFormat.Tiff)
            MyBase.OnStartPrint(document, e)
        Catch ex As System.Exception
            If clsDebug.RADebugFlag(XPtraceSysDebug.Trace) Then clsDebug.Monitor("TiffPrintController", "OnStartPrint", ex.Message)
            Throw ' Message wird darüber benötigt
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Leave) Then clsDebug.Monitor("TiffPrintController", "OnStartPrint")
        End Try
    End Sub

    Private ReadOnly Property PagesMetafilesCollection As List(Of Imaging.Metafile)
        Get
            ' Exposes the base collection privately so OnEndPage can take recorded pages from it.
            Return MyBase.PagesMetafilesCollection
        End Get
    End Property

    Public Overrides Function OnStartPage(document As System.Drawing.Printing.PrintDocument, e As PrintPageEventArgs) As Graphics
        Dim gGraphics As Graphics
        If clsDebug.RADebugFlag(XPtraceSysDebug.Enter) Then clsDebug.Monitor("TiffPrintController", "OnStartPage")
        Try
            gGraphics = MyBase.OnStartPage(document, e)
            Return gGraphics
        Catch ex As System.Exception
            If clsDebug.RADebugFlag(XPtraceSysDebug.Trace) Then clsDebug.Monitor("TiffPrintController", "OnStartPage", ex.Message)
            ' Setting Cancel asks the printing pipeline to stop before the exception is passed on.
            e.Cancel = True
            Throw ' Message wird über die Endometode OnEndPrint() benötigt
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Leave) Then clsDebug.Monitor("TiffPrintController", "OnStartPage")
        End Try
    End Function

    Public Overrides Sub OnEndPage(document As System.Drawing.Printing.PrintDocument, e As PrintPageEventArgs)
        If clsDebug.RADebugFlag(XPtraceSysDebug.Enter) Then clsDebug.Monitor("TiffPrintController", "OnEndPage")
        Try
            MyBase.OnEndPage(document, e)

            Dim rLayoutPage As RectangleF = e.PageBounds
            ' PageBounds is in hundredths of an inch, so width / 100 × dpi gives pixels; for
            ' example, an 850 × 1100 page at 200 dpi gives a 1700 × 2200 bitmap.
            Dim sTargetPixelSize_Image As System.Drawing.Size = New System.Drawing.Size( _
                                                        CInt(rLayoutPage.Width / 100.0 * m_DocumentProperties.Resolution), _
                                                        CInt(rLayoutPage.Height / 100.0 * m_DocumentProperties.Resolution))


            With PagesMetafilesCollection
                ' Only the oldest recorded metafile is taken, and the Bitmap constructor scales it
                ' to the target size; removing it afterwards moves the next page to index 0.
                If (.Count > 0) Then
                    ' Hinzufügen des Images zur Metafile
                    AddImage(New Bitmap(.Item(0), sTargetPixelSize_Image))
                    ' Bitmap is destroyed with disposing the current Metafile-collection
                    .Remove(.Item(0))
                End If
            End With
        Catch ex As System.Exception
            If clsDebug.RADebugFlag(XPtraceSysDebug.Trace) Then clsDebug.Monitor("TiffPrintController", "OnEndPage", ex.Message)
            e.Cancel = True
            Throw ' Message wird über die Endometode OnEndPrint() benötigt
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Leave) Then clsDebug.Monitor("TiffPrintController", "OnEndPage")
        End Try
    End Sub

    Private Sub AddImage(ByVal bitmap As Bitmap)
        ' Using disposes the rasterized page when AddImage ends; the bitmap that is kept or
        ' appended is always a separate one built from it.
        Using bitmap
            Dim NativeImageFormat As PixelFormat = PixelFormat.Undefined
            Dim TiffCompression As EncoderValue = EncoderValue.CompressionLZW
            ' The compression type decides both the pixel format for the clone and the TIFF
            ' compression value; the two locals start as Undefined and LZW before the helper call.
            TiffDocumentProperties.getPixelFormatAndEncoderValues(m_DocumentProperties.CompressionType, NativeImageFormat, TiffCompression)

            Dim bInsertWhiteBackground As Boolean = False
            Dim newbitmap As Bitmap
            ' On OS_WIN8_SERVER nothing is flattened. On any other Windows version, CCITT3 and
            ' CCITT4 pages get a white background and a bitonal conversion instead of a plain
            ' pixel-format clone.
            Select Case RARuntime.Instance.RAWindowsVersion
                Case RAWindowsVersion.OS_WIN8_SERVER
                Case Else
                    Select Case TiffCompression
                        Case EncoderValue.CompressionCCITT3, EncoderValue.CompressionCCITT4
                            bInsertWhiteBackground = True
                    End Select
            End Select

            ' Check if the currently rendered bitmap ist already transparent and if not: Set Transparency
            Select Case m_DocumentProperties.CompressionType
                Case TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp
                    If UseTransparentBit Then
                        ' Applies only to the 32 bpp LZW type; MakeTransparent without arguments
                        ' turns the bitmap's default transparent color into transparent pixels.
                        bitmap.MakeTransparent()
                    End If
            End Select

            If bInsertWhiteBackground = True Then
                ' Drawing onto a white 32bppArgb canvas replaces any transparent area with white
                ' before the page is reduced to black and white.
                newbitmap = New Bitmap(bitmap.Width, bitmap.Height, PixelFormat.Format32bppArgb)
                Using gImg As Graphics = Graphics.FromImage(newbitmap)
                    gImg.Clear(Color.White)
                    gImg.DrawImage(bitmap, _
                                   New Rectangle(0, 0, newbitmap.Width, newbitmap.Height), _
                                   New Rectangle(0, 0, bitmap.Width, bitmap.Height), _
                                   GraphicsUnit.Pixel)
                End Using
                ' conversion of pixelformat happens within function ConvertToBitonal
                newbitmap = Converter.ConvertToBitonal(newbitmap)
            Else
                ' Copies the full page into the pixel format returned by the helper.
                newbitmap = bitmap.Clone(New Rectangle(0, 0, bitmap.Width, bitmap.Height), NativeImageFormat)
            End If

            ' Writes the configured dpi into the frame, so the TIFF reports the same resolution
            ' the page was rasterized at.
            newbitmap.SetResolution(m_DocumentProperties.Resolution, m_DocumentProperties.Resolution)

            If (m_PagesImage Is Nothing) Then          ' Initialise EncoderParamsNew
                ' The first page becomes the master image: Save with MultiFrame creates the file
                ' and keeps it open for more frames, so this bitmap is not disposed here.
                m_PagesImage = newbitmap
                m_EncoderParameters = New EncoderParameters(2)
                m_EncoderParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, _
                    Fix(EncoderValue.MultiFrame))
                m_EncoderParameters.Param(1) = New EncoderParameter(Encoder.Compression, CInt(TiffCompression))
                m_PagesImage.Save(DestinationFilename, m_TiffImageCodecInfo, m_EncoderParameters)
            Else
                ' Later pages are appended as new page frames through the master image; each
                ' appended bitmap is not needed afterwards and is released at once.
                m_EncoderParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, Fix(EncoderValue.FrameDimensionPage))
                m_PagesImage.SaveAdd(newbitmap, m_EncoderParameters)
                newbitmap.Dispose()
                newbitmap = Nothing
            End If
        End Using

    End Sub

    Public Overrides Sub OnEndPrint(document As System.Drawing.Printing.PrintDocument, e As PrintEventArgs)
        If clsDebug.RADebugFlag(XPtraceSysDebug.Enter) Then clsDebug.Monitor("TiffPrintController", "OnEndPrint")
        Try
            MyBase.OnEndPrint(document, e)

            ' The Flush save flag finishes the multi-frame file opened by the first page's Save;
            ' it relies on AddImage having set m_PagesImage and m_EncoderParameters.
            m_EncoderParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
            m_PagesImage.SaveAdd(m_EncoderParameters)
        Catch ex As System.Exception
            If clsDebug.RADebugFlag(XPtraceSysDebug.Trace) Then clsDebug.Monitor("TiffPrintController", "OnEndPrint", ex.Message)
            e.Cancel = True
            Throw
        Finally
            ' CleanUp runs whether or not the flush succeeded, so the master image and parameters
            ' are released after every print job and the next job begins again with a fresh Save.
            CleanUp()
            If clsDebug.RADebugFlag(XPtraceSysDebug.Leave) Then clsDebug.Monitor("TiffPrintController", "OnEndPrint")
        End Try
    End Sub

    ' Clean up the encoderParams and page bitmap 
    Private Sub CleanUp()
        If Not (m_PagesImage Is Nothing) Then
            m_PagesImage.Dispose()
            m_PagesImage = Nothing
        End If
        If Not (m_EncoderParameters Is Nothing) Then
            m_EncoderParameters.Dispose()
            m_EncoderParameters = Nothing
        End If
    End Sub

#End Region

#Region "IDisposable Support"

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The base is disposed first; CleanUp then runs only once, and only for an explicit
        ' Dispose.
        MyBase.Dispose(disposing)

        If Not Me.disposedValue Then
            If disposing Then
                CleanUp()
            End If
        End If

        Me.disposedValue = True
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls


#End Region

End Class
End Namespace
