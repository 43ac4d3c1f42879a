Imports galvolin.common.ramain
Imports System.IO

Namespace textauswahl
''' <summary>
''' Raises StrukturdateiGeaendert when the watched structure file in the given folder is written.
''' </summary>
Friend Class clsWatchXML

    Public Event StrukturdateiGeaendert()

    Private Watcher As FileSystemWatcher

    Public Sub SwitchWatcher(ByVal bOn As Boolean)
        ' A FileSystemWatcher starts with events disabled, so nothing is raised until this is
        ' called with True.
        Watcher.EnableRaisingEvents = bOn
    End Sub

    Public Sub New(ByVal sPfad As String)
        Run(sPfad, "RAMTxtB.dat")
    End Sub

    <Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Private Sub Run(ByVal sPfad As String, Optional ByVal sFilter As String = "RAMTxtB.dat")


        Try
            ' Create a new FileSystemWatcher and
            ' set its properties.
            Watcher = New FileSystemWatcher
            ' An invalid or missing folder throws here; the error is only shown in a message box,
            ' and construction still completes.
            Watcher.Path = sPfad
            Watcher.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.DirectoryName Or NotifyFilters.LastWrite
            ' Only Changed is subscribed, so creating, renaming or deleting the file alone raises
            ' nothing.
            Watcher.Filter = sFilter 'default "RAMTxtB.dat"

            ' Add event handler
            AddHandler Watcher.Changed, AddressOf OnChanged


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "clsWatchXML - Run")
        End Try


    End Sub


    ' Define the event handlers.
    Private Overloads Sub OnChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        ' Specify what is done when a file is changed or created.
        RaiseEvent StrukturdateiGeaendert()
    End Sub

End Class
End Namespace
