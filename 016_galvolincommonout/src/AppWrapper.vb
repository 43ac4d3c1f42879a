Imports galvolin.common.contracts

''' <summary>
''' Base of the late-bound Office wrappers (MSExcelWrapper, MSPowerPointWrapper): attaches to or
''' starts the application named by ApplicationIdentifierString, keeps the source file and the
''' printer, and closes the application on Dispose when this instance started it.
''' </summary>
Friend MustInherit Class AppWrapper
    Implements IDisposable

    ''' <summary>The automation object of the application (late bound); Nothing until Initialize.</summary>
    Protected AppInstance As Object
    ''' <summary>True when this instance started the application, so it may quit it.</summary>
    Protected CanClose As Boolean
    Private m_SourceFile As String
    Private m_PrinterName As String

    Public MustOverride ReadOnly Property ApplicationIdentifierString As String
    Public MustOverride ReadOnly Property CountSubDocuments As Integer
    Public MustOverride Function PrintSubDocument(ByVal Index As Integer) As Boolean
    Public MustOverride Function TryExport(ByVal sDestinationFile As String, ByVal PreviewType As PreviewType) As Boolean

    ''' <summary>Whether a running instance may be taken (GetObject) before a new one is started.</summary>
    Protected Friend Overridable ReadOnly Property CanUseGetObject As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsReady As Boolean
        Get
            Return AppInstance IsNot Nothing
        End Get
    End Property

    Public Overridable Property SourceFile As String
        Get
            Return m_SourceFile
        End Get
        Set(ByVal value As String)
            m_SourceFile = value
        End Set
    End Property

    Public Overridable Property PrinterName As String
        Get
            Return m_PrinterName
        End Get
        Set(ByVal value As String)
            m_PrinterName = value
        End Set
    End Property

    ''' <summary>Every output goes through a printer unless a wrapper exports it itself.</summary>
    Public Overridable Function NeedsPrinterForType(ByVal type As PreviewType) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Takes a running instance where allowed, else starts one (then this instance may quit it).
    ''' Without the application AppInstance stays Nothing and IsReady is False.
    ''' </summary>
    Protected Overridable Sub Initialize()
        If CanUseGetObject Then
            Try
                AppInstance = GetObject(, ApplicationIdentifierString)
                CanClose = False
            Catch ex As Exception
                AppInstance = Nothing
            End Try
        End If
        If AppInstance Is Nothing Then
            Try
                AppInstance = CreateObject(ApplicationIdentifierString)
                CanClose = True
            Catch ex As Exception
                mMain.clsDebug.Monitor("AppWrapper.Initialize", ApplicationIdentifierString & ": " & ex.Message)
                AppInstance = Nothing
            End Try
        End If
    End Sub

    Public Shared Sub InitApplication(ByVal app As AppWrapper)
        app.Initialize()
    End Sub

    ''' <summary>Closes what a wrapper opened; the wrappers quit the application themselves.</summary>
    Public Overridable Sub CloseApp()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If AppInstance IsNot Nothing Then CloseApp()
        Finally
            AppInstance = Nothing
        End Try
    End Sub
End Class
