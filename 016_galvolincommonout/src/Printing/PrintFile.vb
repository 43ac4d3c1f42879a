' Prints PDF files by handing every call to one of two nested IPrintFile implementations, chosen
' once in the constructor from a runtime configuration value. The outer class forwards all
' properties, Print and Dispose to that instance and re-raises its four print events. The XPS path
' trims the PDF to the requested page range, converts it to XPS and submits it to a
' System.Printing queue on a dedicated STA thread, rethrowing any failure once that thread ends.
' The renderer path converts the input to PDF when FileName is set and prints through a
' PDFPrintDocument. A shared helper instead passes a batch of files to an external executable
' through an XML job file.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Printing
Imports System.Text
Imports pdftron.PDF.Convert
Imports galvolin.common.Contracts
Imports galvolin.common.Contracts.Exceptions
Imports galvolin.common.Ext.PDFXod
Imports galvolin.common.out.Logging
Imports galvolin.common.Out.General
Imports galvolin.common.ramain
Imports galvolin.common.out.Printing.PrintDocument

Namespace Printing

    ''' <summary>
    ''' Wrapper Class for Printing PDFs
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PrintFile
        Implements IPrintFile

        ''' <summary>
        ''' Inner implementation that receives all delegated calls; it is set once in the
        ''' constructor and cleared by Dispose, after which any member access dereferences Nothing.
        ''' </summary>
        Private _PrintFile As IPrintFile


        Public Sub New()
            ' Picks the XPS export path when the runtime value at index 283 contains the marker
            ' text, otherwise the renderer path; the choice holds for the instance's whole
            ' lifetime.
            If ramain.RARuntime.Instance.RADat(283).Contains("#36941") Then
                _PrintFile = New PrintFileUsingXPSExport
            Else
                _PrintFile = New PrintFileUsingRenderer
            End If
            ' Subscribes to the inner events so they are re-raised from this object; Dispose
            ' removes these same four handlers before disposing the inner instance.
            AddHandler _PrintFile.BeginPrint, AddressOf _PrintFile_BeginPrint
            AddHandler _PrintFile.EndPrint, AddressOf _PrintFile_EndPrint
            AddHandler _PrintFile.PrintPage, AddressOf _PrintFile_PrintPage
            AddHandler _PrintFile.QueryPageSettings, AddressOf _PrintFile_QueryPageSettings
        End Sub

        ''' <summary>
        ''' With the renderer path the getter returns 0 and the setter throws NotSupportedException,
        ''' while the XPS path accepts only 0 or 1.
        ''' </summary>
        Public Property PageCountingBase As Integer Implements IPrintFile.PageCountingBase
            Get
                Return _PrintFile.PageCountingBase
            End Get
            Set(value As Integer)
                _PrintFile.PageCountingBase = value
            End Set
        End Property

        Public Property FileName As String Implements IPrintFile.FileName
            Get
                Return _PrintFile.FileName
            End Get
            Set(value As String)
                _PrintFile.FileName = value
            End Set
        End Property

        Public Property PagesPerPage As PagesPerPage Implements IPrintFile.PagesPerPage
            Get
                Return _PrintFile.PagesPerPage
            End Get
            Set(value As PagesPerPage)
                _PrintFile.PagesPerPage = value
            End Set
        End Property

        Public Property PaperSize As PaperSize Implements IPrintFile.PaperSize
            Get
                Return _PrintFile.PaperSize
            End Get
            Set(value As PaperSize)
                _PrintFile.PaperSize = value
            End Set
        End Property

        Public Property PaperSource As PaperSource Implements IPrintFile.PaperSource
            Get
                Return _PrintFile.PaperSource
            End Get
            Set(value As PaperSource)
                _PrintFile.PaperSource = value
            End Set
        End Property

        Public Property PrinterSettings As PrinterSettings Implements IPrintFile.PrinterSettings
            Get
                Return _PrintFile.PrinterSettings
            End Get
            Set(value As PrinterSettings)
                _PrintFile.PrinterSettings = value
            End Set
        End Property


        ' ====================================================================================================
        '
        '           Events
        '
        ' ====================================================================================================


        Public Event BeginPrint As PrintEventHandler Implements IPrintFile.BeginPrint
        Public Event EndPrint As PrintEventHandler Implements IPrintFile.EndPrint
        Public Event PrintPage As PrintPageEventHandler Implements IPrintFile.PrintPage
        Public Event QueryPageSettings As QueryPageSettingsEventHandler Implements IPrintFile.QueryPageSettings


        ''' <summary>
        ''' Blocks until the inner implementation finishes; on the XPS path a failure surfaces here
        ''' as RAOutputException.
        ''' </summary>
        Public Sub Print() Implements IPrintFile.Print
            _PrintFile.Print()
        End Sub

        ''' <summary>
        ''' The original sender and args pass through unchanged, so subscribers see the inner print
        ''' document, or for PrintPage the renderer wrapper, as sender.
        ''' </summary>
        Private Sub _PrintFile_EndPrint(sender As Object, e As PrintEventArgs)
            RaiseEvent EndPrint(sender, e)
        End Sub

        Private Sub _PrintFile_BeginPrint(sender As Object, e As PrintEventArgs)
            RaiseEvent BeginPrint(sender, e)
        End Sub

        Private Sub _PrintFile_PrintPage(sender As Object, e As PrintPageEventArgs)
            RaiseEvent PrintPage(sender, e)
        End Sub


        Private Sub _PrintFile_QueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs)
            RaiseEvent QueryPageSettings(sender, e)
        End Sub


        Public Sub Dispose() Implements IPrintFile.Dispose
            ' The guard makes a second Dispose call do nothing.
            If _PrintFile IsNot Nothing Then
                RemoveHandler _PrintFile.BeginPrint, AddressOf _PrintFile_BeginPrint
                RemoveHandler _PrintFile.EndPrint, AddressOf _PrintFile_EndPrint
                RemoveHandler _PrintFile.PrintPage, AddressOf _PrintFile_PrintPage
                RemoveHandler _PrintFile.QueryPageSettings, AddressOf _PrintFile_QueryPageSettings

                _PrintFile.Dispose()
                _PrintFile = Nothing
            End If
        End Sub

        Public Shared Sub PrintFilesAsync(files As String(), printerName As String, paperSource As String)
            PrintFilesAsync(files, printerName, paperSource, Duplex.Default)
        End Sub

        Public Shared Sub PrintFilesAsync(files As String(), printerName As String, paperSource As String, duplex As Duplex)
            ' Path of the external program that processes the job, looked up in the configured
            ' program directory with ".exe" appended.
            Dim tmpExe = IO.Path.Combine(ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, "7.central.generic.output") & ".exe"

            ' Each file becomes one item element carrying the same printer, paper source and
            ' duplex value; text values pass through Helper.ToHtml before they are inserted.
            Dim jobData = New StringBuilder("<?xml version=""1.0"" encoding=""utf-8""?><file type=""printfiles""><items>")

            For Each file As String In files
                ' Duplex is written as its integer enum value, so Duplex.Vertical becomes 2.
                jobData.Append(String.Format("<item><file>{0}</file><printer>{1}</printer><papersource>{2}</papersource><duplex>{3}</duplex></item>", Helper.ToHtml(file), Helper.ToHtml(printerName.RANoNothing), Helper.ToHtml(paperSource.RANoNothing), CType(duplex, Integer)))
            Next
            jobData.Append("</items></file>")

            ' The job XML goes to a fresh temp file, and only its path reaches the command line as
            ' /p:"path"; the file is not deleted here, so the launched program can still read it.
            Dim tempFile = System.IO.Path.GetTempFileName()
            System.IO.File.WriteAllText(tempFile, jobData.ToString)

            FileSystem.StartExecutableInSpoonEnvironment(tmpExe, String.Format("/p:""{0}""", tempFile))
        End Sub


        ''' <summary>
        ''' Implementation that converts the PDF to XPS and submits it through System.Printing; its
        ''' state lives in fields so the shared worker method can read it from the instance passed
        ''' as thread state.
        ''' </summary>
        Private Class PrintFileUsingXPSExport
            Implements IPrintFile

            Private disposedValue As Boolean
            Private _PageCountingBase As Integer = 0
            Private _PrinterSettings As PrinterSettings
            Private _FileName As String
            Private _PagesPerPage As PagesPerPage
            ''' <summary>
            ''' Carries a failure from the worker thread back to Print, which rethrows it after
            ''' Join.
            ''' </summary>
            Private _Exception As Exception

            ''' <summary>
            ''' Shared by all instances, including the shared worker method.
            ''' </summary>
            Private Shared ReadOnly _Tracer As New Tracer("PrintFile", XPTraceAssemblyDebug.PrintFile)

            Public Property PageCountingBase As Integer Implements IPrintFile.PageCountingBase
                Get
                    Return _PageCountingBase
                End Get
                Set(value As Integer)
                    ' Only 0 and 1 are valid; any other value throws ArgumentOutOfRangeException
                    ' and keeps the previous base.
                    If value <> 0 AndAlso value <> 1 Then
                        Throw New ArgumentOutOfRangeException("PageCountingBase", value, "Erlaubte Werte sind 0 oder 1")
                    Else
                        _PageCountingBase = value
                    End If
                End Set
            End Property

            Public Property FileName As String Implements IPrintFile.FileName
                Get
                    Return _FileName
                End Get
                Set(value As String)
                    _FileName = value
                End Set
            End Property

            Public Property PagesPerPage As PagesPerPage Implements IPrintFile.PagesPerPage
                Get
                    Return _PagesPerPage
                End Get
                Set(value As PagesPerPage)
                    _PagesPerPage = value
                End Set
            End Property

            ''' <summary>
            ''' Reads and writes the default page settings of PrinterSettings, which creates a
            ''' settings object on demand; assigning PrinterSettings later replaces that object, so
            ''' set it before paper size or source.
            ''' </summary>
            Public Property PaperSize As PaperSize Implements IPrintFile.PaperSize
                Get
                    Return PrinterSettings.DefaultPageSettings.PaperSize
                End Get
                Set(value As PaperSize)
                    PrinterSettings.DefaultPageSettings.PaperSize = value
                End Set
            End Property

            Public Property PaperSource As PaperSource Implements IPrintFile.PaperSource
                Get
                    Return PrinterSettings.DefaultPageSettings.PaperSource
                End Get
                Set(value As PaperSource)
                    PrinterSettings.DefaultPageSettings.PaperSource = value
                End Set
            End Property

            Public Property PrinterSettings As PrinterSettings Implements IPrintFile.PrinterSettings
                Get
                    ' Created lazily so the paper properties and the worker always get a non-null
                    ' settings object, which starts out bound to the system default printer.
                    If _PrinterSettings Is Nothing Then
                        _PrinterSettings = New PrinterSettings
                    End If
                    Return _PrinterSettings
                End Get
                Set(value As PrinterSettings)
                    _PrinterSettings = value
                End Set
            End Property

            Private Property Exception As Exception
                Get
                    Return _Exception
                End Get
                Set(value As Exception)
                    _Exception = value
                End Set
            End Property

            <Obsolete>
            Public Event BeginPrint As PrintEventHandler Implements IPrintFile.BeginPrint
            <Obsolete>
            Public Event EndPrint As PrintEventHandler Implements IPrintFile.EndPrint
            <Obsolete>
            Public Event PrintPage As PrintPageEventHandler Implements IPrintFile.PrintPage
            <Obsolete>
            Public Event QueryPageSettings As QueryPageSettingsEventHandler Implements IPrintFile.QueryPageSettings

            Public Sub Print() Implements IPrintFile.Print

                _Tracer.funcIn()

                ' Cleared first so an error from an earlier run is not rethrown.
                Exception = Nothing

                ' The worker runs on its own foreground STA thread and Print waits for it with
                ' Join, so the call stays synchronous for the caller whatever the caller's own
                ' apartment.
                Dim t As New System.Threading.Thread(AddressOf PrintAsXps)
                t.IsBackground = False
                t.SetApartmentState(System.Threading.ApartmentState.STA)

                _Tracer.LogInfo("Starting STA Thread")
                ' The instance itself is the thread state; the shared worker reads file name,
                ' settings and page options from it and writes any exception back to it.
                t.Start(Me)

                _Tracer.LogInfo("Join STA Thread")
                t.Join()

                If Exception IsNot Nothing Then
                    Throw New RAOutputException("Fehler beim Drucken", Exception)
                End If

                _Tracer.funcOut()
            End Sub

            ''' <summary>
            ''' Druck als xps-Daten
            ''' </summary>
            ''' <remarks>Wird in separatem STA Thread ausgeführt</remarks>
            Private Shared Sub PrintAsXps(state As Object)

                ' Optionally copies the PDF with only the requested pages, converts that file to a
                ' temp XPS file, builds a print ticket for the target queue and adds the XPS as a
                ' job; Finally deletes the temp files whether or not these steps succeed.
                _Tracer.funcIn()

                Dim wrapper = DirectCast(state, PrintFileUsingXPSExport)

                Dim fileToConvert = wrapper.FileName
                Dim pdfFileToPrint = fileToConvert
                Dim deleteTmpPdf = False

                ' The temp XPS path is created before Try so Finally can always delete it.
                Dim tmpXPSFile = FileSystem.GetTempFile(".xps", "~PAX")

                Try
                    'Drucksettings
                    Dim printSettings As PrinterSettings = wrapper.PrinterSettings

                    '
                    '       *** Ein Problem mit pdftron.PDF.Convert.ToXps(...) ***
                    '
                    ' Seitenbereich: nur der oberste wird angedruckt, alle weiteren kommen im unteren Bereich ganz oben.

                    'Wenn nicht alle Seiten gedruckt werden sollen - Seiten entfernen
                    If printSettings.PrintRange <> PrintRange.AllPages Then

                        ' Only for a partial range: pages outside the range are removed and the
                        ' result is saved to a separate temp PDF, leaving the caller's file
                        ' unchanged; deleteTmpPdf marks that copy for deletion.
                        Using pdfDocument As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()

                            pdfDocument.Open(fileToConvert)

                            'Seiten entfernen
                            Dim pageCount As UInteger = pdfDocument.CountPages

                            ' neue Datei erstellen, damit die Seiten entfernt werden können
                            pdfFileToPrint = FileSystem.GetTempFile(".pdf", "PAX")
                            deleteTmpPdf = True

                            ' Range - von bis (ohne Base)
                            Dim fromPage = printSettings.FromPage + If(wrapper.PageCountingBase = 0, 1, 0)

                            ' Seitenliste - optimiert in PDFXchange wenn fortlaufend
                            Dim allPagesList As IEnumerable(Of Integer) = Enumerable.Range(1, pdfDocument.CountPages)
                            ' FromPage is shifted to one-based when PageCountingBase is 0, while
                            ' the count uses the raw difference. For example, base 0 with From 0
                            ' and To 2 keeps pages 1 to 3, and base 1 with From 2 and To 4 keeps
                            ' pages 2 to 4. In a 5-page file the first case removes pages 4 and 5.
                            Dim taregPagesList As IEnumerable(Of Integer) = Enumerable.Range(fromPage, printSettings.ToPage - printSettings.FromPage + 1)
                            Dim toRemovePagesList = allPagesList.Except(taregPagesList)

                            'Seiten entfernen
                            pdfDocument.RemovePages(toRemovePagesList)

                            ' Saved to the temp copy; the file at fileToConvert is only read.
                            pdfDocument.Save(pdfFileToPrint)

                        End Using
                    End If

                    ' The DPI comes from the horizontal printer resolution in the default page
                    ' settings, with 600 as the fallback.
                    Dim options As New XPSOutputOptions()
                    If printSettings IsNot Nothing Then
                        options.SetDPI(Convert.ToUInt32(printSettings.DefaultPageSettings.PrinterResolution.X))
                    Else
                        options.SetDPI(600)
                    End If

                    ' Converts the possibly trimmed PDF into the temp XPS file that the job
                    ' submits.
                    ToXps(pdfFileToPrint, tmpXPSFile, options)

                    'Druck
                    Using queue As PrintQueue = _GetPrintQueue(New LocalPrintServer(), printSettings.PrinterName)

                        ' The ticket starts from the queue's own capabilities, is adjusted from
                        ' the Windows Forms settings and pages per sheet, and is validated last so
                        ' those changes are included.
                        Dim printtickets As New PrintTicketModifier(queue)
                        printtickets.ConfigurePrintTicket(printSettings)
                        _SetPagesPerPage(wrapper.PagesPerPage, printtickets.PrintCapabilities, printtickets.PrintTicket)
                        printtickets.ValidatePrintTicketFor(printSettings)

                        ' The job is added with fastCopy False and named after the input file; the
                        ' Using only releases the returned job object.
                        Using job = queue.AddJob(IO.Path.GetFileName(fileToConvert), tmpXPSFile, False, printtickets.PrintTicket)
                        End Using
                    End Using
                Catch ex As Exception
                    ' The error is logged and stored on the instance instead of thrown, because
                    ' Print rethrows it after Join.
                    _Tracer.LogError(ex)
                    wrapper.Exception = ex
                Finally
                    FileSystem.KillFile(tmpXPSFile, False)

                    ' Of the PDFs, only the trimmed copy is deleted, never the caller's input
                    ' file.
                    If deleteTmpPdf Then
                        FileSystem.KillFile(pdfFileToPrint, False)
                    End If
                End Try
                _Tracer.funcOut()
            End Sub

            ''' <summary>
            ''' A null, empty or whitespace printer name selects the local default queue.
            ''' </summary>
            Private Shared Function _GetPrintQueue(printServer As LocalPrintServer, printerName As String) As PrintQueue
                If Not String.IsNullOrWhiteSpace(printerName) Then
                    Return printServer.GetPrintQueue(printerName)
                Else
                    Return LocalPrintServer.GetDefaultPrintQueue()
                End If
            End Function

            ''' <summary>
            ''' PagesPerSheet is set only when the printer reports that count as supported;
            ''' otherwise, and for any other enum value, the ticket keeps its current setting.
            ''' </summary>
            Private Shared Sub _SetPagesPerPage(ppp As PagesPerPage, caps As PrintCapabilities, pt As PrintTicket)
                Select Case ppp
                    Case PagesPerPage.PageCount1
                        'In die PrintTickets schreiben
                        If caps.PagesPerSheetCapability.Contains(1) Then
                            pt.PagesPerSheet = 1
                        End If
                    Case PagesPerPage.PageCount2
                        If caps.PagesPerSheetCapability.Contains(2) Then
                            pt.PagesPerSheet = 2
                        End If
                    Case PagesPerPage.PageCount4
                        If caps.PagesPerSheetCapability.Contains(4) Then
                            pt.PagesPerSheet = 4
                        End If
                End Select
            End Sub

            Public Sub Dispose() Implements IPrintFile.Dispose
                GC.SuppressFinalize(Me)
            End Sub

