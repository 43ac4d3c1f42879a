' Shared base for PDFTron-backed classes: it initializes the PDFTron library once per process
' under a lock and provides static save and validation routines. Save writes document info and
' then takes one of three paths: it converts to PDF/A through a temporary file and PDFACompliance,
' rewrites the header for a requested PDF version through a second temporary file, or saves
' directly. The PDF/A level comes from the runtime default level, raised to a floor when fast font
' embedding is on, then overridden by the requested specification. The license key recorded at
' initialization decides whether PDF/A output is allowed at all.
Imports System.Text.RegularExpressions
Imports pdftron.PDF.PDFA
Imports galvolin.common.contracts
Imports Selvolio.Common.AssemblyResolveHelper

Namespace PDFTronLib
''' <summary>
''' Basisklasse für alle PDFTron basierten Klassen.
''' Initialisiert die PDFTron-Bibliothek einmalig je Prozess.
''' </summary>
Public MustInherit Class PDFTronBased

    ''' <summary>
    ''' Key passed to PDFNet.Initialize by the parameterless constructor, read through DefaulLicKey.
    ''' </summary>
    Private Shared LIBKEY As String = "YOUR_PDFTRON_LICENSE_KEY"
    ''' <summary>
    ''' Second key, exposed as OcrLicKey; when the library was initialized with it, _PdfARequired
    ''' refuses any PDF/A output.
    ''' </summary>
    Private Shared _OcrAndOptimizerLibKey As String = "YOUR_PDFTRON_OCR_LICENSE_KEY"
    Private Shared _initializedLock As New Object
    Private Shared ReadOnly _tracer As New Logging.Tracer("PDFTronBased")
    ''' <summary>
    ''' Key the library was initialized with; Nothing means not yet initialized. Once set it is
    ''' never changed, so every later request in the process must use the same key.
    ''' </summary>
    Private Shared _usedLicKey As String = Nothing

    ''' <summary>
    ''' Runs before any shared member or constructor of this class, so AssemblyResolver.Init has
    ''' been called first.
    ''' </summary>
    Shared Sub New()
        AssemblyResolver.Init()
    End Sub

    Friend Shared Sub InitializePDFLib()
        InitializePDFLib(DefaulLicKey)
    End Sub

    ''' <summary>
    ''' The first call initializes and records the key. Later calls with the same key return without
    ''' work, and a different key throws InvalidOperationException.
    ''' </summary>
    Private Shared Sub InitializePDFLib(ByVal libKey As String)
        SyncLock _initializedLock
            If _usedLicKey Is Nothing Then
                ' A failed Initialize is only logged. Color management is still set and the key is
                ' still recorded, so later calls do not retry initialization.
                Try
                    _tracer.LogInfo("Initialisiere PDFTron")
                    pdftron.PDFNet.Initialize(libKey)
                    _tracer.LogInfo("Initialisierung PDFTron erfolgreich")
                Catch ex As Exception
                    _tracer.LogError(ex, "Initialisierung PDFTron fehlgesachlagen")
                End Try
                pdftron.PDFNet.SetColorManagement(pdftron.PDFNet.CMSType.e_lcms)
                _usedLicKey = libKey
                Return
            End If
            If libKey <> _usedLicKey Then
                Throw New InvalidOperationException("PDFTron wurde bereits mit einem anderen Lizenzschlüssel initialisiert. Es darf nur ein Schlüssel je Prozess verwendet werden.")
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Lets a subclass choose the key, for example OcrLicKey; it must match any key already used in
    ''' this process.
    ''' </summary>
    Public Sub New(ByVal licKey As String)
        InitializePDFLib(licKey)
    End Sub

    Public Sub New()
        InitializePDFLib()
    End Sub

    ''' <summary>
    ''' The first argument is cast to PDFDoc, so any other object type throws InvalidCastException.
    ''' Document info is written before branching, so every save path carries it.
    ''' </summary>
    Public Shared Sub Save(ByVal pdftron_PDF_PDFDoc As Object, ByVal docInfo As IDocumentInfo, ByVal options As FileConversionTypes.IFileConversionPDFOptions, ByVal destfile As String)
        Dim doc As pdftron.PDF.PDFDoc = CType(pdftron_PDF_PDFDoc, pdftron.PDF.PDFDoc)
        _SetDocInfo(doc, docInfo)
        If _PdfARequired(options) Then
            _SaveAsPdfA(doc, destfile, options.PDFSpecification)
            Return
        End If
        If options IsNot Nothing Then
            ' Non-PDF/A request with options: the document is saved once linearized to a temp
            ' file, reopened as a raw SDFDoc and saved again with a header matching the requested
            ' version.
            Dim tmpFile As String = IO.Path.GetTempFileName()
            Try
                doc.Save(tmpFile, pdftron.SDF.SDFDoc.SaveOptions.e_linearized)
                Using sdfDoc As New pdftron.SDF.SDFDoc(tmpFile)
                    Dim header As String = String.Empty
                    ' Any specification not listed here leaves header as initialized above.
                    Select Case options.PDFSpecification
                        Case PDFSpecification.PDF13
                            header = "%PDF-1.3"
                        Case PDFSpecification.PDF14
                            header = "%PDF-1.4"
                        Case PDFSpecification.PDF15
                            header = "%PDF-1.5"
                        Case PDFSpecification.PDF16
                            header = "%PDF-1.6"
                        Case PDFSpecification.PDF17
                            header = "%PDF-1.7"
                        Case PDFSpecification.PDF11
                            header = "%PDF-1.1"
                        Case PDFSpecification.PDF12
                            header = "%PDF-1.2"
                    End Select
                    sdfDoc.Save(destfile, pdftron.SDF.SDFDoc.SaveOptions.e_linearized, header)
                    ' Returning inside Using and Try still disposes sdfDoc and then runs the
                    ' Finally cleanup of the temp file.
                    Return
                End Using
            Finally
                ' If deleting fails, the temp file is handed to KillFileOnProcessEnd instead of
                ' raising an error.
                If IO.File.Exists(tmpFile) Then
                    Try
                        IO.File.Delete(tmpFile)
                    Catch ex As Exception
                        General.FileSystem.KillFileOnProcessEnd(tmpFile)
                    End Try
                End If
            End Try
        End If
        ' Reached only when options is Nothing and PDF/A is not required.
        doc.Save(destfile, pdftron.SDF.SDFDoc.SaveOptions.e_linearized)
    End Sub

    Public Shared Function tryGetPDFALevel(ByVal sPDFFile As String, ByRef pdfaSpec As PDFSpecification, Optional ByVal password As String = "") As Boolean
        Dim result As Boolean = False
        Try
            Dim specs As PDFSpecification() = New PDFSpecification() {PDFSpecification.PDFA3U, PDFSpecification.PDFA3B, PDFSpecification.PDFA3A, PDFSpecification.PDFA2U, PDFSpecification.PDFA2B, PDFSpecification.PDFA2A, PDFSpecification.PDFA1B, PDFSpecification.PDFA1A}
            ' The loop does not stop at the first passing level, so the last passing entry wins: a
            ' file that passes both PDFA2B and PDFA1B reports PDFA1B. When none pass, pdfaSpec
            ' keeps the caller's value and the result is False.
            For Each spec As PDFSpecification In specs
                ' The first argument False means the file is only checked, not converted. Each
                ' listed level is checked separately against the same file.
                Using compliance As New PDFACompliance(False, sPDFFile, password, GetPdfAConformance(spec), Nothing, 1, False)
                    If compliance.GetErrorCount() = 0 Then
                        pdfaSpec = spec
                        result = True
                    End If
                End Using
            Next
        Catch ex As pdftron.Common.PDFNetException
            _tracer.LogErr("{0} -- {1}", New Object() {sPDFFile, ex.Message})
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Built once, on first access, under a lock. Keys are the enum names, such as "e_Level2B",
    ''' which is the form SetDefaultPDFALevel must contain to be recognised.
    ''' </summary>
    Friend Shared ReadOnly Property TheStringPDFAConformanceMap As Dictionary(Of String, PDFACompliance.Conformance)
        Get
            Static syncObj As Object = New Object()
            SyncLock syncObj
                Static map As Dictionary(Of String, PDFACompliance.Conformance) = Nothing
                If map Is Nothing Then
                    map = New Dictionary(Of String, PDFACompliance.Conformance)
                    For Each level As PDFACompliance.Conformance In New PDFACompliance.Conformance() {PDFACompliance.Conformance.e_Level1A, PDFACompliance.Conformance.e_Level1B, PDFACompliance.Conformance.e_Level2A, PDFACompliance.Conformance.e_Level2B, PDFACompliance.Conformance.e_Level2U, PDFACompliance.Conformance.e_Level3A, PDFACompliance.Conformance.e_Level3B, PDFACompliance.Conformance.e_Level3U}
                        map.Add(level.ToString(), level)
                    Next
                End If
                Return map
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' A name that is not in the map falls back to e_Level2U.
    ''' </summary>
    Friend Shared Function PDFAConformanceValueFromString(ByVal sLevel As String) As PDFACompliance.Conformance
        Dim conformance As PDFACompliance.Conformance = PDFACompliance.Conformance.e_Level2U
        Dim map As Dictionary(Of String, PDFACompliance.Conformance) = TheStringPDFAConformanceMap
        If map.ContainsKey(sLevel) Then
            conformance = map(sLevel)
        End If
        Return conformance
    End Function

    ''' <summary>
    ''' Starts from the runtime default level and may raise it when fast font embedding is on. An
    ''' explicit PDF/A specification or a plain version number then overrides it.
    ''' </summary>
    Protected Shared Function GetPdfAConformance(ByVal pdfSpecification As PDFSpecification) As PDFACompliance.Conformance
        Dim conformance As PDFACompliance.Conformance = PDFAConformanceValueFromString(General.COutputRuntimeOption.SetDefaultPDFALevel)
        ' Relies on enum order: with fast font embedding on, any default whose value is below
        ' e_Level2U is raised to e_Level2U.
        If General.COutputRuntimeOption.UseSelvoLioFastFontEmbeddingRoutine <> 0 AndAlso conformance < PDFACompliance.Conformance.e_Level2U Then
            conformance = PDFACompliance.Conformance.e_Level2U
        End If
        ' Cases are tested top to bottom. Standard keeps the default level. Versions up to PDF14
        ' map to Level1B, and later versions up to PDF17 map to Level2U.
        Select Case pdfSpecification
            Case PDFSpecification.Standard
            Case PDFSpecification.PDFA1A
                conformance = PDFACompliance.Conformance.e_Level1A
            Case PDFSpecification.PDFA1B, Is <= PDFSpecification.PDF14
                conformance = PDFACompliance.Conformance.e_Level1B
            Case PDFSpecification.PDFA2A
                conformance = PDFACompliance.Conformance.e_Level2A
            Case PDFSpecification.PDFA2B
                conformance = PDFACompliance.Conformance.e_Level2B
            Case PDFSpecification.PDFA2U, Is <= PDFSpecification.PDF17
                conformance = PDFACompliance.Conformance.e_Level2U
            Case PDFSpecification.PDFA3A
                conformance = PDFACompliance.Conformance.e_Level3A
            Case PDFSpecification.PDFA3B
                conformance = PDFACompliance.Conformance.e_Level3B
            Case PDFSpecification.PDFA3U
                conformance = PDFACompliance.Conformance.e_Level3U
        End Select
        Return conformance
    End Function

    ''' <summary>
    ''' Skipped entirely when the runtime option FontEmbeddingProcOn is 0; otherwise fonts are
    ''' embedded into the document in place.
    ''' </summary>
    Private Shared Sub EmbedFonts(ByVal doc As pdftron.PDF.PDFDoc)
        If General.COutputRuntimeOption.FontEmbeddingProcOn = 0 Then
            _tracer.LogInfo("FontEmbeddingProc abgeschaltet!")
            Return
        End If
        Using fontEmbedding As New PDFFontEmbedding()
            fontEmbedding.embedFonts(doc)
        End Using
    End Sub

    ''' <summary>
    ''' Standard counts as PDF/A, and so does any version up to PDF14. PDF13 output therefore goes
    ''' through PDF/A conversion in Save rather than through the header rewrite. When options is
    ''' Nothing, no PDF/A is required.
    ''' </summary>
    Private Shared Function _PdfARequired(ByVal options As FileConversionTypes.IFileConversionPDFOptions) As Boolean
        Dim required As Boolean = False
        If options IsNot Nothing Then
            required = (options.PDFSpecification.HasFlag(PDFSpecification.PDFA) OrElse options.PDFSpecification = PDFSpecification.Standard) Or options.PDFSpecification <= PDFSpecification.PDF14
        End If
        ' PDF/A conversion is refused whenever the library was initialized with the OCR key.
        If required AndAlso _usedLicKey = _OcrAndOptimizerLibKey Then
            Throw New InvalidOperationException("Mit der PDFTron Ocr-Lizenz kann kein PDF/A erzeugt werden")
        End If
        Return required
    End Function

    ''' <summary>
    ''' When options is Nothing, options?.EmbedFonts is Nothing, which If treats as False, so no
    ''' fonts are embedded.
    ''' </summary>
    Public Shared Sub _optimize(ByVal pdf_doc As pdftron.PDF.PDFDoc, ByVal options As FileConversionTypes.IFileConversionPDFOptions)
        _tracer?.LogInfo(String.Format("EmbedFonts: {0}", options?.EmbedFonts))
        If options?.EmbedFonts Then
            EmbedFonts(pdf_doc)
        End If
    End Sub

    ''' <summary>
    ''' One-shot switch: when set, the next _SetDocInfo call leaves the producer untouched.
    ''' </summary>
    Public Shared Property __DoNotSetPDFProducerOnlyOnce As Boolean = False

    Private Shared Sub _SetDocInfo(ByVal pdf_doc As pdftron.PDF.PDFDoc, ByVal docInfo As IDocumentInfo)
        Dim pdfDocInfo As pdftron.PDF.PDFDocInfo = pdf_doc.GetDocInfo()
        If docInfo IsNot Nothing Then
            pdfDocInfo.SetAuthor(docInfo.Author)
            pdfDocInfo.SetCreator(docInfo.Creator)
            pdfDocInfo.SetKeywords(docInfo.KeyWords)
            pdfDocInfo.SetSubject(docInfo.Subject)
            pdfDocInfo.SetTitle(docInfo.Title)
        End If
        ' The flag suppresses the producer for exactly one call and is then cleared, so later
        ' saves set it again.
        If __DoNotSetPDFProducerOnlyOnce Then
            __DoNotSetPDFProducerOnlyOnce = False
            Return
        End If
        ' The producer becomes the executing assembly's name followed by "(PDFTron)".
        pdfDocInfo.SetProducer(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "(PDFTron)")
    End Sub

    ''' <summary>
    ''' Removes an existing stamp and puts a fresh one in front. For "Rechnung" at e_Level2B the
    ''' result is "Gespeichert am dd.MM.yy HH:mm mit SELVOLIO im PDF/A-2B Format", then a blank line,
    ''' then "Rechnung".
    ''' </summary>
    Private Shared Function buildPDFAStamp(ByVal sInputInfo As String, ByVal pdfa_Level As PDFACompliance.Conformance) As String
        ' The regex accepts exactly two characters of level text, such as 2B or 1A, so only stamps
        ' in that form are found and replaced.
        Dim stamp As String = String.Empty
        Dim rest As String = String.Empty
        ' Turns the enum name into the visible level, for example e_Level3U into 3U.
        Dim levelText As String = pdfa_Level.ToString().Replace("e_Level", String.Empty)
        ' A dot does not match line breaks, so the rest group covers only the stamp's own line.
        ' The remaining text is therefore found by removing the stamp string from the whole input.
        Dim stampRegex As New Regex("(?'pdfastamp'Gespeichert am \d{2}\.\d{2}\.\d{2} \d{2}:\d{2} mit SELVOLIO im PDF\/A-.{2} Format)(?'rest'.*)", RegexOptions.Multiline)
        Dim stampMatch As Match = stampRegex.Match(sInputInfo)
        Dim separator As String
        If stampMatch.Success Then
            Dim pattern As String = "${pdfastamp}"
            stamp = stampMatch.Result(pattern)
            ' Both the literal pattern and an empty result count as no stamp found.
            If stamp = pattern OrElse String.IsNullOrEmpty(stamp) Then
                stamp = String.Empty
            End If
        End If
        If Not String.IsNullOrEmpty(stamp) Then
            ' Replace removes every occurrence of the old stamp text, not only the matched one.
            rest = sInputInfo.Replace(stamp, String.Empty)
        Else
            rest = sInputInfo
        End If
        rest = rest.Trim()
        separator = String.Empty
        ' The blank line is added only when other text remains, so an empty input or a stamp-only
        ' input yields just the new stamp.
        If Not String.IsNullOrEmpty(rest) Then
            separator = vbCrLf & vbCrLf
        End If
        stamp = String.Format("Gespeichert am {0} mit SELVOLIO im PDF/A-{1} Format{2}", Now.ToString("dd.MM.yy HH:mm"), levelText, separator)
        Return stamp & rest
    End Function

    ''' <summary>
    ''' Writes the stamp into the caller's document keywords before saving, so pdf_doc is changed as
    ''' a side effect. The converted result reaches destfile through a temporary pre-PDF/A file.
    ''' </summary>
    Public Shared Sub _SaveAsPdfA(ByVal pdf_doc As pdftron.PDF.PDFDoc, ByVal destfile As String, ByVal pdfSpecs As PDFSpecification)
        Dim tmpFile As String = General.FileSystem.GetTempFile(".pdf", "prePdfa_")
        Try
            Dim conformance As PDFACompliance.Conformance = GetPdfAConformance(pdfSpecs)
            Dim pdfDocInfo As pdftron.PDF.PDFDocInfo = pdf_doc.GetDocInfo()
            Dim keywords As String = buildPDFAStamp(pdfDocInfo.GetKeywords(), conformance)
            pdfDocInfo.SetKeywords(keywords)
            pdf_doc.Save(tmpFile, pdftron.SDF.SDFDoc.SaveOptions.e_linearized)
            ' True asks PDFACompliance to convert the temp file to the chosen level; SaveAs then
            ' writes the converted document to destfile.
            Using compliance As New PDFACompliance(True, tmpFile, Nothing, conformance, Nothing, 10, False)
                compliance.SaveAs(destfile, True)
            End Using
        Finally
            Try
                General.FileSystem.KillFile(tmpFile, False)
            Catch ex As Exception
                General.FileSystem.KillFileOnProcessEnd(tmpFile)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' File-based overload: optionally embeds fonts into a temp copy first, then opens the file and
    ''' hands it to the document-based overload.
    ''' </summary>
    Public Shared Sub _SaveAsPdfA(ByVal sPDFFile As String, ByVal destfile As String, ByVal pdfSpecs As PDFSpecification, ByVal bEmbedFontEx As Boolean)
        Dim tmpFile As String = General.FileSystem.GetTempFile(".pdf", "prePdfa_")
        Dim deleteTmpFile As Boolean = False
        If bEmbedFontEx Then
            _EmbedFonts(sPDFFile, tmpFile)
            deleteTmpFile = IO.File.Exists(tmpFile)
        Else
            ' Without font embedding the source file itself is opened, and deleteTmpFile stays
            ' False so the source is never deleted.
            tmpFile = sPDFFile
        End If
        Try
            ' If no file exists at this path, nothing is written to destfile and no error is
            ' raised.
            If IO.File.Exists(tmpFile) Then
                Using doc As New pdftron.PDF.PDFDoc(tmpFile)
                    _SaveAsPdfA(doc, destfile, pdfSpecs)
                End Using
            End If
        Finally
            Try
                If deleteTmpFile Then
                    General.FileSystem.KillFile(tmpFile, False)
                End If
            Catch ex As Exception
                General.FileSystem.KillFileOnProcessEnd(tmpFile)
            End Try
        End Try
    End Sub

    Public Shared Sub _EmbedFonts(ByVal sPDFFile As String, ByVal destfile As String)
        ' When embedding is disabled the file is copied unchanged, so destfile still exists for
        ' the caller. File.Copy without overwrite throws if destfile already exists.
        If General.COutputRuntimeOption.FontEmbeddingProcOn = 0 Then
            _tracer.LogInfo("FontEmbeddingProc abgeschaltet!")
            IO.File.Copy(sPDFFile, destfile)
            Return
        End If
        Using fontEmbedding As New PDFFontEmbedding()
            fontEmbedding.embedFonts(sPDFFile, destfile)
        End Using
    End Sub

    ''' <summary>
    ''' Key used by the parameterless constructor; _PdfARequired compares the recorded key against
    ''' OcrLicKey instead.
    ''' </summary>
    Public Shared ReadOnly Property DefaulLicKey As String
        Get
            Return LIBKEY
        End Get
    End Property

    Public Shared ReadOnly Property OcrLicKey As String
        Get
            Return _OcrAndOptimizerLibKey
        End Get
    End Property

End Class
End Namespace
