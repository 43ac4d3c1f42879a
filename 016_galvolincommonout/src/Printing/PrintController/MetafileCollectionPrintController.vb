Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports galvolin.common.contracts

Namespace Printing.PrintController

    ''' <summary>PrintController für Metafiles</summary>
    ''' <remarks>Das Objekt erzeugt die Ausgabe und alle Seiten in Metafile-Dateien oder in einer Metafile-Datei als Kollektion</remarks>
    Public Class MetafileCollectionPrintController
        Inherits System.Drawing.Printing.PrintController
        Implements IDisposable

        ''' <summary>Specifies a handle to an enhanced metafile.</summary>
        ''' <param name="hemf">Handle to an enhanced metafile.</param>
        ''' <returns>Nonzero if successful, zero otherwise</returns>
        Private Declare Function DeleteEnhMetaFile Lib "gdi32" (ByVal hemf As IntPtr) As Integer

        ''' <summary>Closes an enhanced-format metafile device context and returns a handle that identifies an enhanced-format metafile.</summary>
        ''' <param name="hDC">Handle to a device context.</param>
        ''' <returns>Returns a handle that identifies a memory-based enhanced-format metafile.</returns>
        Private Declare Function CloseEnhMetaFile Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr

        ''' <summary>Creates a device context for an enhanced-format metafile.</summary>
        ''' <param name="hdcRef">Handle to a reference device for the enhanced-format metafile.</param>
        ''' <param name="lpFileName">Pointer to the file name for the enhanced-format metafile to be created.</param>
        ''' <param name="lpRect">Pointer to a structure that contains the dimensions (in .01-millimeter units) of the picture to be stored in the metafile.</param>
        ''' <param name="lpDescription">Pointer to a Long constant</param>
        ''' <returns>Returns the device context for the enhanced-format metafile.</returns>
        Private Declare Function CreateEnhMetaFile Lib "gdi32" Alias "CreateEnhMetaFileA" (ByVal hdcRef As IntPtr, ByVal lpFileName As String, ByVal lpRect As galvolin.common.RAMain.RECT, ByVal lpDescription As String) As IntPtr

        ''' <summary>Fills the specified rectangle using the specified brush. This function includes the left and top borders, but excludes the right and bottom borders of the rectangle.</summary>
        ''' <param name="hdc">Handle to the device context.</param>
        ''' <param name="lpRect">Pointer to a structure that contains the logical coordinates of the rectangle to be filled.</param>
        ''' <param name="hBrush">Handle to the brush to be used to fill the rectangle.</param>
        ''' <returns>If the function succeeds, the return value is nonzero. If the function fails, the return value is zero.</returns>
        Private Declare Function FillRect Lib "user32" (ByVal hdc As IntPtr, ByVal lpRect As galvolin.common.RAMain.RECT, ByVal hBrush As IntPtr) As Integer

        ''' <summary>The GetStockObject function retrieves a handle to one of the stock pens, brushes, fonts, or palettes.</summary>
        ''' <param name="nIndex">Type of stock object. This parameter can be one of the following values.</param>
        ''' <returns>A handle to the requested logical object if successful. Otherwise, NULL.</returns>
        Private Declare Function GetStockObject Lib "gdi32" (ByVal nIndex As Integer) As IntPtr


        ''' <summary>White solid color brush.</summary>
        ''' <remarks>(System supplied)</remarks>
        Private Const WHITE_BRUSH As Integer = 0


        ''' <summary>
        ''' Reference device for CreateEnhMetaFile. It either comes from the caller, who must keep
        ''' it valid for the whole print job, or is taken from m_dpcdc.
        ''' </summary>
        Private m_ReferenceHdc As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Only the list that matches OutputOption is filled. All three lists are cleared at the
        ''' start of every print job.
        ''' </summary>
        Private m_PagesMetafilesCollection As New List(Of Metafile)
        Private m_PagesMetafileNamesCollection As New List(Of String)
        Private m_PagesMetafileHandlesCollection As New List(Of IntPtr)

        ''' <summary>
        ''' Created only by the parameterless constructor and released in Dispose.
        ''' </summary>
        Private m_dpcdc As DefaultPrinterCompatibleDC


        ''' <summary>
        ''' Page number used in per-page file names. It starts at PrinterSettings.FromPage and
        ''' advances once per page that closes successfully.
        ''' </summary>
        Private _Page As Integer
        ''' <summary>
        ''' Set for each page in OnStartPage. It stays Nothing unless OutputOption is
        ''' MetafileNameCollection.
        ''' </summary>
        Private _PageFilename As String = Nothing

        ''' <summary>Contructor.</summary>
        ''' <param name="ReferenceHdc">Define a reference HDC</param>
        ''' <remarks>Use This constructor to gain performance</remarks>
        Public Sub New(ByVal ReferenceHdc As IntPtr)
            MyBase.New
            InitDefaults()
            ' No DefaultPrinterCompatibleDC is created here, so Dispose releases nothing for this
            ' handle.
            m_ReferenceHdc = ReferenceHdc
        End Sub

        ''' <summary> Constructor </summary>
        Public Sub New()
            MyBase.New
            InitDefaults()
            m_dpcdc = New DefaultPrinterCompatibleDC
            m_ReferenceHdc = m_dpcdc.Hdc
        End Sub


        ''' <summary>
        ''' Defaults are unscaled output, the whole page and in-memory Metafile objects.
        ''' </summary>
        Private Sub InitDefaults()
            Me.PageScale = 1.0!
            Me.PrintingBounds = galvolin.common.out.Printing.PrintingBounds.PageBounds
            Me.OutputOption = MetafileOutputOption.MetafileCollection
        End Sub


        Private _PageScale As Single
        Public Overridable Property PageScale As Single
            Get
                PageScale = _PageScale
            End Get
            Set(ByVal Value As Single)
                _PageScale = Value
            End Set
        End Property


        Private _PrintingBounds As PrintingBounds
        Public Overridable Property PrintingBounds As PrintingBounds
            Get
                PrintingBounds = _PrintingBounds
            End Get
            Set(ByVal Value As PrintingBounds)
                _PrintingBounds = Value
            End Set
        End Property


        ''' <summary>Kann das Zielformat in ein PDF-Dokument<c>PDF</c> oder eine Metafile-Kollektion <c>MetafileCollection</c>.</summary>
        Public Enum MetafileOutputOption

            ''' <remarks>Bildausgabe in einer Metafile-Kollektion</remarks>
            MetafileCollection

            ''' <remarks>Bildausgabe in einer Metafile-Namenskollektion</remarks>
            MetafileNameCollection

            ''' <remarks>Bildausgabe als Handle-Kollektion</remarks>
            MetafileHandleCollection

            ''' <remarks>Name the DMS (004) uses for the image collection of the pages</remarks>
            OnlyBitmapImages = MetafileCollection
        End Enum

        Private _OutputOption As MetafileOutputOption
        Public Overridable Property OutputOption As MetafileOutputOption
            Get
                OutputOption = _OutputOption
            End Get
            Set(ByVal Value As MetafileOutputOption)
                _OutputOption = Value
            End Set
        End Property




        ''' <summary>
        ''' <para>Enthält nach dem Erzeugen einer Metafile-Collection diese Kollektion</para>
        ''' <para>das Ausgabeformat muss <see cref="galvolin.common.out.Printing.PrintController.MetafileCollectionPrintController.MetafileOutputOption.MetafileCollection">MetafileCollection</see>
        ''' enthalten</para>
        ''' </summary>
        Public Overridable ReadOnly Property PagesMetafilesCollection As List(Of Metafile)
            Get
                PagesMetafilesCollection = m_PagesMetafilesCollection
            End Get
        End Property

        ''' <summary>
        ''' <para>enthält nach dem Erzeugen die Dateinamen der Metafile-Kollektion</para>
        ''' <para>das Ausgabeformat muss <see cref="galvolin.common.out.Printing.PrintController.MetafileCollectionPrintController.MetafileOutputOption.MetafileNameCollection">MetafileNameCollection</see>
        ''' enthalten</para>
        ''' </summary>
        Public Overridable ReadOnly Property PagesMetafileNamesCollection As List(Of String)
            Get
                PagesMetafileNamesCollection = m_PagesMetafileNamesCollection
            End Get
        End Property

        ''' <summary>
        ''' <para>enthält nach dem Erzeugen die Handles der Enhanced-Metafile</para>
        ''' <para>das Ausgabeformat muss <see cref="galvolin.common.out.Printing.PrintController.MetafileCollectionPrintController.MetafileOutputOption.MetafileHandleCollection">MetafileHandleCollection</see>
        ''' enthalten</para>
        ''' </summary>
        Public Overridable ReadOnly Property PagesMetafileHandlesCollection As List(Of IntPtr)
            Get
                PagesMetafileHandlesCollection = m_PagesMetafileHandlesCollection
            End Get
        End Property


        Private _OutputFileBaseName As String
        Public Overridable Property OutputFileBaseName As String
            Get
                OutputFileBaseName = _OutputFileBaseName
            End Get
            Set(value As String)
                _OutputFileBaseName = value
            End Set
        End Property

        ''' <summary>Anstossen des Druckvergangs</summary>
        ''' <param name="document"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnStartPrint(ByVal document As System.Drawing.Printing.PrintDocument, ByVal e As PrintEventArgs)
            MyBase.OnStartPrint(document, e)

            ' Only file output needs a base name. The other options record into memory and ignore
            ' it. A temporary .emf name fills in when none is set.
            If String.IsNullOrEmpty(_OutputFileBaseName) AndAlso _OutputOption = MetafileOutputOption.MetafileNameCollection Then
                _OutputFileBaseName = General.FileSystem.GetTempFile(".emf", "M2")
                clsDebug.Trace("MetafileCollectionPrintController", "OnStartPrint: Tempfile=" & _OutputFileBaseName)
            End If

            _Page = document.PrinterSettings.FromPage


            ' Results of an earlier job are dropped here, so callers must read the collections
            ' before printing again.
            m_PagesMetafileHandlesCollection.Clear()
            m_PagesMetafileNamesCollection.Clear()
            m_PagesMetafilesCollection.Clear()
        End Sub



        ''' <summary> Create the print page graphic context. </summary>
        ''' <param name="document">Document.</param>
        ''' <param name="e">PrintPageEventArg.</param>
        ''' <returns>Graphics object.</returns>
        Public Overrides Function OnStartPage(ByVal document As System.Drawing.Printing.PrintDocument, ByVal e As PrintPageEventArgs) As Graphics
            Dim myRecord As RAMain.RECT
            Dim myHdc As IntPtr = IntPtr.Zero

            Try
                ' PageBounds and PrintableArea are in hundredths of an inch. Multiplying by 25.4
                ' gives the .01 mm units CreateEnhMetaFile expects, e.g. an 827 wide page at
                ' PageScale 1 becomes a frame 21006 wide.
                Dim boundingrectangle As RectangleF = e.PageBounds
                ' PageBounds is used as it stands. PrintableArea is smaller than the page and may
                ' need its size swapped for landscape.
                Select Case _PrintingBounds
                    Case galvolin.common.out.Printing.PrintingBounds.PageBounds
                    ' nothing to do ...
                    Case galvolin.common.out.Printing.PrintingBounds.PrintableBounds
                        boundingrectangle = e.PageSettings.PrintableArea
                        ' We need to rotate bounding rectangle when paper is in Landscape mode
                        ' because System.Drawing.Metafile object does not rotate anything
                        ' when we pass parameters to Graphics.DrawImage method (Prit method here)...
                        PrintDocument.PrintDocument.SetLandscape(boundingrectangle.Size, e.PageBounds.Size)
                End Select

                ' Der Druckbereich muss An das Zielformat angepasst werden
                myRecord = New RAMain.RECT With {.Left = 0, .Top = 0, .Right = CInt(boundingrectangle.Width * 25.4 * PageScale), .Bottom = CInt(boundingrectangle.Height * 25.4 * PageScale)}

                ' Reset for every page so a name from an earlier page never reaches
                ' CreateEnhMetaFile.
                _PageFilename = Nothing
                If _OutputOption = MetafileOutputOption.MetafileNameCollection Then
                    ' The page number follows a "#" before the base name's extension, so every
                    ' page gets its own file.
                    _PageFilename = RAMain.RARuntime.Instance.RAStripExtension(_OutputFileBaseName) & "#" & CStr(_Page) & System.IO.Path.GetExtension(_OutputFileBaseName)
                End If

                ' With a Nothing file name GDI records into memory. Otherwise the page is written
                ' to that file.
                myHdc = CreateEnhMetaFile(m_ReferenceHdc, _PageFilename, myRecord, Nothing)
                ' Zero means no DC exists, so the catch block has nothing to close.
                If myHdc = IntPtr.Zero Then
                    Dim exc As Exception = New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
                    If clsDebug.RADebugFlag(XPtraceSysDebug.Error) Then clsDebug.Monitor("MetafileCollectionPrintController", "OnStartPage", exc.Message)
                    e.Cancel = True
                    Throw exc
                End If

                ' Paints the whole recorded frame white before any drawing is recorded.
                FillRect(myHdc, myRecord, GetStockObject(WHITE_BRUSH))
                ' The Graphics wraps the metafile DC. OnEndPage gets this DC back from e.Graphics
                ' to close it.
                OnStartPage = System.Drawing.Graphics.FromHdc(myHdc)
                ' Keeps the drawing scale in step with the frame, which was scaled by PageScale
                ' above.
                OnStartPage.PageScale = Me.PageScale

            Catch exc As Exception
                If clsDebug.RADebugFlag(XPtraceSysDebug.Error) Then clsDebug.Monitor("MetafileCollectionPrintController", "OnStartPage", exc.Message)
                ' A recording DC must be closed before its metafile can be deleted. The close
                ' returns the handle that is then deleted.
                If myHdc <> IntPtr.Zero Then
                    myHdc = CloseEnhMetaFile(myHdc)
                    DeleteEnhMetaFile(myHdc)
                End If
                ' Cancel is set before the rethrow so the print job stops.
                e.Cancel = True
                Throw
            End Try

        End Function

        Public Overrides Sub OnEndPage(ByVal document As System.Drawing.Printing.PrintDocument, ByVal e As PrintPageEventArgs)
            Try
                ' This is the metafile DC created in OnStartPage. It must be released in the
                ' Finally block even when closing fails.
                Dim graphictxt As IntPtr = e.Graphics.GetHdc
                Dim hmf As IntPtr = IntPtr.Zero
                Try
                    ' Closing ends recording for this page.
                    hmf = CloseEnhMetaFile(graphictxt)
                    If hmf = IntPtr.Zero Then
                        Dim exc As Exception = New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
                        If clsDebug.RADebugFlag(XPtraceSysDebug.Error) Then clsDebug.Monitor("MetafileCollectionPrintController", "OnEndPage", exc.Message)
                        e.Cancel = True
                        Throw exc
                    End If

                    Select Case _OutputOption
                        Case MetafileOutputOption.MetafileCollection
                            ' True makes the Metafile own the handle and delete it on Dispose.
                            Dim mf As New Metafile(hmf, True)
                            m_PagesMetafilesCollection.Add(mf)

                        Case MetafileOutputOption.MetafileHandleCollection
                            ' The handle passes to whoever reads the list, and it must be freed
                            ' with DeleteEnhMetaFile.
                            m_PagesMetafileHandlesCollection.Add(hmf)

                        Case MetafileOutputOption.MetafileNameCollection
                            If _PageFilename IsNot Nothing Then
                                m_PagesMetafileNamesCollection.Add(_PageFilename)
                            End If


                    End Select

                    ' Skipped when closing fails, because the exception leaves before this point.
                    _Page += 1

                Finally
                    e.Graphics.ReleaseHdc(graphictxt)

                End Try

            Catch exc As Exception
                If clsDebug.RADebugFlag(XPtraceSysDebug.Error) Then clsDebug.Monitor("MetafileCollectionPrintController", "OnEndPage", exc.Message)
                e.Cancel = True
                Throw
            End Try

        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If m_dpcdc IsNot Nothing Then
                        m_dpcdc.Dispose()
                        m_dpcdc = Nothing
                    End If
                End If

            End If
            ' Set even when disposing is False, so later calls do nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht.  Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
