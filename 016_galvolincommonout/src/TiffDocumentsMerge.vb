' Combines the pages of every document in the collection into one multi-page TIFF file. Each
' source frame is redrawn onto a new bitmap that uses the configured resolution, with the pixel
' format and compression taken from the chosen compression type. The first redrawn page is saved
' with the MultiFrame flag and is kept as the target image. Later pages are appended to it with
' SaveAdd, and a final Flush closes the file. ProgressChanged fires once before the loop and again
' after each document.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports galvolin.common.contracts
Imports galvolin.common.definitions
Imports galvolin.common.ramain

Public Class TiffDocumentsMerge
  Inherits MergeDocuments

  Public Event ProgressChanged As ProgressChangedEventHandler

  Private m_DocumentProperties As New TiffDocumentProperties

  Public Property DocumentProperties() As TiffDocumentProperties
    Get
      Return m_DocumentProperties
    End Get
    Set(ByVal value As TiffDocumentProperties)
      m_DocumentProperties = value
    End Set
  End Property

  Public Overrides ReadOnly Property defaultExt() As String
    Get
      Return ".tif"
    End Get
  End Property

  Public Overrides ReadOnly Property fileType() As common.contracts.PreviewType
    Get
      Return contracts.PreviewType.TypeTIFF
    End Get
  End Property

  Public Sub New(ByVal DocumentProperties As TiffDocumentProperties)
    MyBase.New()
    Me.DocumentProperties = DocumentProperties
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides Function Merge(ByVal OutputFile As String) As Boolean
    ' The resolution in m_DocumentProperties is also read for every page during the merge.
    Return Merge(m_DocumentProperties.CompressionType, OutputFile)
  End Function

  Private Overloads Function Merge(ByVal CompressionType As TiffDocumentProperties.TiffCompressionType, ByVal OutputFile As String) As Boolean
    Dim fMerged As Boolean
    Dim FullImageTiff As Image = Nothing
    Dim CompressedPage As Bitmap = Nothing

    If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.FunctionCall) Then
      clsDebug.Monitor("Merge", "TiffDocumentsMerge")
    End If

    Try
      Dim pixelFmt As PixelFormat = PixelFormat.Undefined
      Dim encValue As EncoderValue = EncoderValue.CompressionLZW
      ' Both variables are passed in to be set for the chosen compression type, and their values
      ' drive the canvas format and the encoder.
      TiffDocumentProperties.getPixelFormatAndEncoderValues(CompressionType, pixelFmt, encValue)

      ' Param(0) holds the save flag, which changes from MultiFrame to FrameDimensionPage for
      ' appended pages and to Flush at the end, while Param(1) keeps the compression for every
      ' call.
      Dim encParameters As New EncoderParameters(2)
      encParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.MultiFrame))
      encParameters.Param(1) = New EncoderParameter(Encoder.Compression, CLng(encValue))
      Dim tiffCodec As ImageCodecInfo = FileConversion.GetEncoder(ImageFormat.Tiff)

      ' With three documents, the events report Current 0, then 1, 2 and 3 after each document,
      ' against a maximum of 2.
      Dim pce As New ProgressChangedEventArgs(0, Me.Count - 1)
      RaiseEvent ProgressChanged(Me, pce)

      For Each Document As MergeDocument In Me
        ' This releases the previous document's last page, unless that page is the first page held
        ' in FullImageTiff, which must stay open until the flush.
        If CompressedPage IsNot Nothing And Not (FullImageTiff Is CompressedPage) Then
          CompressedPage.Dispose()
        End If

        Dim reloadPerPage As Boolean = RARuntime.Instance.RADat(288).Contains("C")

        Dim bm As Bitmap = Nothing
        Try
          bm = New Bitmap(Document.FileName)
          Dim pageDimension As FrameDimension = New FrameDimension(bm.FrameDimensionsList(0))

          For Pages As Integer = 0 To bm.GetFrameCount(pageDimension) - 1
            ' When the runtime value read above contains "C", the file is reopened before each
            ' frame is selected.
            If reloadPerPage Then
              bm.Dispose()
              bm = New Bitmap(Document.FileName)
            End If

            bm.SelectActiveFrame(pageDimension, Pages)

            Dim fallBackEncoding As Boolean = False

            ' On Windows 10 the branch is empty, so no fallback happens; on other versions, CCITT3
            ' and CCITT4 pages take the conversion path.
            Select Case RARuntime.Instance.RAWindowsVersion
              Case contracts.RAWindowsVersion.Windows10
              Case Else
                If encValue = EncoderValue.CompressionCCITT3 OrElse encValue = EncoderValue.CompressionCCITT4 Then
                  fallBackEncoding = True
                End If
            End Select

            If fallBackEncoding Then
              ' The page is converted to RGB and drawn onto a white 32bpp ARGB canvas, and the
              ' result is then reduced to a bitonal bitmap.
              Using converted As Bitmap = BitonalConverter.Converter.ConvertToRGB(bm)
                CompressedPage = New Bitmap(converted.Width, converted.Height, PixelFormat.Format32bppArgb)
                CompressedPage.SetResolution(m_DocumentProperties.Resolution, m_DocumentProperties.Resolution)

                Using g As Graphics = Graphics.FromImage(CompressedPage)
                  g.Clear(Color.White)
                  g.DrawImage(converted, New Rectangle(0, 0, CompressedPage.Width, CompressedPage.Height), New Rectangle(0, 0, converted.Width, converted.Height), GraphicsUnit.Pixel)
                End Using
              End Using
              CompressedPage = BitonalConverter.Converter.ConvertToBitonal(CompressedPage)
            Else
              ' Source and canvas are the same size, so the draw copies pixels one to one, and the
              ' white fill shows through any transparent areas.
              CompressedPage = New Bitmap(bm.Width, bm.Height, pixelFmt)
              CompressedPage.SetResolution(m_DocumentProperties.Resolution, m_DocumentProperties.Resolution)

              Using g As Graphics = Graphics.FromImage(CompressedPage)
                g.Clear(Color.White)
                g.DrawImage(bm, New Rectangle(0, 0, CompressedPage.Width, CompressedPage.Height), New Rectangle(0, 0, bm.Width, bm.Height), GraphicsUnit.Pixel)
              End Using
            End If

            ' Saving the first page with MultiFrame creates the output file, and later pages are
            ' added through this same image.
            If FullImageTiff Is Nothing Then
              FullImageTiff = CompressedPage
              FullImageTiff.Save(OutputFile, tiffCodec, encParameters)
            Else
              encParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.FrameDimensionPage))
              FullImageTiff.SaveAdd(CompressedPage, encParameters)
            End If

          Next
        Finally
          If bm IsNot Nothing Then
            bm.Dispose()
          End If
        End Try

        ' Progress advances once per document, whatever its page count.
        pce.Current += 1
        RaiseEvent ProgressChanged(Me, pce)
      Next

      ' Flush is sent only if some page was written, so an empty collection returns False and no
      ' file is created.
      If FullImageTiff IsNot Nothing Then
        encParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
        FullImageTiff.SaveAdd(encParameters)
        fMerged = True
      End If

    Finally
      If FullImageTiff IsNot Nothing Then
        FullImageTiff.Dispose()
        FullImageTiff = Nothing
      End If

      If CompressedPage IsNot Nothing Then
        CompressedPage.Dispose()
        CompressedPage = Nothing
      End If

      If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.FunctionExit) Then
        clsDebug.Monitor("Merge", "TiffDocumentsMerge")
      End If
    End Try

    Return fMerged
  End Function

End Class
