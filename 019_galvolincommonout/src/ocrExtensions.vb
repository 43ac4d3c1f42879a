' Extension methods that make OCR calls easier. The export overloads that take no destination
' create a temporary path with a suitable extension and delegate to the IOCR method, returning its
' result. GetNearestPdfSpecification picks the first PDF specification the engine supports from
' the requested one and the module's alternatives. GetSetting finds an engine setting by name. The
' temporary path helpers delete the file Windows creates and return its name with an extension
' added.
Imports System.Collections.Generic
Imports galvolin.common.contracts

Public Module OCRExtensions

    Private _pdfASpecs As PDFSpecification()

    <Runtime.CompilerServices.Extension()> Public Function OCRExportToPdfFileSync(ocr As IOCR, sourceFile As String, docInfo As IDocumentInfo, pdfSpec As PDFSpecification) As String
        ' The destination is a fresh temporary path ending in ".pdf".
        Dim destinationFile As String = getTempFile(".pdf")
        Return ocr.OCRExportToPdfFileSync(sourceFile, destinationFile, docInfo, pdfSpec)
    End Function

    <Runtime.CompilerServices.Extension()> Public Function OCRExportToPdfFileSync(ocr As IOCR, sourceFile As String, pdfSpec As PDFSpecification) As String
        Dim destinationFile As String = getTempFile(".pdf")
        ' Passes Nothing as the document info.
        Return ocr.OCRExportToPdfFileSync(sourceFile, destinationFile, Nothing, pdfSpec)
    End Function

    ''' <summary>
    ''' OCR mit Undershoot der PDFSpecification 
    ''' </summary>
    ''' <param name="destinationFile">File wird überschrieben</param>
    <Runtime.CompilerServices.Extension()> Public Function OCRExportToPdfFileSync(ocr As IOCR, sourceFile As String, destinationFile As String, pdfSpec As PDFSpecification) As String
        Return ocr.OCRExportToPdfFileSync(sourceFile, destinationFile, Nothing, pdfSpec)
    End Function

    <Runtime.CompilerServices.Extension()> Public Function OCRExportToFileSync(ocr As IOCR, sourceFile As String, exportType As OcrExportFileType) As String
        ' The extension of the temporary path depends on the export type.
        Dim destinationFile As String = getTempFile(exportType)
        Return ocr.OCRExportToFileSync(sourceFile, destinationFile, exportType)
    End Function

    'liefert von den requested oder den alternativen PDFASpecss die erste unterstützte PDFSpecification
    'liefert Nothing wenn nix geht
    <Runtime.CompilerServices.Extension()> Public Function GetNearestPdfSpecification(ocr As IOCR, requestedPdfSpec As PDFSpecification) As PDFSpecification?
        ' The set of specifications the engine reports as supported.
        Dim pdfASpecs As IEnumerable(Of PDFSpecification) = ocr.GetSupportedPdfSpecs()

        ' The requested specification is tried first, then each entry of _pdfASpecs in order; the
        ' first supported one is returned, and Nothing if none is supported.
        Dim specs As IEnumerable(Of PDFSpecification) = {requestedPdfSpec}.Concat(_pdfASpecs)
        For Each spec In specs
            If pdfASpecs.Contains(spec) Then Return spec
        Next

        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension()> Public Function GetSetting(engineInfo As IOcrEngineInfo, name As String) As OcrEngineSetting

        ' Exact, case-sensitive name match; returns the first match, or Nothing when no setting
        ' has that name.
        Return engineInfo.Settings.FirstOrDefault(Function(item) item.Name = name)

    End Function

    Private Function getTempFile(ByVal exportType As OcrExportFileType) As String
        Dim extension As String = String.Empty
        ' Export types not listed here get no extension at all.
        Select Case exportType
            Case OcrExportFileType.Text
                extension = ".txt"
            Case OcrExportFileType.RTF
                extension = ".rtf"
            Case OcrExportFileType.Doc
                extension = ".doc"
            Case OcrExportFileType.Docx
                extension = ".docx"
        End Select

        Return getTempFile(extension)
    End Function

    Private Function getTempFile(ByVal extension As String) As String
        ' GetTempFileName creates an empty file. It is deleted and the extension is appended, so
        ' "tmp1.tmp" becomes "tmp1.tmp.pdf", a path that does not exist yet.
        Dim tmp As String = IO.Path.GetTempFileName()
        General.FileSystem.KillFile(tmp, False)
        Return (tmp & extension)
    End Function

End Module
