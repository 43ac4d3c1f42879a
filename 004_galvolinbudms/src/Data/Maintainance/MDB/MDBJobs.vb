' Maintenance jobs for the Access data source, each registered under a JobName. Two of them reuse
' the SQL index jobs on the Access source, and one reuses the SQL lost-file job under its own
' name. SaveAndCompactDatabase chains a SaveDatabase and a JetCompactDatabase and passes cancel,
' reasons and properties on to them. RestoreDatabase reuses SaveDatabase's SourceFile and
' DestinationFile properties the other way round, to copy the newest backup over the database.
Imports System.ComponentModel
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Locks

Namespace Data.Maintainance.MDB
    ''' <summary>The index check of the SQL source; the Access source runs it on its own connection.</summary>
    <JobName("CheckIndexes")>
    Friend Class CheckIndexes
        Inherits SQL.CheckIndexes

        ''' <summary>
        ''' Only the constructor differs: it accepts just a DMSDocumentSource_MDB and hands it on to
        ''' the SQL job.
        ''' </summary>
        Public Sub New(ds As DMSDocumentSource_MDB)
            MyBase.New(ds)
        End Sub
    End Class

    ''' <summary>The indexes dropped and made anew (SQL.CreateIndexes) on the Access database.</summary>
    <JobName("CreateIndexes")>
    Friend Class CreateIndexes
        Inherits SQL.CreateIndexes

        Public Sub New(ds As DMSDocumentSource_MDB)
            MyBase.New(ds)
        End Sub
    End Class

    ''' <summary>Saves the database (SaveDatabase) and then compacts it (JetCompactDatabase).</summary>
    <JobName("SaveAndCompactDatabase")>
    Friend Class SaveAndCompactDatabase
        Implements IMaintainanceJob

        Friend Const _NAME As String = "SaveAndCompactDatabase"
        Private ReadOnly _save As SaveDatabase
        ''' <summary>
        ''' Both inner jobs are built once for the same source; their Cancel flags and reasons are
        ''' what this job reports as its own.
        ''' </summary>
        Private ReadOnly _compact As JetCompactDatabase

        Public Sub New(ds As DMSDocumentSource_MDB)
            _save = New SaveDatabase(ds)
            _compact = New JetCompactDatabase(ds)
        End Sub

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            ' No compacting without a fresh backup.
            Return _save.Execute() AndAlso Not Cancel AndAlso _compact.Execute()
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Datenbank sichern und komprimieren"
            End Get
        End Property

        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return _save.CanExecute AndAlso _compact.CanExecute
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                ' If returns the first reason that is not Nothing, so the save job's reason wins
                ' even when both jobs refuse.
                Return If(_save.WhyCannotExecute, _compact.WhyCannotExecute)
            End Get
        End Property

        ''' <summary>
        ''' Properties reach only the save job; the compact job's settings cannot be read or set
        ''' through this wrapper.
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return _save.GetProperty(propertyName)
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
            _save.SetProperty(propertyName, value)
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                ' Cancel reads as true as soon as either inner job is cancelled; setting it sets
                ' both.
                Return _save.Cancel OrElse _compact.Cancel
            End Get
            Set(value As Boolean)
                _save.Cancel = value
                _compact.Cancel = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Puts the newest backup that SaveDatabase left in the "sik" folder beside the database back in
    ''' the database's place.
    ''' </summary>
    <JobName("RestoreDatabase")>
    Friend Class RestoreDatabase
        Inherits SaveDatabase

        Public Sub New(ds As DMSDocumentSource_MDB)
            MyBase.New(ds)
            ' SourceFile still holds what SaveDatabase set up for the source, used here as the
            ' database file; the two SetProperty calls below then point the copy from the backup
            ' to that file.
            Dim dbFile = CStr(GetProperty("SourceFile"))
            Dim sik = Path.Combine(Path.GetDirectoryName(dbFile), "sik")
            ' Example: for dms.mdb the folder sik beside it is searched for *.mdb files and the
            ' one with the latest LastWriteTime is chosen; a missing folder or no match leaves
            ' SourceFile as Nothing.
            Dim newest = If(Directory.Exists(sik),
                            New DirectoryInfo(sik).GetFiles("*" & Path.GetExtension(dbFile)).OrderByDescending(Function(f) f.LastWriteTime).FirstOrDefault(),
                            Nothing)
            SetProperty("SourceFile", If(newest Is Nothing, Nothing, newest.FullName))
            SetProperty("DestinationFile", dbFile)
        End Sub

        Public Overrides Function Execute() As Boolean
            ' The reason is cleared at the start of each run, so a refusal from an earlier run is
            ' not reported again.
            _WhyCannotExecute = Nothing
            Dim backup = CStr(GetProperty("SourceFile"))
            Dim dbFile = CStr(GetProperty("DestinationFile"))
            ' The copy replaces the live file, so it is refused while JetEngine reports the
            ' database as locked.
            If DataSources.JetEngine.IsDatabaseLocked(dbFile) Then
                _WhyCannotExecute = "Die Datenbank ist noch geöffnet."
                Return False
            End If
            Dim lockObj As New DMSSystemLock()
            ' The single-instance lock is requested with 10 * 60 * 1000 = 600000; if it cannot be
            ' had, nothing is copied.
            If Not lockObj.SetSingleInstanceLock(10 * 60 * 1000) Then
                _WhyCannotExecute = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
                Return False
            End If
            Try
                ' Overwrite is on, so the database file is replaced by the backup; with no backup
                ' found, backup is Nothing and File.Copy throws, while Finally still releases the
                ' lock.
                File.Copy(backup, dbFile, True)
            Finally
                lockObj.ReleaseSingleInstanceLock()
            End Try
            Return True
        End Function

        Public Overrides ReadOnly Property Name As String
            Get
                Return "RestoreDatabase"
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Datenbank aus der letzten Sicherung wiederherstellen"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The lost-file job of the SQL source for the CloudBox: files in the box's folders that no
    ''' record names are collected and handed to the DMS.
    ''' </summary>
    <JobName("CloudboxSaveLostFiles")>
    Friend Class CloudboxSaveLostFiles
        Inherits SQL.CollectAndHandleLostFiles

        ''' <summary>
        ''' Unlike the other jobs here, the constructor takes any DMSDocumentDataSourceBase, and
        ''' only Name differs from the inherited job.
        ''' </summary>
        Public Sub New(ds As DMSDocumentDataSourceBase)
            MyBase.New(ds)
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return "CloudboxSaveLostFiles"
            End Get
        End Property
    End Class
End Namespace
