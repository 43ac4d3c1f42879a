' Copies user, rights and other basic configuration files into a dated backup folder under the Dat
' path, then prunes old backups. TryBackupBasicFiles uses one folder per day and prefixes each
' copy with the time of the run. Copies taken from the pool also get the pool name, so repeated
' runs on one day and different pools do not overwrite each other. After copying, it hands the
' backup root to OldBackupFolderDeleter and removes the LOGFILES\CR folder once enough dated
' backups exist in the new place. Every step catches its own exceptions and reports them through
' TryMonitorInLogFile instead of throwing.
Imports System.Globalization
Imports System.IO

Partial Friend Module Utils

    ''' <summary>
    ''' Sichern der Benutzer, oder rechte.ini 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub TryBackupBasicFiles()

        Try

            ' Backups of every day sit under DatPath\rasich\CR, with one subfolder per day named
            ' in yyyy-MM-dd form.
            Dim baseBackupFolder = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "rasich\CR")
            RAclsPublic.Instance.TryMonitorInLogFile("TryBackupBasicFiles", {RARuntime.Instance.RAPlatz.sPoolPath})
            Dim backupFolderFormat = "yyyy-MM-dd"
            ' Upper-casing affects only the letters of the base path; the date part has none, so
            ' the folder names still parse in GetNumberOfBackupsInDirectory.
            Dim currentBackupFolder As String = Path.Combine(baseBackupFolder, DateTime.Now.ToString(backupFolderFormat)).ToUpper
            ' The time prefix goes down to milliseconds, e.g. "143005123_benutzer.ini", so several
            ' runs on the same day write to different files.
            Dim timeOfBackup As String = DateTime.Now.ToString("HHmmssfff")
            ' Empty when pool and Dat path coincide, which then gives names like
            ' "143005123__rechte.ini".
            Dim poolName = TryGetPoolName()

            'Benutzer/BENUTZER.INI
            TryBackupFile(Path.Combine(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer"), "Benutzer.INI").ToUpper, Path.Combine(currentBackupFolder, _
                                                                                                         String.Format("{0}_benutzer.ini", timeOfBackup)))
            'Benutzer/BENUTZER.XML
            TryBackupFile(Path.Combine(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer"), "Benutzer.XML").ToUpper, Path.Combine(currentBackupFolder, _
                                                                                                         String.Format("{0}_benutzer.xml", timeOfBackup)))
            'POOL/BENUTZER/32PA.INI
            TryBackupFile(Path.Combine(Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), "32pa.ini").ToUpper, Path.Combine(currentBackupFolder, _
                                                                                                         String.Format("{0}_{1}_32pa.ini", timeOfBackup, poolName)))
            'POOL/RECHTE.INI
            TryBackupFile(Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Rechte.INI").ToUpper, Path.Combine(currentBackupFolder, _
                                                                                                         String.Format("{0}_{1}_rechte.ini", timeOfBackup, poolName)))
            'Standard/sbtermin.TXT
            TryBackupFile(Path.Combine(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Standard"), "sbtermin.TXT").ToUpper(), Path.Combine(currentBackupFolder, _
                                                                                                         String.Format("{0}_sbtermin.txt", timeOfBackup)))

            'Standard/sbtermin.XML
            TryBackupFile(Path.Combine(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Standard"), "sbtermin.XML").ToUpper(), Path.Combine(currentBackupFolder, _
                                                                                                         String.Format("{0}_sbtermin.xml", timeOfBackup)))

            'POOL/Benutzer/global.INI
            TryBackupFile(Path.Combine(Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer"), "Global.INI").ToUpper, Path.Combine(currentBackupFolder, _
                                                                                                                        String.Format("{0}_{1}_global.ini", timeOfBackup, poolName)))

            ' Receives the backup root, the same yyyy-MM-dd folder format, the number 10 and a
            ' 31-day span; its deletion rules are defined in that class.
            Dim folderDeleter As IOldBackupsDeleter = New OldBackupFolderDeleter(baseBackupFolder, backupFolderFormat, 10, TimeSpan.FromDays(31), New DirectoryUtilFileSystem())
            folderDeleter.Delete()
            ' Runs after the new backup exists, so the day just written counts toward the
            ' threshold checked there.
            DeleteObsoleteBackupDirectory(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "LOGFILES\CR"), baseBackupFolder, backupFolderFormat)


        Catch ex As Exception
            ' Any exception ends the run early, skipping the remaining copies, the pruning and the
            ' LOGFILES cleanup; only the message is logged.
            RAclsPublic.Instance.TryMonitorInLogFile("TryBackupBasicFiles", {"ERR", String.Empty, ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Löschen des LOGFILES/CR Ordners in der DAT (Da Backups dort schon immer in der pool liegen!)
    ''' </summary>
    ''' <param name="obsoleteBackupBaseDir"></param>
    ''' <param name="currentBackupBaseDir"></param>
    ''' <param name="backupFolderFormat"></param>
    ''' <remarks></remarks>
    Private Sub DeleteObsoleteBackupDirectory(obsoleteBackupBaseDir As String, currentBackupBaseDir As String, backupFolderFormat As String)
        Try
            If Directory.Exists(obsoleteBackupBaseDir) Then
                Dim numberOfBackups = GetNumberOfBackupsInDirectory(currentBackupBaseDir, backupFolderFormat)
                ' The LOGFILES\CR tree is deleted recursively only once the current backup root
                ' holds at least 10 day folders, so it stays until the new location has that many.
                If numberOfBackups >= 10 Then
                    RAclsPublic.Instance.TryMonitorInLogFile("DeleteObsoleteBackupDirectory", {"Trying to delete obsolete backup folder: " & obsoleteBackupBaseDir})

                    Directory.Delete(obsoleteBackupBaseDir, True)
                End If
            End If
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("DeleteObsoleteBackupDirectory", {"ERR", ex.ToString})
        End Try

    End Sub

    Private Function GetNumberOfBackupsInDirectory(backupBaseDir As String, backupFolderFormat As String) As Integer
        ' Counts only subfolders whose name parses exactly in the folder format under the current
        ' culture; other folders are ignored. A missing root throws, and the caller's catch
        ' handles it.
        Return Directory.GetDirectories(backupBaseDir).Count(
                    Function(d) DateTime.TryParseExact(
                                    Path.GetFileName(d), backupFolderFormat,
                                    Nothing, DateTimeStyles.None, New DateTime))
    End Function


    Private Function TryGetPoolName() As String

        Try

            ' No pool name is used when the pool is the Dat folder itself.
            If (RARuntime.Instance.RAPlatz.sDatPath.Equals(RARuntime.Instance.RAPlatz.sPoolPath, StringComparison.OrdinalIgnoreCase)) Then Return String.Empty

            ' Removes the Dat path and all separators from the lower-cased pool path: Dat "C:\Dat"
            ' with pool "C:\Dat\Pool1" gives "pool1", while a pool "D:\P1" outside Dat gives
            ' "d:p1".
            Return (RARuntime.Instance.RAPlatz.sPoolPath.ToLower().Replace(RARuntime.Instance.RAPlatz.sDatPath.ToLower(), String.Empty).Replace(Path.DirectorySeparatorChar.ToString(), String.Empty))

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("TryGetPoolName", {"ERR", String.Empty, ex.Message})
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Kopieren einer Datei
    ''' </summary>
    ''' <param name="sourceFilePath">Quelle</param>
    ''' <param name="targetFilePath">Ziel</param>
    ''' <remarks></remarks>
    Friend Sub TryBackupFile(sourceFilePath As String, targetFilePath As String)
        ' Any failure in this copy is logged and swallowed, so TryBackupBasicFiles goes on with
        ' the remaining files.
        Try
            'Existiert Quell-Datei nicht, vergiss es :-)
            If String.IsNullOrEmpty(sourceFilePath) OrElse Not (File.Exists(sourceFilePath)) Then Return
            'Ziel kann nicht ermittelt werden: Vergiss es :-)
            If String.IsNullOrEmpty(targetFilePath) Then Return
            'Ziel-Verzeichnis ermitteln
            Dim targetDirectory = Path.GetDirectoryName(targetFilePath)

            'Zielverzeichnis anlegen. Wird nur angelegt, wenn NICHT vorhanden
            If Not Directory.Exists(targetDirectory) Then Directory.CreateDirectory(targetDirectory)

            'Zieldatei überschreiben, falls schon vorhanden!!!
            'Nicht vorhandene Quell-Dateien führen zu einem Absturz
            If File.Exists(sourceFilePath) Then File.Copy(sourceFilePath, targetFilePath, True)

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("TryBackupFile", {"ERR", String.Empty, ex.Message})
        End Try
    End Sub
End Module
