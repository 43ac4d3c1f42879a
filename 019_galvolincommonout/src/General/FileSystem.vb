' Provides file-system helpers for the application: deleting files now or at process exit,
' generating unique temporary and destination names, clearing read-only flags, moving files, and
' starting executables either directly or through a launcher found via the registry. Paths that
' cannot be deleted right away go into the shared _FilesToDelete queue. CleanUp writes that queue
' to a temporary list file and hands it to an external executable with /delete. CleanUp is
' registered once through OnProcessExit in the shared constructor, and again on AppDomain exit and
' unhandled-exception events the first time a path is queued. IO failures are rewritten by
' HandleIOException so the message names the processes holding the file.
Imports System.ComponentModel
Imports System.IO
Imports System.Security
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain

Namespace General

	Public Class FileSystem
		''' <summary>
		''' Treats two Process objects as equal when their Ids match. Except uses it to find
		''' processes that appear after a snapshot, even though each GetProcessesByName call returns
		''' new Process instances.
		''' </summary>
		Private Class ProcessComparer
			Implements IEqualityComparer(Of Process)
			Public Shared Instance As New ProcessComparer()

			Public Shared Sub CreateInstance()
				Instance = New ProcessComparer()
			End Sub

			Public Overloads Function Equals(x As Process, y As Process) As Boolean Implements IEqualityComparer(Of Process).Equals
				Return (x.Id = y.Id)
			End Function

			Public Overloads Function GetHashCode(obj As Process) As Integer Implements IEqualityComparer(Of Process).GetHashCode
				Return obj.Id.GetHashCode()
			End Function
		End Class

		''' <summary>
		''' Runs once before the first use of FileSystem, so CleanUp is hooked into OnProcessExit
		''' even if nothing ever calls setProcessExitHandler.
		''' </summary>
		Shared Sub New()
			OnProcessExit.AddAction(New Action(AddressOf CleanUp))
		End Sub

		''' <summary>
		''' Returns True when the file was deleted or did not exist, and False otherwise, because
		''' _delFile returns Nothing on a swallowed failure. Whatever the outcome, the Finally block
		''' queues any file that still exists, or whose existence check itself throws, for deletion
		''' at process end.
		''' </summary>
		Public Shared Function KillFile(sDateiname As String, Optional throwexception As Boolean = False) As Boolean
			Trace.clsDebug.Trace(XPtraceSysDebug.Enter, "KillFile", sDateiname)
			Try
				Return _delFile(sDateiname, throwexception)
			Finally
				Try
					If System.IO.File.Exists(sDateiname) Then
						KillFileOnProcessEnd(sDateiname)
					End If
				Catch e As Exception
					KillFileOnProcessEnd(sDateiname)
				End Try

				If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.Leave) Then
					Trace.clsDebug.Monitor("KillFile")
				End If
			End Try
		End Function

		''' <summary>
		''' Entries are only collected here. They are removed when CleanUp runs. Calling
		''' setProcessExitHandler first guarantees some exit hook will process the queue.
		''' </summary>
		Public Shared Sub KillFileOnProcessEnd(sDateiname As String)
			setProcessExitHandler()
			_FilesToDelete.Enqueue(sDateiname)
		End Sub

		''' <summary>
		''' Directories share the file queue. The path goes through RAAddBackSlash before it is
		''' queued, so the list handed to the deleting executable contains the normalised form.
		''' </summary>
		Public Shared Sub KillDirectoryOnProcessEnd(sDir As String)
			setProcessExitHandler()
			_FilesToDelete.Enqueue(RARuntime.Instance.RAAddBackSlash(sDir))
		End Sub

		<Description("Ermöglicht das Starten einer Exe innerhalb der Virtualisierung von Spoon")>
		Public Shared Sub StartExecutableInSpoonEnvironment(ByVal executablePath As String, ByVal parameter As String, bWaitForTerminate As Boolean)
			If Not bWaitForTerminate Then
				StartExecutableInSpoonEnvironment(executablePath, parameter)
			Else
				Trace.clsDebug.Trace(XPtraceSysDebug.Enter, "StartExecutableInSpoonEnvironment", executablePath)
				' Ermitteln ob die Datei lokal existiert (wenn ja dann von Spoon belassen, wenn nein out path ermitteln und Spoon umgehen
				Dim bExecutableExists As Boolean = File.Exists(executablePath)

				Try
					' The name is taken before executablePath is replaced by the launcher path. It
					' is later used to look for the real target process by name.
					Dim sProcess As String = System.IO.Path.GetFileNameWithoutExtension(executablePath)

					If bExecutableExists Then
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Starting Exe from inside of selvolio")
					Else
						' Parameter anpassen damit der richtige prozess für das 32bit access verwendet wird
						If Not String.IsNullOrEmpty(parameter) Then
							parameter = String.Format(" /XShellEx=""{0}"" {1}", executablePath, parameter)
						Else
							parameter = String.Format(" /XShellEx=""{0}""", executablePath)
						End If

						Dim r As New RAclsRegistry
						executablePath = String.Empty
						r.QueryUserInformationString("Global", "Exera", executablePath)
						If Not executablePath.EndsWith(Path.DirectorySeparatorChar & "ra", StringComparison.CurrentCultureIgnoreCase) Then
							executablePath = System.IO.Path.Combine(executablePath, "ra")
						End If
						executablePath = executablePath.CombinePath("winexe").CombinePath("rmx.32ra.exe")
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Starting Exe out of selvolio")
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "path=" & executablePath)
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "parameter=" & parameter.RANoNothing())
					End If

					Dim p1 As Process = Nothing

					If bExecutableExists Then
						p1 = CreateProcess(executablePath, parameter)

						p1.Start()

						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Waiting for process end >>")
						p1.WaitForExit()
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Waiting for process end <<")

						Return
					End If

					' The named mutex serialises this snapshot, start and search sequence across
					' processes. Without it, two concurrent callers starting the same program
					' could each pick up the other's new process.
					Dim spoonMutex As New Mutex(False, "StartExecutableInSpoonEnvironment")
					spoonMutex.TryEnter(-1)

					' Snapshot of processes with the target name that already exist before the
					' start. Only a process not in this list counts as the one just started.
					Dim sList1 As Process() = Process.GetProcessesByName(sProcess)

					p1 = CreateProcess(executablePath, parameter)

					p1.Start()

					' irgendwie könnte er es nicht kommunizieren, deshalb dieses Provisorium:
					p1 = Nothing
					While p1 Is Nothing
						If sList1 IsNot Nothing AndAlso sList1.Any() Then
							p1 = Process.GetProcessesByName(sProcess).Except(sList1, ProcessComparer.Instance).FirstOrDefault()
						Else
							p1 = Process.GetProcessesByName(sProcess).FirstOrDefault()
						End If
					End While
					spoonMutex.ReleaseMutex()

					' HasExited is polled every 100 ms, because the process was found by lookup
					' rather than started through this Process object.
					If p1 IsNot Nothing Then
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Waiting for process end >>")
						While Not p1.HasExited
							Thread.Sleep(100)
						End While
						Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Waiting for process end <<")
					End If
				Finally
					Trace.clsDebug.Trace(XPtraceSysDebug.Leave, "StartExecutableInSpoonEnvironment", "")
				End Try
			End If
		End Sub

		''' <summary>
		''' Sets Arguments only for a non-empty parameter, so Nothing and "" both leave the default
		''' arguments.
		''' </summary>
		Private Shared Function CreateProcess(ByVal executablePath As String, ByVal parameter As String) As STAProcess
			Dim p As New STAProcess
			p.StartInfo.FileName = executablePath
			If Not String.IsNullOrEmpty(parameter) Then
				p.StartInfo.Arguments = parameter
			End If
			Return p
		End Function

		<Description("Ermöglicht das Starten einer Exe innerhalb der Virtualisierung von Spoon")>
		Public Shared Sub StartExecutableInSpoonEnvironment(ByVal executablePath As String, ByVal parameter As String)

			Trace.clsDebug.Trace(XPtraceSysDebug.Enter, "StartExecutableInSpoonEnvironment", executablePath)

			Try

				If File.Exists(executablePath) Then
					Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Starting Exe from inside of selvolio")
				Else
					' Parameter anpassen damit der richtige prozess für das 32bit access verwendet wird
					If Not String.IsNullOrEmpty(parameter) Then
						parameter = String.Format(" /XShellEx=""{0}"" {1}", executablePath, parameter)
					Else
						parameter = String.Format(" /XShellEx=""{0}""", executablePath)
					End If

					Dim r As New RAclsRegistry
					executablePath = String.Empty
					r.QueryUserInformationString("Global", "Exera", executablePath)
					If Not executablePath.EndsWith(Path.DirectorySeparatorChar & "ra", StringComparison.CurrentCultureIgnoreCase) Then
						executablePath = System.IO.Path.Combine(executablePath, "ra")
					End If
					executablePath = executablePath.CombinePath("winexe").CombinePath("rmx.32ra.exe")
					Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "Starting Exe out of selvolio")
					Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "path=" & executablePath)
					Trace.clsDebug.Trace("StartExecutableInSpoonEnvironment", "parameter=" & parameter.RANoNothing())
				End If

				Dim p As New STAProcess
				If Not String.IsNullOrEmpty(parameter) Then
					p.StartInfo = New System.Diagnostics.ProcessStartInfo(executablePath, parameter)
				Else
					p.StartInfo = New System.Diagnostics.ProcessStartInfo(executablePath)
				End If
				p.Start()
			Finally
				Trace.clsDebug.Trace(XPtraceSysDebug.Leave, "StartExecutableInSpoonEnvironment", "")
			End Try

		End Sub

		Public Shared Sub StartExecutableInSpoonEnvironment(ByVal executablePath As String)
			StartExecutableInSpoonEnvironment(executablePath, Nothing)
		End Sub

		''' <summary>
		''' Serialises name generation so that the Sleep(1) below spaces out the timestamps of
		''' concurrent callers.
		''' </summary>
		Private Shared _GetTempFileLock As New Object()
		Public Shared Function GetTempFileOrDirectoryName(ByVal sExtension As String, ByVal sPrefix As String) As String
			Return GetTempFileOrDirectoryName(RARuntime.Instance.RATempPath, sExtension, sPrefix)
		End Function

		''' <summary>
		''' The name is prefix + hex of (Ticks \ 1000) Mod 10000000, in 100 µs units that repeat
		''' every 1000 seconds, + extension. A dot is added to the extension when missing. For
		''' example, Ticks ending in …0012345678 gives 12345 = 3039, so prefix "ab" and "txt"
		''' produce ab3039.txt. Uniqueness is not checked here. The GetTemp* callers loop until
		''' RAFileExist or RADirExist returns 0.
		''' </summary>
		Public Shared Function GetTempFileOrDirectoryName(ByVal directory As String, ByVal sExtension As String, ByVal sPrefix As String) As String
			SyncLock _GetTempFileLock
				Thread.Sleep(1)
				If Not String.IsNullOrEmpty(sExtension) AndAlso Not sExtension.StartsWith(".") Then
					sExtension = "." & sExtension
				End If
				Return Path.Combine(directory, sPrefix & (DateTime.Now.Ticks \ 1000 Mod 10000000).ToString("X") & sExtension)
			End SyncLock
		End Function

		''' <summary>
		''' File names get the prefix "out&amp;" ahead of sPrefix. The directory variants below do
		''' not.
		''' </summary>
		Public Shared Function GetTempFile(ByVal directory As String, ByVal sExtension As String, ByVal sPrefix As String) As String
			Dim sFname As String = ""

			Do
				sFname = GetTempFileOrDirectoryName(directory, sExtension, "out&" & sPrefix)
			Loop While RARuntime.Instance.RAFileExist(sFname) <> 0

			Return sFname
		End Function

		Public Shared Function GetTempDir(directory As String, sExtension As String, sPrefix As String) As String
			Dim sFname As String = ""

			Do
				sFname = GetTempFileOrDirectoryName(directory, sExtension, sPrefix)
			Loop While RARuntime.Instance.RADirExist(sFname) <> 0

			Return sFname
		End Function

		Public Shared Function GetTempFile(ByVal sExtension As String, ByVal sPrefix As String) As String
			Dim sFname As String = ""

			Do
				sFname = GetTempFileOrDirectoryName(sExtension, "out&" & sPrefix)
			Loop While RARuntime.Instance.RAFileExist(sFname) <> 0

			Return sFname
		End Function

		''' <summary>
		''' With the defaults, this yields a bare hex name in RATempPath.
		''' </summary>
		Public Shared Function GetTempDir(Optional sExtension As String = "", Optional sPrefix As String = "") As String
			Dim sFname As String = ""

			Do
				sFname = GetTempFileOrDirectoryName(sExtension, sPrefix)
			Loop While RARuntime.Instance.RADirExist(sFname) <> 0

			Return sFname
		End Function

		<[Obsolete]("galvolin.common.out.General.OnProcessExit.ProcessExit benutzen")>
		Public Shared Sub ProzessEnding()
			'Tu hier etwas wenn der Prozeß stoppt
			OnProcessExit.ProcessExit()
		End Sub

		''' <summary>
		''' Appends " (1)", " (2)" and so on until no file exists. sExt must contain its own dot.
		''' For example, report and .pdf try report.pdf, then report (1).pdf.
		''' </summary>
		Public Shared Function MakeUniqueFilename(sDestDir As String, sFNameOnly As String, sExt As String) As String
			Dim sDestFname As String
			Dim i As Integer = 0

			Do
				Dim sFname As String = sFNameOnly & CStr(IIf(i = 0, "", " (" & i.ToString() & ")")) & sExt
				sDestFname = Path.Combine(sDestDir, sFname)
				i += 1

			Loop While System.IO.File.Exists(sDestFname)

			Return sDestFname
		End Function

		Public Shared Function GetProcessesUsingFile(fName As String) As IEnumerable(Of Process)
			Return RstManager.GetProcessesUsingFile(fName)
		End Function

		''' <summary>
		''' Clears the read-only flag first, so a read-only source can still be moved. Security and
		''' access errors are rethrown with the paths in the message.
		''' </summary>
		Public Shared Sub MoveFile(source As String, target As String)
			Dim fiSource = New FileInfo(source)
			UnprotectFile(fiSource)
			Try
				fiSource.MoveTo(target)
			Catch ex As IOException
			Catch ex As SecurityException
				Throw New SecurityException(String.Format("Dem Benutzer fehlt die Berechtigung die Datei ""{0}"" zu verschieben", fiSource.FullName))
			Catch ex As UnauthorizedAccessException
				Throw New UnauthorizedAccessException(String.Format("Datei ""{0}"" kann nicht verschoben werden da die Zieldatei ""{1}"" ein Verzeichnis ist", source, target))
			End Try
		End Sub

		''' <summary>
		''' Unlike KillFile, this passes throwexception=True, so every failure reaches the caller as
		''' an exception and nothing is queued for later deletion.
		''' </summary>
		Public Shared Sub DeleteFileEvenIfProtectedWithRightsChecking(ByVal sDateiname As String)
			If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.Enter) Then
				Trace.clsDebug.Monitor("DeleteFileEvenIfProtected", sDateiname)
			End If
			Try
				Call _delFile(sDateiname, True)

			Finally
				If Trace.clsDebug.RADebugFlag(XPtraceSysDebug.Leave) Then
					Trace.clsDebug.Monitor("DeleteFileEvenIfProtected")
				End If
			End Try
		End Sub

		''' <summary>
		''' The Static flag makes the handlers attach only on the first call. VB's relaxed delegate
		''' conversion lets ShutDownHandler's EventArgs signature serve the UnhandledException
		''' events too.
		''' </summary>
		Private Shared Sub setProcessExitHandler()
			Static _ProcessExitHandlerSet As Boolean = False
			If Not _ProcessExitHandlerSet Then
				'Prozess beenden registrieren. Soll das File wieder löschen...
				AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf ShutDownHandler
				AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf ShutDownHandler
				AddHandler Thread.GetDomain().UnhandledException, AddressOf ShutDownHandler

				_ProcessExitHandlerSet = True
			End If
		End Sub

		''' <summary>
		''' Shared between KillFileOnProcessEnd, KillDirectoryOnProcessEnd and CleanUp. It holds
		''' both file paths and directory paths.
		''' </summary>
		Private Shared _FilesToDelete As New Queue(Of String)

		Private Shared Sub ShutDownHandler(sender As Object, e As EventArgs)
			CleanUp()
		End Sub

		''' <summary>
		''' Can run more than once, once for each hook. The queue is cleared after the list file is
		''' written, so later calls only handle paths queued since then. The deleting executable is
		''' started without waiting, and start failures are only logged, so process exit continues.
		''' </summary>
		Public Shared Sub CleanUp()
			Trace.clsDebug.Monitor("CleanUp", "In")
			If _FilesToDelete.Count > 0 Then
				Dim fileListTemp = GetTempFile(".txt", "H3")
				File.WriteAllLines(fileListTemp, _FilesToDelete.ToArray())
				_FilesToDelete.Clear()
				Dim executable = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "7.central.generic.output") + ".exe"
				Trace.clsDebug.Trace("HandleFilesToDelete", "Starting " & executable)
				Try
					StartExecutableInSpoonEnvironment(executable, String.Format("/delete ""{0}""", fileListTemp))
				Catch ex As Exception
					Trace.ErrorMessage(ex, True)
				End Try
			End If
			Trace.clsDebug.Monitor("CleanUp", "Out")
		End Sub

		''' <summary>
		''' A failure to read attributes becomes UnauthorizedAccessException. When writing the
		''' attributes fails, each known exception type is mapped to an exception with the path in
		''' its message, and other exceptions are ignored.
		''' </summary>
		Public Shared Sub UnprotectFile(fi As FileInfo)
			Dim bReadOnly As Boolean = False

			'Schreibschutz check
			Try
				bReadOnly = (fi.Attributes.Contains(FileAttributes.ReadOnly))
			Catch ex As SecurityException
				Throw New UnauthorizedAccessException(String.Format("Dem Benutzer fehlt die Berechtigung die Dateiattribute der Datei ""{0}"" zu lesen", fi.FullName))
			End Try
			'Schreibschutz aufheben
			Try
				If bReadOnly Then
					fi.Attributes = fi.Attributes And (Not FileAttributes.ReadOnly)
					fi.Refresh()
				End If
			Catch ioEx As IOException
				Dim e As Exception = HandleIOException(fi.FullName, ioEx)
				' A newly built exception that has never been thrown has no TargetSite or stack
				' trace. Throwing and catching it once fills these in before it is logged. The
				' same exception is then thrown to the caller.
				If e.TargetSite Is Nothing Then
					Try
						Throw e
					Catch ex As Exception
						Trace.ErrorMessage(ex)
					End Try
				End If
				Throw e
			Catch ex As ArgumentException
				Throw New UnauthorizedAccessException(String.Format("Das Ändern der Dateiattribute der Datei ""{0}"" ist nicht möglich", fi.FullName))
			Catch ex As SecurityException
				Throw New UnauthorizedAccessException(String.Format("Dem Benutzer fehlt die Berechtigung den Schreibschutz der Datei ""{0}"" aufzuheben", fi.FullName))
			Catch ex As Exception
				' es konnte kein Schreibschutz aufgehoben werden, mal sehen, ob man später löschen kann
			End Try
		End Sub

		''' <summary>
		''' Returns the original exception unless RstManager names processes holding the file. In
		''' that case it returns a new IOException that wraps the original and says whether this
		''' process, another process or several processes hold the file. Errors during the lookup
		''' are logged, and the original exception is returned.
		''' </summary>
		Private Shared Function HandleIOException(sDateiname As String, ex As IOException) As Exception
			Dim ioException As IOException = ex
			Dim processesUsingFile As IEnumerable(Of Process) = Nothing
			Dim thisProcess As Integer = Nothing

			Try
				processesUsingFile = GetProcessesUsingFile(sDateiname)

				thisProcess = Process.GetCurrentProcess().Id
				Select Case processesUsingFile.Count()
					Case 0 ' z.B. nicht wegen Rechtefehler ist nicht lesbar
					Case 1
						Dim p = processesUsingFile.First()
						If Not p.Id.Equals(thisProcess) Then
							ioException = New IOException(String.Format("Die Datei ""{0}"" konnte nicht gelöscht werden, da sie von einem anderen Prozess (ProzessID: {1} Prozessname: {2}) verwendet wird.", sDateiname, p.Id, p.ProcessName), ex)

						Else
							ioException = New IOException(String.Format("Die Datei ""{0}"" konnte nicht gelöscht werden, da sie vom aktuellen Prozess (ProzessID: {1} Prozessname: {2}) verwendet wird.", sDateiname, p.Id, p.ProcessName), ex)
						End If
					Case Else
						If processesUsingFile.FirstOrDefault(Function(o) o.Id.Equals(thisProcess)) Is Nothing Then
							Dim otherProzessNames As String = String.Join(", ", processesUsingFile.Select(Function(item) item.ProcessName).ToArray())

							ioException = New IOException(String.Format("Die Datei ""{0}"" konnte nicht gelöscht werden, da sie von mehreren Prozessen verwendet wird ({1}).", sDateiname, otherProzessNames), ex)
						Else
							Dim otherProzessNames As String = String.Join(", ", processesUsingFile.Select(Function(item) item.ProcessName).ToArray())

							ioException = New IOException(String.Format("Die Datei ""{0}"" konnte nicht gelöscht werden, da sie vom aktuellen Prozess und andere verwendet wird (Prozesse: {1}).", sDateiname, otherProzessNames), ex)
						End If
				End Select

			Catch myEx As Exception
				Trace.ErrorMessage(myEx)
			End Try
			Return ioException
		End Function

		''' <summary>
		''' Empty or Nothing names skip all work and return Nothing, which is False for Boolean. A
		''' file that does not exist counts as deleted (True). With throwexception, failures surface
		''' as UnauthorizedAccessException, the enriched IOException or RAOutputException. Without
		''' it, they are only logged when RADat(283) contains the marker #_delFile.
		''' </summary>
		Private Shared Function _delFile(sDateiname As String, Optional throwexception As Boolean = False) As Boolean
			Trace.clsDebug.Trace(XPtraceSysDebug.Enter, "KillFile", sDateiname)

			If Not String.IsNullOrEmpty(sDateiname) Then
				Try
					Dim fi As New FileInfo(sDateiname)
					If fi.Exists Then
						File.Delete(sDateiname)
					End If
					Return (True)
				Catch unauthorizedEx As UnauthorizedAccessException
					If throwexception Then
						Throw New UnauthorizedAccessException(String.Format("Dem Benutzer fehlt die Berechtigung die Datei ""{0}"" zu löschen", sDateiname))
					End If
				Catch ioEx As IOException
					Dim e As Exception = HandleIOException(sDateiname, ioEx)
					If throwexception Then
						Throw e
					End If
					Try
						Throw e
					Catch ex As Exception
						If RARuntime.Instance.RADat(283).Contains("#_delFile") Then
							Trace.ErrorMessage(ex)
						End If
					End Try
				Catch ex As Exception
					If throwexception Then
						Throw New RAOutputException(String.Format("Die Datei ""{0}"" konnte nicht gelöscht werden", sDateiname), ex)
					Else
						If RARuntime.Instance.RADat(283).Contains("#_delFile") Then
							Trace.ErrorMessage(ex, True)
						End If
					End If

				End Try

			End If
			Return Nothing
		End Function
	End Class
End Namespace
