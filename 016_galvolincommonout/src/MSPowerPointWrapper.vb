' Drives PowerPoint through late-bound COM calls to open a presentation read-only, route it to a
' printer, print it, export it and shut the application down. The base class supplies AppInstance,
' and setting SourceFile opens the presentation into m_objPresentation. PrinterName applies print
' options only once that presentation exists, so SourceFile must be set before PrinterName. Each
' member traces entry under rtFuncFlow, traces exit under rtFuncEnd from a Finally block, and
' traces caught exceptions under rtError.
Imports galvolin.common.contracts
Friend Class MSPowerPointWrapper
    Inherits AppWrapper

    Private Const ppPrintAll As Integer = 1
    Private Const ppPrintOutputSlides As Integer = 1

    Private m_objPresentation As Object

    ''' <summary>
    ''' This is the programmatic identifier of PowerPoint's automation object.
    ''' </summary>
    Public Overrides ReadOnly Property ApplicationIdentifierString() As String
        Get
            Return "PowerPoint.Application"
        End Get
    End Property

    ''' <summary>
    ''' The whole presentation counts as one sub-document and is printed by one PrintOut call,
    ''' whatever Index is passed.
    ''' </summary>
    Public Overrides ReadOnly Property CountSubDocuments() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Closes the presentation before quitting. The inner Finally still attempts Quit when Close
    ''' throws, and Quit is skipped when CanClose is False.
    ''' </summary>
    Public Overrides Sub CloseApp()
        If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncFlow) Then
            mMain.clsDebug.Monitor("MSPowerPointWrapper.CloseApp")
        End If
        Try
            MyBase.CloseApp()

            Try
                If m_objPresentation IsNot Nothing Then
                    m_objPresentation.Close()
                End If
            Finally
                If (AppInstance IsNot Nothing And CanClose) Then
                    AppInstance.Quit()
                End If
            End Try
        Finally
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncEnd) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.CloseApp")
            End If
        End Try


    End Sub

    Public Overrides Property SourceFile() As String
        Get
            Return MyBase.SourceFile
        End Get
        Set(ByVal value As String)
            ' The base value is stored before opening, so it holds the new path even when the open
            ' fails. Opening is skipped if no application instance exists, and any failure is
            ' rethrown as RAPrinterException with ERR_RAPRINT_OPENDOC.
            MyBase.SourceFile = value
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncFlow) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.SourceFile", value)
            End If
            Try
                If AppInstance IsNot Nothing Then
                    m_objPresentation = _
                                        AppInstance.Presentations.Open(FileName:=value, ReadOnly:=True, _
                                                                    WithWindow:=False)
                End If
            Catch ex As Exception
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtError) Then
                    mMain.clsDebug.Monitor("MSPowerPointWrapper.SourceFile", ex.Message)
                End If
                Throw New contracts.Exceptions.RAPrinterException(contracts.Exceptions.RAPrinterExceptionsType.ERR_RAPRINT_OPENDOC, ex)
            Finally
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncEnd) Then
                    mMain.clsDebug.Monitor("MSPowerPointWrapper.SourceFile")
                End If

            End Try
        End Set
    End Property

    Public Overrides Property PrinterName() As String
        Get
            Return MyBase.PrinterName
        End Get
        Set(ByVal value As String)
            Dim OPO As Object

            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncFlow) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.PrinterName", value)
            End If
            Try
                ' The base value is stored inside the Try, so a failure here also surfaces as
                ' ERR_RAPRINT_CANTSETPRINTER, and the getter then supplies this same value to
                ' ActivePrinter.
                MyBase.PrinterName = value
                If AppInstance IsNot Nothing AndAlso Not (m_objPresentation Is Nothing) Then
                    OPO = m_objPresentation.PrintOptions
                    OPO.ActivePrinter = PrinterName
                    OPO.OutputType = ppPrintOutputSlides
                    ' In COM automation, -1 is True for these flags.
                    OPO.FitToPage = -1
                    OPO.PrintComments = -1
                    OPO.PrintFontsAsGraphics = -1
                    ' RangeType ppPrintAll selects every slide for the later PrintOut call.
                    OPO.RangeType = ppPrintAll
                    OPO = Nothing
                End If
            Catch ex As Exception
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtError) Then
                    mMain.clsDebug.Monitor("MSPowerPointWrapper.PrinterName", ex.Message)
                End If
                Throw New contracts.Exceptions.RAPrinterException(contracts.Exceptions.RAPrinterExceptionsType.ERR_RAPRINT_CANTSETPRINTER, ex)
            Finally
                If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncEnd) Then
                    mMain.clsDebug.Monitor("MSPowerPointWrapper.PrinterName")
                End If

            End Try
        End Set
    End Property

    Public Overrides Function PrintSubDocument(ByVal Index As Integer) As Boolean
        If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncFlow) Then
            mMain.clsDebug.Monitor("MSPowerPointWrapper.PrintSubDocument", CStr(Index))
        End If

        Try
            If Not (m_objPresentation Is Nothing) Then
                ' Does nothing when no presentation was opened, for example when SourceFile was
                ' never set or AppInstance was Nothing at that time.
                m_objPresentation.PrintOut()
            End If
        Finally
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncEnd) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.PrintSubDocument")
            End If
        End Try
    End Function

    Protected Overrides Sub Initialize()
        If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncFlow) Then
            mMain.clsDebug.Monitor("MSPowerPointWrapper.Initialize")
        End If
        Try
            MyBase.Initialize()

            If AppInstance IsNot Nothing Then
                With AppInstance
                    ' Alerts are turned off so that PowerPoint does not stop automation with
                    ' dialogs.
                    .DisplayAlerts = 0
                    .FeatureInstall = 1
                End With
            End If
        Finally
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncEnd) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.Initialize")
            End If

        End Try
    End Sub

    Protected Friend Overrides ReadOnly Property CanUseGetObject() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Only ptPDF is handled: SaveAs is called with format code 32 and retried once if it throws.
    ''' Any other type, or a second failure caught below, leaves blnCopied False, so callers get
    ''' False instead of an exception.
    ''' </summary>
    Public Overrides Function TryExport(ByVal sDestinationFile As String, ByVal PreviewType As PreviewType) As Boolean
        Dim blnCopied As Boolean = False

        If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncFlow) Then
            mMain.clsDebug.Monitor("MSPowerPointWrapper.TryExport", System.Enum.GetName(PreviewType.GetType(), PreviewType))
        End If

        Try
            Select Case PreviewType
                Case PreviewType.ptPDF
                    Try
                        m_objPresentation.SaveAs(sDestinationFile, 32)
                    Catch ex As Exception
                        m_objPresentation.SaveAs(sDestinationFile, 32)
                    End Try
                    blnCopied = True
            End Select
        Catch ex As Exception
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtError) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.TryExport", ex.Message)
            End If
            'nur im Fehlerfall fortfahren...
        Finally
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.rtFuncEnd) Then
                mMain.clsDebug.Monitor("MSPowerPointWrapper.TryExport")
            End If

        End Try

        Return blnCopied
    End Function

End Class
