' Converts documents to PDF on one dedicated background STA thread that the constructor starts.
' ConvertToPDF stores the input path and date text in fields, signals _HasNewFile2Convert and
' blocks on _Converted. The worker then wakes, runs _Convert through the lazily created Doc2PDF,
' stores the result in _OutputFile and signals back. This handshake orders all field access
' between the two threads, and callers hold a monitor on _WordPDFCreationSyncLock around it;
' Dispose releases the Doc2PDF instance.
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.base.routines
Imports galvolin.common.compression.Compression
Imports galvolin.common.out.Printing
Imports galvolin.common.ramain
Imports galvolin.common.routines

Namespace Conversion
    Class WordPDFConverter
        Implements IDisposable

        ''' <summary>
        ''' Lock object for ConvertToPDF, taken with Monitor.TryEnter and a timeout.
        ''' </summary>
        Private Shared _WordPDFCreationSyncLock As New [Object]()
        Private _ConversionWorker As Threading.Thread
        ''' <summary>
        ''' Auto-reset events release one waiting thread per Set and reset themselves, pairing
        ''' exactly one request with one result.
        ''' </summary>
        Private _Converted As New Threading.AutoResetEvent(False)
        Private _HasNewFile2Convert As New Threading.AutoResetEvent(False)
        ''' <summary>
        ''' Input fields are written by the caller before _HasNewFile2Convert is set and read by the
        ''' worker after its wait returns; _OutputFile travels back the same way before _Converted
        ''' is set.
        ''' </summary>
        Private _DateReplacementForWordDocuments As String
        Private _InputFile As String
        Private _OutputFile As String

        Private ReadOnly _Trace As MYXPTrace

        Public Sub New()
            _WordPDFCreationSyncLock = New Threading.Mutex(False)
            _ConversionWorker = New Threading.Thread(AddressOf _ConvertThreadProc)
            _ConversionWorker.Name = Me.GetType.ToString
            ' As a background thread it doesn't keep the process alive, which matters because its
            ' loop never ends.
            _ConversionWorker.IsBackground = True
            ' The apartment state can only be chosen before Start; TrySetApartmentState returns
            ' False instead of throwing if it can't be applied.
            _ConversionWorker.TrySetApartmentState(Threading.ApartmentState.STA)
            _ConversionWorker.Start()

            _Trace = New MYXPTrace("Word2PDF", XPtraceAssemblyDebug.Output)
        End Sub

        Private _converter As galvolin.tvp.Doc2PDF = Nothing
        ''' <summary>
        ''' Created on first use, which happens inside _Convert on the worker thread.
        ''' </summary>
        Private ReadOnly Property Converter As galvolin.tvp.Doc2PDF
            Get
                If _converter Is Nothing Then
                    _converter = New galvolin.tvp.Doc2PDF()
                End If
                Return _converter
            End Get
        End Property

        ''' <summary>
        ''' Returns the output path reported by the converter; a blank date text is replaced by the
        ''' input file's last write date in the current culture's short date form.
        ''' </summary>
        Public Function ConvertToPDF(ByVal inputFileName As String, ByVal dateReplacementForWordDocuments As String) As String
            Helper.funcIn(_Trace, "WordPDFConverter.ConvertToPDF", String.Format("Input={0}, Date?={1}", inputFileName.RANoNothing, dateReplacementForWordDocuments.RANoNothing))

            Dim bEnter As Boolean
            Try
                ' Waits at most 2000 ms; bEnter records whether the lock was taken, so Finally
                ' only exits a monitor this call holds.
                bEnter = Monitor.TryEnter(_WordPDFCreationSyncLock, 2000)
                If bEnter Then
                    If String.IsNullOrWhiteSpace(dateReplacementForWordDocuments) Then
                        Dim fi As New System.IO.FileInfo(inputFileName)
                        _DateReplacementForWordDocuments = fi.LastWriteTime.ToShortDateString
                    Else
                        _DateReplacementForWordDocuments = dateReplacementForWordDocuments
                    End If
                    _InputFile = inputFileName
                    _OutputFile = Nothing
                    _HasNewFile2Convert.Set()
                    ' Blocks with no timeout until the worker has stored _OutputFile and
                    ' signalled.
                    _Converted.WaitOne()
                    Helper.funcOut(_Trace, "WordPDFConverter.ConvertToPDF", String.Format("Input={0}, Output={1}", inputFileName, _OutputFile))
                    Return _OutputFile
                Else
                    Dim sMsg As String = "MSWord ist z.Z. mit der Erstellung einer PDF-Datei beschäftigt"
                    Helper.logErr(_Trace, "WordPDFConverter.ConvertToPDF", String.Format("Input={0}, Date?={1}, Message={2}", inputFileName.RANoNothing, dateReplacementForWordDocuments.RANoNothing, sMsg))
                    Throw New Exceptions.OutputServerBusyException(sMsg)
                End If
            Finally
                If bEnter Then
                    Monitor.Exit(_WordPDFCreationSyncLock)
                End If
            End Try
        End Function

        Private Sub _ConvertThreadProc(ByVal state As Object)
            While True
                ' Each wake-up handles the one request whose fields were set before the signal,
                ' then reports back through _Converted.
                _HasNewFile2Convert.WaitOne()
                _OutputFile = _Convert(_InputFile)
                _Converted.Set()
            End While
        End Sub

        ''' <summary>
        ''' Passes the date text to CreatePDF when one is set, otherwise calls the overload without
        ''' it; the MyFile wrapper is disposed right after the call.
        ''' </summary>
        Private Function _Convert(ByVal sInputFileName As String) As String
            Helper.funcIn(_Trace, "WordPDFConverter._Convert", String.Format("Input={0}, Date?={1}", sInputFileName.RANoNothing, _DateReplacementForWordDocuments.RANoNothing))

            Dim sOutputFile As String
            Using f As New MyFile(sInputFileName)
                If _DateReplacementForWordDocuments IsNot Nothing Then
                    clsDebug.Trace("WordPDFConverter._Convert", "ConvertWordToPDF mit Datum: " & _DateReplacementForWordDocuments)
                    sOutputFile = Converter.CreatePDF(f.File, _DateReplacementForWordDocuments)
                Else
                    clsDebug.Trace("WordPDFConverter._Convert", "ConvertWordToPDF ohne Datum")
                    sOutputFile = Converter.CreatePDF(f.File)
                End If
            End Using
            Helper.funcOut(_Trace, "WordPDFConverter._Convert", String.Format("Input={0}, Output={1}", sInputFileName.RANoNothing, sOutputFile.RANoNothing))
            Return sOutputFile
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean

        ''' <summary>
        ''' Releases the Doc2PDF instance only on an explicit Dispose, and only once, since
        ''' disposedValue stops a second run.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If _converter IsNot Nothing Then
                        _converter.Dispose()
                        _converter = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Diese Codezeile nicht ändern. Fügen Sie Bereinigungscode oben in der Dispose(disposing As Boolean)-Methode ein.
            Dispose(True)
        End Sub
#End Region

    End Class

End Namespace
