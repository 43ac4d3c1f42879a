''' <summary>
''' The PDF-XChange branch of GeneralPDFLib.CreateExistingPDFFileDocInstFor: an existing PDF edited
''' through the PDF-XChange PRO library (PXCProLib). That library edits pages, rotation, security and
''' document info; it neither renders nor reads text, fonts or images, so those members are not
''' offered here (the PDFTron document does them).
''' </summary>
Friend Class PDFXChange_ExistingFile
    Implements IExistingPDFFileDocument

    ''' <summary>
    ''' Passed together with DEV_CODE to each PXCp_Initialize call in this class.
    ''' </summary>
    Private Const LICENSE_KEY As String = "YOUR-PDFXCHANGE-PRO-DEV-KEY"
    Private Const DEV_CODE As String = "YOUR-PDFXCHANGE-DEV-CODE"
    ''' <summary>
    ''' Handle of the open document, or IntPtr.Zero when none is open; IsLoaded and Close rely on
    ''' that.
    ''' </summary>
    Private _handle As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Path of the last opened file; IsEncrypted reads the file from here again.
    ''' </summary>
    Private _path As String

    Private Shared Sub Check(ByVal res As Integer)
        ' Each failed library result becomes an RAOutputException with the library's message, so
        ' every member that calls Check throws instead of returning a code.
        If PXCProLib.PXError.IS_DS_FAILED(res) Then
            Throw New common.contracts.Exceptions.RAOutputException(PXCProLib.PXError.ErrorMessage(res, False))
        End If
    End Sub

    ''' <summary>
    ''' Returns the exception rather than throwing it, so each member that is not offered can end in
    ''' Throw NotOffered() and needs no return value.
    ''' </summary>
    Private Shared Function NotOffered() As Exception
        Return New NotSupportedException("PDF-XChange PRO: nur mit PDFTron")
    End Function

    Public Sub Open(ByVal path As String) Implements IExistingPDFFileDocument.Open
        ' Releases any document already open, so its handle is not lost when _handle is
        ' overwritten.
        Close()
        Check(PXCProLib.PXCp_Initialize(_handle, LICENSE_KEY, DEV_CODE))
        ' Check throws on a failed read, so _path is set only after the file was read.
        Check(PXCProLib.PXCp_ReadDocumentW(_handle, path, 0))
        _path = path
    End Sub

    Public Function IsEncrypted() As Boolean Implements IExistingPDFFileDocument.IsEncrypted
        ' A separate handle reads the file at _path again, leaving the document in _handle
        ' untouched. The result is compared with the encrypted code directly rather than through
        ' Check, which would throw on it.
        Dim h As IntPtr = IntPtr.Zero
        PXCProLib.PXCp_Initialize(h, LICENSE_KEY, DEV_CODE)
        Try
            Return PXCProLib.PXCp_ReadDocumentW(h, _path, 0) = PXCProLib.ERR_DocEncrypted
        Finally
            ' Released even when the read throws.
            PXCProLib.PXCp_Release(h)
        End Try
    End Function

    Public Function CheckPassword(ByVal password As String) As Boolean Implements IExistingPDFFileDocument.CheckPassword
        Throw NotOffered()
    End Function

    Public Sub Close() Implements IExistingPDFFileDocument.Close
        ' Zeroing the handle makes a second Close, or Dispose after Close, do nothing.
        If _handle <> IntPtr.Zero Then PXCProLib.PXCp_Release(_handle)
        _handle = IntPtr.Zero
    End Sub

    Public Function GetPageRotation(ByVal page As Integer) As Integer Implements IExistingPDFFileDocument.GetPageRotation
        Dim angle As Integer = 0
        ' The library fills angle through its reference parameter; on failure Check throws instead
        ' of returning 0.
        Check(PXCProLib.PXCp_PageGetRotate(_handle, page, angle))
        Return angle
    End Function

    Public Sub SetPageRotation(ByVal page As Integer, ByVal rotation As Integer) Implements IExistingPDFFileDocument.SetPageRotation
        Check(PXCProLib.PXCp_PageSetRotate(_handle, page, rotation))
    End Sub

    Public Sub Save(ByVal path As String) Implements IExistingPDFFileDocument.Save
        ' The overwrite disposition replaces any existing file at path.
        Check(PXCProLib.PXCp_WriteDocumentW(_handle, path, PXCProLib.PXCp_CreationDisposition.PXCp_CreationDisposition_Overwrite, 0))
    End Sub

    Public Sub Save(path As String, docInfo As IDocumentInfo, options As FileConversionTypes.IFileConversionPDFOptions) Implements IExistingPDFFileDocument.Save
        ' Only non-empty fields are written, so an empty Author or Title keeps the value the
        ' document already has.
        If docInfo IsNot Nothing Then
            If Not String.IsNullOrEmpty(docInfo.Author) Then Check(PXCProLib.PXCp_SetDocumentInfoW(_handle, PXCProLib.PXC_StdInfoField.InfoField_Author, docInfo.Author))
            If Not String.IsNullOrEmpty(docInfo.Creator) Then Check(PXCProLib.PXCp_SetDocumentInfoW(_handle, PXCProLib.PXC_StdInfoField.InfoField_Creator, docInfo.Creator))
            If Not String.IsNullOrEmpty(docInfo.KeyWords) Then Check(PXCProLib.PXCp_SetDocumentInfoW(_handle, PXCProLib.PXC_StdInfoField.InfoField_Keywords, docInfo.KeyWords))
            If Not String.IsNullOrEmpty(docInfo.Subject) Then Check(PXCProLib.PXCp_SetDocumentInfoW(_handle, PXCProLib.PXC_StdInfoField.InfoField_Subject, docInfo.Subject))
            If Not String.IsNullOrEmpty(docInfo.Title) Then Check(PXCProLib.PXCp_SetDocumentInfoW(_handle, PXCProLib.PXC_StdInfoField.InfoField_Title, docInfo.Title))
        End If
        Save(path)
    End Sub

    Public ReadOnly Property CountPages As Integer Implements IExistingPDFFileDocument.CountPages
        Get
            Dim c As Integer = 0
            Check(PXCProLib.PXCp_GetPagesCount(_handle, c))
            Return c
        End Get
    End Property

    Public ReadOnly Property IsLoaded As Boolean Implements IExistingPDFFileDocument.IsLoaded
        Get
            Return _handle <> IntPtr.Zero
        End Get
    End Property

    Public ReadOnly Property ThePDFObjectHandle As Object Implements IExistingPDFFileDocument.ThePDFObjectHandle
        Get
            ' The IntPtr handle, boxed; InsertPages on another instance unboxes it.
            Return _handle
        End Get
    End Property

    Public Sub RemovePages(indexes As IEnumerable(Of Integer)) Implements IExistingPDFFileDocument.RemovePages
        ' Highest page first, so the lower indexes stay valid.
        For Each i In indexes.OrderByDescending(Function(x) x)
            Check(PXCProLib.PXCp_RemovePage(_handle, i))
        Next
    End Sub

    Public Function InsertPages(epfdSource As IExistingPDFFileDocument, iInsertBefore As Integer, iStartPage As Integer, iEndPage As Integer, bInserBookmark As Boolean) As Boolean Implements IExistingPDFFileDocument.InsertPages
        ' A single range entry, which is why the count in the call is 1.
        Dim range(0) As PXCProLib.PXCp_CopyPageRange
        range(0).StartPage = iStartPage
        range(0).EndPage = iEndPage
        range(0).InsertBefore = iInsertBefore
        ' The source's handle is unboxed as IntPtr, so the source must be a document of this
        ' class; any other kind of handle fails the cast. A failed insert returns False instead of
        ' throwing.
        Return PXCProLib.PXError.IS_DS_SUCCESSFUL(PXCProLib.PXCp_InsertPagesTo(CType(epfdSource.ThePDFObjectHandle, IntPtr), _handle, range, 1, 0))
    End Function

    Public Function SavePageToFile(iPageNr As Integer, sTargetFile As String) As Boolean Implements IExistingPDFFileDocument.SavePageToFile
        Dim h As IntPtr = IntPtr.Zero
        Dim range(0) As PXCProLib.PXCp_CopyPageRange
        range(0).StartPage = iPageNr
        range(0).EndPage = iPageNr
        range(0).InsertBefore = -1
        ' A fresh, empty document h receives only the page iPageNr.
        PXCProLib.PXCp_Initialize(h, LICENSE_KEY, DEV_CODE)
        Try
            ' AndAlso skips the write when the copy failed, and the Finally releases h either way.
            Return PXCProLib.PXError.IS_DS_SUCCESSFUL(PXCProLib.PXCp_InsertPagesTo(_handle, h, range, 1, 0)) AndAlso
                   PXCProLib.PXError.IS_DS_SUCCESSFUL(PXCProLib.PXCp_WriteDocumentW(h, sTargetFile, PXCProLib.PXCp_CreationDisposition.PXCp_CreationDisposition_Overwrite, 0))
        Finally
            PXCProLib.PXCp_Release(h)
        End Try
    End Function

    Public Sub RenderPage(page As Integer, graphics As Graphics, destinationRectangle As Rectangle, renderParametersFlags As PFDFilesRenderer.EnumRenderParametersFlags, renderTarget As PFDFilesRenderer.EnumRenderTarget) Implements IExistingPDFFileDocument.RenderPage
        Throw NotOffered()
    End Sub

    Public Function GetPageSizePoints(page As Integer) As Size Implements IExistingPDFFileDocument.GetPageSizePoints
        Throw NotOffered()
    End Function

    Public Function GetBitmap(iPgNr As Integer) As Image Implements IExistingPDFFileDocument.GetBitmap
        Throw NotOffered()
    End Function

    Public Function RemoveEncryption(password As String) As Boolean Implements IExistingPDFFileDocument.RemoveEncryption
        Throw NotOffered()
    End Function

    Public Function HasText() As Boolean Implements IExistingPDFFileDocument.HasText
        Throw NotOffered()
    End Function

    Public Function ExtractText() As String Implements IExistingPDFFileDocument.ExtractText
        Throw NotOffered()
    End Function

    Public Function GetViewerPrefrences() As IPDFViewerPrefrences Implements IExistingPDFFileDocument.GetViewerPrefrences
        Throw NotOffered()
    End Function

    Public Function HasNonEmbeddedOrType3Fonts() As Boolean Implements IExistingPDFFileDocument.HasNonEmbeddedOrType3Fonts
        Throw NotOffered()
    End Function

    Public Function HasAnyEmbeddedFonts() As Boolean Implements IExistingPDFFileDocument.HasAnyEmbeddedFonts
        Throw NotOffered()
    End Function

    Public Function HasImages() As Boolean Implements IExistingPDFFileDocument.HasImages
        Throw NotOffered()
    End Function

    Public Function HasDigitalSignature() As Boolean Implements IExistingPDFFileDocument.HasDigitalSignature
        Throw NotOffered()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class
