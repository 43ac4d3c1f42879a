' Converts office, mail, e-message, image, native print and PDF files into PDF or TIFF, and
' provides OCR, PDF tagging and PDF encryption helpers. Convert first normalises the input through
' MyFile. It converts in-process through ConvertToPDF or ConvertToTIF when this process is the
' output server or the file type forces local work; otherwise it sends the job to the server
' through RemoteClient. The in-process routes pick a path by FileType and fall back to
' FileConverterFactory converters, filled from this instance's settings. Converter progress is
' re-raised through Progress, and process-wide state is built once in the shared constructor.
Option Strict On
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO
Imports galvolin.common.files
Imports galvolin.common.out.Printing.PrintController
Imports galvolin.common.out.Printing.PrintDocument
Imports galvolin.common.out.RMEnvironment
Imports galvolin.common.base.interop
Imports galvolin.common.[in]
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.common.out.FileConversionTypes
Imports galvolin.common.out.FileConverters
Imports galvolin.common.out.OCR
Imports galvolin.common.out.RAMDecryption
Imports galvolin.common.out.PDFTronLib

Imports galvolin.tvp
Imports xpzip.xpcolib
Imports pdftron.PDF
Imports pdftron.SDF

''' <summary>
''' Each instance keeps its own settings: PDF specification, document info, TIFF properties,
''' destination name and extended parameters. It also keeps its own trace object. Settings changed
''' during one conversion therefore stay in place for later calls on the same instance. Dispose
''' releases only the trace object.
''' </summary>
Public Class FileConversion
    Implements System.IDisposable
    Implements IProgressSupport

    ''' <summary>
    ''' Backing store for both PDFSpecification and the obsolete PDFVersion view. Both constructors
    ''' start it at NewPDFDocument.DefaultPDFSpecification. The RTF and image print paths hand this
    ''' field directly to the PDF print controller, bypassing the property setter.
    ''' </summary>
    Private _PDFSpecification As contracts.PDFSpecification
    Private oTrace As xptrace.XPTrace
    ''' <summary>
    ''' Only the obsolete TCPPortForCommunicationWithOutputServer property reads and writes this
    ''' field. No conversion path in this class reads it; RemoteConvert and RemoteConvertTextTo
    ''' create their RemoteClient without a port.
    ''' </summary>
    Private _TCPPortForCommunicationWithOutputServer As Integer = DefaultTCPPortForCommunicationWithOutputServer

    <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Shared ReadOnly DefaultTCPPortForCommunicationWithOutputServer As Integer = 16001

    ''' <summary>
    ''' Copied into TiffPrintController.UseTransparentBit by the RTF-to-TIFF and PDF-to-TIFF paths.
    ''' It starts as True and changes only through the Friend UseTransparentBit property.
    ''' </summary>
    Private m_bMakeTransparent As Boolean = True
    ''' <summary>
    ''' Handed to every PDF and TIFF print controller this class creates, so it decides which page
    ''' area the print-based paths render. It starts as the full page bounds.
    ''' </summary>
    Private _PrintingBounds As Printing.PrintingBounds = Printing.PrintingBounds.PageBounds
    ''' <summary>
    ''' Filled once by the shared constructor from RemoteServer.RunnungProcessIsRemoteServer and
    ''' never changed afterwards. The choice between local and remote conversion is therefore fixed
    ''' for the life of the process.
    ''' </summary>
    Private Shared _bRemote As Boolean
    ''' <summary>
    ''' One converter is shared by all instances. The shared constructor creates it and registers
    ''' its disposal for process exit, so ConvertWordTo only uses it and never disposes it.
    ''' </summary>
    Friend Shared _WordConverter As Conversion.WordPDFConverter

    ''' <summary>
    ''' Both WMF loaders hold this lock around the whole sequence of loading, per-page queries and
    ''' release, because the native print library keeps the loaded data between those calls. As an
    ''' instance field it only serialises calls made on the same FileConversion object.
    ''' </summary>
    Private _druck32Lock As Object = New Object
    ''' <summary>
    ''' GDI device-capability indexes for logical pixels per inch, horizontally and vertically. They
    ''' scale the page rectangle before PlayEnhMetaFile.
    ''' </summary>
    Private Const LOGPIXELSX As Long = 88
    Private Const LOGPIXELSY As Long = 90
    ''' <summary>
    ''' GDI mapping mode in which one logical unit is one device pixel and y grows downwards. It is
    ''' set on the page DC so that the rectangle computed for PlayEnhMetaFile is read in pixels.
    ''' </summary>
    Private Const MM_TEXT As Integer = 1

    Private m_bDocumentComplete As Boolean
    Private m_PrintingStarted As Boolean
    Private m_FileSaved As Boolean
    Private disposedValue As Boolean

    ''' <summary>
    ''' Raised by ProgressHandler for progress coming from factory converters. ConvertMimeTo also
    ''' raises it, with progress summed over all parts of an e-message.
    ''' </summary>
    Public Event Progress As EventHandler(Of Progress) Implements IProgressSupport.Progress

    ''' <summary>
    ''' These entry points work on print data loaded by LoadAusdruck or LoadAusdruckFile, both of
    ''' which return the page count. SeitenInfo and GetPageHandle take 1-based page numbers.
    ''' GetPageHandle returns an enhanced-metafile handle that the caller frees with
    ''' DeleteEnhMetaFile, and FreeAusdruck releases the loaded data.
    ''' </summary>
    Private Declare Function GetPageHandle Lib "druck32.dll" (ByVal hdc As IntPtr, ByVal Page As Integer, ByRef Width As Integer, ByRef Height As Integer) As IntPtr
    Private Declare Function LoadAusdruck Lib "druck32.dll" (ByVal afDatei As String, ByVal LAFDatei As Integer) As Integer
    Private Declare Function DeleteEnhMetaFile Lib "gdi32" (ByVal hemf As IntPtr) As Integer
    ''' <summary>
    ''' Creates an enhanced metafile from its raw record bytes and returns a zero handle on failure;
    ''' BytesToMetafile relies on that zero check.
    ''' </summary>
    Private Declare Function SetEnhMetaFileBits Lib "gdi32" (ByVal cbBuffer As Integer, ByVal lpData As Byte()) As IntPtr
    Private Declare Function FreeAusdruck Lib "druck32.dll" () As Integer
    Private Declare Function LoadAusdruckFile Lib "druck32.dll" (ByVal sFilename As String, ByVal lLaenge As Integer) As Integer
    Private Declare Function SeitenInfo Lib "druck32.dll" (ByVal lPage As Integer, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lBreite As Integer, ByRef lHoehe As Integer, ByRef lUpz As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' Plays the metafile stretched into the given rectangle on the device context. The rectangle
    ''' is in the DC's logical units, which is why SetMapMode runs first.
    ''' </summary>
    Private Declare Function PlayEnhMetaFile Lib "gdi32" (ByVal hdc As IntPtr, ByVal hemf As IntPtr, ByRef lpRect As PXCLib.RECT) As Integer
    Public Declare Function Rectangle Lib "gdi32" (ByVal hdc As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Public Declare Function SetMapMode Lib "gdi32" (ByVal hdc As IntPtr, ByVal nMapMode As Integer) As Integer

    '----------------------------------------------------------------------------------------------------
    Public Shared Function ConversionSupported(ByVal filetype As FileType, ByVal previewtype As PreviewType) As Boolean
        ' The preview type does not affect the answer. The listed container and web-archive types
        ' always report False, and so do secured office file types. Every other type reports True
        ' without any check that a converter for it exists.
        Select Case filetype
            Case FileType.Weitere, FileType.cms, FileType.enc, FileType.rmc, FileType.mht
                Return False
            Case FileType.mhtml
                Return False
            Case Else
                Return Not RAFileHelper.IsSecuredOfficeFileType(filetype)
        End Select
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Shared Function ConversionSupported(ByVal filename As String, ByVal previewtype As PreviewType) _
      As Boolean
        ' Classifies the name with RAFileHelper.GetFileType and then applies the type-based rules.
        ' A file is judged by the type that helper reports, not by its content.
        Return ConversionSupported(RAFileHelper.GetFileType(filename), previewtype)
    End Function

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fügt dem Quell-E-Message einen neuen Header ein
    ''' </summary>
    ''' <param name="sourceEMessageFile">die Quell-E-Message Datei</param>
    ''' <param name="htmlFileToModify">die neue HTML-Datei, die als neuer Header eingefügt wird</param>
    ''' <remarks>
    ''' Die ursprüngliche XML Part wird dabei gelöscht
    ''' </remarks>
    Public Shared Sub AddEMessageHeader(ByVal sourceEMessageFile As String, ByRef htmlFileToModify As String)
        ' Errors are logged through Helper.ErrorMessage and rethrown as RAOutputException, with
        ' the original as inner exception. Callers of the three e-message helpers therefore only
        ' need to catch that one type.
        Try
            EMessageWrapper.AddEMessageHeader(sourceEMessageFile, htmlFileToModify)
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw New contracts.Exceptions.RAOutputException(ex.Message, ex)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Extrahiert nur die Haupt-MSG aus einem verschachtelten E-Message
    ''' </summary>
    ''' <param name="emessageFileSource">Das Quell-E-Message-Datei</param>
    ''' <param name="mainMessageEmessageFileDestination">Das Ziel-E-Message-Datei</param>
    ''' <seealso href="Mime_ExtractHTMLAndAttachments_bug_23580">Bug 23580</seealso>
    Public Shared Sub ExtractMessageFromEMessage(ByVal emessageFileSource As String, ByVal mainMessageEmessageFileDestination As String)
        ' Same wrapping as AddEMessageHeader: EMessageWrapper does the work, and any failure is
        ' logged and surfaces as RAOutputException with the original exception inside.
        Try
            EMessageWrapper.ExtractMessageFromEMessage(emessageFileSource, mainMessageEmessageFileDestination)
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw New contracts.Exceptions.RAOutputException(ex.Message, ex)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Führt eine oder mehrere e-Message zusammen
    ''' </summary>
    ''' <param name="mainMessageEmessageFileSource">Die Haupt-Emessage</param>
    ''' <param name="attachmentFiles">Eins oder mehrere ee-Messages</param>
    ''' <param name="destinationEMessageFile">Die Ziel-Datei</param>
    Public Shared Sub MergeEMessage(ByVal mainMessageEmessageFileSource As String, ByVal attachmentFiles() As String, ByVal destinationEMessageFile As String)
        ' attachmentFiles is handed on unchanged; failures are logged and rethrown as
        ' RAOutputException like the other e-message helpers.
        Try
            EMessageWrapper.MergeEMessage(mainMessageEmessageFileSource, attachmentFiles, destinationEMessageFile)
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw New contracts.Exceptions.RAOutputException(ex.Message, ex)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    Friend Shared Function BytesToMetafile(ByVal buffer As Byte()) As Metafile
        ' A buffer of zero or one byte yields Nothing rather than an error. Longer buffers become
        ' a GDI metafile handle. A zero handle raises Win32Exception with the last error code. A
        ' valid handle is wrapped with deleteEmf set to True, so disposing the Metafile frees it.
        ' A null buffer fails on Length. Every exception is logged and rethrown unchanged.
        Try
            If (buffer.Length > 1) Then
                Dim hModule As IntPtr = SetEnhMetaFileBits(buffer.Length, buffer)
                If (Not hModule.Equals(IntPtr.Zero)) Then
                    Return New Metafile(hModule, True)
                Else
                    Throw New Win32Exception(Helper.GetLastError)
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Erstellt als externer Prozess eine PDF aus einer beliebigen Datei
    ''' </summary>
    ''' <param name="inputFilePath">Eingabedatei</param>
    ''' <param name="outputFilePath">Ausgabedatei</param>
    ''' <param name="documentInfo">Die Dokumenteigenschaften z.B. Autor...</param>
    ''' <param name="pdfSpec">Die PDF-Standard (1.4, 1.5)</param>
    ''' <param name="deleteInputFileOnCreation">Eingabedatei löschen, wenn Output ok?</param>
    ''' <param name="onMessageBodyOnly">Nur den Email-Body umwandeln (bei mehreren Prozessen nicht anwendbar!)</param>
    ''' <returns>der Prozess, der für die Erstellung zuständig ist</returns>
    ''' <remarks>Der Aufruf erfolgt asynchron</remarks>
    Public Shared Function CreatePDFAsExternalCall(inputFilePath As String, outputFilePath As String, _
                                                   documentInfo As DocumentInfo, _
                                                   pdfSpec As PDFSpecification, _
                                                   deleteInputFileOnCreation As Boolean, _
                                                   onMessageBodyOnly As Boolean) As Process

        'sw soll reichen
        Dim y As New System.Text.StringBuilder("<?xml version=""1.0"" encoding=""iso-8859-1""?>" & _
                                               "<file type=""createpdf"">", 500)

        ' Builds the job description as XML in memory. Input and destination paths pass through
        ' Helper.ToXML before insertion. The finished text is written to a temporary file that the
        ' started output program reads.
        y.Append(String.Format("<file>{0}</file>", Helper.ToXML(inputFilePath)))
        y.Append(String.Format("<destination>{0}</destination>", Helper.ToXML(outputFilePath)))

        ' Metadata elements are written only when documentInfo is given. Without it, the job file
        ' has no author, creator, keywords, subject or title elements at all.
        If Not documentInfo Is Nothing Then
            y.Append(String.Format("<author>{0}</author>", Helper.ToXML(documentInfo.Author)))
            y.Append(String.Format("<creator>{0}</creator>", Helper.ToXML(documentInfo.Creator)))
            y.Append(String.Format("<keywords>{0}</keywords>", Helper.ToXML(documentInfo.KeyWords)))
            y.Append(String.Format("<subject>{0}</subject>", Helper.ToXML(documentInfo.Subject)))
            y.Append(String.Format("<title>{0}</title>", Helper.ToXML(documentInfo.Title)))
        End If
        ' The specification is written as its integer value and the two flags as 1 or 0. For
        ' example, deleteInputFileOnCreation True and onMessageBodyOnly False produce deletesource
        ' 1 and bodyonly 0.
        y.Append(String.Format("<pdfspecification>{0}</pdfspecification>", CInt(pdfSpec)))
        y.Append(String.Format("<deletesource>{0}</deletesource>", (If(deleteInputFileOnCreation, 1, 0))))
        y.Append(String.Format("<bodyonly>{0}</bodyonly>", (If(onMessageBodyOnly, 1, 0))))
        y.Append("</file>")

        ' The job file gets a fresh temporary name with prefix CP. It is not deleted here, because
        ' the started process reads it after this method has returned.
        Dim xmlDef As String = General.FileSystem.GetTempFile(".xml", "CP")
        File.WriteAllText(xmlDef, y.ToString)

        ' Starts the output program from the program directory, with the job file as the /p
        ' argument, and returns at once. A caller that needs the PDF must wait on the returned
        ' Process and check the result itself.
        Return Process.Start(CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, "7.central.generic.output.exe"),
                             String.Format("/p:""{0}""", xmlDef))
    End Function

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Erstellt als externer Prozess eine PDF aus einer beliebigen Datei
    ''' </summary>
    ''' <param name="inputFilePath">Eingabedatei</param>
    ''' <param name="outputFilePath">Ausgabedatei</param>
    ''' <param name="documentInfo">Die Dokumenteigenschaften z.B. Autor...</param>
    ''' <param name="deleteInputFileOnCreation">Eingabedatei löschen, wenn Output ok?</param>
    ''' <param name="onMessageBodyOnly">Nur den Email-Body umwandeln (bei mehreren Prozessen nicht anwendbar!)</param>
    ''' <returns>der Prozess, der für die Erstellung zuständig ist</returns>
    ''' <remarks>Der Aufruf erfolgt asynchron</remarks>
    Public Shared Function CreatePDFAsExternalCall(inputFilePath As String, outputFilePath As String, _
                                                   documentInfo As DocumentInfo, _
                                                   deleteInputFileOnCreation As Boolean, _
                                                   onMessageBodyOnly As Boolean) As Process

        ' Passes specification value 0, which reaches the job file as 0. Within this class, the
        ' PDFSpecification setter treats 0 as a request for the default specification.
        Return CreatePDFAsExternalCall(inputFilePath, outputFilePath, _
                                             documentInfo, CType(0, contracts.PDFSpecification), deleteInputFileOnCreation, onMessageBodyOnly)
    End Function

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Erstellt als externer Prozess eine PDF aus einer beliebigen Datei mit der entspr. PDF-Spec
    ''' </summary>
    ''' <param name="inputFilePath">Eingabedatei</param>
    ''' <param name="outputFilePath">Ausgabedatei</param>
    ''' <param name="pdfSpec">Die PDF-Standard (1.4, 1.5)</param>
    ''' <param name="deleteInputFileOnCreation">Eingabedatei löschen, wenn Output ok?</param>
    ''' <param name="onMessageBodyOnly">Nur den Email-Body umwandeln (bei mehreren Prozessen nicht anwendbar!)</param>
    ''' <returns>der Prozess, der für die Erstellung zuständig ist</returns>
    ''' <remarks>Der Aufruf erfolgt asynchron</remarks>
    Public Shared Function CreatePDFAsExternalCall(inputFilePath As String, outputFilePath As String, _
                                                   pdfSpec As PDFSpecification, _
                                                   deleteInputFileOnCreation As Boolean, _
                                                   onMessageBodyOnly As Boolean) As Process

        ' Passing Nothing for the document info leaves all metadata elements out of the job file.
        Return CreatePDFAsExternalCall(inputFilePath, outputFilePath, _
                                             Nothing, pdfSpec, deleteInputFileOnCreation, onMessageBodyOnly)
    End Function

    '----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Erstellt als externer Prozess eine PDF aus einer beliebigen Datei
    ''' </summary>
    ''' <param name="inputFilePath">Eingabedatei</param>
    ''' <param name="outputFilePath">Ausgabedatei</param>
    ''' <param name="deleteInputFileOnCreation">Eingabedatei löschen, wenn Output ok?</param>
    ''' <param name="onMessageBodyOnly">Nur den Email-Body umwandeln (bei mehreren Prozessen nicht anwendbar!)</param>
    ''' <returns>der Prozess, der für die Erstellung zuständig ist</returns>
    ''' <remarks>Der Aufruf erfolgt asynchron</remarks>
    Public Shared Function CreatePDFAsExternalCall(inputFilePath As String, outputFilePath As String, _
                                                   deleteInputFileOnCreation As Boolean, _
                                                   onMessageBodyOnly As Boolean) As Process

        ' The explicit cast to DocumentInfo is needed. A bare Nothing would fit both five-argument
        ' overloads, the DocumentInfo one and the PDFSpecification one, and the call would be
        ' ambiguous.
        Return CreatePDFAsExternalCall(inputFilePath, outputFilePath, _
                                             CType(Nothing, DocumentInfo), deleteInputFileOnCreation, onMessageBodyOnly)
    End Function

    '----------------------------------------------------------------------------------------------------

#Region "Properties"

    ''' <Summary>
    ''' Flag: erzeugtes PDF-Dharacteristisch:
    '''   nur auf Seiten arbeiten, auf denen Transparenz verwendet wird
    ''' </Summary>
    Friend Property UseTransparentBit() As Boolean
        Get
            Return m_bMakeTransparent
        End Get
        Set(ByVal Value As Boolean)
            m_bMakeTransparent = Value
        End Set
    End Property

    ''' <Summary>
    ''' STR: Erzeugte Version
    ''' </Summary>
    <Obsolete("Verwenden statt dieser Property, die property PDFSpecification")> _
<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Property PDFVersion() As PDFPrintDocument.EnumPDFVersion
        Get
            ' Maps the stored specification to the old version enum by assigning to the property
            ' name. pdfversion13, 14 and 15 map one to one; every other specification reads back
            ' as version 1.5.
            Select Case _PDFSpecification
                Case contracts.PDFSpecification.pdfversion13
                    PDFVersion = PDFPrintDocument.EnumPDFVersion.PDFVersion_1_3
                Case contracts.PDFSpecification.pdfversion14
                    PDFVersion = PDFPrintDocument.EnumPDFVersion.PDFVersion_1_4
                Case contracts.PDFSpecification.pdfversion15
                    PDFVersion = PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
                Case Else
                    PDFVersion = PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
            End Select
        End Get
        Set(ByVal Value As PDFPrintDocument.EnumPDFVersion)
            ' Only the three known versions are stored; any other value leaves the current
            ' specification untouched through Exit Property. Setting PDFVersion_1_4, for example,
            ' stores pdfversion14, which reads back as PDFVersion_1_4.
            Select Case Value
                Case PDFPrintDocument.EnumPDFVersion.PDFVersion_1_3
                    _PDFSpecification = contracts.PDFSpecification.pdfversion13
                Case PDFPrintDocument.EnumPDFVersion.PDFVersion_1_4
                    _PDFSpecification = contracts.PDFSpecification.pdfversion14
                Case PDFPrintDocument.EnumPDFVersion.PDFVersion_1_5
                    _PDFSpecification = contracts.PDFSpecification.pdfversion15
                Case Else
                    Exit Property
            End Select
        End Set
    End Property

    ''' <Summary>
    ''' PrintingBounds
    ''' </Summary>
    Public Property PrintingBounds() As Printing.PrintingBounds
        Get
            Return _PrintingBounds
        End Get
        Set(ByVal Value As Printing.PrintingBounds)
            _PrintingBounds = Value
        End Set
    End Property

    Public Property PDFSpecification As contracts.PDFSpecification
        Get
            Return _PDFSpecification
        End Get
        Set(ByVal value As contracts.PDFSpecification)
            ' Zero is replaced by NewPDFDocument.DefaultPDFSpecification, so assigning 0 means use
            ' the default. Any other value is stored as given, without range checks.
            If value = 0 Then
                _PDFSpecification = NewPDFDocument.DefaultPDFSpecification
                Exit Property
            End If
            _PDFSpecification = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded as DefaultPageOrientation to converters that implement IFileConversionPDFOptions.
    ''' The print-controller paths do not use it.
    ''' </summary>
    Public Property PageOrientation As PageOrientation = PageOrientation.Default

    ''' <summary>
    ''' Quelldatei nach Konvertierung
    ''' </summary>
    Public Property sDestinationFilename() As String
        Get
            ' The single-argument overloads of Convert, ConvertMsgToRTF, ConvertMsgToTxt and
            ' ConvertTextTo use this as their destination. Once Convert has filled it with a
            ' temporary name, that name stays set, so a second Convert call on the same instance
            ' writes to the same file.
            Return m_sDestFilename
        End Get
        Set(ByVal Value As String)
            m_sDestFilename = Value
        End Set
    End Property

#End Region

    Public Function Convert(ByVal sInputFileName As String, ByVal eConversionType As PreviewType) As String
        ' When no destination is set, a temporary file is created. Its extension follows the
        ' resolved preview type: tif gives .tif, pdf gives .pdf, and anything else gives no
        ' extension. The name is stored in sDestinationFilename before converting.
        If String.IsNullOrEmpty(sDestinationFilename) Then
            Dim s As String = String.Empty
            Select Case Helper.GetPreviewType(eConversionType)
                Case PreviewType.tif : s = ".tif"
                Case PreviewType.pdf : s = ".pdf"
            End Select
            sDestinationFilename = General.FileSystem.GetTempFile(s, "C9")
        End If
        Return Convert(sInputFileName, sDestinationFilename, eConversionType)
    End Function

    ''' <summary>
    ''' Reflects the shared flag computed once at type initialisation. Convert uses it to decide
    ''' whether to convert here or ask the output server.
    ''' </summary>
    Friend Shared ReadOnly Property IsServerMode As Boolean
        Get
            Return _bRemote
        End Get
    End Property

    ''' <summary>
    ''' When True, forceToRunInTheCallerProcess answers True for every input. A non-server process
    ''' then converts everything itself instead of asking the output server.
    ''' </summary>
    <Browsable(False)>
    Public Property testout_exe As Boolean = False

    ''' <summary>
    ''' Only forceToRunInTheCallerProcess consults this, and only for emailansichtdescriptor and htm
    ''' inputs; for other types it has no effect.
    ''' </summary>
    Public Property RunConvertInTheCallerProcessIfPossible As Boolean

    ''' <summary>
    ''' Decides whether a process that is not the output server still converts locally. The answer
    ''' is True when testout_exe is set. It is also True for emailansichtdescriptor or htm files
    ''' when RunConvertInTheCallerProcessIfPossible is set, and for cxt and ctf files in every case.
    ''' Finally, .txt files (extension compared case-insensitively) give True when the global data
    ''' section contains a specific marker, so report.TXT with that marker gives True. With no flags
    ''' or marker, report.doc gives False.
    ''' </summary>
    Friend Function forceToRunInTheCallerProcess(sInputFileName As String) As Boolean
        If testout_exe Then
            Return True
        End If
        Dim bDo As Boolean = False
        Dim ft As FileType = RAFileHelper.GetFileType(sInputFileName)
        '--- flag for forcing the converting in place
        If RunConvertInTheCallerProcessIfPossible Then
            If ft = FileType.emailansichtdescriptor OrElse ft = FileType.htm Then
                'Bug26729
                bDo = True
            Else
                bDo = False
            End If
        End If
        If Not bDo Then
            If ft = FileType.cxt OrElse ft = FileType.ctf Then
                'Bug32553
                bDo = True
            End If
            'Testauftrag #16032 RT.ini (PdfTronLib) kann noch nicht per Config geändert werden
            If Not bDo AndAlso RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("#16032") AndAlso String.Equals(System.IO.Path.GetExtension(sInputFileName), ".txt", StringComparison.InvariantCultureIgnoreCase) Then
                bDo = True
            End If
        End If
        Return bDo
    End Function

    Public Function Convert(ByVal sInputFileName As String, _
                           ByVal sDestFile As String, ByVal eConversionType As PreviewType) As String
        ' Entry tracing reads the default printer name under the printer watcher's lock. Any
        ' exception from reading it is swallowed, so tracing never stops the conversion.
        Extensions.Trace(clsDebug, "Convert", "=> Input:" + sInputFileName + " Output:" + sDestFile)
        SyncLock Printer.DefaultPrinterWatcher.SyncObject
            If Printer.DefaultPrinterWatcher.IsStarted Then
                Try
                    clsDebug.Trace(XPtraceSysDebug.eSysInOut, "Convert", "Input:" + sInputFileName + " DefaultPrinter:" + Printer.DefaultPrinterWatcher.DefaultPrinterName)
                Catch
                End Try
            End If
        End SyncLock
        ' One-element holder for the result, so the Finally block can trace it. It starts as an
        ' empty string, and that is what the method returns if the printer retry runs out.
        Dim vConvertToPDF() As String = {""}
        Try
            ' MyFile may hand back a different path than the one given (fs.File). From here on the
            ' input is that path, and the Using keeps the MyFile alive until the local or remote
            ' conversion has finished.
            Using fs As New MyFile(sInputFileName)
                If sInputFileName <> fs.File Then
                    sInputFileName = fs.File
                    Extensions.Trace(clsDebug, "Convert", "Input Copied File:" + sInputFileName + " Output:" + sDestFile)
                End If
                'Bug26729
                Dim bDo As Boolean = False
                ' The forcing rules are evaluated only outside server mode; inside the output
                ' server every conversion is local anyway.
                If Not IsServerMode Then
                    bDo = forceToRunInTheCallerProcess(sInputFileName)
                End If

                ' Local conversion happens in the output server or when forced. Every other
                ' process sends the job to the output server through RemoteConvert and returns its
                ' answer.
                If IsServerMode OrElse bDo Then
                    If bDo Then
                        Helper.logInfo(clsDebug, "Convert!!!", "running in place for " & sInputFileName)
                    End If
                    ' Signature and PKCS#7 container extensions are not converted: the method
                    ' returns Nothing (not an empty string) and raises no error. This check sits
                    ' only in the local branch.
                    Dim fe As String = RAFileHelper.GetFileExtensionLCase(sInputFileName)
                    If fe = ".p7s" OrElse fe = ".p7m" OrElse fe = ".pkcs7" Then
                        Return Nothing
                    End If
                    Using InputFile As New MyFile(sInputFileName)
                        ' RAFileExist reports a missing file as 0. In that case nothing is
                        ' converted and the method falls through to return an empty string.
                        If RARuntime.Instance.RAFileExist(InputFile.File) <> 0 Then
                            ' Only for PreviewType.none is the destination extension corrected to
                            ' match the type Helper.GetPreviewType resolves. With tif, out.dat
                            ' becomes out.tif, while .tif and .tiff are kept; with pdf, any other
                            ' extension becomes .pdf. Explicit tif or pdf requests keep the
                            ' caller's extension.
                            If eConversionType = PreviewType.none Then 'Bug 21581
                                Select Case Helper.GetPreviewType(eConversionType)
                                    Case PreviewType.tif
                                        Select Case RAFileHelper.GetFileExtensionLCase(sDestFile)
                                            Case ".tif", ".tiff"
                                            Case Else : sDestFile = RARuntime.Instance.RAStripExtension(sDestFile) + ".tif"
                                        End Select
                                    Case PreviewType.pdf
                                        If RAFileHelper.GetFileExtensionLCase(sDestFile) <> ".pdf" Then
                                            sDestFile = RARuntime.Instance.RAStripExtension(sDestFile) + ".pdf"
                                        End If
                                End Select
                            End If
                            ' The resolved preview type picks the worker: TIFF goes to
                            ' ConvertToTIF, and every other resolved type, not only pdf, goes to
                            ' ConvertToPDF.
                            Dim fx As Func(Of String, String, String)
                            Select Case Helper.GetPreviewType(eConversionType)
                                Case PreviewType.tif : fx = AddressOf ConvertToTIF
                                Case Else : fx = AddressOf ConvertToPDF
                            End Select

                            ' At most two attempts are made. An InvalidPrinterException while the
                            ' default-printer watcher runs is logged, followed by a 200 ms pause
                            ' and one retry. Without the watcher it is rethrown at once, as is
                            ' every other exception. If the retry fails the same way, the loop
                            ' ends and the empty initial result is returned.
                            For i As Integer = 0 To 1
                                Try
                                    vConvertToPDF(0) = fx(InputFile.File, sDestFile)
                                    Exit For
                                Catch ex As System.Drawing.Printing.InvalidPrinterException
                                    SyncLock Printer.DefaultPrinterWatcher.SyncObject
                                        If Printer.DefaultPrinterWatcher.IsStarted Then
                                            Helper.ErrorMessage(ex, True)
                                            Try
                                                Extensions.Trace(clsDebug, "Convert", "<=> Input:" + sInputFileName + " DefaultPrinter:" + Printer.DefaultPrinterWatcher.DefaultPrinterName)
                                            Catch
                                            End Try
                                            System.Threading.Thread.Sleep(200)
                                            '--- try it again one time
                                        Else
                                            Throw
                                        End If
                                    End SyncLock
                                Catch ex As Exception
                                    Throw
                                End Try
                            Next
                            Return vConvertToPDF(0)
                        End If
                    End Using
                    ' Reached when the input file does not exist.
                    Return String.Empty
                Else
                    '#############################################
                    vConvertToPDF(0) = RemoteConvert(sInputFileName, sDestFile, eConversionType)
                    Return vConvertToPDF(0)
                    '#############################################
                End If
            End Using
        Catch ex As Exception
            ' Every failure is logged and wrapped in a new RAOutputException naming the input
            ' file, including an RAOutputException raised deeper down. Callers therefore see a
            ' single exception type.
            Helper.ErrorMessage(ex, True)
            Throw New contracts.Exceptions.RAOutputException(String.Format("Fehler bei der Konvertierung der Datei ""{0}""", sInputFileName), ex)
        Finally
            ' Exit tracing mirrors entry tracing, then logs the result kept in the one-element
            ' holder.
            SyncLock Printer.DefaultPrinterWatcher.SyncObject
                If Printer.DefaultPrinterWatcher.IsStarted Then
                    Try
                        Extensions.Trace(clsDebug, "Convert", "<= Input:" + sInputFileName + " DefaultPrinter:" + Printer.DefaultPrinterWatcher.DefaultPrinterName)
                    Catch
                    End Try
                End If
            End SyncLock
            clsDebug.Trace(XPtraceSysDebug.eSysInOutDetails, "Convert", "Input:" + sInputFileName + " Result:" + vConvertToPDF(0))
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Property DateReplacementForWordDocuments As String = Nothing

#Region "Remote Object Methods"

    ''' <summary>
    ''' Obsolete: the parameterless constructor sets it to False, and nothing in this class reads
    ''' it.
    ''' </summary>
    <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Property DoNotUseExternalConvertersIfPossible As Boolean

    ''' <summary>
    ''' Maps the request onto the server's parameter objects. It switches on the raw conversion
    ''' type, not on Helper.GetPreviewType, so only tif and pdf reach the server and any other value
    ''' returns an empty string. TIFF requests carry compression as an integer, plus resolution when
    ''' TiffDocumentProperties is set. PDF requests carry the specification as an integer, plus
    ''' metadata when DocumentInfo is set. Both send the date replacement text and the extended
    ''' parameter dictionary.
    ''' </summary>
    Private Function RemoteConvert(ByVal sInputFileName As String, _
                                 ByVal sDestFile As String, ByVal eConversionType As PreviewType) As String
        Using rc As New RemoteClient()
            Select Case eConversionType
                Case PreviewType.tif
                    Dim r As New TiffFileConversionParameters()
                    With r
                        .DestinationFilePath = sDestFile
                        .SourceFilePath = sInputFileName
                        If Not TiffDocumentProperties Is Nothing Then
                            .CompressionType = CInt(TiffDocumentProperties.CompressionType)
                            .Resolution = TiffDocumentProperties.Resolution
                        End If
                        .DateReplacementForWordDocuments = DateReplacementForWordDocuments
                        .ExtendedParameterDictionary = _dicExtParam
                    End With
                    Return rc.ConvertToTiff(r)

                Case PreviewType.pdf
                    Dim r As New PDFFileConversionParameters()
                    With r
                        .SourceFilePath = sInputFileName
                        .DestinationFilePath = sDestFile
                        .PDFSpec = CInt(Me.PDFSpecification)
                        If Not Me.DocumentInfo Is Nothing Then
                            .Author = Me.DocumentInfo.Author
                            .Creator = Me.DocumentInfo.Creator
                            .KeyWords = Me.DocumentInfo.KeyWords
                            .Subject = Me.DocumentInfo.Subject
                            .Title = Me.DocumentInfo.Title
                        End If
                        .DateReplacementForWordDocuments = Me.DateReplacementForWordDocuments
                        .ExtendedParameterDictionary = Me._dicExtParam
                    End With
                    Return rc.ConvertToPDF(r)
                Case Else : Return String.Empty
            End Select
        End Using
    End Function

#End Region

#Region "check for probably deprecated stuff"

    <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property TCPPortForCommunicationWithOutputServer() As Integer
        Get
            Return _TCPPortForCommunicationWithOutputServer
        End Get
        Set(ByVal value As Integer)
            _TCPPortForCommunicationWithOutputServer = value
        End Set
    End Property

    ''' <Summary>
    ''' Bitmap-Attribute
    ''' </Summary>
    Public Property TiffDocumentProperties() As TiffDocumentProperties
        Get
            ' Returns the instance's own TIFF settings object, created with the field. Callers
            ' such as GetConvertedTmpFile change compression and resolution through this getter.
            ' The TIFF print-controller paths dereference it, so it must not be set to Nothing
            ' before they run.
            Return m_TiffDocumentProperties
        End Get
        Set(ByVal Value As TiffDocumentProperties)
            m_TiffDocumentProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional metadata. When Nothing, the PDF paths skip setting author, creator, keywords,
    ''' subject and title.
    ''' </summary>
    Public Property DocumentInfo() As DocumentInfo = Nothing

    ''' <remarks>
    ''' Erweiterte Parameter, die z.B. für die einzelnen Container verwendet 
    ''' werden können untergebracht
    ''' </remarks>
    Private _dicExtParam As New SerializableDictionary(Of String, String)

    ''' <summary>
    ''' Inserts a new key or overwrites an existing one, so the last value for a key wins. The
    ''' dictionary travels with remote requests and is pushed into converters that implement
    ''' IExtendedFileConversionOptions.
    ''' </summary>
    Public Sub setExtendedParameter(ByVal sKey As String, ByVal sValue As String)
        If _dicExtParam.ContainsKey(sKey) Then
            _dicExtParam(sKey) = sValue
        Else
            _dicExtParam.Add(sKey, sValue)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown key instead of throwing.
    ''' </summary>
    Public Function getExtParameter(ByVal sKey As String) As String
        If _dicExtParam.ContainsKey(sKey) Then
            Return _dicExtParam(sKey)
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Konvertierung Msg To RTF/TXT"

    ''' <summary>
    ''' Konvertiert die MSG-Datei ins RTF-Format
    ''' </summary>
    ''' <param name="sInputFileName">Quelldatei</param>
    ''' <returns>Zieldatei-Name</returns>
    Public Function ConvertMsgToRTF(sInputFileName As String) As String
        ' Creates a new mail wrapper for this call, disposes it afterwards, and writes the output
        ' to sDestinationFilename.
        Using oAPP As New MSOutlookWrapper()
            Return ConvertMsgToRTF(oAPP, sInputFileName, Me.sDestinationFilename)
        End Using
    End Function

    Public Function ConvertMsgToRTF(sInputFileName As String, sDestFile As String) As String
        Using oAPP As New MSOutlookWrapper()
            Return ConvertMsgToRTF(oAPP, sInputFileName, sDestFile)
        End Using
    End Function

    ''' <summary>
    ''' Shared pattern of the message export helpers: load the mail item through a MyFile-normalised
    ''' path, save it in one format, and return the destination only when saving reports True. A
    ''' missing wrapper, an empty input name, a False result or any logged exception all give an
    ''' empty string, so no exception leaves this method.
    ''' </summary>
    Private Function ConvertMsgToRTF(ByVal oAPP As MSOutlookWrapper, ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMsgToRTF", sInputFileName)
        Try
            If (Not oAPP Is Nothing AndAlso Not String.IsNullOrEmpty(sInputFileName)) Then
                Using InputFile As New MyFile(sInputFileName)
                    Using mail As MSOutlookWrapper.MailItem = oAPP.LoadMailItem(InputFile.File)
                        If mail.SaveAsRTF(sDestFile) Then Return sDestFile
                    End Using
                End Using
                Return String.Empty
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then oTrace.Monitor("ConvertMsgToRTF")
        End Try
    End Function

    ''' <summary>
    ''' Same contract as ConvertMsgToRTF but saves the message as HTML. It returns the destination
    ''' on success and an empty string in every other case.
    ''' </summary>
    Private Function ConvertMsgToHTML(ByVal oAPP As MSOutlookWrapper, ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMsgToHTML", sInputFileName)
        Try
            If (Not oAPP Is Nothing AndAlso Not String.IsNullOrEmpty(sInputFileName)) Then
                Using InputFile As New MyFile(sInputFileName)
                    Using mail As MSOutlookWrapper.MailItem = oAPP.LoadMailItem(InputFile.File)
                        If mail.SaveAsHTML(sDestFile) Then Return sDestFile
                    End Using
                End Using
                Return String.Empty
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then oTrace.Monitor("ConvertMsgToHTML")
        End Try
    End Function

    ''' <summary>
    ''' Chooses the export by the message's own body format. HTML bodies are saved as HTML unless
    ''' COutputPDFCreationOption.ForceRTFBodyExtraction is non-zero, which forces RTF. Plain-text
    ''' and rich-text bodies are saved as RTF. The destination extension is replaced to match, so a
    ''' request for x.rtf returns x.html for an HTML message. Any other body format returns an empty
    ''' string.
    ''' </summary>
    Private Function ConvertMsgToBodyFormat(ByVal oAPP As MSOutlookWrapper, ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMsgToBodyFormat", sInputFileName)
        Try
            If (Not oAPP Is Nothing AndAlso Not String.IsNullOrEmpty(sInputFileName)) Then
                Using InputFile As New MyFile(sInputFileName)
                    Using mail As MSOutlookWrapper.MailItem = oAPP.LoadMailItem(InputFile.File)
                        Extensions.Trace(oTrace, "ConvertMsgToBodyFormat", "BodyFormat=" & mail.BodyFormat.ToString)
                        Dim bodyFormat As MSOutlookWrapper.OlBodyFormat = mail.BodyFormat
                        If mail.BodyFormat = MSOutlookWrapper.OlBodyFormat.olFormatHTML Then
                            If (Not (General.COutputPDFCreationOption.ForceRTFBodyExtraction = 0)) Then
                                bodyFormat = MSOutlookWrapper.OlBodyFormat.olFormatRichText
                                Extensions.Trace(oTrace, "ConvertMsgToBodyFormat", "but forced to BodyFormat=" & bodyFormat.ToString)
                            End If
                        End If
                        Select Case bodyFormat
                            Case MSOutlookWrapper.OlBodyFormat.olFormatHTML
                                sDestFile = Path.ChangeExtension(sDestFile, ".html")
                                If mail.SaveAsHTML(sDestFile) Then Return sDestFile
                            Case MSOutlookWrapper.OlBodyFormat.olFormatPlain, MSOutlookWrapper.OlBodyFormat.olFormatRichText
                                sDestFile = Path.ChangeExtension(sDestFile, ".rtf")
                                If mail.SaveAsRTF(sDestFile) Then Return sDestFile
                        End Select
                    End Using
                End Using
                Return String.Empty
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then oTrace.Monitor("ConvertMsgToBodyFormat")
        End Try
    End Function

#End Region

#Region "Konvertierung Msg To TXT"

    ''' <summary>
    ''' Konvertiert die MSG-Datei ins TXT-Format
    ''' </summary>
    ''' <param name="sInputFileName">Quelldatei</param>
    ''' <returns>Zieldatei-Name</returns>
    Public Function ConvertMsgToTxt(ByVal sInputFileName As String) As String
        ' Writes to sDestinationFilename, using a mail wrapper created and disposed for this call.
        Using oAPP As New MSOutlookWrapper()
            Return ConvertMsgToTxt(oAPP, sInputFileName, Me.sDestinationFilename)
        End Using
    End Function

    Public Function ConvertMsgToTxt(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Using oAPP As New MSOutlookWrapper()
            Return ConvertMsgToTxt(oAPP, sInputFileName, sDestFile)
        End Using
    End Function

    ''' <summary>
    ''' Uses the message's alternative HTML export. ConvertMSGTo_Neu uses this as its only export
    ''' when the MSGtoPDF switch is 1.
    ''' </summary>
    Private Function ConvertMsgToAlternativeFormat(ByVal oAPP As MSOutlookWrapper, ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMsgToAlternativeFormat", sInputFileName)
        Try
            If (Not oAPP Is Nothing AndAlso Not String.IsNullOrEmpty(sInputFileName)) Then
                Using InputFile As New MyFile(sInputFileName)
                    Using mail As MSOutlookWrapper.MailItem = oAPP.LoadMailItem(InputFile.File)
                        If mail.SaveAsAlternativeHTML(sDestFile) Then Return sDestFile
                    End Using
                End Using
                Return String.Empty
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then oTrace.Monitor("ConvertMsgToAlternativeFormat")
        End Try
    End Function

    ''' <summary>
    ''' Uses the alternative plain-text export. Like the other helpers, it never throws and answers
    ''' an empty string on any failure.
    ''' </summary>
    Private Function ConvertMsgToTxt(ByVal oAPP As MSOutlookWrapper, ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMsgToTxt", sInputFileName)
        Try
            If (Not oAPP Is Nothing AndAlso Not String.IsNullOrEmpty(sInputFileName)) Then
                Using InputFile As New MyFile(sInputFileName)
                    Using mail As MSOutlookWrapper.MailItem = oAPP.LoadMailItem(InputFile.File)
                        If mail.SaveAsAlternativeTxt(sDestFile) Then Return sDestFile
                    End Using
                End Using
                Return String.Empty
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then oTrace.Monitor("ConvertMsgToTxt")
        End Try
    End Function

#End Region

#Region "Konvertierung Msg To EMessage"

    ''' <summary>
    ''' Konvertiert die MSG-Datei ins E-Message-Format
    ''' </summary>
    ''' <remarks>Erstellt zunächst eine RTF-Datei</remarks>
    Public Function ConvertMsgToEMessage(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        ' A mail wrapper is created for this call and handed to the recursive worker, so nested
        ' messages are converted with the same wrapper instance.
        Using oAPP As New MSOutlookWrapper()
            Return ConvertMsgToEMessage(oAPP, sInputFileName, sDestFile)
        End Using
    End Function

    ''' <summary>
    ''' Rebuilds a mail message as an e-message. The body is saved to a temporary RTF, and an
    ''' e-letter is filled with recipients, subject, sender and that body. Attachments are extracted
    ''' into a temporary folder and added, and the letter is written to sDestFile. Nested message
    ''' attachments are converted by recursion. The temporary RTF and the attachment folder are
    ''' removed afterwards; failures are logged and give an empty string.
    ''' </summary>
    Private Function ConvertMsgToEMessage(ByVal oAPP As MSOutlookWrapper, ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMsgToEMessage", sInputFileName)
        Try
            If (Not oAPP Is Nothing AndAlso Not String.IsNullOrEmpty(sInputFileName)) Then
                Using InputFile As New MyFile(sInputFileName)
                    Using mail As MSOutlookWrapper.MailItem = oAPP.LoadMailItem(InputFile.File)

                        '--- erstelle eine RTF-Datei
                        Dim rtfFile As String = General.FileSystem.GetTempFile(".rtf", "CA")
                        If mail.SaveAsRTF(rtfFile) Then
                            '--- die RTF-Datei als E-Brief umwandeln (E-Message)
                            Using eBrief As New RAEBriefNoDialog(Me, Nothing)
                                '--- Attributen setzen...
                                Dim entries As System.Collections.Specialized.StringCollection = mail.To
                                ' Each recipient collection may be Nothing when the message has no
                                ' such recipients, so each one is checked before iterating.
                                If entries IsNot Nothing Then
                                    For Each recipTo As String In entries
                                        eBrief.AddRecipientTo(recipTo)
                                    Next
                                End If
                                entries = mail.CC
                                If entries IsNot Nothing Then
                                    For Each recipCC As String In entries
                                        eBrief.AddRecipientCC(recipCC)
                                    Next
                                End If
                                entries = mail.BCC
                                If entries IsNot Nothing Then
                                    For Each recipBCC As String In entries
                                        eBrief.AddRecipientBCC(recipBCC)
                                    Next
                                End If
                                eBrief.Betreff = mail.Subject
                                ' Without a sender name, only the address is used. Otherwise the
                                ' sender becomes the quoted name followed by the address in angle
                                ' brackets: name N and address A give "N" <A>.
                                If String.IsNullOrEmpty(mail.SenderName) Then
                                    eBrief.From = mail.SenderEmailAddress
                                Else
                                    eBrief.From = String.Format("""{0}"" <{1}>", mail.SenderName, mail.SenderEmailAddress)
                                End If
                                eBrief.NachrichtentextDatei = rtfFile
                                '--- alle Anlagen extrahieren...adding all attachments...
                                Dim attachmentDirectory As String = General.FileSystem.GetTempDir("", "")
                                RARuntime.Instance.RACreatePath(attachmentDirectory)
                                entries = mail.GetAttachments(attachmentDirectory)
                                If entries IsNot Nothing Then
                                    For Each attachmentFile As String In entries
                                        '--  prüfen, ob eine Anlage eine MSG-Datei ist
                                        '--  falls ja, als e-" erzeugen
                                        If RAFileHelper.GetFileType(attachmentFile) = FileType.msg Then
                                            ' A message attachment is turned into an e-message
                                            ' beside it, using the same wrapper. Only a successful
                                            ' nested conversion is attached, so a nested message
                                            ' that fails to convert is left out without an error.
                                            ' The '-' prefix is passed to AddAttachment as it
                                            ' stands.
                                            Dim eMsg As String = Path.ChangeExtension(attachmentFile, ".emessage")
                                            Dim result As String = ConvertMsgToEMessage(oAPP, attachmentFile, eMsg)
                                            If Not String.IsNullOrEmpty(result) Then
                                                eBrief.AddAttachment("-" & eMsg)
                                            End If
                                        Else
                                            '--- die Anlage als nnereDatei umwandeln...adding original data
                                            eBrief.AddAttachment("-" & attachmentFile) '...and append it as internal file
                                        End If
                                    Next
                                End If
                                '--- create das Ziel E-Message...
                                If File.Exists(sDestFile) Then General.FileSystem.KillFile(sDestFile, False)
                                ' Only a CREATE_EBRIEF_OK result keeps sDestFile as the answer;
                                ' any other result turns the answer into an empty string.
                                If eBrief.CreateEBrief(sDestFile) = RAEBriefNoDialog.CREATE_EBRIEF.CREATE_EBRIEF_OK Then
                                Else
                                    sDestFile = String.Empty
                                End If
                                '--- lösche die temporäre rtf-Datei...
                                General.FileSystem.KillFile(rtfFile, False)
                                '--- delete all created/preoduced attachments....
                                If Directory.Exists(attachmentDirectory) Then Directory.Delete(attachmentDirectory, True)
                            End Using
                        End If

                        Return sDestFile

                    End Using
                End Using
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then oTrace.Monitor("ConvertMsgToEMessage")
        End Try
    End Function

#End Region

    ''' <summary>
    ''' All message conversions go through ConvertMSGTo_Neu.
    ''' </summary>
    Private Function ConvertMSGTo(ByVal sInputFileName As String, ByVal sDestFile As String, ByVal ptype As PreviewType) As String

        Return ConvertMSGTo_Neu(sInputFileName, sDestFile, ptype)
    End Function

    Private Function ConvertMSGTo_Alt(ByVal sInputFileName As String, ByVal sDestFile As String, ByVal covertTextDelegate As Func(Of String, String, String)) As String
        Dim sRet As String = Nothing
        Dim is2007Installed As Boolean = MSOffice.IsApplicationInstalled(MSOffice.Applications.MSOutlook)
        If Not is2007Installed Then
            Extensions.Trace(oTrace, "ConvertMSGTo_Alt", "Outlook is not detected ignore though --> " + sInputFileName)
            is2007Installed = True
        End If
        If is2007Installed Then
            Dim sTemp As String = Nothing
            Dim sTempDir As String = Nothing
            '--- versuche .rtf
            Using oAPP As New MSOutlookWrapper()
                Try
                    sTemp = General.FileSystem.GetTempFile(".rtf", "CC")
                    sRet = ConvertMsgToRTF(oAPP, sInputFileName, sTemp)
                Catch
                    General.FileSystem.KillFile(sTemp)
                    sRet = Nothing
                    '--- versuche HTML
                    Try
                        sTempDir = General.FileSystem.GetTempDir(, "")
                        Directory.CreateDirectory(sTempDir)
                        sTemp = General.FileSystem.GetTempFile(sTempDir, ".htm", "CE")
                        sRet = ConvertMsgToHTML(oAPP, sInputFileName, sTemp)
                    Catch
                        '--- versuche TXT
                        Try
                            sTemp = General.FileSystem.GetTempFile(".txt", "CF")
                            sRet = ConvertMsgToTxt(oAPP, sInputFileName, sTemp)
                        Catch
                            General.FileSystem.KillFile(sTemp)
                            sRet = Nothing
                        End Try
                    End Try
                Finally
                    If Not String.IsNullOrEmpty(sRet) Then
                        sRet = covertTextDelegate(sRet, sDestFile)
                    End If
                    If Not String.IsNullOrEmpty(sTempDir) AndAlso Directory.Exists(sTempDir) Then
                        Try
                            Directory.Delete(sTempDir)
                        Catch
                            Try
                                MyFile.KillDirectoryOnProcessEnd(sTempDir)
                            Catch ex As Exception
                                Helper.ErrorMessage(ex, True)
                            End Try
                        End Try
                    End If
                    General.FileSystem.KillFile(sTemp)
                End Try
            End Using
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' Turns a mail message into an intermediate document, then converts that document with Convert
    ''' to the requested preview type. Entry and exit are written to the console with thread id and
    ''' time. The installation check only adds a trace line: the flag is then forced to True, so
    ''' conversion is always attempted.
    ''' </summary>
    Private Function ConvertMSGTo_Neu(ByVal sInputFileName As String, ByVal sDestFile As String, ByVal ptype As PreviewType) As String
        Console.WriteLine("ConvertMSGTo_Neu {0} >>> {1} {2}", _
                          System.Threading.Thread.CurrentThread.ManagedThreadId.ToString("000"), _
                          Date.Now.ToString("hh:mm:ss.fffff"), _
                          sInputFileName)
        Try
            Dim sRet As String = Nothing
            Dim is2007Installed As Boolean = MSOffice.IsApplicationInstalled(MSOffice.Applications.MSOutlook)
            If Not is2007Installed Then
                Extensions.Trace(oTrace, "ConvertMSGTo", "Outlook is not detected, ignore though --> " + sInputFileName)
                is2007Installed = True
            End If
            If is2007Installed Then
                Dim sTemp As String = Nothing
                Dim sTempDir As String = Nothing
                '--- versuche .rtf
                Using oAPP As New MSOutlookWrapper()
                    sTempDir = General.FileSystem.GetTempDir(, "")
                    Directory.CreateDirectory(sTempDir)
                    ' With MSGtoPDF set to 1 in Global.ini, only the alternative HTML export runs,
                    ' with no fallback. Otherwise the body-format export runs first. When it
                    ' answers empty, HTML is tried next; RTF and then plain text are reached only
                    ' if the attempt before them throws. Each export writes its own temporary file
                    ' in the same folder.
                    If RARuntime.Instance.RAGetProfileInteger("Outlook-Schnittstelle", "MSGtoPDF", 0, "Global.ini").Equals(1) Then
                        sTemp = General.FileSystem.GetTempFile(sTempDir, ".htm", "CG")
                        sRet = ConvertMsgToAlternativeFormat(oAPP, sInputFileName, sTemp)
                        Extensions.Trace(oTrace, "ConvertMSGTo", "ConvertMsgToAlternativeFormat --> " + sRet)
                    Else
                        Try
                            sTemp = General.FileSystem.GetTempFile(sTempDir, ".rtf", "CC")
                            sRet = ConvertMsgToBodyFormat(oAPP, sInputFileName, sTemp)
                            Extensions.Trace(oTrace, "ConvertMSGTo", "ConvertMsgToBodyFormat --> " + sRet)
                        Catch ex As Exception
                            Helper.ErrorMessage(ex, True)
                        End Try

                        If String.IsNullOrEmpty(sRet) Then
                            '--- versuche HTML
                            Try
                                sTemp = General.FileSystem.GetTempFile(sTempDir, ".htm", "CE")
                                sRet = ConvertMsgToHTML(oAPP, sInputFileName, sTemp)
                                Extensions.Trace(oTrace, "ConvertMSGTo", "ConvertMsgToHTML --> " + sRet)
                            Catch
                                General.FileSystem.KillFile(sTemp)
                                sRet = Nothing
                                '--- versuche .rtf
                                Try
                                    sTemp = General.FileSystem.GetTempFile(sTempDir, ".rtf", "CC")
                                    sRet = ConvertMsgToRTF(oAPP, sInputFileName, sTemp)
                                    Extensions.Trace(oTrace, "ConvertMSGTo", "ConvertMsgToRTF --> " + sRet)
                                Catch
                                    '--- versuche TXT
                                    Try
                                        sTemp = General.FileSystem.GetTempFile(sTempDir, ".txt", "CF")
                                        sRet = ConvertMsgToTxt(oAPP, sInputFileName, sTemp)
                                        Extensions.Trace(oTrace, "ConvertMSGTo", "ConvertMsgToTxt --> " + sRet)
                                    Catch
                                        General.FileSystem.KillFile(sTemp)
                                        sRet = Nothing
                                        Extensions.Trace(oTrace, "ConvertMSGTo", "unbekanntes Format")
                                    End Try
                                End Try
                            End Try
                        End If
                    End If
                    ' The intermediate file is converted through the public Convert, so in a
                    ' client process this step may go to the output server again. Convert's answer
                    ' becomes the result.
                    If Not String.IsNullOrEmpty(sRet) Then
                        sRet = Convert(sRet, sDestFile, ptype)
                    End If

                    ' The folder is removed without recursion, so deletion succeeds only when it
                    ' is empty. While intermediate files are still inside, Delete throws and the
                    ' folder is handed to KillDirectoryOnProcessEnd instead.
                    If Not String.IsNullOrEmpty(sTempDir) AndAlso Directory.Exists(sTempDir) Then
                        Try
                            Directory.Delete(sTempDir)
                        Catch
                            Try
                                General.FileSystem.KillDirectoryOnProcessEnd(sTempDir)
                            Catch ex As Exception
                                Helper.ErrorMessage(ex, True)
                            End Try
                        End Try
                    End If
                End Using
            End If
            Return sRet
        Finally
            Console.WriteLine("ConvertMSGTo_Neu {0} <<< {1} {2}",
                              System.Threading.Thread.CurrentThread.ManagedThreadId.ToString("000"),
                              Date.Now.ToString("hh:mm:ss.fffff"),
                              sInputFileName)
        End Try
    End Function

    ''' <param name="StreamType">Der Zieldateityp (pdf, doc, docx, html, rtf)</param>
    Public Function ConvertTextTo(ByVal sInputFileName As String, _
                                  ByVal StreamType As StreamType) As String
        ' Uses the instance's sDestinationFilename as the destination.
        Return ConvertTextTo(sInputFileName, sDestinationFilename, StreamType)
    End Function

    ''' <param name="StreamType">Der Zieldateityp (pdf, doc, docx, html, rtf)</param>
    ''' <remarks>Return sDestFile kann entweder eine Datei oder ein Verzeichnis enthalten.</remarks>
    Public Function ConvertTextTo(ByVal sInputFileName As String, _
                                  ByVal sDestFile As String, _
                                  ByVal StreamType As StreamType _
                                 ) As String
        ' Inside the output-server process the conversion runs here; every other process forwards
        ' the request through RemoteConvertTextTo. PDF requests go through ConvertToPDF to the
        ' instance's sDestinationFilename. Other targets map the stream type to a file type and
        ' use a factory converter.
        If FileConversion.RemoteServer.RunnungProcessIsRemoteServer Then
            If StreamType = StreamType.PDF Then
                Return Me.ConvertToPDF(sInputFileName, Me.sDestinationFilename)
            End If
            Dim destFType As FileType
            ' Stream-type mapping: DOC to doc, DOCX to docm, HTML to html, PlainAnsiText to text
            ' and RTF to rtf. Any other stream type leaves the target at the enum's default value.
            Select Case StreamType
                Case StreamType.DOC : destFType = FileType.doc
                Case StreamType.DOCX : destFType = FileType.docm
                Case StreamType.HTML : destFType = FileType.html
                Case StreamType.PlainAnsiText : destFType = FileType.text
                Case StreamType.RTF : destFType = FileType.rtf
            End Select
            ' The factory returns Nothing when no converter handles the source and target pair,
            ' and the method then returns Nothing. Otherwise an existing destination is deleted
            ' before converting. If no destination is set, a temporary name with the target
            ' extension and prefix LT is created and stored in sDestinationFilename. Converter
            ' exceptions are logged and rethrown.
            Dim x As IFileConversion = FileConverterFactory.CreateInstance( _
                                    New FileTypePair(RAFileHelper.GetFileType(sInputFileName), destFType))
            If x IsNot Nothing Then
                If Not String.IsNullOrEmpty(Me.sDestinationFilename) Then
                    If File.Exists(Me.sDestinationFilename) Then
                        General.FileSystem.KillFile(Me.sDestinationFilename, True)
                    End If
                Else
                    Me.sDestinationFilename = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtension(destFType), "LT")
                End If
                Try
                    Return x.Convert(sInputFileName, Me.sDestinationFilename, destFType)
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    Throw
                End Try
            Else
                Return Nothing
            End If
        Else
            Return Me.RemoteConvertTextTo(sInputFileName, sDestFile, StreamType)
        End If
    End Function

    ''' <summary>
    ''' Konvertierung mit Anzahl angegebenen Seit erzeugen (ab 1...inclusive)
    ''' </summary>
    Friend Function ConvertTextTo(ByVal sInputFileName As String, _
                                  ByVal sDestFile As String, _
                                  ByVal StreamType As StreamType, _
                                  ByVal fromPage As Integer, _
                                  ByVal toPage As Integer _
                                  ) As String
        ' Convenience form that discards the page count and asks for no metafiles.
        Dim i As Integer = 0
        Return ConvertTextTo(sInputFileName, sDestFile, StreamType, fromPage, toPage, i, Nothing)
    End Function

    ''' <summary>
    ''' Checks once per process, under a lock, whether the text control can be created. The
    ''' output-server process always answers True. Elsewhere the control is loaded by reflection
    ''' from the program directory and placed on a hidden form; any exception means False. The
    ''' answer is cached in a nullable field, including False, so any later change needs a new
    ''' process.
    ''' </summary>
    Public Shared Function IsTXTextControlLicensed() As Boolean
        If clsDebug.RADebugFlag(XPtraceSysDebug.eSysInOut) Then
            clsDebug.Monitor("IsTxTextControlLicenced")
        End If
        SyncLock _IsTXTextControlLicensedSyncObject
            Dim r As Boolean = False
            Try
                If _IsTXTextControlLicensed.HasValue Then
                    r = _IsTXTextControlLicensed.Value
                    If clsDebug.RADebugFlag() Then
                        clsDebug.Monitor("IsTxTextControlLicenced: output.exe")
                    End If
                Else
                    If FileConversion.RemoteServer.RunnungProcessIsRemoteServer Then
                        r = True
                    Else
                        '--- Gewünschte Eigenschaft überprüfen
                        Try
                            Using wrapper As New TXTextControlWrapper()
                                Using hf = New HiddenForm(CType(wrapper.BaseInstance, System.Windows.Forms.Control))
                                End Using
                            End Using
                            r = True
                        Catch ex As Exception
                            r = False
                        End Try
                    End If
                    _IsTXTextControlLicensed = r
                End If
                Return r
            Finally
                If clsDebug.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then clsDebug.Monitor("IsTxTextControlLicenced", r.ToString)
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Nothing means not yet checked; after the first call it holds the cached answer.
    ''' </summary>
    Private Shared _IsTXTextControlLicensed As Boolean?
    Private Shared _IsTXTextControlLicensedSyncObject As Object = New Object

    ''' <summary>
    ''' Konvertierung mit Anzahl angegebenen Seit erzeugen (ab 1...inclusive)
    ''' </summary>
    ''' <param name="fromPage"></param>
    ''' <param name="toPage"></param>
    ''' <param name="countPages">zur Verfügung gestellte Seitenanzahl</param>
    <Obsolete("Sollte irgendwann ausgetauscht werden")>
    Friend Function ConvertTextTo(ByVal sInputFileName As String, _
                                  ByVal sDestFile As String, _
                                  ByVal StreamType As StreamType, _
                                  ByVal fromPage As Integer, _
                                  ByVal toPage As Integer, _
                                  ByRef countPages As Integer, _
                                 Optional ByRef metaFiles As List(Of Metafile) = Nothing) As String
        ' Runs the page-range conversion in an external conversion object obtained from
        ' RemoteFileConversionObject. The destination is returned when at least one page was
        ' produced. Otherwise, or when no external object is available, the answer is an empty
        ' string. Exceptions are logged and rethrown.
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertTextTo->OutputExe", sInputFileName)
        Dim r As String = String.Empty

        Try

            ' The licence answer is cached, so only the first call in the process pays for
            ' creating the control.
            Dim bIsTXTextControlLicensed As Boolean = IsTXTextControlLicensed()

            '--- Server aus dem Cache holen
            Using m_RemoteFileConversionObject As New RemoteFileConversionObject
                If oTrace.RADebugFlag() Then
                    oTrace.Monitor("ConvertTextTo->OutputExe", "_RemoteFileConversionObject >>")
                End If
                ' When no external object is available, nothing is converted, and the empty
                ' initial result is returned after tracing.
                If m_RemoteFileConversionObject.ExternObject IsNot Nothing Then

                    '--- die Konvertierung wird auf dem Server gemacht
                    Dim rfcObj As IRemoteFileConversion = m_RemoteFileConversionObject.ExternObject()
                    Dim metaFilesBinary As List(Of Byte()) = Nothing
                    ' Without a local licence, the remote side gets this process's trace settings,
                    ' so its log lines go into the same trace file or a sibling one. Metafiles
                    ' then come back as byte arrays. With a licence, the metafile list is passed
                    ' through directly.
                    If Not bIsTXTextControlLicensed Then
                        '--- remote-instance soll auch in dieselbe Trace-Datei für debugging schreiben
                        If xptrace.XPTrace.ShareOutputFileWithOtherProcesses Then
                            rfcObj.TraceOutputFile = xptrace.XPTrace.OutputFile
                        Else
                            ' When the trace file is not shared, the remote side writes to a
                            ' sibling file: trace.log in the same folder becomes traceOutput.log.
                            rfcObj.TraceOutputFile = CombinePath(Path.GetDirectoryName(xptrace.XPTrace.OutputFile), _
                               Path.GetFileNameWithoutExtension(xptrace.XPTrace.OutputFile) + "Output" + Path.GetExtension(xptrace.XPTrace.OutputFile))
                        End If
                        rfcObj.TraceOutputOption = CInt(xptrace.XPTrace.TraceOutputOption)
                        rfcObj.TraceOnlySysDebug = CInt(xptrace.XPTrace.TraceOnlySysDebug)
                        rfcObj.TraceShareOutputFileWithOtherProcesses = xptrace.XPTrace.ShareOutputFileWithOtherProcesses
                        countPages = rfcObj.Convert(sInputFileName, sDestFile, fromPage, toPage, CInt(StreamType), CInt(PDFSpecification), metaFilesBinary)
                        ' Each byte array is rebuilt through BytesToMetafile, so an entry of zero
                        ' or one byte appears as Nothing in the list. When no arrays come back,
                        ' the caller's list is set to Nothing.
                        If metaFilesBinary IsNot Nothing Then
                            metaFiles = New List(Of Metafile)()
                            For Each mfdata As Byte() In metaFilesBinary
                                metaFiles.Add(FileConversion.BytesToMetafile(mfdata))
                            Next
                        Else
                            metaFiles = Nothing
                        End If

                    Else
                        countPages = rfcObj.Convert(sInputFileName, sDestFile, fromPage, toPage, CInt(StreamType), CInt(PDFSpecification), metaFiles)
                    End If

                    ' A page count of zero or less means no output, reported as an empty string.
                    Return If(countPages > 0, sDestFile, String.Empty)

                End If
            End Using
            If oTrace.RADebugFlag() Then
                oTrace.Monitor("ConvertTextTo->OutputExe", "_RemoteFileConversionObject <<")
            End If

        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                oTrace.Monitor("ConvertTextTo->OutputExe")
            End If
        End Try

        Return r
    End Function

    '----------------------------------------------------------------------------------------------------
    Friend Class RemoteServer
        ''' <summary>
        ''' The output server must have exactly this process name. Process.ProcessName carries no
        ''' .exe extension, so ServerPID compares the bare name.
        ''' </summary>
        Private Const serverName As String = "7.central.generic.output"
        Private Shared _RunnungProcessIsRemoteServer As Boolean?

        ''' <summary>
        ''' Computed on first access by comparing this process id with ServerPID, then cached for
        ''' the life of the process.
        ''' </summary>
        Public Shared ReadOnly Property RunnungProcessIsRemoteServer As Boolean
            Get
                If Not _RunnungProcessIsRemoteServer.HasValue Then
                    _RunnungProcessIsRemoteServer = Process.GetCurrentProcess().Id.Equals(ServerPID())
                End If
                Return _RunnungProcessIsRemoteServer.Value
            End Get
        End Property

        ''' <summary>
        ''' Reads the server's process id, stored as text under the server name in the user
        ''' registry. A value of 0, or one that does not parse, yields 0. A stored id is accepted
        ''' only if a running process with that id has exactly the server's name, so a stale id
        ''' reused by another program is rejected. GetProcessById throws when no such process
        ''' exists, and that exception is swallowed. For example, a stored 4711 whose process has
        ''' another name gives 0.
        ''' </summary>
        Public Shared Function ServerPID() As Integer
            If clsDebug.RADebugFlag(XPtraceSysDebug.eSysInOut) Then
                clsDebug.Monitor("ServerPID")
            End If
            Dim pid As Integer = 0
            Try
                Dim sKey As String = "pserver_pid"
                Dim registry As New RAclsRegistry()
                registry.Company = "SELVOLIO"
                registry.ProductName = "SELVOLIO"
                Dim sValue As String = String.Empty
                Process.GetCurrentProcess()
                If registry.QueryUserInformationString(serverName, sKey, sValue) = 0 Then
                    Dim serverId As Integer = StringExtensions.RAToInteger(sValue, 0)
                    If serverId <> 0 Then
                        Try
                            If Process.GetProcessById(serverId).ProcessName.Equals(serverName) Then
                                pid = serverId
                            End If
                        Catch
                        End Try
                    End If
                End If
            Catch ex As Exception
                If clsDebug.RADebugFlag(XPtraceSysDebug.eSysError) Then
                    clsDebug.Monitor("ServerPID", ex.Message)
                End If
            Finally
                If clsDebug.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                    clsDebug.Monitor("ServerPID")
                End If
            End Try
            Return pid
        End Function
    End Class

    '----------------------------------------------------------------------------------------------------
    Private Class TXTextControlWrapper
        Inherits NetReflection
        Private Const _DLL_ As String = "TXTextControl.Windows.Forms.dll"
        ''' <summary>
        ''' Points NetReflection at the text-control assembly in the program directory and names the
        ''' control type to create. IsTXTextControlLicensed uses the wrapper only to see whether
        ''' creation succeeds.
        ''' </summary>
        Public Sub New()
            MyBase.New(CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, _DLL_), "TXTextControl.TextControl", True)
        End Sub

    End Class

    '----------------------------------------------------------------------------------------------------
    Private Function RemoteConvertTextTo(ByVal sInputFileName As String, _
                                       ByVal sDestFile As String, ByVal StreamType As StreamType) As String
        ' Packs the request into ConvertTextToParameters, with the stream type as an integer, and
        ' returns whatever the output server answers.
        Using rc As New RemoteClient()
            Dim p As New ConvertTextToParameters
            p.sInputFileName = sInputFileName
            p.sDestFile = sDestFile
            p.StreamType = CInt(StreamType)
            Return rc.ConvertTextTo(p)
        End Using
    End Function

    '----------------------------------------------------------------------------------------------------
    Default Friend ReadOnly Property FormatTag(ByVal tagname As String, ByVal tagvalue As String) As String
        Get
            ' Wraps the value in an element named by tagname, inserting both as given:
            ' FormatTag("title", "A") gives <title>A</title>.
            Return String.Format("<{0}>{1}</{0}>", tagname, tagvalue)
        End Get
    End Property

#Region "Konvertierung nach PDF"

    ''' <summary>
    ''' When True, ConvertToPDF skips the final SetPDFSpecification pass. ConvertWordTo overwrites
    ''' it on every Word-route conversion, ConvertMimeTo sets it on its child converter, and
    ''' createSearchablePDFPure sets it. Once set, the value stays for later calls on the same
    ''' instance.
    ''' </summary>
    Friend Property IgnorePDFSpecification As Boolean = False

    ''' <summary>
    ''' After the type-specific conversion, an existing result file is re-encoded to the instance's
    ''' PDF specification through SetPDFSpecification, unless IgnorePDFSpecification is set. The
    ''' result path itself is returned unchanged.
    ''' </summary>
    Friend Function ConvertToPDF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Dim r As String = ConvertToPDF_Intern(sInputFileName, sDestFile)
        If Not String.IsNullOrEmpty(r) _
            AndAlso IO.File.Exists(r) AndAlso Not Me.IgnorePDFSpecification Then
            SetPDFSpecification(r) 'Bug 26678 Exakte PDF/A-1-Kodierung
        End If
        Return r
    End Function

    ''' <summary>
    ''' Picks a route by file type. Messages, PDFs, WMF print data and e-messages always return from
    ''' their own route, and mht and mhtml return an empty string. Presentations, spreadsheets and
    ''' word documents use the application route only when the matching engine setting is
    ''' Application. Otherwise control leaves the Select and reaches the factory route below; rtf
    ''' also goes there when the Word route answers empty. For docm, docx, lwp and wpd, an empty or
    ''' missing Word result goes straight to the factory route.
    ''' </summary>
    Friend Function ConvertToPDF_Intern(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Dim ft As FileType = RAFileHelper.GetFileType(sInputFileName)
        Select Case ft
            Case FileType.msg
                Return ConvertMSGTo(sInputFileName, sDestFile, PreviewType.pdf)
            Case FileType.pdf
                Return ConvertPDFToPDF(sInputFileName, sDestFile)
            Case FileType.pptx, FileType.ppt
                If MSOffice.PowerPointPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    Return ConvertPowerPointTo(sInputFileName, sDestFile, PreviewType.pdf)
                End If
            Case FileType.mht
                Return String.Empty
            Case FileType.mhtml
                Return String.Empty
            Case FileType.rtf
                If MSOffice.WordPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    Dim x As String = ConvertWordTo(sInputFileName, sDestFile, PreviewType.pdf)
                    If Not String.IsNullOrEmpty(x) Then
                        Return x
                    End If
                End If
            Case FileType.docm, FileType.docx, FileType.lwp, FileType.wpd
                If MSOffice.WordPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    Dim x As String = ConvertWordTo(sInputFileName, sDestFile, PreviewType.pdf)
                    If String.IsNullOrEmpty(x) OrElse Not IO.File.Exists(x) Then
                        Return Convert2PDFUsingExternAssemblies(sInputFileName, ft, sDestFile, FileType.pdf)
                    Else
                        Return x
                    End If
                End If
            Case FileType.wmf
                Return ConvertWmfRAToPDF(sInputFileName, sDestFile)
            Case FileType.xls, FileType.xlsx
                If MSOffice.ExcelPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    Return ConvertExcelTo(sInputFileName, sDestFile, PreviewType.pdf)
                End If
            Case FileType.emessage
                Return ConvertMimeTo(sInputFileName, sDestFile, PreviewType.pdf, False)
        End Select
        ' Factory route for every type not finished above. An empty answer is traced and reported
        ' as an empty string.
        Dim s As String = Nothing
        s = Convert2PDFUsingExternAssemblies(sInputFileName, ft, sDestFile, FileType.pdf)
        '--- Bug 22249
        If String.IsNullOrEmpty(s) Then 'Try Tags
            If oTrace.RADebugFlag() Then
                oTrace.Monitor("ConvertToPDF", sInputFileName, "Can not convert")
            End If
            Return String.Empty
        Else
            Return s
        End If
    End Function

    ''' <summary>
    ''' Same routing as ConvertToPDF_Intern, but towards TIFF. Word-family files are rendered to
    ''' TIFF through the Word route; when that answers empty, the factory PDF routine is asked for a
    ''' tiff target. lwp is not in the Word list here, so it reaches the generic TIFF route. Types
    ''' not finished in the Select go to Convert2TIFFUsingExternAssemblies, which may pass through
    ''' PDF first.
    ''' </summary>
    Friend Function ConvertToTIF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Dim ft As FileType = RAFileHelper.GetFileType(sInputFileName)
        Select Case ft
            Case FileType.msg
                Return ConvertMSGTo(sInputFileName, sDestFile, PreviewType.tif)
            Case FileType.pdf
                Return ConvertPDFToTIF(sInputFileName, sDestFile)
            Case FileType.pptx, FileType.ppt
                If MSOffice.PowerPointPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    Return ConvertPowerPointTo(sInputFileName, sDestFile, PreviewType.tif)
                End If
            Case FileType.mht
                Return String.Empty
            Case FileType.mhtml
                Return String.Empty
            Case FileType.rtf
                If MSOffice.WordPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    '#10871
                    Dim x As String = ConvertWordTo(sInputFileName, sDestFile, PreviewType.tif)
                    If String.IsNullOrEmpty(x) Then
                        '--- (muss durch Convert WordTo PDF und dann PDFToTIF ausgetauscht werden)
                        Return Convert2PDFUsingExternAssemblies(sInputFileName, ft, sDestFile, FileType.tiff)
                    End If
                    Return x
                End If
            Case FileType.docm, FileType.docx, FileType.wpd
                If MSOffice.WordPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    '#10871
                    Dim x As String = ConvertWordTo(sInputFileName, sDestFile, PreviewType.tif)
                    If String.IsNullOrEmpty(x) Then
                        '--- (muss durch Convert WordTo PDF und dann PDFToTIF ausgetauscht werden)
                        Return Convert2PDFUsingExternAssemblies(sInputFileName, ft, sDestFile, FileType.tiff)
                    End If
                    Return x
                End If
            Case FileType.wmf
                Return ConvertWmfRAToTIF(sInputFileName, sDestFile)
            Case FileType.xls, FileType.xlsx
                If MSOffice.ExcelPDFConversionEngine = MSOffice.PDFConversionEngine.Application Then
                    Return ConvertExcelTo(sInputFileName, sDestFile, PreviewType.tif)
                End If
            Case FileType.emessage
                Return ConvertMimeTo(sInputFileName, sDestFile, PreviewType.tif, False)
        End Select
        Dim s As String = Nothing
        s = Convert2TIFFUsingExternAssemblies(sInputFileName, ft, sDestFile, FileType.tiff)
        '--- Bug 22249
        If String.IsNullOrEmpty(s) Then 'Try Tags
            If oTrace.RADebugFlag() Then
                oTrace.Monitor("ConvertToTIF", sInputFileName, "Can not convert")
            End If
            Return String.Empty
        Else
            Return s
        End If
    End Function

    ''' <summary>
    ''' Konvertiert erst in pdf und anschliessend in tiff
    ''' Beispiel: Konvertierung einer Textdatei in Grossformat-tiff
    ''' </summary>
    ''' <returns>Name der zurückgegebenen Datei im RaPlatz</returns>
    Private Function ConvertToPDFThenToTIF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Dim sTempPDFFile As String = Me.Convert(sInputFileName, General.FileSystem.GetTempFile(".pdf", "C1"), PreviewType.pdf)
        If sTempPDFFile.Length > 0 Then
            sTempPDFFile = Me.ConvertPDFToTIF(sTempPDFFile, sDestFile)
        End If
        Return sTempPDFFile
    End Function

    ''' <summary>
    ''' The presentation application wrapper lives only for this call and is disposed after the
    ''' export.
    ''' </summary>
    Private Function ConvertPowerPointTo(ByVal sInputFileName As String, _
                                ByVal sDestFile As String, _
                                ByVal ePreviewType As PreviewType) As String
        Using app As New MSPowerPointWrapper()
            Return ConvertAppWrapperTo(sInputFileName, sDestFile, ePreviewType, app)
        End Using
    End Function

    ''' <summary>
    ''' The shared converter writes a PDF to a path of its own choosing. IgnorePDFSpecification
    ''' becomes True when CreateDefaultPDFA4WordDocs is 0, so ConvertToPDF then leaves that output
    ''' as produced. If the path differs from sDestFile (compared case-insensitively), the
    ''' destination is deleted first, because File.Move fails on an existing target. The PDF is then
    ''' moved there, or rendered to TIFF and deleted. A missing output raises RAOutputException.
    ''' </summary>
    Private Function ConvertWordTo(ByVal sInputFileName As String, _
                                  ByVal sDestFile As String, _
                                  ByVal ePreviewType As PreviewType _
                                 ) As String
        Extensions.Trace(clsDebug, "ConvertWordTo", "Interne Verarbeitung: " & sInputFileName)
        IgnorePDFSpecification = General.COutputRuntimeOption.CreateDefaultPDFA4WordDocs = 0

        Dim s As String = _WordConverter.ConvertToPDF(sInputFileName, Me.DateReplacementForWordDocuments)
        If IO.File.Exists(s) Then
            If Not String.Equals(s, sDestFile, StringComparison.InvariantCultureIgnoreCase) Then
                General.FileSystem.KillFile(sDestFile)
                Extensions.Trace(clsDebug, "StartCreatingPDF", "before Move")
                If Helper.GetPreviewType(ePreviewType) = PreviewType.tif Then
                    Dim tempPDftoDelete As String = General.FileSystem.GetTempFile(".pdf", "C2")
                    sDestFile = Me.ConvertPDFToTIF(s, sDestFile)
                    General.FileSystem.KillFile(tempPDftoDelete)
                    General.FileSystem.KillFile(s)
                    Return sDestFile
                End If
                IO.File.Move(s, sDestFile)
                Extensions.Trace(clsDebug, "StartCreatingPDF", "Erfolgreich verschoben")
            Else
                If (Helper.GetPreviewType(ePreviewType) = PreviewType.tif) Then
                    Dim tempPDftoDelete As String = General.FileSystem.GetTempFile(".pdf", "C2")
                    sDestFile = Me.ConvertPDFToTIF(s, sDestFile)
                    General.FileSystem.KillFile(tempPDftoDelete)
                    General.FileSystem.KillFile(s)
                    Return sDestFile
                End If
                Extensions.Trace(clsDebug, "StartCreatingPDF", "Erfolgreich")
            End If
            Return sDestFile
        End If
        Throw New contracts.Exceptions.RAOutputException(String.Format("PDF-Datei {0} existiert nicht", s))
    End Function

    '------------------------------------------------------------------------------------------
    Private Function ConvertExcelTo(ByVal sInputFileName As String, _
                                  ByVal sDestFile As String, _
                                  ByVal ePreviewType As PreviewType _
                                 ) As String
        ' clsStartRaTextverarbeitung converts the spreadsheet to a PDF at a path of its choosing.
        ' For TIFF, that PDF is rendered into sDestFile; for PDF, it is copied there. The inner
        ' Finally always deletes the intermediate PDF. The method gives Nothing for an empty
        ' intermediate name, for a preview type other than tif or pdf, and after any logged
        ' exception.
        Try
            Dim stv As New clsStartRaTextverarbeitung()
            Extensions.Trace(clsDebug, "ConvertExcelTo", "clsStartRaTextverarbeitung: " & sInputFileName)
            Dim s As String = stv.ConvertExcelToPDF(sInputFileName)
            If Not String.IsNullOrEmpty(s) Then
                Try
                    Select Case Helper.GetPreviewType(ePreviewType)
                        Case PreviewType.tif
                            Return Me.ConvertPDFToTIF(s, sDestFile)
                        Case PreviewType.pdf
                            Dim tempPDftoDelete As String = Nothing
                            Try
                                RAFileHelper.CopyFile(s, sDestFile)
                                Return sDestFile
                            Finally
                                General.FileSystem.KillFile(tempPDftoDelete)
                            End Try
                    End Select
                Finally
                    General.FileSystem.KillFile(s)
                End Try
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts the application when the wrapper is not ready; if it is still not ready afterwards,
    ''' no export happens and sDestFile is returned. For TIFF, the document is exported to a
    ''' temporary PDF, rendered into sDestFile, and the temporary PDF is deleted. For other types it
    ''' is exported straight to sDestFile. Exceptions are logged and wrapped in RAOutputException.
    ''' </summary>
    Private Function ConvertAppWrapperTo(ByVal sInputFileName As String, _
                                         ByVal sDestFile As String, _
                                         ByVal ePreviewType As PreviewType, _
                                         ByVal App As AppWrapper) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertAppWrapperTo", sInputFileName)
        Try
            If Not App.IsReady Then AppWrapper.InitApplication(App)
            If App.IsReady Then
                App.SourceFile = sInputFileName
                If Helper.GetPreviewType(ePreviewType) = PreviewType.tif Then
                    Dim sTemp As String = General.FileSystem.GetTempFile(".pdf", "C2")
                    If App.TryExport(sTemp, ePreviewType) Then
                        sDestFile = ConvertPDFToTIF(sTemp, sDestFile)
                        General.FileSystem.KillFile(sTemp)
                        Return sDestFile
                    End If
                Else
                    App.TryExport(sDestFile, ePreviewType)
                End If
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw New contracts.Exceptions.RAOutputException("Fehler beim Konvertieren einer Datei", ex)
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                oTrace.Monitor("ConvertAppWrapperTo")
            End If
        End Try
        Return sDestFile
    End Function

    ''' <summary>
    ''' Prints the RTF file through the given controller, which is what writes the output file. The
    ''' method returns the destination as passed, so the controller must have been created for that
    ''' same path.
    ''' </summary>
    Private Function ConvertRTFTo(ByVal sInputFileName As String, _
                                  ByVal sDestFile As String, ByVal PrintController As System.Drawing.Printing.PrintController) As String
        Using ptd As New TextPrintDocument
            ptd.PrintController = PrintController
            ptd.FileName = sInputFileName
            ptd.Print()
            Return sDestFile
        End Using
    End Function

    Public Function ConvertRTFToPDF(ByVal sInputFileName As String, _
                                    ByVal sDestFile As String _
                                   ) As String
        Return ConvertRTFToPDF_TxText(sInputFileName, sDestFile)
    End Function

    Public Function ConvertRTFToTIF(ByVal sInputFileName As String, _
                                    ByVal sDestFile As String _
                                   ) As String
        Return ConvertRTFToTIF_TxText(sInputFileName, sDestFile)
    End Function

    ''' <summary>
    ''' Configures a PDF print controller for sDestFile and prints the RTF through it. It sets
    ''' metadata when present, the specification from the field rather than the property, and the
    ''' printing bounds.
    ''' </summary>
    Private Function ConvertRTFToPDF_TxText(ByVal sInputFileName As String, _
                                        ByVal sDestFile As String _
                                       ) As String
        Using pdf As New PDFPrintController(sDestFile)

            If Not Me.DocumentInfo Is Nothing Then
                pdf.DocumentInfo = Me.DocumentInfo
            End If

            pdf.PDFSpecification = _PDFSpecification
            pdf.PrintingBounds = Me.PrintingBounds
            Return ConvertRTFTo(sInputFileName, sDestFile, pdf)
        End Using
    End Function

    ''' <summary>
    ''' Configures a TIFF print controller from the instance's TIFF settings and prints the RTF
    ''' through it. Compression is set at construction and again afterwards, followed by resolution,
    ''' the transparency flag and the printing bounds.
    ''' </summary>
    Private Function ConvertRTFToTIF_TxText(ByVal sInputFileName As String, _
                                        ByVal sDestFile As String _
                                       ) As String
        Using TIF As New TiffPrintController(sDestFile, _
                                             m_TiffDocumentProperties.CompressionType)
            '#3695 - TxText UseTransparentBit = True führt zu Ausdrucken mit weißem Hintergrund
            TIF.UseTransparentBit = Me.UseTransparentBit
            TIF.DocumentProperties.Resolution = m_TiffDocumentProperties.Resolution
            TIF.DocumentProperties.CompressionType = m_TiffDocumentProperties.CompressionType
            TIF.PrintingBounds = Me.PrintingBounds
            Return ConvertRTFTo(sInputFileName, sDestFile, TIF)
        End Using
    End Function

    ''' <summary>
    ''' A global data section containing wmfra=old selects the loader that reads the file as text;
    ''' anything else selects the file-based loader. The old loader's debug-copy check looks for
    ''' wmfra, so choosing that loader also turns on its debug dumps.
    ''' </summary>
    Private Function ConvertWmfRAToPDF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        If RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("wmfra=old") Then
            Return ConvertWmfRAToPDF_vor_Bug31406(sInputFileName, sDestFile)
        Else
            Return ConvertWmfRAToPDF_Bug31406(sInputFileName, sDestFile) 'vor t/20740
        End If
    End Function

    ''' <summary>
    ''' Renders native print data into a new PDF, page by page, under the print-library lock. Each
    ''' page gets an A4 page in portrait or landscape and is drawn into the page DC. If that fails
    ''' for any reason, the page's metafile is added as an object instead. The outer Finally frees
    ''' the loaded data and saves the document, so a failure part way still writes the pages
    ''' produced so far before the exception leaves.
    ''' </summary>
    Private Function ConvertWmfRAToPDF_Bug31406(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        SyncLock _druck32Lock
            '#13549
            Dim t2 As New NewPDFDocument
            Try
                Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertWmfRAToPDF", sInputFileName)
                '--- Format der Quell-Datei als ERSTEN ZEILE: wmfra=new
                t2.ScaleMode = NewPDFDocument.EnumScaleMode.Millimeters

                Dim ausdruckBreite As Double, ausdruckHoehe As Double

                Dim _dina4Breite = 210.0
                Dim _dina4Hoehe = 297.0
                Dim iLeft, iTop, iBreite, iHoehe As Integer

                ' Any global data containing wmfra turns on a debug copy of the input, placed next
                ' to the destination with .wmfra appended.
                Dim bDebugDump As Boolean = RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("wmfra")

                If bDebugDump Then
                    Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Eingangsdatei ins Temp-Verzeich. kopieren...")
                    File.Copy(sInputFileName, sDestFile & ".wmfra", True)
                End If

                Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Inhalt an LoadAusdruckFile() übergeben...")
                ' FileLen returns a Long. CInt raises OverflowException for files larger than
                ' Integer.MaxValue bytes, before the library is called.
                Dim lenSourceFile As Integer = CInt(FileLen(sInputFileName))
                Dim nrOfPages As Integer = LoadAusdruckFile(sInputFileName, lenSourceFile)
                Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Anzahlseiten: " & nrOfPages.ToString)

                ' The library numbers pages from 1; a page count of zero skips the loop.
                For iSeite As Integer = 1 To nrOfPages
                    Dim iZoom As Integer = 0
                    Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "SeitenInfo: Seite " & iSeite.ToString)
                    SeitenInfo(iSeite, iLeft, iTop, iBreite, iHoehe, iZoom)
                    Extensions.Trace(oTrace, "ConvertWmfRAToPDF", String.Format("SeitenInfo({0}, {1}, {2}, {3}, {4})", iSeite, iLeft, iTop, iBreite, iHoehe, iZoom))

                    ' Orientation comes from the page info. Width greater than height gives a 297
                    ' x 210 mm page; anything else, including equal sides, gives a 210 x 297 mm
                    ' page.
                    If iBreite > iHoehe Then
                        Extensions.Trace(oTrace, "ConvertWmfRAToPDF", String.Format("Seite: {0}, Querformat", iSeite))
                        ausdruckBreite = _dina4Hoehe
                        ausdruckHoehe = _dina4Breite
                    Else
                        Extensions.Trace(oTrace, "ConvertWmfRAToPDF", String.Format("Seite: {0}, Hochformat", iSeite))
                        ausdruckBreite = _dina4Breite
                        ausdruckHoehe = _dina4Hoehe
                    End If
                    t2.ScaleMode = NewPDFDocument.EnumScaleMode.Millimeters
                    t2.AddPage(ausdruckBreite, ausdruckHoehe)
                    Dim iPageWidth As Integer = 0
                    Dim iPageHeight As Integer = 0
                    '--- Bug 18213
                    Dim hEmf As IntPtr = IntPtr.Zero
                    Dim hDC As IntPtr = IntPtr.Zero
                    Try
                        '--- Bug 19804 Powerpoint als wmf
                        Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Try rendering over HDC")
                        ' A zero DC throws on purpose, so the Catch block takes the
                        ' metafile-object route for this page.
                        hDC = t2.GetCurrentPageDC()
                        If hDC = IntPtr.Zero Then
                            Throw New System.Exception("ConvertWmfRAToPDF: NO HDC, go to Fallback")
                        End If
                        ' Pixel mapping is set before drawing, so the rectangle below is read in
                        ' device pixels.
                        SetMapMode(hDC, MM_TEXT)
                        Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "GetPageHandle: Seite " & iSeite.ToString)
                        hEmf = GetPageHandle(hDC, iSeite, iPageWidth, iPageHeight)
                        Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "GetPageHandle: Seite " & iSeite.ToString & ", hEmf: " & hEmf.ToString)
                        ' With a specific marker in the global data section, the metafile is
                        ' replayed record by record through GDI+ into a rectangle of page size
                        ' divided by 100, plus 0.5. The later CInt uses banker's rounding: 21000
                        ' gives 210.5 and then 210, while 21050 gives 211.
                        If RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("#-80190") _
                        Then
                            '--- Treat do not shrink but rather enlarge!!!
                            Using g As Graphics = Graphics.FromHdc(hDC)
                                If bDebugDump Then
                                    g.DrawRectangle(Pens.Red, New System.Drawing.Rectangle(0, 0, CInt(ausdruckBreite / 10), CInt(ausdruckHoehe / 10)))
                                End If
                                myPlayMetaFile(g, hEmf, 0, 0, (iPageWidth / 100.0) + 0.5, (iPageHeight / 100.0) + 0.5)
                            End Using
                        Else
                            ' Otherwise the rectangle is computed in two scaling steps and played
                            ' with PlayEnhMetaFile. For a width of 21000, zoom 100 and 96 pixels
                            ' per inch: 21000 / 100 * 2.83 * 100 / 254 = 233.98, rounded to 234.
                            ' Then 234 * 96 / 254 = 88.44, rounded to 88 pixels.
                            Dim rect As New PXCLib.RECT
                            rect.iRight = CInt(iPageWidth / 100.0 * 2.83 * iZoom / 254.0)
                            rect.iBottom = CInt(iPageHeight / 100.0 * 2.83 * iZoom / 254.0)
                            rect.iRight = CInt(rect.iRight * GetDeviceCaps(hDC.ToInt32, LOGPIXELSX) / 254.0)
                            rect.iBottom = CInt(rect.iBottom * GetDeviceCaps(hDC.ToInt32, LOGPIXELSY) / 254.0)
                            rect.iLeft = 0
                            rect.iTop = 0
                            PlayEnhMetaFile(hDC, hEmf, rect)
                        End If
                    Catch ex As Exception
                        '--- Bug 20544
                        '--- Fallback
                        Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Fallback using AddEnhMetaFileHandle")
                        ' The fallback asks the library for the page without a DC and adds it as a
                        ' metafile object at the page origin. Whichever way the page is oriented,
                        ' the larger side divided by 10 is passed as width and the smaller as
                        ' height: 2100 by 2970 gives height 210 and width 297.
                        hEmf = GetPageHandle(IntPtr.Zero, iSeite, iPageWidth, iPageHeight)
                        Dim pw, ph As Double, height, width As Double
                        If iPageWidth > iPageHeight Then
                            height = iPageHeight / 10.0
                            width = iPageWidth / 10.0
                        Else
                            height = iPageWidth / 10.0
                            width = iPageHeight / 10.0
                        End If
                        pw = 0
                        ph = 0
                        '--- t2.ScaleMode setzen bevor Add(Enh)MetaFile...() aufgerufen wird!!! -> Sonst stimmt ClipBox nicht!
                        t2.ScaleMode = NewPDFDocument.EnumScaleMode.Millimeters
                        t2.AddEnhMetaFileHandle(hEmf, pw, ph, height, width)
                    Finally
                        ' Each page's metafile handle is deleted and its DC released whichever
                        ' route was taken, so handles do not pile up across pages.
                        DeleteEnhMetaFile(hEmf)
                        If hDC <> IntPtr.Zero Then
                            t2.ReleaseCurrentPageDC(hDC)
                        End If
                    End Try
                    Helper.MyDoEvents("modPDF.Ausdruck_to_PDF:401")
                Next
            Finally
                ' Runs even after an exception: the library's loaded data is freed first, then the
                ' document is saved to sDestFile.
                FreeAusdruck()
                t2.Save(sDestFile)
                Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOutDetails, "ConvertWmfRAToPDF", sInputFileName)
            End Try
        End SyncLock
        Return sDestFile
    End Function

    ''' <summary>
    ''' Wraps the handle without taking ownership, so the caller's DeleteEnhMetaFile remains the
    ''' only release. The records are then enumerated into the target rectangle. During enumeration
    ''' the callback finds the metafile in an instance field, which Finally clears.
    ''' </summary>
    Private Sub myPlayMetaFile(g As Graphics, hemf As IntPtr, left As Double, top As Double, dWidth As Double, dHeight As Double)
        Try
            Using mf As New Metafile(hemf, False)
                _metafile = mf
                g.EnumerateMetafile(mf, New System.Drawing.Rectangle(CInt(left), CInt(top), CInt(dWidth), CInt(dHeight)), New Graphics.EnumerateMetafileProc(AddressOf myMetaFileCallback))
            End Using
        Finally
            _metafile = Nothing
        End Try
    End Sub

    '=================================
    Private _metafile As Metafile = Nothing

    ''' <summary>
    ''' Called once per record. When the record has unmanaged data, it is copied into a managed byte
    ''' array and replayed with PlayRecord; a record without data is replayed with Nothing.
    ''' Returning True keeps the enumeration going.
    ''' </summary>
    Private Function myMetaFileCallback(recordType As EmfPlusRecordType, flags As Integer, datasize As Integer, data As IntPtr, callbackData As PlayRecordCallback) As Boolean
        Dim dataArray As System.Array = Nothing
        If data <> IntPtr.Zero Then
            ' Copy the unmanaged record to a managed byte buffer that can be used by PlayRecord.
            dataArray = Array.CreateInstance(GetType(Byte), datasize)
            Marshal.Copy(data, CType(dataArray, Byte()), 0, datasize)
        End If
        _metafile.PlayRecord(recordType, flags, datasize, CType(dataArray, Byte()))
        Return True
    End Function

    ''' <summary>
    ''' Reads the whole print file as text in the current culture's ANSI code page, replacing
    ''' unmappable characters with an asterisk. That text and its length go to LoadAusdruck. Each
    ''' page is added as a metafile object centred on an A4 page of matching orientation. The loop
    ''' counts from 0, while the library is asked for pages from 1.
    ''' </summary>
    Private Function ConvertWmfRAToPDF_vor_Bug31406(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        '#6982
        SyncLock _druck32Lock

            Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertWmfRAToPDF", sInputFileName)

            Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "...in den Speicher laden...")
            Dim t2 As NewPDFDocument = New NewPDFDocument()
            t2.ScaleMode = NewPDFDocument.EnumScaleMode.Millimeters

            Dim ausdruckBreite As Double, ausdruckHoehe As Double

            Dim _dina4Breite = 210.0
            Dim _dina4Hoehe = 297.0

            Dim sData As String = File.ReadAllText(sInputFileName, System.Text.Encoding.GetEncoding(My.Application.Culture.TextInfo.ANSICodePage,
                                                                                New System.Text.EncoderReplacementFallback("*"),
                                                                                New System.Text.DecoderReplacementFallback("*")))
            '#19077
            Dim bDebugDump As Boolean = RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("wmfra")

            If bDebugDump Then
                Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Eingangsdatei ins Temp-Verzeich. kopieren...")
                File.Copy(sInputFileName, sDestFile & ".wmfra", True)
            End If

            Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Inhalt an LoadAusdruck() übergeben...")
            Dim nrOfPages As Integer = LoadAusdruck(sData, sData.Length)
            Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "Anzahlseiten: " & nrOfPages.ToString)
            For SeiteImAusdruck As Integer = 0 To nrOfPages - 1
                Dim iPageWidth As Integer = 0
                Dim iPageHeight As Integer = 0
                Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "GetPageHandle: Seite " & (SeiteImAusdruck + 1).ToString)
                Dim hEmf As IntPtr = GetPageHandle(IntPtr.Zero, SeiteImAusdruck + 1, iPageWidth, iPageHeight)
                Extensions.Trace(oTrace, "ConvertWmfRAToPDF", "GetPageHandle: Seite " & (SeiteImAusdruck + 1).ToString & ", hEmf: " & hEmf.ToString)
                If iPageWidth > iPageHeight Then
                    ausdruckBreite = _dina4Hoehe
                    ausdruckHoehe = _dina4Breite
                Else
                    ausdruckBreite = _dina4Breite
                    ausdruckHoehe = _dina4Hoehe
                End If

                t2.AddPage(ausdruckBreite, ausdruckHoehe)

                '--- Breite und höhe der Emf-Datei berechnen
                Dim deckrandX, deckrandY As Double

                ' Centring: the metafile takes the larger side divided by 10 as width and the
                ' smaller as height, and each margin is half the difference. For a 2000 by 2800
                ' page on portrait A4, the size is 200 by 280. The margins are |210 - 200| / 2 = 5
                ' and |297 - 280| / 2 = 8.5.
                Dim emfHeight, emfWidth As Double
                If iPageWidth > iPageHeight Then
                    emfHeight = iPageHeight / 10.0
                    emfWidth = iPageWidth / 10.0
                Else
                    emfHeight = iPageWidth / 10.0
                    emfWidth = iPageHeight / 10.0
                End If

                deckrandX = Math.Abs(ausdruckBreite - emfHeight) / 2.0
                deckrandY = Math.Abs(ausdruckHoehe - emfWidth) / 2.0

                '--- t.ScaleMode setzen bevor Add(Enh)MetaFile...() aufgerufen wird!!! -> Sonst stimmt ClipBox nicht!
                t2.AddEnhMetaFileHandle(hEmf, deckrandX, deckrandY, emfHeight, emfWidth)
                ' With debug dumps on, each page is also saved as a TIFF named after the
                ' destination, with a 0-based page index.
                If bDebugDump Then
                    Dim mf1 As New System.Drawing.Imaging.Metafile(hEmf, False)
                    mf1.Save(sDestFile & "-" & SeiteImAusdruck.ToString & ".tif", System.Drawing.Imaging.ImageFormat.Tiff)
                    mf1.Dispose()
                End If
                DeleteEnhMetaFile(hEmf)
                Helper.MyDoEvents("modPDF.Ausdruck_to_PDF:401")
            Next

            t2.Save(sDestFile)

            Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOutDetails, "ConvertWmfRAToPDF", sInputFileName)

        End SyncLock
        Return sDestFile
    End Function

    Private Function ConvertWmfRAToTIF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Return String.Empty
    End Function

    Private Function ConvertImageToPDF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertImageToPDF", sInputFileName)
        Dim mytiff As String = Nothing
        Try
            Dim ft As FileType = RAFileHelper.GetFileType(sInputFileName)
            If ft = FileType.tif Then
                '--- Bug 29335
                mytiff = ConvertTIF2TIF(sInputFileName, General.FileSystem.GetTempFile(".tiff", "CD"))
                sInputFileName = mytiff
            End If


            Using img As System.Drawing.Image = System.Drawing.Image.FromFile(sInputFileName, True)
                Using ImgDoc As New ImagePrintDocument
                    ImgDoc.Image = img
                    ImgDoc.ImageFileName = sInputFileName
                    Using PDF As New PDFPrintController(sDestFile)
                        If Not Me.DocumentInfo Is Nothing Then
                            PDF.DocumentInfo = Me.DocumentInfo
                        End If
                        PDF.PDFSpecification = _PDFSpecification
                        PDF.PrintingBounds = Me.PrintingBounds
                        ImgDoc.PrintController = PDF
                        ImgDoc.Print()
                        ImgDoc.Image = Nothing
                    End Using
                End Using
                Return sDestFile
            End Using
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            '--- Bug 29335
            If Not String.IsNullOrEmpty(mytiff) Then
                General.FileSystem.KillFile(mytiff)
            End If
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                oTrace.Monitor("ConvertImageToPDF")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Scans the codecs returned by ImageCodecInfo.GetImageDecoders for one whose FormatID equals
    ''' the format's Guid. Returns Nothing when none matches.
    ''' </summary>
    Friend Shared Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
        Dim j As ImageCodecInfo
        For Each ji In ImageCodecInfo.GetImageDecoders()
            j = ji
            If j.FormatID = format.Guid Then
                Return j
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Converts any file to a temporary TIFF with prefix DE, using a throwaway instance set to LZW
    ''' 32 bpp at 300 dpi. The answer is Convert's, so it may be empty or Nothing. The instance is
    ''' disposed afterwards.
    ''' </summary>
    Public Shared Function GetConvertedTmpFile(ByVal sInputFileName As String) As String
        Dim sTarget As String = General.FileSystem.GetTempFile(".tif", "DE")
        Using FC As New FileConversion()
            FC.TiffDocumentProperties.CompressionType = TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp
            FC.TiffDocumentProperties.Resolution = 300
            Return FC.Convert(sInputFileName, sTarget, PreviewType.tif)
        End Using
    End Function

    ''' <history>
    ''' Bug 12756 
    ''' </history> 
    Private Function ConvertTIF2TIF(ByVal sInputFileName As String, ByRef sDestFile As String) As String
        '--- fügt nur schwarze Seiten ein, kein Unterschied zwischen True und False look here ConvertImageToTIF
        Return Convert2TIFFUsingExternAssemblies(sInputFileName, FileType.tiff, sDestFile, FileType.tiff)
    End Function

    Private Function ConvertImageToTIF(ByVal sInputFileName As String, ByVal sDestFile As String, ByVal ft As FileType) As String
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertImageToTIF", sInputFileName)
        Try
            Select Case ft
                Case FileType.tif, FileType.tiff
                    '--- #6565
                    Return ConvertTIF2TIF(sInputFileName, sDestFile)
                Case Else
                    Using img As System.Drawing.Image = System.Drawing.Image.FromFile(sInputFileName, True)
                        If oTrace.RADebugFlag() Then
                            oTrace.Monitor("ConvertImageToTIF", "Other")
                        End If
                        Return ConvertImageToTIF(img, sDestFile)
                    End Using
            End Select
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                oTrace.Monitor("ConvertImageToTIF")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Saves the image as TIFF with a single Compression encoder parameter. Its value comes from
    ''' the instance's compression type via getPixelFormatAndEncoderValues. Any failure is logged
    ''' and answers an empty string.
    ''' </summary>
    Friend Function ConvertImageToTIF(ByVal img As System.Drawing.Image, ByVal sDestFile As String) As String
        Try
            Dim myImageEncoder As ImageCodecInfo = GetEncoder(ImageFormat.Tiff)
            Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Compression
            Dim myEncoderParameters As New EncoderParameters(1)
            Dim PixelFormat As PixelFormat
            Dim ev As EncoderValue
            TiffDocumentProperties.getPixelFormatAndEncoderValues(m_TiffDocumentProperties.CompressionType, PixelFormat, ev)
            Dim myEncoderParameter As New EncoderParameter(myEncoder, CLng(ev))
            myEncoderParameters.Param(0) = myEncoderParameter

            img.Save(sDestFile, myImageEncoder, myEncoderParameters)

            Return sDestFile
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' PDF to PDF is a plain copy; the answer is whatever RAFileHelper.CopyFile returns.
    ''' </summary>
    Private Function ConvertPDFToPDF(ByVal sInputFileName As String, ByVal sDestFile As String) As String
        Return RAFileHelper.CopyFile(sInputFileName, sDestFile)
    End Function

    ''' <summary>
    ''' Renders the PDF for export with DIB export switched on, printing each page into a TIFF print
    ''' controller. The controller is built from the instance's compression, resolution,
    ''' transparency flag and printing bounds. The destination is returned as passed.
    ''' </summary>
    Private Function ConvertPDFToTIF(ByVal sInputFileName As String, _
                                    ByVal sDestFile As String _
                                   ) As String
        Using bmp As New PDFPrintDocument(PDFPrintDocument.EnumRenderTarget.eRenderTarget_Exporting)
            bmp.RenderParametersFlags = bmp.RenderParametersFlags Or PDFPrintDocument.EnumRenderParametersFlags.eRenderParameter_UseDIBExport

            Using TIF As New TiffPrintController(sDestFile, m_TiffDocumentProperties.CompressionType)
                TIF.UseTransparentBit = Me.UseTransparentBit
                TIF.DocumentProperties.Resolution = m_TiffDocumentProperties.Resolution
                TIF.PrintingBounds = Me.PrintingBounds
                bmp.PrintController = TIF

                bmp.FileName = sInputFileName
                bmp.Print()
            End Using
        End Using
        Return sDestFile
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Function ExtractTextFromPDF(ByVal sInputFileName As String) As String
        ' Encrypted documents give an empty string instead of their text.
        Using pdf As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
            pdf.Open(sInputFileName)
            If pdf.IsEncrypted Then Return String.Empty
            Return pdf.ExtractText()
        End Using
    End Function

#End Region

#Region "Konvertierung Mime To EMESSAGE, PDF, TIF"

    ''' <summary>
    ''' Extracts with the e-message header added and the default HTML name preview.html.
    ''' </summary>
    Public Function Mime_ExtractHTMLAndAttachments(ByVal sInputFileName As String) As List(Of String)
        Return Mime_ExtractHTMLAndAttachments(sInputFileName, True)
    End Function

    Public Function Mime_ExtractHTMLAndAttachments(ByVal sInputFileName As String, addEMessageHeader As Boolean) As List(Of String)
        Dim ImagePath As String = sInputFileName & "_Files"
        Return Mime_ExtractHTMLAndAttachments(sInputFileName, "preview.html", addEMessageHeader)
    End Function

    ''' <summary>
    ''' Extrahiert die formatierte Body-Part aus der Datei im MiME-Format
    ''' </summary>
    ''' <param name="sInputFileName">Die Eingabedatei</param>
    ''' <param name="sdestHTMLFileWithoutDirectory">Ohne Pfad, die beim Kovertieren verwendete Name</param>
    ''' <remarks>Auch die Attachments werden extrahiert.</remarks>
    ''' <history>
    ''' Bug 14418: HTML als Auswertungsquelle nutzen
    ''' </history>
    Public Function Mime_ExtractHTMLAndAttachments(ByVal sInputFileName As String, ByVal sdestHTMLFileWithoutDirectory As String, addEMessageHeader As Boolean) As List(Of String)
        ' Writes the HTML into a folder named after the input plus _Files; for mail.emessage that
        ' is mail.emessage_Files. Images are referenced under an images subfolder, and attachments
        ' are extracted into an attachments subfolder. The returned list holds the files from HTML
        ' extraction, followed by the attachment files. Errors are logged and rethrown.
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "Mime_ExtractHTMLAndAttachments", sInputFileName)
        Try
            Dim imagePath As String = sInputFileName & "_Files"
            Using eframe As New EMessageWrapper(sInputFileName)
                Dim r As List(Of String) = eframe.ExtractHTML(CombinePath(imagePath, sdestHTMLFileWithoutDirectory), RARuntime.Instance.RAStripPath(CombinePath(imagePath, "images")), True, addEMessageHeader)
                Dim attachmentDirectory As String = CombinePath(imagePath, "attachments")
                Dim attachmentFiles As List(Of String) = eframe.ExtractAttachments(attachmentDirectory)
                If attachmentFiles IsNot Nothing AndAlso attachmentFiles.Count > 0 Then
                    r.AddRange(attachmentFiles)
                End If
                Return r
            End Using
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                oTrace.Monitor("Mime_ExtractHTMLAndAttachments")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the HTML to a temporary file with prefix C4. Attachments are extracted into
    ''' ImagePath, the same folder the HTML's images use, and their paths are appended to the list
    ''' from HTML extraction.
    ''' </summary>
    Public Function Mime_ExtractHTMLAndAttachments(ByVal sInputFileName As String, ByVal ImagePath As String) As List(Of String)
        Using eframe As New EMessageWrapper(sInputFileName)
            Dim sTempHTMLFile As String = General.FileSystem.GetTempFile(".html", "C4")
            Dim r As List(Of String) = eframe.ExtractHTML(sTempHTMLFile, RARuntime.Instance.RAStripPath(ImagePath), True)
            Dim LRes As List(Of String) = eframe.ExtractAttachments(ImagePath)
            '--- haben die Anlagen auch mitzumischen.
            If (Not LRes Is Nothing) AndAlso LRes.Count > 0 Then
                r.AddRange(LRes)
            End If
            Return r
        End Using
    End Function

    ''' <param name="PreviewType">pdf oder tif</param>
    Public Function ConvertMimeTo(ByVal sInputFileName As String, ByVal sDestFile As String, _
                                  ByVal PreviewType As PreviewType, ByVal bodyOnly As Boolean) As String

        ' Converts an e-message into one PDF or TIFF. The HTML body and its files are extracted.
        ' Each file outside the resource folder, and each attachment unless bodyOnly is set, is
        ' converted by a child FileConversion into a temporary file. The parts are merged into
        ' sDestFile in list order, and the merge runs only when at least one part converted.
        ' Finally removes all temporary files and folders, and sDestFile is returned.
        Extensions.Trace(oTrace, XPtraceSysDebug.eSysInOut, "ConvertMimeTo", sInputFileName)
        Try
            Dim htmlTemp As String = General.FileSystem.GetTempFile(".html", "C5")
            Dim eMessageRoot As String = General.FileSystem.GetTempDir(, "")

            Dim attachmentsRoot As String = General.FileSystem.GetTempDir(, "")
            Dim mrgDoc As MergeDocuments = Nothing
            '--- ein Prozeß kann auch N-Dateien erzeugen!!!
            Dim tmpFiles As New LinkedList(Of String)
            Try
                Using eframe As New EMessageWrapper(sInputFileName)
                    Dim filesListe As List(Of String) = eframe.ExtractHTML(htmlTemp, RARuntime.Instance.RAStripPath(eMessageRoot), True, True)
                    Dim ext As String = String.Empty
                    ' The merge target follows the raw preview type. Only tif and pdf create a
                    ' merger; the TIFF merger takes this instance's TIFF settings.
                    Select Case PreviewType
                        Case PreviewType.tif
                            mrgDoc = New TiffDocumentsMerge(Me.TiffDocumentProperties)
                            ext = ".tif"
                        Case PreviewType.pdf
                            mrgDoc = New PDFDocumentsMerge(False)
                            ext = ".pdf"
                    End Select
                    If (Not Me.DocumentInfo Is Nothing) Then
                        mrgDoc.DocumentInfo = Me.DocumentInfo
                    End If
                    If (Not filesListe Is Nothing) Then

                        Dim attFilesListe As List(Of String) = Nothing
                        Dim x As New Progress
                        Dim local = 0 '--- offset für das übergreifende Konvertierungs-Progress
                        ' Attachments are extracted only when the whole message is wanted; with
                        ' bodyOnly, only the body files count toward progress.
                        If Not bodyOnly Then
                            attFilesListe = eframe.ExtractAttachments(attachmentsRoot)
                            x.Maximum = (filesListe.Count + attFilesListe.Count) * 100
                        Else
                            x.Maximum = filesListe.Count * 100
                        End If
                        ' Progress runs on a scale of 100 per file. For two body files and one
                        ' attachment the maximum is 300. While the second file reports 50 of 200,
                        ' local is 100 and the value sent is 100 + CInt(0.25 * 100) = 125. Child
                        ' reports that have reached their maximum are ignored, since each finished
                        ' file already moves the value to the next multiple of 100.
                        Dim d = Sub(sender As Object, e As Progress)
                                    If e.Value < e.Maximum Then
                                        x.Value = local + CInt((e.Value / e.Maximum) * 100)
                                        oTrace.Monitor("ConvertMimeTo", "subProgressHandler", x.Value.ToString(), x.Maximum.ToString())
                                        RaiseEvent Progress(Me, x)
                                    End If
                                End Sub
                        ' IgnorePDFSpecification is set on the child converter so that parts are
                        ' not re-encoded one by one. The child keeps its own default PDF and TIFF
                        ' settings; only the merger receives this instance's DocumentInfo. The
                        ' progress handler is removed in Finally.
                        Using conversion As New FileConversion
                            conversion.IgnorePDFSpecification = True
                            AddHandler conversion.Progress, d
                            Try
                                For Each str As String In filesListe
                                    ' Files under the resource folder are not converted but still
                                    ' advance progress by 100. A part whose conversion answers
                                    ' empty is left out of the merge.
                                    If Not str.StartsWith(eMessageRoot) Then
                                        Dim tempf As String = General.FileSystem.GetTempFile(ext, "C6")
                                        tmpFiles.AddLast(tempf)
                                        tempf = conversion.Convert(str, tempf, PreviewType)
                                        If Not String.IsNullOrEmpty(tempf) Then
                                            mrgDoc.Add(New MergeDocument(tempf))
                                        End If
                                    End If
                                    '--- Neuanfang der subqueue---
                                    local += 100
                                    x.Value = local
                                    RaiseEvent Progress(Me, x)
                                Next

                                If Not bodyOnly AndAlso Not attFilesListe Is Nothing Then
                                    For Each strAtt As String In attFilesListe

                                        Dim tempA As String = General.FileSystem.GetTempFile(ext, "C7")
                                        tmpFiles.AddLast(tempA)
                                        tempA = conversion.Convert(strAtt, tempA, PreviewType)
                                        If Not String.IsNullOrEmpty(tempA) Then
                                            mrgDoc.Add(New MergeDocument(tempA))
                                        End If
                                        '--- Neuanfang der subqueue---
                                        local += 100
                                        x.Value = local
                                        RaiseEvent Progress(Me, x)
                                    Next
                                End If
                            Finally
                                RemoveHandler conversion.Progress, d
                            End Try
                        End Using
                        If mrgDoc.Count > 0 Then
                            mrgDoc.Merge(sDestFile)
                        End If
                    End If
                End Using
            Finally
                ' Cleanup deletes both the temporary names handed out and the files registered in
                ' the merger. It then deletes the HTML file and both folders recursively; folder
                ' errors are ignored.
                If (Not tmpFiles Is Nothing AndAlso tmpFiles.Count > 0) Then
                    For Each s As String In tmpFiles
                        If IO.File.Exists(s) Then
                            General.FileSystem.KillFile(s)
                        End If
                    Next
                End If

                If (Not mrgDoc Is Nothing AndAlso mrgDoc.Count > 0) Then
                    For Each s As MergeDocument In mrgDoc
                        If IO.File.Exists(s.FileName) Then
                            General.FileSystem.KillFile(s.FileName)
                        End If
                    Next
                End If

                If IO.File.Exists(htmlTemp) Then
                    General.FileSystem.KillFile(htmlTemp)
                End If
                Try
                    If IO.Directory.Exists(eMessageRoot) Then
                        IO.Directory.Delete(eMessageRoot, True)
                    End If
                Catch
                End Try
                Try
                    If Directory.Exists(attachmentsRoot) Then
                        Directory.Delete(attachmentsRoot, True)
                    End If
                Catch
                End Try
            End Try
            Return sDestFile
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.eSysInOutDetails) Then
                oTrace.Monitor("ConvertMimeTo")
            End If
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Obsolete direct conversion with a factory converter. Bit depth is 24 when compression is LZW
    ''' 32 bpp and 1 for every other compression. PDF options, metadata and bitmap properties are
    ''' set on the converter when it supports them. The input is normalised through MyFile and
    ''' converted without progress forwarding or extended parameters. Nothing is returned when no
    ''' converter fits the pair.
    ''' </summary>
    <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Function Convert(ByVal srcfile As String, ByVal srcFileType As FileType, _
                             ByVal destfile As String, ByVal destFileType As FileType) As String

        Dim bpbp As Integer
        If Me.TiffDocumentProperties.CompressionType = TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp Then
            bpbp = 24
        Else
            bpbp = 1
        End If

        Dim x As IFileConversion = FileConverterFactory.CreateInstance( _
                    New FileTypePair(srcFileType, destFileType))
        If x IsNot Nothing Then
            If Not String.IsNullOrEmpty(destfile) Then
                If File.Exists(destfile) Then
                    General.FileSystem.KillFile(destfile, True)
                End If
            Else
                destfile = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtension(destFileType), "LT")
            End If
            Try
                Dim u As IFileConversionPDFOptions = TryCast(x, IFileConversionPDFOptions)
                If u IsNot Nothing Then
                    u.EmbedFonts = PrintingSettings.PDFEmbedFonts
                    u.PDFSpecification = Me.PDFSpecification
                    u.DefaultPageOrientation = Me.PageOrientation
                End If
                Dim d As IDocumentInfo = TryCast(x, IDocumentInfo)
                If d IsNot Nothing Then
                    d.Author = Me.DocumentInfo.Author
                    d.Creator = Me.DocumentInfo.Creator
                    d.KeyWords = Me.DocumentInfo.KeyWords
                    d.Subject = Me.DocumentInfo.Subject
                    d.Title = Me.DocumentInfo.Title
                End If

                Dim icbp As IFileConversionBitmapProperties = TryCast(x, IFileConversionBitmapProperties)
                If icbp IsNot Nothing Then
                    icbp.Resolution = Me.TiffDocumentProperties.Resolution
                    icbp.BitsPerPixel = bpbp
                End If

                Using InputFile As New MyFile(srcfile)
                    If srcfile <> InputFile.File Then
                        srcfile = InputFile.File
                        Extensions.Trace(clsDebug, "Convert", "Input Copied File:" + srcfile + " Output:" + destfile)
                    End If
                    Return x.Convert(srcfile, destfile, destFileType)
                End Using

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Throw
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' When no converter handles the pair, the input is converted to a temporary PDF (prefix CT1)
    ''' through ConvertToPDF and then rendered to TIFF, after which the temporary PDF is deleted.
    ''' Otherwise the destination is cleared or given a temporary name, bit depth follows the same
    ''' 24-or-1 rule as the obsolete Convert, and the converter runs through the private Convert.
    ''' </summary>
    Private Function Convert2TIFFUsingExternAssemblies(ByVal srcfile As String, ByVal srcFileType As FileType, _
                                                       ByVal destfile As String, ByVal destFileType As FileType) As String

        Dim bpbp As Integer
        If Me.TiffDocumentProperties.CompressionType = TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp Then
            bpbp = 24
        Else
            bpbp = 1
        End If

        Dim x As IFileConversion = FileConverterFactory.CreateInstance( _
                    New FileTypePair(srcFileType, destFileType))
        If x Is Nothing Then
            Dim pdffile As String = General.FileSystem.GetTempFile(".pdf", "CT1")
            Extensions.Trace(clsDebug, "Convert2TIFFUsingExternAssemblies", "Converting to PDF")
            pdffile = Me.ConvertToPDF(srcfile, pdffile)
            Try
                Extensions.Trace(clsDebug, "Convert2TIFFUsingExternAssemblies", "Converting PDF to TIFF")
                Return ConvertPDFToTIF(pdffile, destfile)
            Finally
                General.FileSystem.KillFile(pdffile)
            End Try
        ElseIf x IsNot Nothing Then
            If Not String.IsNullOrEmpty(destfile) Then
                If File.Exists(destfile) Then
                    General.FileSystem.KillFile(destfile, True)
                End If
            Else
                destfile = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtension(destFileType), "LT")
            End If
            Try
                Dim icbp As IFileConversionBitmapProperties = TryCast(x, IFileConversionBitmapProperties)
                If icbp IsNot Nothing Then
                    icbp.Resolution = Me.TiffDocumentProperties.Resolution
                    icbp.BitsPerPixel = bpbp
                End If

                Return Convert(x, srcfile, destfile, destFileType)

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Throw
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Logs which converter type and assembly handle the pair, then clears or creates the
    ''' destination. It passes PDF options and page orientation, plus metadata when DocumentInfo is
    ''' set, before running through the private Convert. Nothing is returned when the factory has no
    ''' converter.
    ''' </summary>
    Private Function Convert2PDFUsingExternAssemblies(ByVal srcfile As String, ByVal srcFileType As FileType, _
                                                      ByVal destfile As String, ByVal destFileType As FileType) As String

        Dim bpbp As Integer
        If Me.TiffDocumentProperties.CompressionType = TiffDocumentProperties.TiffCompressionType.CompressionLZW_32bpp Then
            bpbp = 24
        Else
            bpbp = 1
        End If

        Dim x As IFileConversion = FileConverterFactory.CreateInstance( _
                    New FileTypePair(srcFileType, destFileType))
        If x IsNot Nothing Then
            Extensions.Trace(oTrace, "Convert2PDFUsingExternAssemblies", String.Format("Using '{0}' Assembly '{1}'", _
                                                                            x.GetType().ToString, x.GetType().Assembly.GetName().Name))
            If Not String.IsNullOrEmpty(destfile) Then
                If File.Exists(destfile) Then
                    General.FileSystem.KillFile(destfile, True)
                End If
            Else
                destfile = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtension(destFileType), "LT")
            End If

            Dim u As IFileConversionPDFOptions = TryCast(x, IFileConversionPDFOptions)
            If u IsNot Nothing Then
                u.EmbedFonts = PrintingSettings.PDFEmbedFonts
                u.PDFSpecification = Me.PDFSpecification
                u.DefaultPageOrientation = Me.PageOrientation
            End If

            If Me.DocumentInfo IsNot Nothing Then
                Dim d As IDocumentInfo = TryCast(x, IDocumentInfo)
                If d IsNot Nothing Then
                    d.Author = Me.DocumentInfo.Author
                    d.Creator = Me.DocumentInfo.Creator
                    d.KeyWords = Me.DocumentInfo.KeyWords
                    d.Subject = Me.DocumentInfo.Subject
                    d.Title = Me.DocumentInfo.Title
                End If
            End If

            Return Convert(x, srcfile, destfile, destFileType)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Runs a factory converter with progress forwarding and extended parameters. The converter's
    ''' Progress event is hooked to ProgressHandler for this call only. RemoveHandler in Finally
    ''' finds the same handler, because delegates to the same method on the same object compare
    ''' equal. Every extended parameter is pushed with setParameter before converting.
    ''' </summary>
    Private Function Convert(ByVal fc As IFileConversion, _
                             ByVal srcfile As String, _
                             ByVal destfile As String, ByVal destFileType As FileType) As String

        Dim p As IProgressSupport = TryCast(fc, IProgressSupport)
        If Not p Is Nothing Then
            AddHandler p.Progress, AddressOf ProgressHandler
        End If
        Dim IntermediateFile As String = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtension(destFileType), "CKL")
        Try
            Dim ec As IExtendedFileConversionOptions = TryCast(fc, IExtendedFileConversionOptions)
            If Not ec Is Nothing Then
                For Each de As KeyValuePair(Of String, String) In Me._dicExtParam
                    ec.setParameter(de.Key, de.Value)
                Next
            End If
            Return fc.Convert(srcfile, destfile, destFileType)
        Finally
            If Not p Is Nothing Then
                RemoveHandler p.Progress, AddressOf ProgressHandler
            End If
        End Try
    End Function

    ''' <summary>
    ''' Re-raises the sub-converter's Progress object unchanged, with this instance as sender.
    ''' </summary>
    Private Sub ProgressHandler(ByVal sender As Object, ByVal e As Progress)
        If oTrace.RADebugFlag() Then
            oTrace.Monitor("ProgressHandler", e.Value.ToString, e.Maximum.ToString)
        End If
        RaiseEvent Progress(Me, e)
    End Sub

    '----------------------------------------------------------------------------------------------------
    Shared Sub New()
        ' Runs once per process. The assembly resolver is set up first, before anything else in
        ' the type can load further assemblies. The server flag is then cached, and the shared
        ' converter is created and registered for disposal at process exit, where any error is
        ' only logged.
        Global.Selvolio.Common.AssemblyResolveHelper.AssemblyResolver.Init()
        _bRemote = FileConversion.RemoteServer.RunnungProcessIsRemoteServer
        _WordConverter = New Conversion.WordPDFConverter()
        General.OnProcessExit.AddAction(Sub()
                                            Try
                                                _WordConverter.Dispose()
                                            Catch ex As Exception
                                                Helper.ErrorMessage(ex)
                                            End Try
                                        End Sub)
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' Each instance starts with the default PDF specification and its own trace object, with
        ' both external-converter flags off.
        _PDFSpecification = NewPDFDocument.DefaultPDFSpecification
        oTrace = New xptrace.XPTrace("FileConversion", XPtraceAssemblyDebug.eAssOutput)
        DoNotUseExternalConvertersIfPossible = False
        RunConvertInTheCallerProcessIfPossible = False
    End Sub

    <Obsolete, Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub New(ByVal tcpPortForCommunicationWithOutputServer As Integer)
        ' Obsolete: stores the port, which no conversion path reads, then applies the same
        ' specification and trace defaults as the parameterless constructor.
        Me.TCPPortForCommunicationWithOutputServer = tcpPortForCommunicationWithOutputServer
        _PDFSpecification = NewPDFDocument.DefaultPDFSpecification
        oTrace = New xptrace.XPTrace("FileConversion", XPtraceAssemblyDebug.eAssOutput)
    End Sub

    '-----------------------------------------------------------------------------------

    ''' <Summary>
    ''' Destruktor
    ''' </Summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the trace object once and clears it. Later calls on this instance that trace
        ' through oTrace then fail with NullReferenceException.
        If Not disposedValue Then
            If disposing Then
                If Not oTrace Is Nothing Then
                    oTrace.Dispose()
                    oTrace = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <Summary>
    ''' Dest-Attribute
    ''' </Summary>
    Private m_sDestFilename As String

    ''' <Summary>
    ''' Bitmap-Attribute
    ''' </Summary>
    Private m_TiffDocumentProperties As New TiffDocumentProperties()

    ''' <Summary>
    ''' Method: SetPDFSpecification (based on PDFVersion)
    ''' - Bug 26678 Exakte PDF/A-1-Kodierung
    ''' Wurde intern aufgerufen wenn es zuvor mit Daten/Properties 
    ''' während gescheiterter Konvertierung befüllt wird 
    ''' und dann einmal in die Datei geschrieben wird...
    ''' </Summary>
    Private Sub SetPDFSpecification(pdfffile As String)
        ' Re-encodes using the instance's current PDFSpecification.
        SetPDFSpecification(pdfffile, Me.PDFSpecification)
    End Sub

    ''' <summary>
    ''' Re-encodes a PDF in place by merging it alone into a temporary PDF with the requested
    ''' specification and metadata. Encrypted files are only logged and left unchanged.
    ''' GetTempFileName creates an empty .tmp file, which is deleted so that only its name is
    ''' reused, with a .pdf extension. The original is overwritten only when Merge reports success;
    ''' the temporary file is deleted either way.
    ''' </summary>
    Private Sub SetPDFSpecification(pdfffile As String, pdfSpec As contracts.PDFSpecification)
        If RAMDecryption.CRAMAutoDecryption.isEncryptedPDF(pdfffile) Then
            Dim m As String = String.Format("nicht möglich, Grund: Passwortgeschützt!, Datei: {0}", pdfffile)
            _tracer.LogInfo(m)
            Exit Sub
        End If
        Dim destTempFile As String = System.IO.Path.GetTempFileName
        System.IO.File.Delete(destTempFile)
        destTempFile = System.IO.Path.ChangeExtension(destTempFile, ".pdf")
        Dim mergePDF As New PDFDocumentsMerge
        mergePDF.Add(New MergeDocument(pdfffile))
        mergePDF.PDFSpecification = pdfSpec
        If Not Me.DocumentInfo Is Nothing Then
            mergePDF.DocumentInfo = Me.DocumentInfo
        End If
        If mergePDF.Merge(destTempFile) Then
            RAFileHelper.CopyFile(destTempFile, pdfffile)
            General.FileSystem.KillFile(destTempFile)
        Else
            General.FileSystem.KillFile(destTempFile)
        End If
    End Sub

    ''' <Summary>
    ''' Dest-Attribute
    ''' </Summary>
    Private m_sSrcFile As String

    ''' <Summary>
    ''' Dest-Attribute
    ''' </Summary>
    Private m_sDestFile As String

#Region "OCR-Extensions"

    Public Property Password As String = Nothing

    ''' <summary>
    ''' Encrypts a PDF in place through PXCProLib: initialise, read, enable security with the given
    ''' passwords, and write back over the source. An empty owner password is replaced by a built-in
    ''' one. The source path is returned once the write step has been called. A missing file or a
    ''' failed earlier step gives Nothing; exceptions are logged and rethrown.
    ''' </summary>
    Public Function EncryptPdfDocument(ByVal sourceFile As String, _
                                       ByVal userPassword As String, _
                                       ByVal ownerPassword As String) As String
        Try
            '#0000.0001
            Dim result As String = Nothing
            If String.IsNullOrEmpty(ownerPassword) Then ownerPassword = "<DEFAULT_OWNER_PASSWORD>"
            If Not String.IsNullOrEmpty(sourceFile) AndAlso IO.File.Exists(sourceFile) Then
                Dim pDoc_p As IntPtr = IntPtr.Zero
                Dim r As Integer = PXCProLib.PXCp_Initialize(pDoc_p, "<PXC_LICENSE_KEY>", "<PXC_DEVELOPER_CODE>")
                If Not PXCProLib.PXError.IS_DS_FAILED(r) Then
                    r = PXCProLib.PXCp_ReadDocumentW(pDoc_p, sourceFile, 0)
                    If Not PXCProLib.PXError.IS_DS_FAILED(r) Then
                        r = PXCProLib.PXCp_EnableSecurity(pDoc_p, True, userPassword, ownerPassword)
                        If Not PXCProLib.PXError.IS_DS_FAILED(r) Then
                            r = PXCProLib.PXCp_WriteDocumentW(pDoc_p, sourceFile, PXCProLib.PXCp_CreationDisposition.PXCp_CreationDisposition_Overwrite, 1)
                            result = sourceFile
                            If pDoc_p <> IntPtr.Zero Then
                                r = PXCProLib.PXCp_Release(pDoc_p)
                            End If
                        End If
                    End If
                End If
            End If
            Return result
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' An empty name or a missing file gives False without opening anything. Otherwise the PDF
    ''' library reports whether the file is encrypted.
    ''' </summary>
    Public Function IsEncryptedPdfDocument(ByVal sourceFile As String) As Boolean
        Dim result As Boolean = False
        If Not String.IsNullOrEmpty(sourceFile) AndAlso IO.File.Exists(sourceFile) Then
            Using document As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                document.Open(sourceFile)
                Return document.IsEncrypted
            End Using
        End If
        Return result
    End Function


    ''' <summary>
    ''' Judges by lower-cased extension. .cxt, .ctf, .rmc and .enc are always treated as encrypted,
    ''' so A.ENC answers True. PDFs are opened and checked. Other files answer whether their type is
    ''' a secured office file type. A missing file gives False; errors are logged and rethrown.
    ''' </summary>
    Public Function IsEncryptedDocument(ByVal sourceFile As String) As Boolean
        Try
            Dim result As Boolean = False
            If Not String.IsNullOrEmpty(sourceFile) AndAlso IO.File.Exists(sourceFile) Then
                Select Case RAFileHelper.GetFileExtensionLCase(sourceFile)
                    Case ".cxt", ".ctf", ".rmc", ".enc" : Return True
                    Case ".pdf" : Return Me.IsEncryptedPdfDocument(sourceFile)
                    Case Else : Return RAFileHelper.IsSecuredOfficeFileType(RAFileHelper.GetFileType(sourceFile))
                End Select
            End If
            Return result
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        End Try
    End Function

    '--- für pdf_x3-Konvertierung ---
    Public Shared Sub setViewingPreferences(sPDFFile As String, Optional pagemode As Integer = -1, Optional pagelayout As Integer = -1)
        ' Creates and disposes a PDF library document only for its side effects, before PDFDoc is
        ' used directly. A value of -1 leaves the page mode or layout unchanged; other values are
        ' cast straight to the library enums. The bookmarks mode also opens the first bookmark.
        ' The file is saved linearized over itself.
        Using GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
        End Using
        Using doc = New PDFDoc(sPDFFile)
            doc.InitSecurityHandler()
            Using prefs As PDFDocViewPrefs = doc.GetViewPrefs()
                With prefs
                    If pagemode <> -1 Then
                        Dim pgm As PDFDocViewPrefs.PageMode = CType(pagemode, PDFDocViewPrefs.PageMode)
                        .SetPageMode(pgm)
                        If pgm = PDFDocViewPrefs.PageMode.e_UseBookmarks Then
                            doc.GetFirstBookmark().SetOpen(True)
                        End If
                    End If
                    If (pagelayout <> -1) Then
                        .SetLayoutMode(CType(pagelayout, PDFDocViewPrefs.PageLayout))
                    End If
                End With
                doc.Save(sPDFFile, SDFDoc.SaveOptions.e_linearized)
            End Using
        End Using
    End Sub

#Region "OCR"

    ''' <summary>
    ''' Shared logger and tracer handed to every engine made by CreateOCREngine. The logger writes
    ''' ocr.log in the process log folder.
    ''' </summary>
    Private Shared _ocrLogger As Logging.ILogger = New Logging.LoggerEx(CombinePath(Logging.ProcessLogger.LogfilePath, "ocr.log"))
    Private Shared _tracer As New clsTraceNet("FileConversionOCR")

    Private Const C_INI_KEY_OCR_EXPORT_FORMAT As String = "OCRExportFormatNr"
    Private Const C_INI_KEY_OCR_EXPORT_FORMAT_NAME As String = "OCRExportFormatName"
    Private Const C_OCR_DEF_EXPORT_FORMAT As Integer = 13
    Private Const C_OCR_DEF_EXPORT_FORMAT_NAME As String = "Durchsuchbares PDF-Bild"

    Private Shared _sOCRExportFormatName As String = Nothing

    ''' <summary>
    ''' Three states: 0 not yet checked, 1 do not log, 2 log the extracted text.
    ''' </summary>
    Private Shared _iShouldLogExtractedText As Short = 0

    ''' <summary>
    ''' Steuert, ob der extrahierte Text nach dem OCR in die Log-Datei geschrieben wird oder nicht
    ''' </summary>
    Friend Shared ReadOnly Property ShouldLogExtractedText As Boolean
        Get
            ' Decided on first access by whether the global data section contains ocrout, then
            ' cached for the process.
            If _iShouldLogExtractedText = 0 Then
                If RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("ocrout") Then
                    _iShouldLogExtractedText = 2
                Else
                    _iShouldLogExtractedText = 1
                End If
            End If
            Return (_iShouldLogExtractedText = 2)
        End Get
    End Property

    ''' <summary>
    ''' A blank or missing name selects FileConverterFactory.DefaultOCREngineName. A created engine
    ''' gets the shared logger and the tracer cast to Logging.Tracer. Nothing is returned when the
    ''' factory knows no engine of that name.
    ''' </summary>
    Public Shared Function CreateOCREngine(Optional ByVal sName As String = Nothing) As IOCR
        If String.IsNullOrWhiteSpace(sName) Then
            sName = FileConverterFactory.DefaultOCREngineName
        End If
        Dim ocrEngine = FileConverterFactory.CreateOCREngine(sName)
        If ocrEngine IsNot Nothing Then
            ocrEngine.Logger = _ocrLogger
            ocrEngine.Tracer = CType(_tracer, Logging.Tracer)
        End If
        Return ocrEngine
    End Function

    ''' <summary>
    ''' Types treated as OCR candidates. PDF counts here, so the searchable-PDF routines send PDFs
    ''' into their OCR branch.
    ''' </summary>
    Public Shared Function IsAnImageType(ByVal ft As FileType) As Boolean
        Dim b As Boolean = False
        Select Case ft
            Case FileType.bmp, FileType.jpeg, FileType.jpg, FileType.jpe, FileType.gif, FileType.pct, FileType.pdf
                b = True
            Case FileType.tif, FileType.tiff, CType(C_OCR_DEF_EXPORT_FORMAT, FileType)
                b = True
            Case FileType.wml, FileType.ipd
                b = True
        End Select
        Return b
    End Function


    ''' <summary>
    ''' True only for an existing file whose type IsAnImageType accepts; errors are logged and give
    ''' False. Every call logs the type and the result.
    ''' </summary>
    Public Shared Function IsFileOCR_Able(ByVal sFile As String) As Boolean
        Dim b As Boolean = False
        Dim ft As FileType = FileType.Weitere
        Try
            Dim inFilename As String = sFile
            If IO.File.Exists(inFilename) Then
                ft = RAFileHelper.GetFileType(inFilename)
                If IsAnImageType(ft) Then
                    b = True
                    If ft = FileType.pdf Then
                        '--- #10501
                        b = True
                    End If
                End If
            End If
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
        End Try
        _tracer.LogInfo("ft: {0}, Result: {1}, File: {2}", ft, b, sFile)
        Return b
    End Function

#Region "auch im raocr"

    ''' <summary>
    ''' Setzt Tags in eine PDF. Tag=Key und Value=String
    ''' </summary>
    Public Shared Function SetStringTagsIntoFile(ByVal sPDFFile As String, ByVal dicKeyTagValues As Dictionary(Of String, String)) As Boolean
        'http://partners.adobe.com/public/developer/en/pdf/PDFReference16.pdf
        'Seite 611 (33 im Optimisation ? XMP??
        Dim b As Boolean = False
        ' Writes each pair as XMP data, with the value encoded as UTF-16. A Nothing value makes
        ' GetBytes throw and is stored as a single space instead. The library's producer flag is
        ' set just before saving over the same file. True means the save completed; any other
        ' exception is logged and gives False.
        Try
            Using doc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                'Öffnen im existierenden Dokument
                doc.Open(sPDFFile)
                Dim x As IPDFXmp = TryCast(doc, IPDFXmp)
                For Each de As KeyValuePair(Of String, String) In dicKeyTagValues
                    '--- save string value in Bytesf formatt
                    Dim data As Byte()
                    Try
                        data = System.Text.Encoding.Unicode.GetBytes(de.Value)
                    Catch ex As Exception
                        data = System.Text.Encoding.Unicode.GetBytes(" ")
                    End Try

                    x.AddData(de.Key, data)
                Next

                PDFTronLib.PDFTronBased.__DoNotSetPDFProducerOnlyOnce = True

                doc.Save(sPDFFile)
                b = True
                doc.Close()
            End Using
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
        End Try
        Return b
    End Function
    ''' <summary>
    ''' Liest Tags aus einer PDF aus. Tag=Key und Value=String
    ''' </summary>
    ''' <returns>Anzahl der erfolgreich gelesenen Tags</returns>
    Public Shared Function GetStringTagsFromFile(ByVal sPDFFile As String, ByVal dicKeyTagValues As Dictionary(Of String, String)) As Integer
        'http://partners.adobe.com/public/developer/en/pdf/PDFReference16.pdf
        'Seite 611 (33 im Optimisation ? XMP??
        Dim int32R As Integer = 0
        ' Reads the tags named by the dictionary's keys and writes found values back into it. The
        ' keys are copied first, because assigning values while enumerating the live key
        ' collection would invalidate the enumerator. Values are decoded from UTF-16 and cut at
        ' NUL characters, keeping the first non-empty piece: True followed by two NULs gives True.
        ' All-NUL data makes tempV(0) throw, which is logged for that key only. Returns the count
        ' of tags read; errors opening the file are swallowed.
        Try
            Using doc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                doc.Open(sPDFFile)
                Dim x As IPDFXmp = TryCast(doc, IPDFXmp)
                '#25847
                For Each s As String In dicKeyTagValues.Keys.ToList '--- Kopie, weil geändert im enum
                    Try
                        Dim data = x.GetData(s)
                        If data.Count > 0 Then
                            '#17949
                            Dim tempV() As String = StringExtensions.RANoNothing(System.Text.Encoding.Unicode.GetString(data)).Split(New Char() {ChrW(0)}, StringSplitOptions.RemoveEmptyEntries)
                            dicKeyTagValues.Item(s) = tempV(0) 'erstes wort für semikolon bug
                            int32R += 1
                        End If
                    Catch ex As Exception
                        Helper.ErrorMessage(ex, True)
                    End Try
                Next
                doc.Close()
            End Using
        Catch ex As Exception
        End Try
        Return int32R
    End Function

    ''' <summary>
    ''' Unlike the plural form, failures here, including a Nothing value, are logged and rethrown
    ''' rather than answered with False.
    ''' </summary>
    Public Shared Function SetStringTagIntoFile(ByVal sPDFFile As String, sTagName As String, sValue As String) As Boolean
        Dim b As Boolean = False
        Try
            Using doc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                doc.Open(sPDFFile)
                Dim x As IPDFXmp = TryCast(doc, IPDFXmp)
                '--- save string in Bytesf formatt
                Dim data As Byte()
                Try
                    data = System.Text.Encoding.Unicode.GetBytes(sValue)
                Catch ex As Exception
                    Throw
                End Try
                x.AddData(sTagName, data)

                PDFTronLib.PDFTronBased.__DoNotSetPDFProducerOnlyOnce = True

                doc.Save(sPDFFile)
                b = True
                doc.Close()
            End Using
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        End Try
        Return b
    End Function
    ''' <summary>
    ''' Returns sDefaultValue silently when the tag has no data or anything fails. Otherwise it
    ''' decodes the value the same way as GetStringTagsFromFile.
    ''' </summary>
    Public Shared Function GetStringTagFromFile(ByVal sPDFFile As String, sTagName As String, Optional ByVal sDefaultValue As String = "") As String
        Dim sTagValue As String = sDefaultValue
        Try
            Using doc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                doc.Open(sPDFFile)
                Dim x As IPDFXmp = TryCast(doc, IPDFXmp)
                Dim data = x.GetData(sTagName)
                If data.Count > 0 Then
                    '#17949
                    Dim tempV() As String = StringExtensions.RANoNothing(System.Text.Encoding.Unicode.GetString(data)).Split(New Char() {ChrW(0)}, StringSplitOptions.RemoveEmptyEntries)
                    sTagValue = tempV(0) 'erstes wort für semikolon bug
                End If
                doc.Close()
            End Using
        Catch ex As Exception

        End Try
        Return sTagValue
    End Function

#End Region 'auch im raocr


    Public Shared ReadOnly Property PDFTag_Searchable As String
        Get
            Return "RAM_HasText"
        End Get
    End Property
    Public Shared ReadOnly Property PDFTag_CreatedByOCR As String
        Get
            Return "RAM_TextByOCR"
        End Get
    End Property

    ''' <summary>
    ''' Builds the pair of OCR tags, both preset to the given text. The readers keep the presets for
    ''' tags not found; the writers write them as they stand.
    ''' </summary>
    Friend Shared Function GetOCRPDFTagsDefinition(Optional ByVal sDefaultValue As String = "False") As Dictionary(Of String, String)
        Dim tags As New Dictionary(Of String, String)
        tags(PDFTag_Searchable) = sDefaultValue
        tags(PDFTag_CreatedByOCR) = sDefaultValue
        Return tags
    End Function

    ''' <summary>
    ''' True only when at least one tag was read and the searchable tag is exactly True, case
    ''' included. The text true or a missing tag gives False, and errors are traced and give False.
    ''' </summary>
    Public Shared Function IsPDFTaggedAsSearchable(ByVal sPDFFile As String) As Boolean
        Dim b As Boolean = False
        Try
            Dim tags As Dictionary(Of String, String) = GetOCRPDFTagsDefinition()
            If GetStringTagsFromFile(sPDFFile, tags) > 0 Then
                b = (tags.Item(PDFTag_Searchable) = "True")
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Marks the file searchable, writing both tags in one save. The created-by-OCR tag is True
    ''' only when bByOCR is set. Errors are traced and give False.
    ''' </summary>
    Public Shared Function PDFTaggedAsSearchable(ByVal sPDFFile As String, Optional ByVal bByOCR As Boolean = False) As Boolean
        Dim b As Boolean = False
        Try
            Dim tags As Dictionary(Of String, String) = GetOCRPDFTagsDefinition("True")
            If Not bByOCR Then
                tags.Item(PDFTag_CreatedByOCR) = "False"
            End If
            b = SetStringTagsIntoFile(sPDFFile, tags)
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return b
    End Function

    Public Shared Function setAppropriatePDFSearchableTag(ByVal sPDFFile As String, Optional ByVal bByOCR As Boolean = False) As Boolean
        Throw New NotImplementedException("setAppropriatePDFSearchableTag() NICHT oder NICHT MEHR VERWENDEN!!!")
    End Function

    ''' <summary>
    ''' Only files that already carry at least one of the tags are rewritten, with both set to
    ''' False; untagged files are left alone.
    ''' </summary>
    Public Shared Sub removePDFSearchableTags(ByVal sPDFFile As String)
        Try
            Dim tags As Dictionary(Of String, String) = GetOCRPDFTagsDefinition("False")
            If GetStringTagsFromFile(sPDFFile, tags) > 0 Then
                tags.Item(PDFTag_Searchable) = "False"
                tags.Item(PDFTag_CreatedByOCR) = "False"
                SetStringTagsIntoFile(sPDFFile, tags)
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prüft, ob die PDF-Datei durchsuchbar ist.
    ''' Wenn die Datei als durchsuchbar markiert wird, dann ist Sie es.
    ''' Sonst wird direkt in der PDF-Datei geprüft wenn keine Bilder vorhanden sind
    ''' </summary>
    ''' <param name="sPDFFile">der Pfad der PDF-Datei</param>
    ''' <returns>True, wenn die PDF-Datei durchsuchbar ist</returns>
    Public Shared Function isPDFSearchable(ByVal sPDFFile As String, Optional bAutoTagAsSearchable As Boolean = False) As Boolean
        ' A tagged file counts as searchable at once. Otherwise the PDF is opened and counts as
        ' searchable when it contains no images, so an untagged text-only PDF answers True. With
        ' bAutoTagAsSearchable set, such a file is tagged, and the next check succeeds from the
        ' tag. Any error gives False.
        Dim b As Boolean = False
        Try
            b = IsPDFTaggedAsSearchable(sPDFFile)
            If Not b Then
                '--- prüfen, ob es Bilder hat
                Using doc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                    doc.Open(sPDFFile)
                    b = Not doc.HasImages()
                    doc.Close()
                End Using
                If b Then
                    If bAutoTagAsSearchable Then
                        PDFTaggedAsSearchable(sPDFFile)
                    End If
                End If
            End If
        Catch ex As Exception
            b = False
        End Try
        Return b
    End Function

    ''' <summary>
    ''' <p>Es wird eine durchsuchbare PDF-Datei erstellt.
    '''    D.h. der Text der ersten Seite wird mit OCR in den PDF-Hintergrund geschrieben</p>
    ''' <p>Die PDF-Datei wird in RAs Plaz erstellt.</p>
    ''' </summary>
    ''' <param name="sInputFile">die Eingabedatei</param>
    ''' <returns>die Ausgabedatei im RaPlatz</returns>
    Public Function CreateSearchablePDF(ByVal sInputFile As String) As String
        ' Uses the default OCR engine through the dispatching overload.
        Return CreateSearchablePDF(Nothing, sInputFile)
    End Function

    ''' <summary>
    ''' Makes a searchable PDF. An encrypted PDF raises FormatException before any work. Non-image
    ''' inputs are converted to PDF with Convert and only tagged. Image inputs that are already
    ''' tagged are copied to a temporary name and returned. The rest go through the OCR engine;
    ''' non-PDF images are first converted to an intermediate PDF. The OCR result is re-encoded when
    ''' a specification is set and not ignored, then tagged. Errors are logged, leaving the result
    ''' as far as it got.
    ''' </summary>
    Private Function CreateSearchablePDF_intern(ByVal ocrEngineName As String, ByVal sInputFile As String) As String
        Dim sResultFile As String = String.Empty
        Dim ocrObject As IOCR = Nothing
        Dim ft As FileType
        Dim oldDocs As New List(Of String)
        _tracer.funcIn("Input: {0}", sInputFile)

        ft = RAFileHelper.GetFileType(sInputFile)
        _tracer.LogInfo("FileType: {0}", ft.ToString)
        If ft = FileType.pdf AndAlso RAMDecryption.CRAMAutoDecryption.isEncryptedPDF(sInputFile) Then
            Dim m As String = String.Format("OCR nicht möglich, Grund: Passwortgeschützt!, Datei: {0}", sInputFile)
            _tracer.LogErr(m)
            Throw New FormatException(m)
        End If

        Try
            If Not IsAnImageType(ft) Then
                _tracer.LogInfo("Start Fall 1-: kann/muss kein OCR durchgeführt werden: {0}", sInputFile)
                If ft <> FileType.pdf Then
                    '30633
                    _tracer.LogInfo("PDF/A wird erstellt...")
                    sResultFile = Me.Convert(sInputFile, PreviewType.pdf)
                    _tracer.LogInfo("PDF/A Result: {0}, Result: {1}", sInputFile, sResultFile)
                Else
                    sResultFile = General.FileSystem.GetTempFile(".pdf", "OCR")
                    _tracer.LogInfo("Input ist PDF... Kopie erstellen: {0}", sResultFile)
                    IO.File.Copy(sInputFile, sResultFile)
                End If
                If Not String.IsNullOrEmpty(sResultFile) AndAlso IO.File.Exists(sResultFile) Then
                    _tracer.LogInfo("Als durchsuchbar markieren: {0}", sResultFile)
                    Me.PDFTaggedAsSearchable(sResultFile)
                    _tracer.LogInfo("Als durchsuchbar markiert: {0}", sResultFile)
                End If
                _tracer.LogInfo("Ende Fall 1-: kann/muss kein OCR durchgeführt werden: {0}, Result: {1}", sInputFile, sResultFile)
            Else
                'Ist der File vieleicht schon Durchsuchbar?
                If Me.IsPDFTaggedAsSearchable(sInputFile) Then
                    Try
                        _tracer.LogInfo("Bereits als durchsuchbar markiert: {0}", sInputFile)
                        '--- der Output eines solchen erg. muss immer in dér erzeugungsdaei in dér tmp-ordner
                        sResultFile = System.IO.Path.GetTempFileName & "_CreateSearchablePDF.pdf"
                        IO.File.Copy(sInputFile, sResultFile, True)
                        _tracer.LogInfo("Ergebnis ist eine Kopie: {0}", sResultFile)
                        Return sResultFile
                    Catch ex As Exception
                        _tracer.LogError(ex)
                    End Try
                End If

                _tracer.LogInfo("Start Fall 2-: File kann/muss über OCR durchsuchbar gemacht werden: {0}", sInputFile)

                ocrObject = CreateOCREngine(ocrEngineName)
                If ocrObject IsNot Nothing Then
                    '--- um Bug 18647 zu lösen: wenn ft = tif, tiff.. dann in pdf Konvertierung über TIF to PDF
                    Dim pdfFileToProcess As String = sInputFile
                    _tracer.LogInfo("FileType: {0}", ft.ToString)
                    If ft <> FileType.pdf AndAlso IsAnImageType(ft) Then
                        Try
                            _tracer.LogInfo("PDF muss vor OCR erstellt werden...")
                            pdfFileToProcess = Me.Convert(sInputFile, PreviewType.pdf)
                            oldDocs.Add(pdfFileToProcess)
                        Catch ex As Exception
                            _tracer.LogError(ex)
                        End Try
                    End If

                    _tracer.LogInfo("PDFErstellung über OCR: {0}", pdfFileToProcess)
                    sResultFile = ocrObject.OCRExportToPdfFileSync(pdfFileToProcess, PDFSpecification)
                    If PDFSpecification <> 0 AndAlso Not Me.IgnorePDFSpecification Then
                        Me.SetPDFSpecification(sResultFile)
                    End If
                    _tracer.LogInfo("PDFErstellung über OCR: {0}, Result: {1}", pdfFileToProcess, sResultFile)
                    If Not String.IsNullOrEmpty(sResultFile) AndAlso IO.File.Exists(sResultFile) Then
                        _tracer.LogInfo("Als durchsuchbar markieren: {0}", sResultFile)
                        Me.PDFTaggedAsSearchable(sResultFile)
                        _tracer.LogInfo("Als durchsuchbar markiert: {0}", sResultFile)
                    End If
                Else
                    _tracer.LogInfo("*** Keine OCR Engine gefunden! keine weitere Aktion durchgeführt! ***")
                End If
                _tracer.LogInfo("Ende Fall 2-: File kann/muss über OCR durchsuchbar gemacht werden: {0}, Result: {1}", sInputFile, sResultFile)
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
            Helper.ErrorMessage(ex, True)
        Finally
            '#22997
            If ocrObject IsNot Nothing Then ocrObject.Dispose()
            ocrObject = Nothing
            ' Intermediate PDFs made from images are deleted whether or not OCR succeeded, after
            ' the engine has been disposed.
            For Each s As String In oldDocs
                General.FileSystem.KillFile(s)
            Next
            _tracer.funcOut("Input: {0}, Result: {1}", sInputFile, sResultFile)
        End Try

        ' With ocrout in the global data section, a copy of the result is kept under a temporary
        ' name for inspection.
        If RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("ocrout") Then
            If Not String.IsNullOrEmpty(sResultFile) AndAlso IO.File.Exists(sResultFile) Then
                IO.File.Copy(sResultFile, System.IO.Path.GetTempFileName & "_CreateSearchablePDF.pdf", True)
            End If
        End If

        Return sResultFile
    End Function

    ''' <summary>
    ''' A non-zero pre- and post-processing option selects the variant that prepares the PDF before
    ''' OCR and finishes it afterwards.
    ''' </summary>
    Public Function CreateSearchablePDF(ByVal ocrEngineName As String, ByVal sInputFile As String) As String
        If General.COutputRuntimeOption.UseSelvoLioPreNPostOCRProcessor <> 0 Then
            Return CreateSearchablePDF_with_PreProcessor(ocrEngineName, sInputFile)
        Else
            Return CreateSearchablePDF_intern(ocrEngineName, sInputFile)
        End If
    End Function

    ''' <summary>
    ''' Sets IgnorePDFSpecification and the none specification on this instance, so no re-encoding
    ''' pass runs on the OCR result. Both settings stay in place for later calls.
    ''' </summary>
    Public Function createSearchablePDFPure(ByVal ocrEngineName As String, ByVal sInputFile As String) As String
        Me.IgnorePDFSpecification = True
        Me.PDFSpecification = contracts.PDFSpecification.none 'keine
        Return CreateSearchablePDF_intern(ocrEngineName, sInputFile)
    End Function

    ''' <summary>
    ''' Same flow as the plain variant, but the PDF passes through PDFPreNPostOCRProcessor. The pre
    ''' step prepares the file handed to the engine, and the post step turns the engine's output
    ''' into the result. No SetPDFSpecification pass runs here. With ocrout present, the
    ''' intermediate files are kept rather than deleted, and a copy of the result is saved under a
    ''' temporary name.
    ''' </summary>
    Public Function CreateSearchablePDF_with_PreProcessor(ByVal ocrEngineName As String, ByVal sInputFile As String) As String
        Dim sResultFile As String = String.Empty
        Dim ocrObject As IOCR = Nothing
        Dim ft As FileType
        Dim oldDocs As New List(Of String)
        Dim bOCRWithoutIntermediateCopies As Boolean = RARuntime.Instance.RADat(RAGlobalDat._AND_).Contains("ocrout")

        _tracer.funcIn("Input: {0}", sInputFile)

        ft = RAFileHelper.GetFileType(sInputFile)
        _tracer.LogInfo("FileType: {0}", ft.ToString)
        If ft = FileType.pdf AndAlso RAMDecryption.CRAMAutoDecryption.isEncryptedPDF(sInputFile) Then
            Dim m As String = String.Format("OCR nicht möglich, Grund: Passwortgeschützt!, Datei: {0}", sInputFile)
            _tracer.LogErr(m)
            Throw New FormatException(m)
        End If

        Try
            If Not IsAnImageType(ft) Then 'Fall 1
                _tracer.LogInfo("Start Fall 1-: kann/muss kein OCR durchgeführt werden: {0}", sInputFile)
                If ft <> FileType.pdf Then
                    '30633
                    _tracer.LogInfo("PDF/A wird erstellt...")
                    sResultFile = Me.Convert(sInputFile, PreviewType.pdf)
                    _tracer.LogInfo("PDF/A Result: {0}, Result: {1}", sInputFile, sResultFile)
                Else
                    sResultFile = General.FileSystem.GetTempFile(".pdf", "OCR")
                    _tracer.LogInfo("Input ist PDF... Kopie erstellen: {0}", sResultFile)
                    IO.File.Copy(sInputFile, sResultFile)
                End If
                If Not String.IsNullOrEmpty(sResultFile) AndAlso IO.File.Exists(sResultFile) Then
                    _tracer.LogInfo("Als durchsuchbar markieren: {0}", sResultFile)
                    Me.PDFTaggedAsSearchable(sResultFile)
                    _tracer.LogInfo("Als durchsuchbar markiert: {0}", sResultFile)
                End If
                _tracer.LogInfo("Ende Fall 1-: kann/muss kein OCR durchgeführt werden: {0}, Result: {1}", sInputFile, sResultFile)
            Else 'Fall 2
                'Ist der File vieleicht schon Durchsuchbar?
                If Me.IsPDFTaggedAsSearchable(sInputFile) Then
                    Try
                        _tracer.LogInfo("Bereits als durchsuchbar markiert: {0}", sInputFile)
                        '--- der Output eines solchen erg. muss immer in dér erzeugungsdaei in dér tmp-ordner
                        sResultFile = System.IO.Path.GetTempFileName & "_CreateSearchablePDF.pdf"
                        IO.File.Copy(sInputFile, sResultFile, True)
                        _tracer.LogInfo("Ergebnis ist eine Kopie: {0}", sResultFile)
                        Return sResultFile
                    Catch ex As Exception
                        _tracer.LogError(ex)
                    End Try
                End If
                _tracer.LogInfo("Start Fall 2-: File kann/muss über OCR durchsuchbar gemacht werden: {0}", sInputFile)
                ocrObject = CreateOCREngine(ocrEngineName)

                If ocrObject IsNot Nothing Then
                    '--- um Bug 18647 zu lösen: wenn ft = tif, tiff.. dann in pdf Konvertierung über TIF to PDF
                    Dim pdfFileToProcess As String = sInputFile
                    _tracer.LogInfo("FileType: {0}", ft.ToString)
                    If ft <> FileType.pdf AndAlso IsAnImageType(ft) Then
                        Try
                            _tracer.LogInfo("PDF muss vor OCR erstellt werden...")
                            pdfFileToProcess = Me.Convert(sInputFile, PreviewType.pdf)
                            If Not bOCRWithoutIntermediateCopies Then oldDocs.Add(pdfFileToProcess)
                        Catch ex As Exception
                            _tracer.LogError(ex)
                        End Try
                    End If

                    _tracer.LogInfo("PDFErstellung über OCR: {0}", pdfFileToProcess)
                    ' The processor is disposed when the block ends. Both the prepared input and
                    ' the raw OCR output are queued for deletion unless ocrout keeps them.
                    Using preOCR As New PDFPreNPostOCRProcessor(pdfFileToProcess)
                        Dim inputFileForOCR As String = preOCR.preOCRProcessor()
                        If Not bOCRWithoutIntermediateCopies Then oldDocs.Add(inputFileForOCR)
                        Dim resultFileAfterOCR As String = ocrObject.OCRExportToPdfFileSync(inputFileForOCR, PDFSpecification)
                        If Not bOCRWithoutIntermediateCopies Then oldDocs.Add(resultFileAfterOCR)
                        sResultFile = preOCR.postOCRProcessor(resultFileAfterOCR)
                    End Using
                    _tracer.LogInfo("PDFErstellung über OCR: {0}, Result: {1}", pdfFileToProcess, sResultFile)
                    If Not String.IsNullOrEmpty(sResultFile) AndAlso IO.File.Exists(sResultFile) Then
                        _tracer.LogInfo("Als durchsuchbar markieren: {0}", sResultFile)
                        Me.PDFTaggedAsSearchable(sResultFile)
                        _tracer.LogInfo("Als durchsuchbar markiert: {0}", sResultFile)
                    End If
                Else
                    _tracer.LogInfo("*** Keine OCR Engine gefunden! keine weitere Aktion durchgeführt! ***")
                End If
                _tracer.LogInfo("Ende Fall 2-: File kann/muss über OCR durchsuchbar gemacht werden: {0}, Result: {1}", sInputFile, sResultFile)
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
            Helper.ErrorMessage(ex, True)
        Finally
            '#22997
            If ocrObject IsNot Nothing Then ocrObject.Dispose()
            ocrObject = Nothing
            For Each s As String In oldDocs
                General.FileSystem.KillFile(s)
            Next

            _tracer.funcOut("Input: {0}, Result: {1}", sInputFile, sResultFile)
        End Try

        If bOCRWithoutIntermediateCopies Then
            If Not String.IsNullOrEmpty(sResultFile) AndAlso IO.File.Exists(sResultFile) Then
                IO.File.Copy(sResultFile, System.IO.Path.GetTempFileName & "_CreateSearchablePDF.pdf", True)
            End If
        End If

        Return sResultFile
    End Function

#End Region 'OCR

#End Region 'OCR-Extensions

End Class
