' Maintenance job that cleans the "gelöscht" folder under the filing path. It walks three
' directory levels and deletes each third-level directory whose name, combined with its
' grandparent's name, does not form a valid Aktennummer. Execute delegates to invoke, which
' reports progress through the Progress event on a fixed 0 to 1,000,000 scale. That scale is split
' evenly at each level. Errors are logged instead of thrown, and they do not change the returned
' value.
Imports galvolin.bu.dms.DMSData
Imports galvolin.common.ramain.StringExtensions
Imports System.IO
Imports talrevik.common.generic.output.data
Imports Selvolio.Data.Lxb.GoZips.GoContainerFile
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Maintainance.General
Public Class clsCleanUpTrashDirs
    Inherits CRAWEAkteMaintananceBase
    Implements IMaintainanceJob
    Implements IProgress


    Friend Const _NAME As String = "CleanUpTrashDirs"
    Friend Const C_DISPLAY_NAME As String = "Gelöscht-Verzeichnis bereinigen"

    Private _ds As DMSDocumentDataSourceBase
    Private _reason As String
    Private _Cancel As New SyncValue(Of Boolean)

    Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

    Public Event Progress As ProgressEventHandler Implements IProgress.Progress


    ''' <summary>
    ''' The base class receives the job's internal and display names; the data source is only stored
    ''' here and exposed through DataSource.
    ''' </summary>
    Public Sub New(ds As DMSDocumentDataSourceBase)
        MyBase.New(_NAME, C_DISPLAY_NAME)
        _ds = ds
    End Sub

    ''' <summary>
    ''' No precondition is checked, so the job always reports itself as runnable.
    ''' </summary>
    Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
        Get
            Return C_DISPLAY_NAME
        End Get
    End Property


    Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
        Return invoke()
    End Function


    Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
        Get
            Return _NAME
        End Get
    End Property

    Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
        Get
            Return _reason
        End Get
    End Property

    ''' <summary>
    ''' This job has no configurable properties: any name yields Nothing, and SetProperty below
    ''' discards values.
    ''' </summary>
    Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
        Return Nothing
    End Function

    Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

    End Sub

    ''' <summary>
    ''' The flag is stored in a SyncValue so it can be set from another thread while the job runs.
    ''' </summary>
    Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
        Get
            Return _Cancel.Value
        End Get
        Set(value As Boolean)
            _Cancel.Value = value
        End Set
    End Property

    Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
        Get
            Return _ds
        End Get
    End Property

    Private Function invoke() As Boolean
        ' The range is divided per level. For example, 4 top-level directories get 250,000 each;
        ' if one of them has 5 subdirectories, each gets 50,000; two leaf directories in one of
        ' those advance 25,000 apiece.
        Dim progressMax As Integer = 1000000

        Dim progressE As New ProgressEventArgs

        Dim _blnSuccess As Boolean = True
        Dim _currentpath As String = String.Empty

        Try
            progressE.Cancel = False
            progressE.DMSDocumentFields = Nothing
            progressE.ProgressMax = progressMax
            progressE.ProgressCurrent = 0
            progressE.ProgressMin = 0
            progressE.InfoText = DisplayName
            RaiseEvent Progress(Me, progressE)



            ' *** Bereinigung ***
            _currentpath = CombinePath(AblagePfad, "gelöscht")
            LogInfo("{0}: {1}", DisplayName, _currentpath)


            ' A missing trash folder is treated as nothing to clean; the Finally block still
            ' raises a final progress event at the maximum.
            If Directory.Exists(_currentpath) = False Then
                Return _blnSuccess
            End If
            Dim _dirsDMS = Directory.GetDirectories(_currentpath, "??", SearchOption.TopDirectoryOnly)
            Dim _iIncrement As Double = 0
            Dim _iprogress As Double = 0
            ' This guard avoids dividing by zero; with no directories the loop body never runs, so
            ' the zero increment is never used.
            If _dirsDMS.Length > 0 Then
                _iIncrement = progressMax / _dirsDMS.Length

            End If
            For _idxDMS = 1 To _dirsDMS.Length
                Dim _dirDMS As String = _dirsDMS(_idxDMS - 1)

                Dim _dirs = Directory.GetDirectories(_dirDMS, "???-???", SearchOption.TopDirectoryOnly)
                Dim _iIncrement1 As Double = 0
                ' Each nested range starts at the parent's current offset, so inner progress stays
                ' within the parent's share.
                Dim _iprogress1 As Double = _iprogress
                If _dirs.Length > 0 Then
                    _iIncrement1 = _iIncrement / _dirs.Length
                End If
                For _idx = 1 To _dirs.Length
                    Dim _dir As String = _dirs(_idx - 1)
                    Dim _dirsAkte = Directory.GetDirectories(_dir, "?????-??", SearchOption.TopDirectoryOnly)
                    Dim _iIncrementAkte As Double = 0
                    Dim _iprogressAkte As Double = _iprogress1
                    If _dirsAkte.Length > 0 Then
                        _iIncrementAkte = _iIncrement1 / _dirsAkte.Length
                    End If
                    For Each _dirAkte As String In _dirsAkte
                        ' The number is built from the top-level directory name and the leaf name;
                        ' the middle level's name takes no part in it.
                        Dim _akte = Path.GetFileName(_dirDMS)
                        Dim _scddir = Path.GetFileName(_dirAkte)

                        Dim _acd As String = "0"
                        Dim _scd As String = "0"

                        ' For example, top level "AB" and leaf "12345-67" give _acd "12345", _scd
                        ' "67" and the number "12345/AB-67". If a part is missing, its default "0"
                        ' is kept.
                        Dim _parts As String() = _scddir.Split("-"c)
                        If _parts.Length > 0 Then _acd = _parts(0)
                        If _parts.Length > 1 Then _scd = _parts(1)

                        Dim _akten As Aktennummer
                        If Val(_scd) > 0 Then
                            _akten = New Aktennummer(_acd & "/" & _akte & "-" & _scd)
                        Else
                            _akten = New Aktennummer(_acd & "/" & _akte & "-" & _scd)
                        End If



                        ' Only invalid numbers lead to deletion, which is recursive. A failed
                        ' delete is logged and the walk continues with the next directory.
                        If _akten.IsValid = False Then

                            Try
                                LogInfo("Akte: {0} ist nicht gültig!", _akten.Akte())
                                LogInfo("Verzeichnis: {0} wird gelöscht!", _dirAkte)
                                Directory.Delete(_dirAkte, True)

                                LogInfo("{0} der Akte {1} wurde gelöscht", _akten.Akte, _dirAkte)
                            Catch ex As Exception
                                LogError(ex)
                            End Try
                        End If

                        _iprogressAkte += _iIncrementAkte


                        progressE.ProgressCurrent = _iprogressAkte
                        progressE.InfoText = _dirAkte


                        RaiseEvent Progress(Me, progressE)
                    Next
                    ' The offset is recomputed from the parent start and the index instead of
                    ' being accumulated. This keeps rounding in the leaf loop from drifting, and a
                    ' directory with no leaves still advances by its full share.
                    _iprogress1 = _iprogress + (_idx * _iIncrement1)

                    progressE.ProgressCurrent = _iprogress1
                    progressE.InfoText = _dir

                    RaiseEvent Progress(Me, progressE)
                Next
                ' The top level uses the same recomputation, so after the last directory progress
                ' reaches exactly progressMax.
                _iprogress = (_idxDMS * _iIncrement)


                progressE.ProgressCurrent = _iprogress
                progressE.InfoText = _dirDMS


                RaiseEvent Progress(Me, progressE)
            Next

        Catch ex As Exception
            LogError(ex)
        Finally
            ' This runs after an early return or an exception too, so listeners always see
            ' completion at the maximum.
            progressE.ProgressCurrent = progressMax

            progressE.InfoText = _currentpath
            RaiseEvent Progress(Me, progressE)
        End Try


        ' _blnSuccess is never set to False, so any path that reaches here returns True.
        Return _blnSuccess
    End Function

End Class
End Namespace
