' Turns a document's stored file into preview forms (a single PDF, a TIFF or a series of PNG
' pages) and keeps the main file reference Dateiname and the print/preview reference
' DateinameDruck consistent. GetPreviewFile picks a conversion from the detected file type and the
' requested copy type, then hands off to createPDF or to generatePNGPictureSeries, which renders
' pages one at a time through a metafile print controller. CreatePDFIfNecessary first asks
' isPDFUptodate whether a usable PDF exists. If not, it copies the archived file to a temp file,
' decrypts it, converts it and registers the result through SetNewPreviewForDD. It then always
' calls deleteOriginalIfNecessary, which can promote the PDF to the main file;
' SetPDFAsMainForAllRecordsSharingMainFile repeats that swap for every other record pointing at
' the same original and then deletes the files no longer needed.
Option Explicit On
Option Strict On

Imports galvolin.bu.dms.Data.Fulltext
Imports galvolin.bu.dms.Data.structs
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Exceptions
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.general
Imports galvolin.common.General.FileSystem
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.ebs.common.contracts
Imports galvolin.ebs.trace
Imports SELVOLIO.Central.EWF.Protocol
Imports galvolin.ra.bo.WebAkteClient
Imports galvolin.bu.dms.Data.DataSources.FileCopy
Imports System.ServiceModel
Imports SELVOLIO.EBS.Interface.Result
Imports SELVOLIO.EBS.Interface
Imports Newtonsoft.Json
Imports Selvolio.Push.Service.Client
Imports galvolin.common.[out]

Namespace Data
#Region "DMSDocument"

    ''' <summary>
    ''' Spezialisierung, die für komplexe Operationen die Db und Datei-Ebene miteinander kombiniert.
    ''' </summary>
    Partial Public Class DMSDocument
        Inherits DMSDocumentFields
        Implements IDisposable

#Region "private variables"

#End Region

        ''' <summary>
        ''' Fügt eine Datei als Vorschau dem Dokument hinzu.
        ''' </summary>
        Private Function GetPreviewFile(lWas As FileCopyType, sOriginalFile As String) As String
            ' Returns the path of the generated preview, or the original path when no conversion
            ' is chosen, or an empty string when any exception occurs.
            Trace(oTrace, XPtraceSysDebug.Routinen, "GetPreviewFile")
            Try
                Dim bGrafikErstellen As Boolean = False
                Dim sPreviewDestLocal As String = String.Empty '--> the write back to the client from the server

                ' The flags are derived once from lWas; both PDF copy types count as PDF, and
                ' bBildVorschau groups the PDF and TIF requests while the PNG series is handled
                ' separately.
                Dim bPDF As Boolean = (lWas = FileCopyType.PDF OrElse lWas = FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible)
                Dim bTIF As Boolean = (lWas = FileCopyType.TIF)
                Dim bPNG As Boolean = (lWas = FileCopyType.PNG_Serie)
                Dim bBildVorschau As Boolean = (bPDF OrElse bTIF)

                Using samePdf As New MyFile(sOriginalFile)
                    ' The file type is detected from the file itself, and the extension is first
                    ' taken from that type; the Case Else branch below replaces it with the file
                    ' name's own extension.
                    Dim ft As FileType = RAFileHelper.GetFileType(samePdf.File, "")

                    Trace(oTrace, "GetPreviewFile", "ft=" & CStr(ft))

                    Dim DateiEndung = RAFileHelper.GetFileExtension(ft)

                    ' Each branch only decides whether a conversion happens; graphic types are
                    ' converted for PDF or TIF requests but never into a PNG series.
                    Select Case ft
                        Case FileType.anothergraph, FileType.graph
                            bGrafikErstellen = bBildVorschau

                        Case FileType.anothertext, FileType.text, FileType.texts, FileType.docx, FileType.unknown,
                            FileType.xls, FileType.xlsx, FileType.asciiText, FileType.html, FileType.anotherOffice, FileType.anotherwebdata
                            bGrafikErstellen = bBildVorschau OrElse bPNG

                        ' For pdf, jpg and cff a plain Preview request also forces a PDF
                        ' conversion; e.g. lWas = Preview on a jpg leaves bBildVorschau and bPNG
                        ' False, so this branch sets bGrafikErstellen and bPDF to True and the
                        ' result is a single-file PDF.
                        Case FileType.pdf, FileType.jpg, FileType.cff
                            bGrafikErstellen = bBildVorschau OrElse bPNG
                            If Not bGrafikErstellen Then
                                If lWas = FileCopyType.Preview Then
                                    bGrafikErstellen = True
                                    bPDF = True
                                End If
                            End If

                        Case FileType.sff
                            ' tiff conversions (--> "vorschautifname") would cause an unwanted damage of the
                            ' scan informations (KXF record)
                            bGrafikErstellen = bBildVorschau OrElse bPNG

                        ' Unrecognised types fall back to the extension in the file name; an
                        ' extension not listed clears DateiEndung and leaves bGrafikErstellen
                        ' False, so the original file is returned.
                        Case Else

                            DateiEndung = RAFileHelper.GetFileExtensionLCase(samePdf.File)

                            Select Case DateiEndung

                                Case ".rtf",
                                     ".doc",
                                     ".docx"

                                    bGrafikErstellen = bBildVorschau OrElse bPNG

                                Case ".tif",
                                     ".pdf",
                                     ".jpg",
                                     ".jpeg"

                                    ' tif, pdf, jpg and jpeg found only by extension are converted
                                    ' for PDF or TIF requests, not into a PNG series.
                                    bGrafikErstellen = bBildVorschau

                                Case ".png"
                                    bGrafikErstellen = bBildVorschau OrElse bPNG

                                Case Else
                                    DateiEndung = String.Empty

                            End Select

                    End Select

                    Trace(oTrace, "GetPreviewFile", "bGrafikErstellen=" & CStr(bGrafikErstellen))

                    If bGrafikErstellen Then
                        ' --> die Datei soll in ein PDF umgewandelt werden
                        ' --> und dann weitergeht's

                        Dim pt As PreviewType = PreviewType.Thumbnail
                        ' When a conversion was chosen, exactly one of bPDF, bTIF and bPNG is
                        ' True, because lWas holds a single value and the Preview branch only sets
                        ' bPDF; the Thumbnail default is therefore always replaced.
                        If bPDF Then
                            pt = PreviewType.EinzeldateiPDF
                            DateiEndung = ".pdf"
                        End If
                        If bTIF Then
                            pt = PreviewType.Grafik
                            DateiEndung = ".tif"
                        End If
                        If bPNG Then
                            pt = PreviewType.EinzeldateiPDF
                            DateiEndung = ".pdf"
                        End If


                        If bPNG Then
                            ' The PNG base name sits in the RA temp path with the "$ea" prefix
                            ' plus the RecordID, e.g. RecordID 42 gives "<temp>$ea42.pdf"; the
                            ' extension is stripped later when the page file names are built.
                            Dim base As String = RARuntime.Instance.RATempPath & "$ea" & RecordID & DateiEndung
                            sPreviewDestLocal = generatePNGPictureSeries(ft, samePdf.File, base)

                        Else
                            ' Non-PNG conversions write to a fresh temp file carrying the target
                            ' extension.
                            sPreviewDestLocal = createPDF(samePdf.File, Tools.GetTempFile(DateiEndung, "$ea"), RunConvertInTheCallerProcessIfPossible, pt)
                        End If

                        'Hier erstellen wir uns die Dateinamen für Vorschau und Dokumentendruck
                        'innerhalb der Address-WS

                        Dim bUseDDFilename = False
                        ' The new preview is registered only when no print file exists yet or the
                        ' existing one has the same extension, e.g. existing "a.pdf" with new
                        ' "b.pdf" is registered, while existing "a.tif" with new "b.pdf" is not.
                        If IsNotEmpty(DateinameDruck) Then
                            If RAFileHelper.GetFileExtensionLCase(DateinameDruck) = RAFileHelper.GetFileExtensionLCase(sPreviewDestLocal) Then
                                bUseDDFilename = True
                            End If
                        Else
                            bUseDDFilename = True
                        End If

                        If bUseDDFilename Then
                            ' Handlers of PreviewFileGenerated can stop the registration by
                            ' setting Cancel on the shared args object.
                            Dim args As New DMSDocumentChangedEventArgs(Me)
                            RaiseEvent PreviewFileGenerated(Me, args)
                            If args.Cancel = False Then
                                ' A PNG series and the PDF_NoUseOfExternalProgrammsIfPossible
                                ' variant are never written as the print file, even when no
                                ' handler cancels.
                                If Not bPNG AndAlso lWas <> FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible Then
                                    SetNewPreviewForDD(sPreviewDestLocal)
                                End If
                            End If


                        End If

                    Else
                        'nur wenn sonst kein Vorschaubild erstellt werden kann, dann soll z.B. die pdf-Datei als Vorschaudocument
                        ' eingetragen werden
                        ' Schauen, ob die Original-Datei nicht schon ein gültiges "Format" hat
                        If (bPDF AndAlso RAFileHelper.GetFileExtensionLCase(sOriginalFile) <> ".pdf") Then
                            ' Without a conversion, the original is renamed to the requested
                            ' extension; for TIF the StartsWith check also accepts ".tiff".
                            System.IO.File.Move(samePdf.File, System.IO.Path.ChangeExtension(sOriginalFile, ".pdf"))
                        Else
                            If (bTIF AndAlso Not RAFileHelper.GetFileExtensionLCase(sOriginalFile).StartsWith(".tif")) Then
                                'in .sff gescannte dokumente werden zerschossen
                                System.IO.File.Move(samePdf.File, System.IO.Path.ChangeExtension(sOriginalFile, ".tif"))
                            End If
                        End If
                        ' The returned value is the path exactly as it was passed in.
                        sPreviewDestLocal = sOriginalFile
                    End If

                End Using

                Return sPreviewDestLocal

            Catch ex As Exception
                ' Errors are reported through Tools.ErrorMessage and the caller only sees an empty
                ' string.
                Tools.ErrorMessage(ex, True)
                Return String.Empty
            Finally
                Trace(oTrace, XPtraceSysDebug.ROUTINENENDE, "GetPreviewFile")
            End Try


        End Function

        ''' <summary>
        ''' Chooses a print document by the file kind of the detected type and returns the path of
        ''' the first PNG page, or an empty string; there is no Catch here, so exceptions go up to
        ''' GetPreviewFile.
        ''' </summary>
        Private Function generatePNGPictureSeries(ft As FileType, sSourceFile As String, sDestinationFile As String) As String
            Trace(oTrace, XPtraceSysDebug.Routinen, "generatePictureSeries")
            Try
                Dim res As String = ""

                Dim fk As FileKind = Tools.getFileKind(RAFileHelper.GetFileExtension(ft))

                If (fk = FileKind.Grafik) Then
                    Select Case ft
                        ' PDFs of the graphic kind are printed from the file name; every other
                        ' image is loaded with Image.FromFile, and both Using blocks keep the
                        ' image and the print document alive only for the rendering.
                        Case FileType.pdf

                            Using pdfPrintDoc As New galvolin.common.[out].Printing.PrintDocument.PDFPrintDocument

                                pdfPrintDoc.FileName = sSourceFile
                                ' The extension of the destination is stripped so that the page
                                ' file names are built from the bare base name.
                                res = generatePNGPictureSeries_PrintPages(pdfPrintDoc, pdfPrintDoc.CountPages, galvolin.common.ramain.RARuntime.Instance.RAStripExtension(sDestinationFile))

                            End Using

                        Case Else

                            Using imgPrintDoc As New galvolin.common.[out].Printing.PrintDocument.ImagePrintDocument
                                Using img As System.Drawing.Image = System.Drawing.Image.FromFile(sSourceFile)

                                    imgPrintDoc.Image = img
                                    res = generatePNGPictureSeries_PrintPages(imgPrintDoc, imgPrintDoc.CountPages, galvolin.common.ramain.RARuntime.Instance.RAStripExtension(sDestinationFile))

                                End Using
                            End Using
                    End Select
                ElseIf (fk = FileKind.Text) Then
                    Using textPrintDoc As New galvolin.common.[out].Printing.PrintDocument.TextPrintDocument
                        textPrintDoc.FileName = sSourceFile
                        res = generatePNGPictureSeries_PrintPages(textPrintDoc, textPrintDoc.CountPages, galvolin.common.ramain.RARuntime.Instance.RAStripExtension(sDestinationFile))
                    End Using
                Else
                    'no image
                    Dim pdfFile = createPDF(sSourceFile, sDestinationFile, False, PreviewType.EinzeldateiPDF)

                    ' Types that are neither graphic nor text are first converted into an
                    ' intermediate PDF at sDestinationFile and then rendered like a PDF.
                    If Not String.IsNullOrEmpty(pdfFile) Then
                        Using pdfPrintDoc As New galvolin.common.[out].Printing.PrintDocument.PDFPrintDocument

                            pdfPrintDoc.FileName = pdfFile
                            res = generatePNGPictureSeries_PrintPages(pdfPrintDoc, pdfPrintDoc.CountPages, galvolin.common.ramain.RARuntime.Instance.RAStripExtension(sDestinationFile))

                        End Using

                        ' The intermediate PDF is removed once its pages have been saved as PNGs.
                        Tools.KillFileSilentlyEvenOnProcessEnd(pdfFile)

                    End If

                End If

                Return res
            Finally
                Trace(oTrace, XPtraceSysDebug.ROUTINENENDE, "generatePictureSeries")
            End Try

        End Function

        ''' <summary>
        ''' Prints one page per pass with a bitmap-only metafile controller and saves each page as
        ''' "&lt;base&gt;.#&lt;n&gt;-&lt;total&gt;.png"; e.g. base "$ea42" with 3 pages gives
        ''' "$ea42.#1-3.png" to "$ea42.#3-3.png" and returns the first; the result is Nothing when
        ''' there are no pages or no page was captured.
        ''' </summary>
        Private Function generatePNGPictureSeries_PrintPages(printDoc As System.Drawing.Printing.PrintDocument, countPages As Integer, destBaseFilename As String) As String

            Dim pngFile As String = Nothing

            Using printCtrl = New galvolin.common.[out].Printing.PrintController.MetafileCollectionPrintController
                printCtrl.OutputOption = galvolin.common.[out].Printing.PrintController.MetafileCollectionPrintController.MetafileOutputOption.OnlyBitmapImages
                printDoc.PrintController = printCtrl

                For currentPage = 0 To countPages - 1
                    ' FromPage and ToPage are set to the same loop index so each Print call
                    ' produces a single page; the loop counts from 0 while the file names count
                    ' from 1.
                    printDoc.PrinterSettings.FromPage = currentPage
                    printDoc.PrinterSettings.ToPage = currentPage
                    printDoc.Print()

                    ' save the image/page
                    If Not printCtrl.PagesMetafilesCollection Is Nothing AndAlso printCtrl.PagesMetafilesCollection.Count > 0 Then
                        'currently only one page per cycle is printed...
                        Dim pageFile As String = String.Format("{0}.#{1}-{2}.png", destBaseFilename, currentPage + 1, countPages)
                        ' Only element 0 is saved; disposing and clearing the collection
                        ' afterwards lets the next pass find its page at index 0 again and stops
                        ' metafiles from piling up.
                        printCtrl.PagesMetafilesCollection(0).Save(pageFile, System.Drawing.Imaging.ImageFormat.Png)
                        printCtrl.PagesMetafilesCollection(0).Dispose()
                        printCtrl.PagesMetafilesCollection.Clear()

                        ' The first saved page becomes the return value.
                        If String.IsNullOrEmpty(pngFile) Then pngFile = pageFile
                    End If

                Next

            End Using

            Return pngFile
        End Function

        ''' <summary>
        ''' For beA incoming sources, repairs a saved record whose main file is missing and which
        ''' has no print file: if the same base name with ".pdf" exists, e.g. "abc.msg" missing but
        ''' "abc.pdf" present, Dateiname is switched and saved; exceptions are only logged.
        ''' </summary>
        Private Sub OnTheFlyFileRefCorrection()
            Dim oldDateiname As String
            Try
                If Quelle = EnumQuelle.Eingang_beA OrElse Quelle = EnumQuelle.Eingang_beA_KSW Then
                    If RecordID > 0 AndAlso String.IsNullOrEmpty(DateinameDruck) AndAlso Not String.IsNullOrEmpty(Dateiname) AndAlso Not DataSource.FileExists(Dateiname) Then
                        _tracer.logInfo("{0}: Datei {1} existiert nicht --> versuche zu korrigieren...", RecordID, Dateiname)
                        Dim pdfFile As String
                        pdfFile = RARuntime.Instance.RAStripExtension(Dateiname)
                        If DataSource.FileExists(pdfFile & ".pdf") Then
                            oldDateiname = Dateiname
                            Dateiname = pdfFile & ".pdf"
                            ' Records whether the lock was already held so that only a lock taken
                            ' here is released in the Finally block.
                            Dim bSelfLocked As Boolean = Me.isSelfLocked
                            If bSelfLocked OrElse Me.Lock(-1) Then
                                Try
                                    Me.Save()
                                    _tracer.logInfo("{0}: Datei zu {1} korrigiert.", RecordID, Dateiname)
                                Finally
                                    If Not bSelfLocked Then Me.Unlock()
                                End Try
                            Else
                                ' Without the lock the in-memory name is restored, so the object
                                ' stays equal to the unchanged database row.
                                Dateiname = oldDateiname
                                _tracer.logErr("{0} kann nicht gelockt werden! DB Aktualisierung ist nicht erfolgt.")
                            End If
                        Else
                            ' alles vorbei, das kann nicht direkt korrigiert werden - lass es suchen....
                            _tracer.logInfo("{0}: Datei {1} Korrektur nicht möglich!", RecordID, Dateiname)
                        End If
                    End If
                End If
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
        End Sub

#Region "Methoden  für PDF generation on the fly"

        ''' <summary>
        ''' Decides by extension only, without opening the file; the check is case-insensitive
        ''' through ToLower, and null or empty input gives False.
        ''' </summary>
        Friend Function ggfIsPDF(ByVal sFile As String) As Boolean
            Dim bIsPDF As Boolean = False
            ' Die Datei sFile wird von uns als PDF angenommen!
            If String.IsNullOrEmpty(sFile) Then Return False
            bIsPDF = System.IO.Path.GetExtension(sFile).ToLower = ".pdf"
            Trace(oTrace, "ggfIsPDF", sFile & bIsPDF.ToString)
            Return bIsPDF
        End Function

        ''' <summary>
        ''' Checks the print file, or the main file when there is no print file; any exception is
        ''' traced and gives False.
        ''' </summary>
        Public Function hasPDFFile() As Boolean
            Try
                Dim preview = DateinameDruck
                If String.IsNullOrEmpty(preview) Then preview = Dateiname
                Return ggfIsPDF(GetFilePath(preview, False))
            Catch ex As Exception
                Trace(oTrace, "hasPDFFile", ex.Message)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' With no print file, the main file is checked and a PDF main file counts as up to date;
        ''' with a PDF print file, the result is whether the main file is older than the print file
        ''' as judged by IsFirstFileOlderThanSecond.
        ''' </summary>
        Public Function isPDFUptodate() As Boolean
            Try
                Dim PDFExists As Boolean = False
                Dim sPreviewFile = DateinameDruck

                If String.IsNullOrEmpty(sPreviewFile) Then
                    PDFExists = True
                    sPreviewFile = Dateiname
                End If

                Dim preview = GetFilePath(sPreviewFile, True)

                ' A file that is not a PDF is never up to date.
                If ggfIsPDF(preview) Then
                    If PDFExists = False Then
                        Return DataSource.IsFirstFileOlderThanSecond(Dateiname, DateinameDruck)
                    Else
                        Return True
                    End If
                End If

                Return False
            Catch ex As Exception
                Trace(oTrace, "isPDFUptodate", ex.Message)
                ' Exceptions are passed to the data source's internal-exception event and the
                ' result is False.
                DataSource.FireOnInternalException(New ExceptionEventArgs(ex))
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Returns the stored print file name after creating a PDF, the existing path when a
        ''' current PDF is already there, or an empty string when nothing could be produced.
        ''' </summary>
        Public Function CreatePDFIfNecessary() As String
            Dim bDoit As Boolean = True
            Dim newFile As String = String.Empty
            Dim sFilePath As String = String.Empty
            Dim ft As FileType
            Dim llTempFiles As New LinkedList(Of String)

            ' Records marked as deleted are never converted.
            If Deleted Then
                _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", RecordID)
                Return String.Empty
            End If

            _tracer.funcIn("RecID: {0}, Bemerkung: {1}", RecordID, Bemerkung)
            Try
                ' Extensions matching a non-indexable pattern (prefix match, ignoring case) return
                ' at once with an empty string, without conversion and without the later
                ' deleteOriginalIfNecessary call.
                If StringExtensions.Contains(System.IO.Path.GetExtension(Dateiname), FulltextQueue._NonIndexableFileExtensionPatterns, StringExtensions.SearchCriterion.StartsWith, StringComparison.InvariantCultureIgnoreCase) Then
                    _tracer.logInfo("NonIndexable: {0}", Dateiname)
                    Return newFile
                End If
                sFilePath = DateinameDruck
                If String.IsNullOrEmpty(sFilePath) Then sFilePath = Dateiname
                ' The type is decided here only from the extension of the print file, or of the
                ' main file.
                If ggfIsPDF(GetFilePath(sFilePath, True)) Then
                    ft = FileType.pdf
                Else
                    ft = FileType.none
                End If
                If ft = FileType.pdf Then
                    ' An up-to-date PDF is reused and its stored name is returned.
                    If isPDFUptodate() Then
                        newFile = sFilePath
                        bDoit = False
                    Else
                        _tracer.logInfo("{0}: x1 PDF bereits vorhanden...aber nicht mehr uptodate...", sFilePath)
                        bDoit = True
                    End If
                Else
                    bDoit = True
                End If
                If bDoit Then
                    _tracer.logInfo("{0}: PDF wird erstellt...", sFilePath)
                    ' The system lock covers the copy, the conversion and the registration as one
                    ' step.
                    Using New MySysLock(DataSource)
                        Dim sTempFilePath As String
                        ' The conversion always starts from the main file, even when a stale PDF
                        ' print file exists.
                        sFilePath = GetFilePath(Dateiname, True)
                        ' The archived file is copied to a temp file with the same extension, and
                        ' that temp file is queued for deletion in the Finally block.
                        sTempFilePath = m_DataSource.CopyFileFromArchiv(sFilePath, Tools.GetTempFile(RAFileHelper.GetFileExtensionLCase(sFilePath), "$ea"))

                        newFile = String.Empty
                        If Not String.IsNullOrEmpty(sTempFilePath) AndAlso System.IO.File.Exists(sTempFilePath) Then
                            Try
                                llTempFiles.AddLast(sTempFilePath)
                                ' Decryption comes before type detection, because the type is read
                                ' from the file content.
                                Decrypt(sTempFilePath)
                                ft = RAFileHelper.GetFileType(sTempFilePath, "")
                                Dim sTempDPF As String = Tools.GetTempFile(".pdf", "$ea")
                                ' A type supported for single-file PDF is converted; a secured
                                ' Office type gets a substitute PDF with the original attached;
                                ' anything else leaves newFile empty and is logged below.
                                If galvolin.common.out.FileConversion.ConversionSupported(ft, PreviewType.EinzeldateiPDF) Then
                                    newFile = createPDF(sTempFilePath, sTempDPF, RunConvertInTheCallerProcessIfPossible, PreviewType.EinzeldateiPDF)
                                ElseIf galvolin.common.ramain.RAFileHelper.IsSecuredOfficeFileType(ft) Then
                                    'workaround: verschlüsselte Office-Dateien sind nicht in PDF umwandelbar, daher wird ein Ersatz-PDF mit der Originaldatei als Anhang erstellt
                                    newFile = createErsatzPDFAndAttach(sTempFilePath, "Ein verschlüsseltes Office-Dokument kann nicht ins PDF-Format konvertiert werden.", sTempDPF)
                                Else
                                    newFile = String.Empty
                                End If
                            Catch ex As Exception
                                ' Conversion errors on ".msg" temp copies are not shown; newFile
                                ' stays empty and the failure is only logged.
                                If System.IO.Path.GetExtension(sTempFilePath).ToLower <> ".msg" Then
                                    Tools.ErrorMessage(ex, True)
                                End If
                            End Try
                        End If

                        If Not String.IsNullOrEmpty(newFile) Then
                            ' After registration and notification the temp PDF joins the deletion
                            ' list, and the return value switches to the stored print file name.
                            Me.SetNewPreviewForDD(newFile)
                            SendNotificationPreviewUpdated()
                            llTempFiles.AddLast(newFile)
                            newFile = DateinameDruck
                            _tracer.logInfo("{0}: PDF wurde erstellt und gespeichert.", newFile)
                        Else
                            _tracer.logErr("{0}: PDF konnte nicht erstellt werden!", sTempFilePath)
                        End If

                    End Using
                Else
                    _tracer.logInfo("{0}: PDF bereits vorhanden und aktuell.", sFilePath)
                End If

                ' Runs whether or not a new PDF was made, so an existing or fresh PDF can be
                ' promoted to the main file here.
                deleteOriginalIfNecessary(False)
                Return newFile
            Catch ex As Exception
                ' On an exception the function falls through and returns whatever newFile held at
                ' that point.
                Tools.ErrorMessage(ex, True)
            Finally
                ' Every temp file is deleted; a failure on one file is reported and does not stop
                ' the others.
                For Each sFile In llTempFiles
                    Try
                        Tools.KillFileSilentlyEvenOnProcessEnd(sFile)
                    Catch ex As Exception
                        DataSource.FireOnInternalException(New ExceptionEventArgs(ex))
                    End Try
                Next
                _tracer.funcOut("RecID: {0}, PDF: {1}", RecordID, newFile)
            End Try

            Return newFile
        End Function

        ''' <summary>
        ''' Builds a substitute PDF with the info text, attaches the original as a hidden,
        ''' non-printable attachment with the ID "EAKTE_ID_&lt;RecordID&gt;" (e.g. "EAKTE_ID_42"),
        ''' and saves it to sDestFileName; the result is empty if the library or its attachment
        ''' interface is unavailable or the saved file does not exist.
        ''' </summary>
        Private Function createErsatzPDFAndAttach(sOrgFile As String, sInfo As String, sDestFileName As String) As String
            Dim sTemp As String
            Dim sResult As String
            sTemp = Tools.GetTempFile(".pdf", "$ea")
            sTemp = ExternCalls.createErsatzPDF(Me, sInfo, sTemp)
            Using pdf As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance
                If pdf IsNot Nothing Then
                    Dim attach As IPDFAttachments = TryCast(pdf, IPDFAttachments)
                    If attach IsNot Nothing Then
                        sResult = sDestFileName
                        pdf.Open(sTemp)
                        Try
                            Dim att As IFileAttachment = attach.CreateAttachment()
                            att.UniqueID = String.Format("EAKTE_ID_{0}", RecordID)
                            att.FileName = sOrgFile
                            att.IsHidden = True
                            att.IsPrintable = False
                            attach.AddFileAttachment(att)
                            pdf.Save(sResult)
                            ' The intermediate substitute PDF is only deleted when saving
                            ' succeeded.
                            MyFile.KillFile(sTemp, False)
                        Catch ex As Exception
                            Tools.ErrorMessage(ex)
                            DataSource.FireOnInternalException(New ExceptionEventArgs(ex))
                        Finally
                            pdf.Close()
                        End Try
                        If System.IO.File.Exists(sResult) Then
                            Return sResult
                        End If
                    End If
                End If
            End Using
            Return String.Empty
        End Function

        ''' <summary>
        ''' löscht die Originaldatei, wenn im DocWindow bereits eine .pdf Vorschau eingetragen worden ist
        ''' </summary>
        ''' <param name="bForce"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function deleteOriginalIfNecessary(Optional bForce As Boolean = False) As Boolean
            ' Returns True only when the PDF print file actually became the main file; deleted
            ' records return False before any lock is taken.
            Dim bResult As Boolean
            If Deleted Then
                _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", RecordID)
                Return False
            End If

            _tracer.funcIn("RecID: {0}", RecordID)
            Using New MySysLock(DataSource)
                bResult = False
                Try
                    ' Each guard returns False: the main file must be in the archive, must not
                    ' already be a PDF, a PDF must exist, and signed documents are never changed.
                    If Not IstImArchiv(Dateiname) Then Return False
                    If Dateiname.ToLower.EndsWith(".pdf") Then Return False
                    If hasPDFFile() = False Then Return False
                    If Signiert Then Return False

                    ' bForce skips the settings; otherwise e-mails (".msg", ".emessage") follow
                    ' DMSSettings.SaveFormatForEMails and all other files follow SaveFormatEAkte,
                    ' and only PdfOnly leads to deletion.
                    Dim bDeleteOriginal As Boolean = bForce
                    If bDeleteOriginal = False Then
                        If Dateiname.ToLower.EndsWith(".msg") OrElse Dateiname.ToLower.EndsWith(".emessage") Then
                            bDeleteOriginal = (DMSSettings.SaveFormatForEMails = EAkteDocumentType.PdfOnly)
                        Else
                            bDeleteOriginal = (SaveFormatEAkte = EAkteDocumentType.PdfOnly)
                        End If
                    End If
                    _tracer.logInfo("bDeleteOriginal={0}", bDeleteOriginal)

                    ' The print file must also differ from the main file, end in ".pdf" and exist
                    ' in the data source before the swap is made.
                    If bDeleteOriginal AndAlso String.Equals(DateinameDruck, Dateiname, StringComparison.CurrentCultureIgnoreCase) = False AndAlso DateinameDruck.ToLower.EndsWith(".pdf") AndAlso m_DataSource.FileExists(DateinameDruck) Then
                        Dim org As String, alt As String
                        org = CStr(Dateiname.Clone())
                        alt = CStr(DateinameDruck.Clone())
                        ' A temp copy of the PDF is checked for a searchable tag and then deleted.
                        Dim TempFile As String = m_DataSource.CopyFileFromArchiv(alt, Tools.GetTempFile(RAFileHelper.GetFileExtensionLCase(alt), "$ea"))
                        If galvolin.common.out.FileConversion.IsPDFTaggedAsSearchable(TempFile) Then OriginFileNeedOCR = False
                        galvolin.common.[out].General.FileSystem.KillFile(TempFile, False)
                        If (1 = 1) Then
                            ' The PDF becomes the main file and the print file is cleared; DD or
                            ' text sources get the archive-PDF source value, the OCR flags are
                            ' copied from the preview, and the record is updated.
                            Dateiname = alt
                            DateinameDruck = String.Empty
                            If IsQuelleDDOrText Then
                                Me.Quelle = _GetNewQuelleForArchive_PDF()
                            End If
                            OCRMainFileSearchable = OCRPreviewFileSearchable
                            OriginFileNeedOCR = Not OCRMainFileSearchable
                            updateDocumentAfterPreviewOP(Me, False)
                            ' org and alt were copied before the swap, so the other records are
                            ' matched by the old main file name and repointed to the PDF.
                            SetPDFAsMainForAllRecordsSharingMainFile(org, alt)
                            bResult = True
                        End If
                    End If

                Catch ex As Exception
                    Tools.ErrorMessage(ex, True)
                    DataSource.FireOnInternalException(New ExceptionEventArgs(ex))
                Finally
                    _tracer.funcOut("RecordID={0} Result={1}", RecordID, bResult)
                End Try
            End Using

            Return bResult
        End Function

        ''' <summary>
        ''' FilesInDB maps lowercase file names to field snapshots and is seeded with the original,
        ''' so the original is always among the files deleted at the end; every other non-deleted
        ''' record that uses the original is repointed to the new PDF and updated.
        ''' </summary>
        Private Sub SetPDFAsMainForAllRecordsSharingMainFile(originalFile As String, newFile As String)
            Dim FilesInDB As New Dictionary(Of String, DMSDocumentFields)
            FilesInDB.Add(originalFile.ToLower, New DMSDocumentFields(Me))

            Using my As New DMSDocumentList(m_DataSource)
                If my.QueryDocuments(originalFile) > 0 Then
                    For Each di As DMSDocumentFields In my
                        If di.Deleted Then
                            _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", di.RecordID)
                            Continue For
                        End If
                        If di.RecordID <> RecordID Then
                            Dim OldPreviewFile As String = Nothing
                            Using aDD As New DMSDocument(di)
                                ' The ContainsKey check keeps a preview file shared by several
                                ' records from being added twice, which would make Add throw.
                                If Not String.IsNullOrEmpty(aDD.DateinameDruck) AndAlso Not FilesInDB.ContainsKey(aDD.DateinameDruck.ToLower()) Then
                                    OldPreviewFile = aDD.DateinameDruck.ToLower()
                                End If
                                aDD.Dateiname = newFile
                                aDD.DateinameDruck = String.Empty
                                If aDD.IsQuelleDDOrText Then
                                    aDD.Quelle = aDD._GetNewQuelleForArchive_PDF
                                End If
                                aDD.OriginFileNeedOCR = OriginFileNeedOCR
                                updateDocumentAfterPreviewOP(aDD, False)
                                ' A record's old preview is not queued when it resolves to the
                                ' same path as the new main file, so the promoted PDF is never
                                ' deleted.
                                If Not String.IsNullOrEmpty(OldPreviewFile) AndAlso Not String.Equals(GetFilePath(OldPreviewFile, True), GetFilePath(aDD.Dateiname, True), StringComparison.InvariantCultureIgnoreCase) Then
                                    FilesInDB.Add(OldPreviewFile, New DMSDocumentFields(aDD))
                                End If
                            End Using
                        End If
                    Next
                End If

                ' Deletion runs only after every record has been updated, and only for names that
                ' still exist on disk.
                For Each Preview In FilesInDB
                    Dim File As String = String.Empty
                    If Not String.IsNullOrEmpty(Preview.Key) Then
                        File = GetFilePath(Preview.Key, True)
                        If System.IO.File.Exists(File) Then
                            _tracer.logInfo("Delete File={0}", Preview.Key)
                            m_DataSource.DeleteFile(File)
                        End If
                    End If
                Next
            End Using
        End Sub

#End Region

    End Class
#End Region
End Namespace
