' Configures log4net once, from an XML resource whose format placeholder is filled with the
' logfiles\raecom folder under the runtime data path. LoggerName supplies the fixed logger name
' that callers use.
Imports galvolin.common.ramain
Imports System.IO

Friend Class Utils
    Private Shared _LoggerInitialized As Boolean = False

    Public Shared ReadOnly Property LoggerName As String
        Get
            LoggerName = "ComTrace"
        End Get
    End Property

    Public Shared Sub InitLogger()
        If Not _LoggerInitialized Then
            Dim targetDir As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "logfiles\raecom")
            Dim defaultConfig As String = My.Resources.Log4NetDebug
            ' The resource is used as a format string, and its {0} receives the folder with a
            ' trailing separator; a data path of D:\dat gives D:\dat\logfiles\raecom\.
            defaultConfig = String.Format(defaultConfig, targetDir & Path.DirectorySeparatorChar)

            Dim xmlDoc = New System.Xml.XmlDocument

            Call xmlDoc.LoadXml(defaultConfig)

            Call log4net.Config.XmlConfigurator.Configure(xmlDoc.DocumentElement)

            ' The flag is set only after LoadXml and Configure return, so a failure leaves it
            ' False and a later call tries again.
            _LoggerInitialized = True
        End If

    End Sub

End Class
