' Each printed page is recorded as an enhanced metafile and turned into a PDF page, using the base
' controller in handle-collection mode. On each page end, the base class closes the page's
' metafile and stores its handle; this class takes that handle, adds a PDF page the size of the
' page bounds, draws the metafile onto it, and deletes the handle. OnStartPrint must run first
' because it creates the PDF document that OnEndPage writes to. OnEndPrint saves that document to
' a temporary PDF, then runs it through a merger that applies document info, font optimization and
' the PDF specification, and writes the destination file.
Imports System.ComponentModel
Imports galvolin.common.contracts
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Namespace Printing.PrintController
    ''' <summary>PrintController für PDF-Dateien.</summary>
    ''' <remarks>Ermöglicht die Ausgabe von PDF-Druckausgaben</remarks>
    Public Class PDFPrintController
        Inherits MetafileCollectionPrintController

        ''' <summary>Specifies a handle to an enhanced metafile.</summary>
        ''' <param name="hemf">Handle to an enhanced metafile.</param>
        ''' <returns>Nonzero if successful, zero otherwise</returns>
        Private Declare Function DeleteEnhMetaFile Lib "gdi32" (ByVal hemf As IntPtr) As Integer

        ''' <summary>
        ''' Created fresh in each OnStartPrint and cleared after saving in OnEndPrint, so Dispose
        ''' only acts on a document left over from a job that did not finish.
        ''' </summary>
        Private pdfdoc As NewPDFDocument

        ''' <summary>Der Name / PDF-Pfad der PDF-Datei</summary>
        Private m_sDestinationFilename As String

        ''' <summary> PDF-Version</summary>
        Private m_PDFVersion As galvolin.common.contracts.PDFSpecification

        ''' <summary>
        ''' Set only by the constructors; the merged PDF is written to this path in OnEndPrint.
        ''' </summary>
        Public ReadOnly Property DestinationFilename As String
            Get
                DestinationFilename = m_sDestinationFilename
            End Get
        End Property

        ''' <summary>PDF-Version. Versionsbezeichnung (Default = PDFVersion_1_3)</summary>
        <Obsolete("Verwenden statt dieser Property, die property PDFSpecification")>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property PDFVersion() As galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion
            Get
                ' Any specification other than 1.3 or 1.4, including 1.5 itself, is reported as
                ' 1.5.
                Select Case m_PDFVersion
                    Case PDFSpecification.PDFVersion_1_3
                        PDFVersion = galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_3

                    Case PDFSpecification.PDFVersion_1_4
                        PDFVersion = galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_4

                    Case PDFSpecification.PDFVersion_1_5
                        PDFVersion = galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
                    Case Else
                        PDFVersion = galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5

                End Select

            End Get

            Set(ByVal Value As galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion)
                ' A value outside the three listed versions leaves the stored specification
                ' unchanged.
                Select Case Value
                    Case galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_3
                        m_PDFVersion = PDFSpecification.PDFVersion_1_3

                    Case galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_4
                        m_PDFVersion = PDFSpecification.PDFVersion_1_4

                    Case galvolin.common.out.Printing.PrintDocument.PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
                        m_PDFVersion = PDFSpecification.PDFVersion_1_5

                End Select
            End Set
        End Property

        ''' <summary>
        ''' The stored value is copied to the PDF document in OnStartPrint and to the merger in
        ''' OnEndPrint, so a change made during printing only affects the merge step.
        ''' </summary>
        Public Property PDFSpecification As galvolin.common.contracts.PDFSpecification
            Get
                PDFSpecification = m_PDFVersion
            End Get
            Set(value As PDFSpecification)
                m_PDFVersion = value
            End Set
        End Property


        ''' <summary>
        ''' Passed to the merger only when it is not Nothing.
        ''' </summary>
        Public Property DocumentInfo As galvolin.common.out.DocumentInfo = Nothing


        ''' <summary>Konstruktor</summary>
        ''' <param name="sDestinationFilename">Dateiname der PDF-Datei</param>
        Public Sub New(ByVal sDestinationFilename As String)
            MyBase.New
            m_sDestinationFilename = sDestinationFilename
            m_PDFVersion = NewPDFDocument.DefaultPDFSpecification
            ' Handle mode is required, because OnEndPage reads the page's metafile from
            ' PagesMetafileHandlesCollection. In another mode that list stays empty, and every
            ' page would fail.
            Me.OutputOption = MetafileCollectionPrintController.MetafileOutputOption.MetafileHandleCollection
        End Sub


        ''' <summary>Konstruktor</summary>
        ''' <param name="sDestinationFilename">Dateiname der PDF-Datei</param>
        ''' <param name="ReferenceHdc">Reference-Device-Handle Handle</param>
        Public Sub New(ByVal sDestinationFilename As String, ByVal ReferenceHdc As IntPtr)
            MyBase.New(ReferenceHdc)
            m_sDestinationFilename = sDestinationFilename
            m_PDFVersion = NewPDFDocument.DefaultPDFSpecification
            Me.OutputOption = MetafileCollectionPrintController.MetafileOutputOption.MetafileHandleCollection
        End Sub

        Private Shadows ReadOnly Property PagesMetafilesCollection As List(Of Metafile)
            Get
                PagesMetafilesCollection = MyBase.PagesMetafilesCollection
            End Get
        End Property

        Public Overrides Sub OnStartPrint(document As System.Drawing.Printing.PrintDocument, e As PrintEventArgs)
            ' Debug Info
            If clsDebug.RADebugFlag(XPtraceSysDebug.Trace) Then clsDebug.Monitor("PDFPrintController", "OnStartPrint")

            Try
                ' A new document per print job, so a controller can be reused for several jobs.
                pdfdoc = New NewPDFDocument
                pdfdoc.PDFSpecification = m_PDFVersion
                ' PageBounds are given in hundredths of an inch, so this scale lets them be passed
                ' to AddPage unconverted.
                pdfdoc.ScaleMode = NewPDFDocument.EnumScaleMode.OneHundredthsOfInch

                ' Called after the PDF document exists; the base clears the page lists and sets
                ' the starting page number.
                MyBase.OnStartPrint(document, e)

            Catch exc As Exception
                If clsDebug.RADebugFlag(XPtraceSysDebug.Error) Then clsDebug.Monitor("PDFPrintController", "OnStartPrint", exc.Message)
                e.Cancel = True
                Throw
            Finally
                ' Debug Info
                If clsDebug.RADebugFlag(XPtraceSysDebug.TraceLeave) Then clsDebug.Monitor("PDFPrintController", "OnStartPrint")

            End Try

        End Sub


        Public Overrides Sub OnEndPage(document As System.Drawing.Printing.PrintDocument, e As PrintPageEventArgs)
            Try
                ' The base closes the page's metafile DC and appends the resulting handle to the
                ' handle collection.
                MyBase.OnEndPage(document, e)

                Dim hmf As IntPtr = IntPtr.Zero
                Dim [handles] As List(Of IntPtr) = PagesMetafileHandlesCollection
                ' The first handle is removed so the list never grows across pages; from here this
                ' method owns the handle and deletes it in the Finally block.
                If [handles].Count > 0 Then
                    hmf = [handles](0)
                    [handles].Remove([handles](0))
                End If
                [handles] = Nothing
                Try
                    ' Zero here means the base produced no handle for this page, so the page fails
                    ' instead of being left blank.
                    If hmf = IntPtr.Zero Then
                        Dim exc As Exception = New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
                        If clsDebug.RADebugFlag(XPtraceSysDebug.Error) Then clsDebug.Monitor("PDFPrintController", "OnEndPage", exc.Message)
                        e.Cancel = True
                        Throw exc
                    End If
                    ' For example, a Letter page of 850 by 1100 hundredths of an inch gives a PDF
                    ' page of 850 by 1100 units, and the metafile is stretched from the origin to
                    ' fill it.
                    Dim boundingrectangle As RectangleF = e.PageBounds
                    pdfdoc.AddPage(boundingrectangle.Width, boundingrectangle.Height)
                    pdfdoc.AddEnhMetaFileHandle(hmf, 0, 0, boundingrectangle.Width, boundingrectangle.Height)

                Finally
                    If hmf <> IntPtr.Zero Then
                        ' Deleted whether or not drawing succeeded, since the handle has been
                        ' taken out of the collection and nothing else will free it.
                        DeleteEnhMetaFile(hmf)
                    End If

                End Try

            Catch exc As Exception
                ' Every page error is reported, cancels the print, and is rethrown wrapped in
                ' RAOutputException with the original as the inner exception.
                Helper.ErrorMessage(exc, True)
                e.Cancel = True
                Throw New galvolin.common.contracts.Exceptions.RAOutputException("Fehler beim erstellen einer PDF-Seite", exc)
            End Try

        End Sub

        Public Overrides Sub OnEndPrint(document As System.Drawing.Printing.PrintDocument, e As PrintEventArgs)
            ' Debug Info
            If clsDebug.RADebugFlag(XPtraceSysDebug.Trace) Then clsDebug.Monitor("PDFPrintController.OnEndPrint")
            Try
                MyBase.OnEndPrint(document, e)

                ' The page-by-page document is saved to a temporary file first, because the merger
                ' reads its input from files.
                Dim TempFilenamePDF1 As String = General.FileSystem.GetTempFile(".pdf", "P3")
                pdfdoc.Save(TempFilenamePDF1)
                ' Clearing the field means a later Dispose no longer touches this document.
                pdfdoc = Nothing

                Dim Merger = New PDFDocumentsMerge

                If DocumentInfo IsNot Nothing Then
                    Merger.DocumentInfo = Me.DocumentInfo

                End If
                ' The temporary PDF is the merger's only input; merging is used to apply document
                ' info, font optimization and the specification to the final file.
                Merger.Add(New MergeDocument(TempFilenamePDF1))

                Merger.OptimizeFonts = True
                Merger.PDFSpecification = m_PDFVersion
                Merger.Merge(m_sDestinationFilename)
                ' Removed after the destination file is written.
                General.FileSystem.KillFile(TempFilenamePDF1, False)

            Catch exc As Exception
                Helper.ErrorMessage(exc, True)
                e.Cancel = True
                Throw

            Finally
                ' Debug Info
                If clsDebug.RADebugFlag(XPtraceSysDebug.TraceLeave) Then clsDebug.Monitor("PDFPreviewController", "OnEndPrint")
            End Try

        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

        ' IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The base is disposed first, releasing any default-printer DC it created itself; this
            ' class keeps its own flag because the base flag is private.
            MyBase.Dispose(disposing)

            If Not Me.disposedValue Then
                If disposing Then
                    If pdfdoc IsNot Nothing Then
                        pdfdoc.Dispose()
                        pdfdoc = Nothing
                    End If
                End If

            End If
            Me.disposedValue = True
        End Sub

#End Region

    End Class

End Namespace
