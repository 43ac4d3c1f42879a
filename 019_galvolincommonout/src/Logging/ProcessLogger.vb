Imports System.IO
Imports galvolin.common.ramain


Namespace Logging
	''' <summary>
	''' Process-wide static facade over one LoggerEx. The file name is built from the process name
	''' plus month and two-digit year.
	''' </summary>
	Public Class ProcessLogger
		Private Shared _logger As LoggerEx = Nothing
		Private Shared _loggerSyncLock As New Object()
		Private Shared _File As String

		''' <summary>
		''' Runs once, on first use of the type. The name is fixed then, so a process running past
		''' month end keeps its starting month's file.
		''' </summary>
		Shared Sub New() ' Nur einmal aufgerufen

			Dim sProcessName As String = System.Diagnostics.Process.GetCurrentProcess().ProcessName

			' An exception from LogfilePath here becomes a TypeInitializationException on every
			' later use of ProcessLogger.
			Dim sLogdir As String = LogfilePath()

			' Das System BEREINIGT, und LÖSCHT ALTE LOGDATEIEN.
			cleanUpOldLogs(sLogdir, sProcessName) ' Löscht Logdateien, die älter als 60 Tage sind

			' Die einzigste Stelle im ganzen Code, wo der Dateiname definiert/ausgezeichent ist, ist hier-
			OutputFilename = CombinePath(sLogdir, $"{sProcessName}_{DateTime.Now:MM-yy}.log") ' enthält den vollen Dateinamen
		End Sub

