' Reports whether OCR can be used on this computer, passes PDF searchability checks and
' searchable-PDF creation on to FileConversion, and keeps OCR status for each computer in a shared
' INI file. A computer adds its name to a '|'-separated list in the OCRInfo section when its
' engine works, and removes it when the engine does not. Each computer's own section holds an
' availability flag, a service-running flag and a last keep-alive timestamp. Readers use the list
' and these sections to pick a computer whose service reported within the last hour. A small
' reflection wrapper calls a named shared callback procedure with one argument.
Imports galvolin.common.trace
Imports galvolin.common.ramain

Imports talrevik.Central.Generic.Output.__internal.ConvertToPDF
Imports talrevik.Central.Generic.Output.__internal.ConvertToPDF.OCRProvider
Imports talrevik.Central.Generic.Output.__internal.ConvertToPDF.OCRProvider.Interfaces
Imports talrevik.Central.Generic.Output.Interfaces

Public Class OCRInfoBase
    Private Const INI_SECTION_OCR As String = "OCRInfo"

    Private Const INI_KEY_OCR_MACHINE_LIST As String = "AvailableMachines"

    ''' <summary>
    '''krieen viele OCR-Engine und nicht nur eine
    ''' </summary>
    ''' <remarks>
    ''' Der String wird wie folgt zusammengebaut:
    ''' <code>
    ''' Dim OCR_list as String = <computer1> & OCR_MACHINE_DELIMETER & <computer2>& OCR_MACHINE_DELIMETER & <computer3> ...
    ''' </code>
    ''' </remarks>
    Private Const OCR_MACHINE_DELIMETER As Char = "|"c

    ''' <summary>
    ''' The {0} placeholder receives a computer name, so each computer gets its own section, e.g.
    ''' "OCREngine-On-PC1".
    ''' </summary>
    Private Const INI_SECTION_OCR_MACHINE As String = "OCREngine-On-{0}"

    ''' <summary>
    ''' Liefert einen String "0" oder "1", wenn das Feld leer oder nicht vorhanden ist wird <code>False</code> assumed.
    ''' </summary>
    Private Const INI_KEY_Engine_Available As String = "Available"

    Private Const INI_KEY_Service_Running As String = "ServiceRunning"
    Private Const INI_KEY_Service_RegDate As String = "LastKeepAlive"
    ''' <summary>
    ''' Nothing means the check has not run yet. Once it is set, nothing in this class resets it, so
    ''' the result holds for the rest of the process.
    ''' </summary>
    Private Shared _isAvailable As Boolean?
    Private Shared ReadOnly _tracer As New clsTraceNet("OCRInfoBase")
    Private Shared _OCREngineStub As IOCR = Nothing

    ''' <summary>
    ''' The path is read from mMain once, when the type is initialized. Every INI read and write in
    ''' this class goes to this file.
    ''' </summary>
    Private Shared _sINIFile As String = mMain.g_sEloAktIni
    ''' <summary>
    ''' If a keep-alive is older than this, isServiceRunning reports False even when ServiceRunning
    ''' is "1".
    ''' </summary>
    Private Shared _spMaxLastKeepAliveInterval As TimeSpan = TimeSpan.FromMinutes(60)

    ''' <summary>
    ''' This runs before the first use of any shared member. So even calling isPDFSearchable creates
    ''' the engine and may rewrite the machine list in the INI file.
    ''' </summary>
    Shared Sub New()
        isOCRAvailableOnLocalMachine()
    End Sub

    ''' <summary>
    ''' Check if the give file is convertible to (searchable) PDF
    ''' </summary>
    ''' <remarks>
    ''' Forwarding to the function <see cref="talrevik.Central.Generic.Output.FileConversion.IsFileOCR_Able(String)"></see>
    ''' </remarks>
    Public Shared Function isFileOCR_Able(sFile As String) As Boolean
        Return FileConversion.IsFileOCR_Able(sFile)
    End Function

    ''' <summary>
    ''' Any exception is logged together with the file name, and the PDF is then reported as not
    ''' searchable.
    ''' </summary>
    Public Shared Function isPDFSearchable(sPDFFile As String) As Boolean
        Dim bSearchable As Boolean = False
        Try
            bSearchable = FileConversion.isPDFSearchable(sPDFFile, False)
        Catch ex As Exception
            _tracer.LogErr("File: {0}", sPDFFile)
            _tracer.LogError(ex)
        End Try
        Return bSearchable
    End Function

    Public Shared Function tagPDFAsSearchable(sPDFFile As String, Optional bByOCR As Boolean = False) As Boolean
        Return FileConversion.PDFTaggedAsSearchable(sPDFFile, bByOCR)
    End Function

    Public Shared Function isPDFTaggedAsSearchable(sPDFFile As String) As Boolean
        Return FileConversion.IsPDFTaggedAsSearchable(sPDFFile)
    End Function

    ''' <summary>
    ''' Uses the default specification but tells the converter to ignore it. The converter is
    ''' disposed after creating the PDF, and exceptions are not caught here.
    ''' </summary>
    Public Shared Function createSearchablePDF(sInputFile As String) As String
        Dim sOCRRdyPDF As String = String.Empty

        Using convert2pdf As New FileConversion
            convert2pdf.PDFSpecification = contracts.PDFSpecification.PDFDefault
            convert2pdf.IgnorePDFSpecification = True
            sOCRRdyPDF = convert2pdf.CreateSearchablePDF(sInputFile)
        End Using

        Return sOCRRdyPDF
    End Function

    Public Shared Function getInstalledOCREngineOnLocalMachine() As IEnumerable(Of IOcrEngineInfo)
        Return FileConverterFactory.GetAvailableOcrEnigneInfos(True)
    End Function

    ''' <summary>
    ''' The default engine is created at most once. Usable means Status is true and the engine may
    ''' be used on AP. If Status is true, registration uses that combined result, so a working
    ''' engine that is not allowed on AP removes the machine from the list. If Status is false, the
    ''' list is left untouched. If no engine comes back, or an exception is thrown, False is
    ''' registered.
    ''' </summary>
    Public Shared Function isOCRAvailableOnLocalMachine() As Boolean
        If Not _isAvailable.HasValue Then
            Try
                If _OCREngineStub Is Nothing Then
                    _OCREngineStub = FileConverterFactory.CreateOCREngine(FileConverterFactory.DefaultOCREngineName)
                End If

                If _OCREngineStub IsNot Nothing Then
                    _isAvailable = _OCREngineStub.Status AndAlso _OCREngineStub.EngineInfo.mayBeUsedOnAP
                    If _OCREngineStub.Status Then
                        registerOCRMachine(_isAvailable.Value)
                    End If
                Else
                    _isAvailable = False
                    registerOCRMachine(_isAvailable.Value)
                End If
            Catch ex As Exception
                _isAvailable = False
                registerOCRMachine(False)
            End Try
            ' This is logged only on the first evaluation, because it sits inside the HasValue
            ' guard.
            _tracer.LogInfo(_isAvailable.ToString)
        End If
        Return _isAvailable.Value
    End Function

    ''' <summary>
    ''' If engine creation returned Nothing, the cached False stops any retry. The property then
    ''' keeps returning Nothing for the rest of the process.
    ''' </summary>
    Public Shared ReadOnly Property OCREngine() As IOCR
        Get
            If _OCREngineStub Is Nothing Then
                ' Pro Prozess nur 1x prüfen, ob eine OCR-Engine zur Verfügung steht.
                isOCRAvailableOnLocalMachine()
            End If
            Return _OCREngineStub
        End Get
    End Property

    ''' <summary>
    ''' Writes three keys into this computer's section: Available from the cached check,
    ''' ServiceRunning from the argument, and the current time. Calling this regularly with True
    ''' keeps isServiceRunning true for readers. Failures are only logged.
    ''' </summary>
    Public Shared Sub registerOCRService(bRunning As Boolean)
        Try
            Dim sSec As String = String.Format(INI_SECTION_OCR_MACHINE, System.Environment.MachineName)
            Dim sValue As String = "0"
            If isOCRAvailableOnLocalMachine() Then
                sValue = "1"
            End If
            RARuntime.Instance.RAPutProfile(sSec, INI_KEY_Engine_Available, sValue, _sINIFile)

            sValue = "0"
            If bRunning Then sValue = "1"
            RARuntime.Instance.RAPutProfile(sSec, INI_KEY_Service_Running, sValue, _sINIFile)

            ' The time is formatted in the writer's current culture. The reader parses it with
            ' Date.TryParse in its own culture, so both sides need compatible date formats.
            sValue = DateTime.Now.ToString
            RARuntime.Instance.RAPutProfile(sSec, INI_KEY_Service_RegDate, sValue, _sINIFile)

        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Empty entries are dropped and names are not trimmed, e.g. "PC1||PC2" gives PC1 and PC2. A
    ''' missing key or an error gives an empty list.
    ''' </summary>
    Public Shared Function getOCRAvailableMachines() As IEnumerable(Of String)
        Dim liMachines As New List(Of String)
        Dim sIniSecValue As String = Nothing

        Try
            sIniSecValue = RARuntime.Instance.RAGetProfile(INI_SECTION_OCR, INI_KEY_OCR_MACHINE_LIST, String.Empty, _sINIFile)

            If Not String.IsNullOrEmpty(sIniSecValue) Then
                For Each sMachineName As String In sIniSecValue.Split(New Char() {OCR_MACHINE_DELIMETER}, StringSplitOptions.RemoveEmptyEntries)
                    liMachines.Add(sMachineName)
                Next
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return liMachines
    End Function

    ''' <summary>
    ''' Please change DESKTOP-NAME with the real hostname
    ''' </summary>
    ''' <remarks>
    ''' This value of INI-File must be maintained
    ''' <code>
    ''' [OCREngine-On-DESKTOP-NAME]
    ''' ServiceRunning=1
    ''' Available=1
    ''' LastKeepAlive=01/01/2014 10:15:20
    ''' </code>
    ''' </remarks>
    Public Shared Function isServiceRunning(Optional sMachnineName As String = Nothing) As Boolean
        Dim bServiceRunning As Boolean = False
        Try
            ' With no argument, the local computer is checked.
            If sMachnineName Is Nothing Then sMachnineName = System.Environment.MachineName
            Dim sSec As String = String.Format(INI_SECTION_OCR_MACHINE, sMachnineName)
            Dim sValue As String = RARuntime.Instance.RAGetProfile(sSec, INI_KEY_Service_Running, "", _sINIFile)
            ' The result is True only if ServiceRunning is exactly "1" and LastKeepAlive parses to
            ' a time no more than 60 minutes ago. For example, a keep-alive at 10:15 gives True at
            ' 11:10 (55 minutes) and False at 11:20. An unparsable date gives False.
            If sValue = "1" Then
                Dim sLastKeepAlive As String = RARuntime.Instance.RAGetProfile(sSec, INI_KEY_Service_RegDate, "", _sINIFile)
                Dim dtmLastKeepAlive As Date = Date.MinValue
                If Date.TryParse(sLastKeepAlive, dtmLastKeepAlive) Then
                    bServiceRunning = (Date.Now - dtmLastKeepAlive) <= _spMaxLastKeepAliveInterval
                End If
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return bServiceRunning
    End Function

    ''' <summary>
    ''' Hier wird eine Maschine als Konvertierungsserver zurückgegeben, die zwar OCR kann, aber der Konvertierungsserver laufen muss nicht.
    ''' </summary>
    Public Shared Function isAnyOCRServiceAvailable() As String
        Dim sServiceAvailable As String = String.Empty
        Try
            sServiceAvailable = getOCRAvailableMachines().FirstOrDefault
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return sServiceAvailable
    End Function

    Public Shared Function isAnyOCRServiceRunning() As String
        Dim sServiceAvailable As String = String.Empty
        Try
            ' Computers are checked in list order, and the first one whose service is running
            ' wins. The result is String.Empty if none is running.
            For Each sServiceName As String In getOCRAvailableMachines()
                If isServiceRunning(sServiceName) Then
                    sServiceAvailable = sServiceName
                    Exit For
                End If
            Next
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return sServiceAvailable
    End Function

    ''' <summary>
    ''' Registrieren einer Maschine. Sie läuft als OCR-Server. Hier ist noch nichts zu konfigurieren.
    ''' </summary>
    Friend Shared Sub registerOCRMachine(bAvailable As Boolean)
        Try
            Dim sMachine As String = System.Environment.MachineName
            Dim sIniSecValue As String = Nothing

            sIniSecValue = RARuntime.Instance.RAGetProfile(INI_SECTION_OCR, INI_KEY_OCR_MACHINE_LIST, String.Empty, _sINIFile)

            If Not String.IsNullOrEmpty(sIniSecValue) Then
                sIniSecValue = sIniSecValue.Trim
                If Not sIniSecValue.Contains(sMachine) Then
                    If bAvailable Then
                        sIniSecValue &= OCR_MACHINE_DELIMETER & sMachine
                        RARuntime.Instance.RAPutProfile(INI_SECTION_OCR, INI_KEY_OCR_MACHINE_LIST, sIniSecValue, _sINIFile)
                    End If
                Else
                    If Not bAvailable Then
                        ' "|name" is tried first, then "name|", then the bare name, so the
                        ' delimiter next to the removed name goes with it. For example, removing
                        ' PC2 from "PC1|PC2|PC3" gives "PC1|PC3", and removing PC1 from "PC1|PC2"
                        ' gives "PC2". Replace removes every occurrence.
                        If sIniSecValue.Contains(OCR_MACHINE_DELIMETER & sMachine) Then
                            sIniSecValue = sIniSecValue.Replace(OCR_MACHINE_DELIMETER & sMachine, "")
                        ElseIf sIniSecValue.Contains(sMachine & OCR_MACHINE_DELIMETER) Then
                            sIniSecValue = sIniSecValue.Replace(sMachine & OCR_MACHINE_DELIMETER, "")
                        Else
                            sIniSecValue = sIniSecValue.Replace(sMachine, "")
                        End If
                        RARuntime.Instance.RAPutProfile(INI_SECTION_OCR, INI_KEY_OCR_MACHINE_LIST, sIniSecValue, _sINIFile)
                    End If
                End If
            Else
                ' With an empty or missing list, the computer becomes the only entry, with no
                ' delimiter.
                If bAvailable Then
                    RARuntime.Instance.RAPutProfile(INI_SECTION_OCR, INI_KEY_OCR_MACHINE_LIST, sMachine, _sINIFile)
                End If
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
    End Sub
End Class

''' <summary>
''' Passes the assembly and class names to the base class and stores the name of the procedure to
''' call. callback then hands its single argument to ExecuteMethod under that name.
''' </summary>
Friend Class OCRRequesterCallback
    Inherits NetReflection

    Private _sCallbackName As String

    ''' <param name="sCallbackProcName">The name of the Static/Shared Callback-Procedure. It just can be a "Private Shared Sub <code>Sub ProcName(paramObj)</code></param>
    Public Sub New(sAssemblyName As String, sClassName As String, sCallbackProcName As String)
        MyBase.New(sAssemblyName, sClassName)

        _sCallbackName = sCallbackProcName
    End Sub

    Public Sub callback(paramObj)
        ' paramObj has no declared type, so it is an Object. It is wrapped in a one-element array
        ' as the argument list.
        ExecuteMethod(_sCallbackName, New Object() {paramObj})
    End Sub
End Class
