' Builds shared helpers for the DMS layer: OCR engines that are accepted only when usable, and
' file locks placed in fixed lock directories. The OCR factories try to create the engine, log the
' outcome, and return Nothing rather than throw when the engine is missing, has no version or
' reports a false Status. The lock factories create their directory if needed. The DMS document
' lock path is computed once and reused for later calls.
#Region "Imports"

Imports System.IO
Imports galvolin.common.i18n
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Locks
Imports galvolin.bu.dms.Data.DataSources

#End Region 'Imports

Friend Class Factories

#Region "Konstanten"

    Private Const C_DMSDOC_LOCK_SUBDIR_OLD1 As String = "DMSDocLocks"
    Private Const C_DMSDOC_LOCK_SUBDIR As String = "EADocLocks"

#End Region 'Konstanten

#Region "Methode"


    ''' <summary>
    ''' Creation errors are reported through ErrorMessage and not rethrown. The engine is returned
    ''' only if its Version is non-empty and its Status is True; in every other case the result is
    ''' Nothing.
    ''' </summary>
    Public Shared Function CreateOCREngineLocalIfAny() As common.out.IOCR
        Dim ocr As common.out.IOCR = Nothing
        Try
            ocr = common.out.FileConversion.CreateOCREngine(Nothing)
        Catch ex As Exception
            ErrorMessage(ex, True)
        End Try

        If ocr IsNot Nothing AndAlso Not String.IsNullOrEmpty(ocr.Version) Then
            clsDebug().Trace("CreateOCREngineLocalIfAny", String.Format("Version: {0}, OCR.Status: {1}", ocr.Version, ocr.Status))
            If Not ocr.Status Then
                ocr = Nothing
                clsDebug().Trace("CreateOCREngineLocalIfAny", "OCR.Status=false")
            End If
        ElseIf ocr Is Nothing Then
            clsDebug().Trace("CreateOCREngineLocalIfAny", "OCR Engine can not be created")
        Else
            ocr = Nothing
            clsDebug().Trace("CreateOCREngineLocalIfAny", "ocr.Version not defined")
        End If

        Return ocr

    End Function

    ''' <summary>
    ''' Same acceptance rule as CreateOCREngineLocalIfAny. It tries to create nothing at all when
    ''' the configured engine is None.
    ''' </summary>
    Public Shared Function CreateOCREngine() As common.out.IOCR
        Dim ocr As common.out.IOCR = Nothing

        If Not DMSSettings.OCREngine.Equals(DMSSettings.OCREngines.None) Then
            Try
                ocr = common.out.FileConversion.CreateOCREngine(Nothing)
            Catch ex As Exception
                ErrorMessage(ex, True)
            End Try

            If ocr IsNot Nothing AndAlso Not String.IsNullOrEmpty(ocr.Version) Then
                If Not ocr.Status Then
                    ocr = Nothing
                    clsDebug().Trace("QueryFullText...File(1)", "OCR.Status=false")
                End If
            ElseIf ocr Is Nothing Then
                clsDebug().Trace("QueryFullText...File(1)", "OCR Engine can not be created")
            Else
                ocr = Nothing
                clsDebug().Trace("QueryFullText...File(1)", "ocr.Version not defined")
            End If
        End If

        Return ocr

    End Function

    ''' <summary>
    ''' The lock file lives in a "sperren" subfolder of the workstation lock path. That folder is
    ''' created first so the FileLock has a directory to write into.
    ''' </summary>
    Public Shared Function CreateFileLock(ByVal filenameWithoutDirectory As String) As FileLock
        Dim lockdir As String = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.LockFilePath, "sperren")
        RARuntime.Instance.RACreatePath(lockdir)
        lockdir = StringExtensions.CombinePath(lockdir, filenameWithoutDirectory)
        Return New FileLock(lockdir)
    End Function

    Public Shared Function GetDMSDocFileLockPath() As String
        ' A Static local keeps the computed path across calls. It is recomputed only while it is
        ' still empty.
        Static _DMSDocFileLockPath As String = String.Empty
        If String.IsNullOrEmpty(_DMSDocFileLockPath) Then
            ' The data source is opened only to read its archive subdirectory and is disposed
            ' straight away. The path is archive path, then that subdirectory, then
            ' C_DMSDOC_LOCK_SUBDIR.
            Using dms As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
                _DMSDocFileLockPath = Path.Combine(Path.Combine(Main.Settings.sDMSArchivPath, dms.ArchivFilesRelativeSubDir), C_DMSDOC_LOCK_SUBDIR)
            End Using
        End If
        Return _DMSDocFileLockPath
    End Function

    Public Shared Function CreateDMSDocFileLock(ByVal sFNameOnlyNoExt As String) As common.out.Locks.FileLock
        Dim lockdir As String = GetDMSDocFileLockPath()
        If Not Directory.Exists(lockdir) Then Directory.CreateDirectory(lockdir)
        ' The lock file is named after the document plus ".lck", so "A123" becomes "A123.lck" in
        ' the shared lock folder.
        Return New Locks.ALiveFileLock(Path.Combine(lockdir, sFNameOnlyNoExt & ".lck"))
    End Function

#End Region 'Methode

End Class