#Region "Methods for LoggerEx"

		Public Shared Sub LogError(ByVal format As String, ByVal ParamArray args() As Object)
			' Every call is serialised on one lock, so LoggerEx and its unsynchronised pattern
			' cache are used by one thread at a time.
			SyncLock _loggerSyncLock
				TheLogger().LogError(format, args)
			End SyncLock
		End Sub

		Public Shared Sub LogError(ByVal ex As System.Exception, ByVal message As String)
			SyncLock _loggerSyncLock
				TheLogger().LogError(ex, message)
			End SyncLock
		End Sub

		Public Shared Sub LogError(ByVal ex As System.Exception)
			SyncLock _loggerSyncLock
				TheLogger().LogError(ex)
			End SyncLock
		End Sub

		Public Shared Sub LogError(ByVal message As String)
			SyncLock _loggerSyncLock
				TheLogger().LogError(message)
			End SyncLock
		End Sub

		Public Shared Sub LogInfo(ByVal message As String)
			SyncLock _loggerSyncLock
				TheLogger().LogInfo(message)
			End SyncLock
		End Sub

		Public Shared Sub LogInfo(ByVal format As String, ByVal ParamArray args() As Object)
			SyncLock _loggerSyncLock
				TheLogger().LogInfo(format, args)
			End SyncLock
		End Sub

		Public Shared Sub LogWarning(ByVal message As String)
			SyncLock _loggerSyncLock
				TheLogger().LogWarning(message)
			End SyncLock
		End Sub

		Public Shared Sub LogWarning(ByVal format As String, ByVal ParamArray args() As Object)
			SyncLock _loggerSyncLock
				TheLogger().LogWarning(format, args)
			End SyncLock
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Die einzigste Stelle im ganzen Code, wo der Dateiname definiert/ausgezeichnet ist.
		''' </summary>
		''' <returns>Enthält den vollen Dateinamen</returns>
		''' <remarks>Das System BEREINIGT, und LÖSCHT ALTE LOGDATEIEN.
		''' Vom derzeitig laufenden Prozess/Progname abhängig.</remarks>
		Public Shared Property OutputFilename() As String
			Get
				SyncLock _loggerSyncLock
					Return _File
				End SyncLock
			End Get

			Set
				SyncLock _loggerSyncLock
					_File = Value
					' The next log call builds a new LoggerEx for the new file. The previous
					' file's appender stays in its repository.
					_logger = Nothing
				End SyncLock
			End Set
		End Property


		''' <summary>
		''' Returns the Path of the folder where all Logfiles are placed.
		''' NO Returning nullorempty (Creates the Folder if it not exists).
		''' </summary>
		''' <returns>Path of folder of ALL Logfiles</returns>
		Public Shared ReadOnly Property LogfilePath As String
			Get
				Dim sPath As String = RARuntime.Instance.RAPlatz.LogfilePath

				' A relative path has an empty root and also takes the fallback, as does a missing
				' drive.
				If (Not Directory.Exists(Path.GetPathRoot(sPath))) Then
					Dim sTmpPath = Environment.GetEnvironmentVariable("UserProfile")
					If (Not String.IsNullOrEmpty(sTmpPath)) Then
						sPath = CombinePath(sTmpPath, "SELVOLIO\logfiles")
					Else
						sPath = CombinePath(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra\logfiles")
					End If
				End If

				If (Not Directory.Exists(sPath)) Then
					Directory.CreateDirectory(sPath)
				End If

				Return sPath
			End Get
		End Property


		Private Shared ReadOnly Property TheLogger As LoggerEx
			Get
				SyncLock _loggerSyncLock
					' Created lazily on first log call; the template lacking the appender leaves a
					' LoggerEx that writes nothing.
					If (_logger Is Nothing) Then
						_logger = New LoggerEx(OutputFilename)
					End If
					Return _logger
				End SyncLock
			End Get
		End Property


#End Region

		''' <summary>
		''' Löscht alle alten Logdateien aus der Logdir, die älter sind als *iOlderThanDays* (Parameter)
		''' </summary>
		''' <param name="sLogDir">Die Logdir, in der die Logdateien gelöscht werden, OPTIONAL (default = Nothing), Die Funktion ermittelt den Ordner dann*)</param>
		''' <param name="sLogBaseNameWithoutExt">Der Logdateiname, ohne Erweiterung wird er zum Suchmuster, siehe Beispiel</param>
		''' <param name="iOlderThanDays">Wie alt die Logdateien sind, die gelöscht werden sollen, optional (default = 60)</param>
		''' <remarks>* = dann "muss" <paramref name="sLogBaseNameWithoutExt"/> schon ein (Datei)Pfad enthalten ! Passendes Beispielaufruf:
		''' <example>cleanUpOldLogs(Nothing, "c:\temp\hallo_world.log", 90) ergibt einen Suchmuster von "hallo_world*.*".</example></remarks>
		Public Shared Sub cleanUpOldLogs(ByVal sLogDir As String, ByVal sLogBaseNameWithoutExt As String, Optional ByVal iOlderThanDays As Integer = 60)
			Try
				Dim sCleandir = sLogDir

				If (String.IsNullOrEmpty(sCleandir)) Then ' Falls KEIN Ordner als Parameter übergeben wurde, so nehmen wir den Ordner aus dem Basedateiname.
					sCleandir = Path.GetDirectoryName(sLogBaseNameWithoutExt)
				End If

				' A Nothing or empty directory fails this test, so nothing is deleted.
				If (Directory.Exists(sCleandir)) Then
					' The prefix also matches files of other processes whose names begin with the
					' same text.
					Dim sSearchPattern = Path.GetFileNameWithoutExtension(sLogBaseNameWithoutExt) + "*.*" ' defaultPattern im Format: "NotificationServer*.*"
					Dim dtUtcNow = DateTime.UtcNow ' aktuelles Datum und Zeit

					Dim sLogFiles As String() = Directory.GetFiles(sCleandir, sSearchPattern)

					For Each sLogfile As String In sLogFiles
						' Per-file failures, such as a file in use, are skipped so the remaining
						' files are still checked.
						Try ' Ohne große Fehlermeldung
							Dim fiLogfile As New FileInfo(sLogfile)

							' Alle Logdateien löschen, die älter als xx Tage sind.
							Dim iDaysDiff = (dtUtcNow - fiLogfile.LastWriteTimeUtc).Days ' Differenz. Datum aktuell und LogDatei in Tage (Differenz)
							If (iDaysDiff > iOlderThanDays) Then
								fiLogfile.Delete()
							End If
						Catch
						End Try
					Next
				End If

			Catch ex As Exception
			End Try
		End Sub

	End Class
End Namespace