#Region "Printing asynchroneously"


            ''' <summary>
            ''' Druckt asynchron das PDF-Dokument
            ''' </summary>
            Public Async Function PrintAsync() As Task

                ' Runs the blocking Print on a thread-pool thread, which in turn starts the STA
                ' worker thread and waits for it.
                Await Task.Run(AddressOf Print)

            End Function

#End Region

        End Class

        ''' <summary>
        ''' Implementation that prints through a PDFPrintDocument and forwards that document's
        ''' events.
        ''' </summary>
        <Obsolete()> _
        Private Class PrintFileUsingRenderer
            Implements IPrintFile


            Private m_FileName As String
            Private m_PrinterSettings As PrinterSettings
            Private m_PaperSource As PaperSource
            Private m_PaperSize As PaperSize
            Private m_PagesPerPage As PagesPerPage = PagesPerPage.PageCount1

            Private _pdfPrintDoc As PDFPrintDocument = Nothing
            ''' <summary>
            ''' Created on first access in exporting render mode; the FileName setter normally
            ''' triggers this.
            ''' </summary>
            Private ReadOnly Property ThePrintEngine As PDFPrintDocument
                Get
                    If _pdfPrintDoc Is Nothing Then
                        If _pdfPrintDoc Is Nothing Then
                            _pdfPrintDoc = New PDFPrintDocument(PDFPrintDocument.EnumRenderTarget.eRenderTarget_Exporting)
                        End If
                    End If
                    Return _pdfPrintDoc
                End Get
            End Property


            Public Event PrintPage As PrintPageEventHandler Implements IPrintFile.PrintPage
            Public Event BeginPrint As PrintEventHandler Implements IPrintFile.BeginPrint
            Public Event EndPrint As PrintEventHandler Implements IPrintFile.EndPrint
            Public Event QueryPageSettings As QueryPageSettingsEventHandler Implements IPrintFile.QueryPageSettings

            Private Sub EventPrintPage(ByVal sender As Object, _
                ByVal e As Drawing.Printing.PrintPageEventArgs)
                ' PrintPage passes this wrapper as sender, unlike the other three forwarders,
                ' which keep the original sender.
                RaiseEvent PrintPage(Me, e)
            End Sub

            Private Sub EventEndPrint(ByVal sender As Object, _
                ByVal e As PrintEventArgs)
                RaiseEvent EndPrint(sender, e)
            End Sub

            Private Sub EventBeginPrint(ByVal sender As Object, _
                ByVal e As PrintEventArgs)
                RaiseEvent BeginPrint(sender, e)
            End Sub

            Private Sub EventQueryPageSettings(ByVal sender As Object, _
                ByVal e As QueryPageSettingsEventArgs)
                RaiseEvent QueryPageSettings(sender, e)
            End Sub

            ''' <summary>
            ''' Handlers stay attached only while Print runs, so repeated prints add no duplicate
            ''' subscriptions; StandardPrintController prints without a progress dialog.
            ''' </summary>
            Private Sub PrintPDFDocument(ByVal sInputFilename As String)
                With Me._pdfPrintDoc
                    .PrintController = New System.Drawing.Printing _
                                           .StandardPrintController
                    AddHandler .PrintPage, AddressOf EventPrintPage
                    AddHandler .EndPrint, AddressOf EventEndPrint
                    AddHandler .BeginPrint, AddressOf EventBeginPrint
                    AddHandler .QueryPageSettings, _
                               AddressOf EventQueryPageSettings
                    .Print()
                    RemoveHandler .PrintPage, AddressOf EventPrintPage
                    RemoveHandler .EndPrint, AddressOf EventEndPrint
                    RemoveHandler .BeginPrint, AddressOf EventBeginPrint
                    RemoveHandler .QueryPageSettings, _
                                  AddressOf EventQueryPageSettings
                    ' The controller and printer settings on the engine are cleared after each
                    ' print, so a later print starts from fresh settings.
                    .PrintController = Nothing
                    .PrinterSettings = Nothing

                End With
            End Sub

            Public Property PagesPerPage() As PagesPerPage Implements IPrintFile.PagesPerPage
                Get
                    Return m_PagesPerPage
                End Get

                Set(ByVal Value As PagesPerPage)
                    m_PagesPerPage = Value
                    ' Stored locally and pushed into the engine at once.
                    ThePrintEngine.PagesPerPage = Value
                End Set
            End Property

            Public Property FileName() As String Implements IPrintFile.FileName
                Get
                    Return m_FileName
                End Get

                Set(ByVal Value As String)
                    ' Setting the name converts the file to a temporary PDF right away, so
                    ' conversion errors surface from this setter, and the engine only ever gets
                    ' the PDF path.
                    m_FileName = Value
                    ThePrintEngine.FileName = toPDFFile(m_FileName)
                End Set
            End Property

            Public Property PrinterSettings() As PrinterSettings Implements IPrintFile.PrinterSettings
                Get
                    Return ThePrintEngine.PrinterSettings
                End Get

                Set(ByVal Value As PrinterSettings)
                    m_PrinterSettings = Value
                End Set
            End Property

            Public Property PaperSource() As PaperSource Implements IPrintFile.PaperSource
                Get
                    Return ThePrintEngine.DefaultPageSettings.PaperSource
                End Get

                Set(ByVal Value As PaperSource)
                    m_PaperSource = Value
                    ThePrintEngine.DefaultPageSettings.PaperSource = Value
                End Set
            End Property

            Public Property PaperSize() As PaperSize Implements IPrintFile.PaperSize
                Get
                    Return ThePrintEngine.DefaultPageSettings.PaperSize
                End Get

                Set(ByVal Value As PaperSize)
                    m_PaperSize = Value
                    ThePrintEngine.DefaultPageSettings.PaperSize = Value
                End Set
            End Property

            Public Property PageCountingBase As Integer Implements IPrintFile.PageCountingBase
                Get
                    ' Fixed at 0; the setter rejects every value, including 0.
                    Return 0
                End Get
                Set(value As Integer)
                    Throw New NotSupportedException()
                End Set
            End Property

            ''' <summary>
            ''' A temp PDF name is reserved first and then replaced by the path the converter
            ''' returns; that path goes to KillFileOnProcessEnd in Finally, so this happens even
            ''' when conversion throws.
            ''' </summary>
            Private Function toPDFFile(ByVal sFile As String) As String

                Dim sPDFFile As String = String.Empty

                Using MyFile = New MyFile(sFile)
                    Using FC As New out.FileConversion()
                        sPDFFile = General.FileSystem.GetTempFile(".pdf", "PRINT")
                        Try
                            sPDFFile = FC.Convert(MyFile.File, sPDFFile, PreviewType.Pdf)
                        Finally
                            FileSystem.KillFileOnProcessEnd(sPDFFile)
                        End Try
                    End Using
                End Using

                Return sPDFFile

            End Function

            Public Sub Print() Implements IPrintFile.Print
                ' Prints the PDF that was set earlier through FileName.
                PrintPDFDocument(Nothing)
            End Sub


#Region "IDisposable Support"
            Private disposedValue As Boolean ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(disposing As Boolean)
                ' Only the first call with disposing True disposes the print document; later calls
                ' find disposedValue set and do nothing.
                If Not Me.disposedValue Then
                    If disposing Then
                        If _pdfPrintDoc IsNot Nothing Then
                            _pdfPrintDoc.Dispose()
                        End If
                        Me._pdfPrintDoc = Nothing
                    End If

                End If
                Me.disposedValue = True
            End Sub

            ' This code added by Visual Basic to correctly implement the disposable pattern.
            Public Sub Dispose() Implements IPrintFile.Dispose
                Dispose(True)
            End Sub
#End Region

        End Class

    End Class


End Namespace
