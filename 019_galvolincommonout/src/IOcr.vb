' Declares a disposable OCR engine contract. It covers synchronous export of a source file to a
' chosen file type, or to PDF with document info and a PDF specification. It also covers plain
' text queries and capability checks, and reports the engine's identity and status. IsSupported
' and GetSupportedPdfSpecs report which export types and PDF specifications the engine accepts.
' Logging and tracing are supplied through the Logger and Tracer properties.
Imports galvolin.common.contracts
Imports galvolin.common.out.Logging

Public Interface IOCR
  Inherits IDisposable


#Region "Funktions"

  Function OCRExportToFileSync(sourceFile As String, destinationFile As String, exportType As OcrExportFileType) As String
  Function OCRExportToPdfFileSync(sourceFile As String, destinationFile As String, docInfo As IDocumentInfo, pdfSpec As PDFSpecification) As String
  Function QueryTextSync(sourceFile As String) As String
  Function IsSupported(exportType As OcrExportFileType) As Boolean
  Function GetSupportedPdfSpecs() As IEnumerable(Of PDFSpecification)
  ReadOnly Property SupportsSettingPDFDocumentInfo As Boolean
  Property Logger() As ILogger
  Property Tracer() As Tracer
#End Region

  ReadOnly Property EngineInfo As IOcrEngineInfo
  ReadOnly Property EngineName() As String
  ReadOnly Property Status() As Boolean
  ReadOnly Property Version() As String
End Interface
