' Gathers the shared helpers of the DMS into one module whose output runs through one lazily built
' XPTrace: the ErrorMessage overloads, EA_DeBug and the log cleanup all trace through clsDebug,
' and only some overloads also show a message box. Deletion failures from KillFileEvenOnProcessEnd
' go into a list that a ProcessExit handler, attached on the first failure, works off when the
' process ends. Feature switches and window bounds are read and written through Main.Settings on
' each call, and SaveWindowBounds writes the "X;Y;W;H" value that RestoreWindowBounds parses. Temp
' and unique file names are only computed, not created, while LockDocument takes a lock file that
' the caller must release with UnlockDocument.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data

Namespace Global.galvolin.bu

    ''' <summary>
    ''' Helpers of the DMS (tracing, error output, temp and lock files, feature switches). Its members
    ''' are reached as Tools.X and, from galvolin.bu.dms, unqualified.
    ''' </summary>
    Public Module Tools

        ''' <summary>
        ''' Guards only the lazy creation of _clsDebug.
        ''' </summary>
        Private ReadOnly _lock As New Object
        ''' <summary>
        ''' Stays Nothing until the first access to clsDebug builds it.
        ''' </summary>
        Private _clsDebug As Global.galvolin.common.xptrace.XPTrace
        ''' <summary>
        ''' Paths whose deletion failed with an IO or access error, waiting to be deleted again at
        ''' process exit; all access locks the list itself.
        ''' </summary>
        Private ReadOnly _filesToKillOnExit As New List(Of String)
        ''' <summary>
        ''' Makes sure the ProcessExit handler is attached at most once; it is read and set only
        ''' while _filesToKillOnExit is locked.
        ''' </summary>
        Private _killHandlerAdded As Boolean

#Region "Trace and errors"
        ''' <summary>The trace flags of the DMS (RA E-Akte module).</summary>
        Public ReadOnly Property XPtraceAssemblyDebug As XPtraceAssemblyDebug
            Get
                Return XPtraceAssemblyDebug.Mod32EloAkt_Trace
            End Get
        End Property

        Public ReadOnly Property clsDebug As Global.galvolin.common.xptrace.XPTrace
            Get
                SyncLock _lock
                    ' Under the lock, two threads touching clsDebug first cannot each build an
                    ' XPTrace; it is made once with the name "dms" and the module's trace flag.
                    If _clsDebug Is Nothing Then _clsDebug = New Global.galvolin.common.xptrace.XPTrace("dms", XPtraceAssemblyDebug)
                    Return _clsDebug
                End SyncLock
            End Get
        End Property

        Public Sub EA_DeBug(ParamArray texts As String())
            ' The first text is passed as the trace's first argument and the rest are joined with
            ' spaces: EA_DeBug("Load", "id", "7") traces "Load" and "id 7". A call without texts
            ' traces two empty strings.
            clsDebug.Trace(XPtraceSysDebug.prMarker8, If(texts.Length > 0, texts(0), ""), String.Join(" ", texts.Skip(1)))
        End Sub

        ''' <summary>Name of the method that called the caller.</summary>
        Public Function shortCallerName() As String
            ' Skips two frames: frame 0 is this function and frame 1 its caller, so frame 2 is
            ' whoever called that caller. False leaves out file and line information.
            Dim frame = New StackFrame(2, False)
            Dim m = frame.GetMethod
            ' GetMethod gives Nothing when the stack is not that deep, and an empty name is
            ' returned then.
            Return If(m Is Nothing, String.Empty, m.Name)
        End Function

        ''' <summary>The messages of an exception and of all its inner exceptions, one a line.</summary>
        Public Function GetMessegesFromException(ex As Exception) As String
            Dim sb As New StringBuilder
            ' Walks down the InnerException chain: an outer "A" wrapping an inner "B" gives "A", a
            ' line break, then "B".
            While ex IsNot Nothing
                If sb.Length > 0 Then sb.AppendLine()
                sb.Append(ex.Message)
                ex = ex.InnerException
            End While
            Return sb.ToString
        End Function

        ''' <summary>Traces the exception; with bShowMessage it is shown to the user as well.</summary>
        <System.Runtime.CompilerServices.Extension>
        Public Sub ErrorMessage(ex As Exception, Optional bShowMessage As Boolean = False)
            ' Nothing is neither traced nor shown.
            If ex Is Nothing Then Return
            ' TargetSite is Nothing for an exception that was created but never thrown, hence the
            ' fallback name. ex.ToString adds the stack trace and the inner exceptions to the
            ' trace.
            clsDebug.Trace(XPtraceSysDebug.C_EXCEPTION_DEBUG, If(ex.TargetSite Is Nothing, "ErrorMessage", ex.TargetSite.Name), ex.ToString)
            If bShowMessage Then ShowErrorMessage(ex)
        End Sub

        ''' <summary>Traces the exception with a text saying what failed.</summary>
        <System.Runtime.CompilerServices.Extension>
        Public Sub ErrorMessage(ex As Exception, text As String)
            If ex Is Nothing Then Return
            ' The caller's text comes before the exception text, on its own line; this overload
            ' never shows a message box.
            clsDebug.Trace(XPtraceSysDebug.C_EXCEPTION_DEBUG, If(ex.TargetSite Is Nothing, "ErrorMessage", ex.TargetSite.Name), text & vbCrLf & ex.ToString)
        End Sub

        Public Sub ErrorMessage(text As String, Optional bShowMessage As Boolean = False)
            ' Inside this method, shortCallerName yields the method that called ErrorMessage, and
            ' that name becomes the trace entry's name.
            clsDebug.Trace(XPtraceSysDebug.C_EXCEPTION_DEBUG, shortCallerName(), text)
            ' Unlike ShowErrorMessage, this box is shown without checking
            ' Environment.UserInteractive.
            If bShowMessage Then MessageBox.Show(text, GetMainWindowCaption(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        Public Sub ErrorMessageWithMessagebox(ex As Exception)
            ErrorMessage(ex, True)
        End Sub

        Private Sub ShowErrorMessage(ex As Exception)
            ' In a non-interactive process, such as a service, no box is shown; the exception has
            ' been traced already.
            If Environment.UserInteractive Then
                MessageBox.Show(GetMessegesFromException(ex), GetMainWindowCaption(), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub

        ''' <summary>Folder of the log files.</summary>
        Public ReadOnly Property LogfilePath As String
            Get
                Return RARuntime.Instance.RAPlatz.LogfilePath
            End Get
        End Property

        ''' <summary>Deletes log files beside logfile that are older than 30 days and share its name.</summary>
        Public Sub RemoveOldLogs(logfile As String)
            Try
                Dim dir = Path.GetDirectoryName(logfile)
                ' Without an existing folder there is nothing to clean up, so the method returns
                ' quietly.
                If String.IsNullOrEmpty(dir) OrElse Not Directory.Exists(dir) Then Return
                ' For "C:\log\dms.log" the pattern is "dms*.log", which also matches dms.log
                ' itself, so the current log goes too if it was not written to for 30 days.
                Dim pattern = Path.GetFileNameWithoutExtension(logfile) & "*" & Path.GetExtension(logfile)
                For Each f In Directory.GetFiles(dir, pattern)
                    ' Ages are compared in local time. Files that cannot be deleted now are queued
                    ' for process exit, and their failure is swallowed.
                    If File.GetLastWriteTime(f) < Date.Now.AddDays(-30) Then KillFileSilentlyEvenOnProcessEnd(f)
                Next
            Catch ex As Exception
                ' Errors are traced and not passed on, so a failed cleanup never stops the caller.
                ErrorMessage(ex)
            End Try
        End Sub
#End Region

#Region "Feature switches"
        ''' <summary>A part in development is released when its key stands in parameter 283 (Version).</summary>
        Public Function IstInEntwicklung(key As String) As Boolean
            ' Contains is a substring test, so key "AB" also counts as released when the value
            ' holds "ABC".
            Return RARuntime.Instance.RADat(283).RANoNothing.Contains(key)
        End Function

        Public ReadOnly Property IsDKSActive As Boolean
            Get
                ' The entry Aktiv in section DKS of the global ini is read on each access, with
                ' True passed as the default.
                Return Main.Settings.RAGetProfileBoolean("DKS", "Aktiv", True, Main.Settings.IniName_PP_Global)
            End Get
        End Property

        Private Function EloAktOption(entry As String, bDefault As Boolean) As Boolean
            ' All EloAkt options come from section Optionen of g_sEloAktIni and are read anew
            ' through Main.Settings on each property access.
            Return Main.Settings.RAGetProfileBoolean("Optionen", entry, bDefault, Main.Settings.g_sEloAktIni)
        End Function

        Public ReadOnly Property ShouldGetDMSFileNoAR As Boolean
            Get
                Return EloAktOption("GetDMSFileNoAR", False)
            End Get
        End Property

        Public ReadOnly Property ShouldGetDMSFileFromLXB As Boolean
            Get
                Return EloAktOption("GetDMSFileFromLXB", False)
            End Get
        End Property

        Public ReadOnly Property ShouldGetDMSFileFromARThenLXB As Boolean
            Get
                ' Of these three file-number switches, only this one passes True as its default.
                Return EloAktOption("GetDMSFileFromARThenLXB", True)
            End Get
        End Property

        Public ReadOnly Property ShouldCheckVerfuegungConsistency As Boolean
            Get
                Return EloAktOption("CheckVerfuegungConsistency", False)
            End Get
        End Property

        ''' <summary>RA107-RAW: documents get a PDF beside them where one may be made.</summary>
        Public ReadOnly Property IsGgfPDFErstellen107RAW As Boolean
            Get
                Return EloAktOption("GgfPDFErstellen107RAW", False)
            End Get
        End Property

        Public ReadOnly Property IsGgfPDFErstellen107RAW_ByTask As Boolean
            Get
                ' The ByTask variant passes True as its default, while the two other 107RAW
                ' switches pass False.
                Return EloAktOption("GgfPDFErstellen107RAW_ByTask", True)
            End Get
        End Property

        Public ReadOnly Property IsGgfPDFErstellen107RAW_Retriggern As Boolean
            Get
                Return EloAktOption("GgfPDFErstellen107RAW_Retriggern", False)
            End Get
        End Property
#End Region

#Region "Files"
        Public Function IsExternalPool(poolPath As String) As Boolean
            Return RAM.CDatenPool.IsExternalPool(poolPath)
        End Function

        Public Function GetTempPath() As String
            ' Directory.CreateDirectory does nothing for an existing folder, so a race between two
            ' callers creating it does no harm.
            Dim p = Path.Combine(Path.GetTempPath(), "SELVOLIO_DMS")
            If Not Directory.Exists(p) Then Directory.CreateDirectory(p)
            Return p
        End Function

        Public Function GetTempFileInPath(directoryPath As String, sExtension As String, sPrefix As String) As String
            If Not Directory.Exists(directoryPath) Then Directory.CreateDirectory(directoryPath)
            ' Turns "pdf" into ".pdf". An empty or Nothing extension leaves the name without one.
            If Not String.IsNullOrEmpty(sExtension) AndAlso Not sExtension.StartsWith(".") Then sExtension = "." & sExtension
            Dim file As String
            Do
                ' The name is the prefix, the first 12 hex digits of a new GUID and the extension.
                ' The loop draws again only if that file exists. The file is not created here, so
                ' the name is free only at the moment of the check.
                file = Path.Combine(directoryPath, sPrefix & Guid.NewGuid.ToString("N").Substring(0, 12) & sExtension)
            Loop While IO.File.Exists(file)
            Return file
        End Function

        Public Function GetTempFile(sExtension As String, sPrefix As String) As String
            Return GetTempFileInPath(GetTempPath(), sExtension, sPrefix)
        End Function

        Public Function GetFiles(path As String, searchPattern As String, searchOption As SearchOption) As String()
            ' A missing or empty path gives an empty array instead of an exception.
            If String.IsNullOrEmpty(path) OrElse Not Directory.Exists(path) Then Return New String() {}
            Return Directory.GetFiles(path, searchPattern, searchOption)
        End Function

        Public Function GetDirectoryName(file As String) As String
            Return Path.GetDirectoryName(file)
        End Function

        Public Function GetFileNameWithoutExtension(file As String) As String
            Return Path.GetFileNameWithoutExtension(file)
        End Function

        ''' <summary>A name that no file has yet: "name (n).ext" counts up from the given name.</summary>
        Public Function GetUniqueFilename(file As String, Optional bCreateDirectory As Boolean = False) As String
            ' Nothing is created when bCreateDirectory is False, and the name is computed all the
            ' same.
            Dim dir = Path.GetDirectoryName(file)
            If bCreateDirectory AndAlso Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Dim name = Path.GetFileNameWithoutExtension(file)
            Dim ext = Path.GetExtension(file)
            Dim result = file
            Dim i = 1
            ' An existing folder of that name also counts as taken. For "C:\a\Brief.docx" the next
            ' tries are "Brief (1).docx", then "Brief (2).docx", and so on. When file has no
            ' folder part, dir is empty and Path.Combine returns the bare name.
            While IO.File.Exists(result) OrElse Directory.Exists(result)
                result = Path.Combine(dir, $"{name} ({i}){ext}")
                i += 1
            End While
            Return result
        End Function

        Public Function GetUniqueFilename(directoryPath As String, sName As String, sSuffix As String, sExtension As String, bCreateDirectory As Boolean) As String
            ' Name, suffix and extension are joined as given, so sExtension must carry its own
            ' dot.
            Return GetUniqueFilename(Path.Combine(directoryPath, sName & sSuffix & sExtension), bCreateDirectory)
        End Function

        Private Sub KillFilesOnExit(sender As Object, e As EventArgs)
            ' Runs in the ProcessExit handler. Each entry gets its own Try, so one failure does
            ' not keep the others from being deleted.
            SyncLock _filesToKillOnExit
                For Each f In _filesToKillOnExit
                    Try
                        If IO.File.Exists(f) Then
                            IO.File.Delete(f)
                        ElseIf Directory.Exists(f) Then
                            Directory.Delete(f, True)
                        End If
                    Catch
                    End Try
                Next
                ' Emptied so that a second run of the handler finds nothing left to do.
                _filesToKillOnExit.Clear()
            End SyncLock
        End Sub

        ''' <summary>Deletes a file or folder; what can't be deleted now is deleted when the process ends.</summary>
        Public Sub KillFileEvenOnProcessEnd(file As String)
            If String.IsNullOrEmpty(file) Then Return
            Try
                If IO.File.Exists(file) Then
                    ' Clears a read-only attribute, which would otherwise make Delete throw
                    ' UnauthorizedAccessException.
                    IO.File.SetAttributes(file, FileAttributes.Normal)
                    IO.File.Delete(file)
                ElseIf Directory.Exists(file) Then
                    ' Deletes the folder recursively, with all its content.
                    Directory.Delete(file, True)
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                SyncLock _filesToKillOnExit
                    If Not _killHandlerAdded Then
                        ' The handler is attached at the first failed deletion, not at startup.
                        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf KillFilesOnExit
                        _killHandlerAdded = True
                    End If
                    _filesToKillOnExit.Add(file)
                End SyncLock
                ' The failure is rethrown after queuing, so the caller still learns that the path
                ' is not gone yet; KillFileSilentlyEvenOnProcessEnd swallows it instead.
                Throw
            End Try
        End Sub

        Public Sub KillFileSilentlyEvenOnProcessEnd(file As String)
            ' Every exception is swallowed, including those KillFileEvenOnProcessEnd does not
            ' queue.
            Try
                KillFileEvenOnProcessEnd(file)
            Catch
            End Try
        End Sub

        Public Function ReadPlainAnsiText(file As String) As String
            ' Reads with Encoding.Default, unlike __readAllTextFromFile__, which relies on File's
            ' UTF-8 default and BOM detection.
            Return IO.File.ReadAllText(file, Encoding.Default)
        End Function

        Public Sub WritePlainAnsiText(file As String, text As String)
            ' Writes with Encoding.Default, while __writeAllTextToFile__ writes UTF-8 without a
            ' byte order mark.
            IO.File.WriteAllText(file, text, Encoding.Default)
        End Sub

        Public Sub __writeAllTextToFile__(file As String, text As String)
            IO.File.WriteAllText(file, text)
        End Sub

        Public Function __readAllTextFromFile__(file As String, sDefault As String) As String
            Try
                ' A missing file or an IOException gives sDefault; other exceptions, such as
                ' UnauthorizedAccessException, reach the caller.
                If IO.File.Exists(file) Then Return IO.File.ReadAllText(file)
            Catch ex As IOException
            End Try
            Return sDefault
        End Function

        ''' <summary>True for a file that starts with the DMS encryption header.</summary>
        Public Function IsKnownEncryptedDocument(file As String) As Boolean
            Try
                ' Any failure of the check returns False, so an unreadable file counts as not
                ' encrypted.
                Return DMSDocumentCryptionFactory.GetDefaultCryptor().IsEncrypted(Nothing, file)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Kind of a file by its extension (with or without the dot); PDF counts as Grafik.</summary>
        Public Function getFileKind(sExtension As String) As FileKind
            ' Leading dots are dropped and case is ignored: ".PDF" gives Grafik, "Mp3" gives
            ' Audio, and "zip" or an empty string gives Else.
            Select Case sExtension.RANoNothing.TrimStart("."c).ToLowerInvariant
                Case "pdf", "tif", "tiff", "jpg", "jpeg", "png", "bmp", "gif"
                    Return FileKind.Grafik
                Case "wav", "mp3", "wma", "dss", "ds2", "m4a"
                    Return FileKind.Audio
                Case "txt", "rtf", "doc", "docx", "odt", "htm", "html", "xml", "tx"
                    Return FileKind.Text
                Case Else
                    Return FileKind.Else
            End Select
        End Function

        Public Function getApplicationPathFromReg(exeName As String) As String
            ' Reads the default value of the App Paths key for exeName, which includes its ".exe",
            ' under HKLM. An unregistered program gives an empty string.
            Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & exeName)
                If key Is Nothing Then Return String.Empty
                Return CStr(key.GetValue("", String.Empty))
            End Using
        End Function

        Private Declare Auto Function ShellExecuteApi Lib "shell32.dll" Alias "ShellExecute" (hwnd As IntPtr, lpOperation As String, lpFile As String, lpParameters As String, lpDirectory As String, nShowCmd As Integer) As IntPtr

        Public Sub ShellExecute(ByRef RetVal As Integer, sVerb As String, sFile As String, sParameter As String, sDirectory As String, nShowCmd As Integer)
            Try
                ' With UseShellExecute the file is opened through its file association, and a
                ' given verb such as "print" is passed to the shell.
                Dim psi As New ProcessStartInfo(sFile, sParameter) With {.UseShellExecute = True, .WorkingDirectory = sDirectory}
                If Not String.IsNullOrEmpty(sVerb) Then psi.Verb = sVerb
                Process.Start(psi)
                ' Callers receive 33 after a successful start and 2 after a failure, which is
                ' traced and not rethrown.
                RetVal = 33
            Catch ex As Exception
                ErrorMessage(ex)
                RetVal = 2
            End Try
        End Sub
#End Region

#Region "Locks"
        ''' <summary>Takes the lock file of a document record (waits up to iTimeout ms, 0 = once).</summary>
        Public Function LockDocument(recordID As Integer, iTimeout As Integer) As Global.galvolin.common.out.Locks.FileLock
            Dim archiv = Main.Settings.sDMSArchivPath
            ' Lock files live in "doclocks" under the archive path, or under the DMS temp folder
            ' when no archive path is set. Record 4711 uses "<archive>\doclocks\4711.lck", so
            ' clients share a record's lock only when they share the archive path.
            Dim lockDir = Path.Combine(If(String.IsNullOrEmpty(archiv), GetTempPath(), archiv), "doclocks")
            If Not Directory.Exists(lockDir) Then Directory.CreateDirectory(lockDir)
            Dim fl As New Global.galvolin.common.out.Locks.FileLock(Path.Combine(lockDir, recordID.ToString & ".lck"))
            fl.Lock(iTimeout)
            ' The lock taken here belongs to the caller until it passes it to UnlockDocument.
            Return fl
        End Function

        Public Sub UnlockDocument(td As Global.galvolin.common.out.Locks.FileLock)
            ' Nothing is accepted, so a caller may release a lock that was never taken.
            If td IsNot Nothing Then td.Dispose()
        End Sub
#End Region

#Region "Text"
        Public Function GetLeftOf(text As String, separator As String) As String
            If text Is Nothing Then Return String.Empty
            ' String.IndexOf(String) compares by the current culture. "4711/23" with "/" gives
            ' "4711", and a missing separator returns the whole text.
            Dim i = text.IndexOf(separator)
            Return If(i < 0, text, text.Substring(0, i))
        End Function

        Public Function Maximum(ParamArray values As Double()) As Double
            ' Max throws InvalidOperationException when no value is passed.
            Return values.Max
        End Function

        ''' <summary>Replaces the placeholders of a text with values of the case: [Akte] / {Akte}.</summary>
        Public Sub PlatzhalterErsetzen(sAkte As String, ByRef sText As String)
            If String.IsNullOrEmpty(sText) Then Return
            ' Matches [Akte] and {Akte} in any case, and also mixed brackets such as [Akte}. "Az:
            ' {akte}" with sAkte "12/23" becomes "Az: 12/23".
            sText = Regex.Replace(sText, "[\[{]Akte[\]}]", sAkte.RANoNothing, RegexOptions.IgnoreCase)
        End Sub

        ''' <summary>Drops XML tags (and comments) from a text and trims it.</summary>
        Public Function CleanUpTags(sXMLString As String) As String
            If String.IsNullOrEmpty(sXMLString) Then Return String.Empty
            ' Comments are removed first, so tags inside a comment leave nothing behind.
            ' Singleline lets a comment span lines: "<b>Hallo</b> <!-- x -->" gives "Hallo".
            ' Entities are not decoded.
            Return Regex.Replace(Regex.Replace(sXMLString, "<!--.*?-->", "", RegexOptions.Singleline), "<[^>]+>", "").Trim
        End Function

        ''' <summary>The court short name: the first word of the address name in capitals ("AG", "LG" ...).</summary>
        Public Function getGerichtKuerzel(sName As String) As String
            If String.IsNullOrEmpty(sName) Then Return String.Empty
            ' The pattern needs two to four capitals before the G and is case-sensitive. "OLG
            ' Hamm" matches "OLG", while "AG Köln" finds no match and falls back to the first
            ' word, "AG". "Amtsgericht Köln" gives "Amtsgericht".
            Dim m = Regex.Match(sName, "\b([A-Z]{2,4}G)\b")
            Return If(m.Success, m.Groups(1).Value, sName.Trim.Split(" "c)(0))
        End Function

        ''' <summary>
        ''' Compares two objects by the values of the named properties; enumerable properties item by
        ''' item. Each step is handed to onCompare, which may ignore it.
        ''' </summary>
        Public Function Equals(Of T)(fieldNames As IEnumerable(Of String), enumerableFieldNames As IEnumerable(Of String), obj1 As T, obj2 As Object, onCompare As Action(Of Object, ComparingDataEventArgs)) As Boolean
            ' obj2 must be a T or derived from it; anything else, including Nothing, is unequal.
            If obj2 Is Nothing OrElse Not TypeOf obj2 Is T Then Return False
            ' The same reference counts as equal at once, before any onCompare call.
            If Object.ReferenceEquals(obj1, obj2) Then Return True
            Dim tp = GetType(T)
            For Each name In If(fieldNames, Enumerable.Empty(Of String))
                ' GetProperty finds only public properties by their exact name. An unknown name
                ' gives Nothing for both values, which Object.Equals counts as equal.
                Dim p = tp.GetProperty(name)
                Dim v1 = If(p Is Nothing, Nothing, p.GetValue(obj1, Nothing))
                Dim v2 = If(p Is Nothing, Nothing, p.GetValue(obj2, Nothing))
                ' onCompare sees each pair first. When it asks to ignore the pair, the values are
                ' not compared; otherwise Object.Equals applies the values' own Equals, so two
                ' boxed 5s are equal.
                If Not CompareStep(obj1, name, v1, v2, onCompare) AndAlso Not Object.Equals(v1, v2) Then Return False
            Next
            For Each name In If(enumerableFieldNames, Enumerable.Empty(Of String))
                Dim p = tp.GetProperty(name)
                ' TryCast makes a non-enumerable value Nothing; a String is enumerable and is
                ' compared char by char.
                Dim e1 = If(p Is Nothing, Nothing, TryCast(p.GetValue(obj1, Nothing), IEnumerable))
                Dim e2 = If(p Is Nothing, Nothing, TryCast(p.GetValue(obj2, Nothing), IEnumerable))
                If CompareStep(obj1, name, e1, e2, onCompare) Then Continue For
                If e1 Is Nothing OrElse e2 Is Nothing Then
                    ' Two Nothing values are equal, and one Nothing against an enumerable is not.
                    If e1 IsNot e2 Then Return False
                    Continue For
                End If
                ' SequenceEqual compares item by item in order with default equality, so {1, 2}
                ' and {2, 1} differ.
                If Not e1.Cast(Of Object).SequenceEqual(e2.Cast(Of Object)) Then Return False
            Next
            Return True
        End Function

        ''' <summary>True when the handler asks to ignore this comparison.</summary>
        Private Function CompareStep(sender As Object, name As String, v1 As Object, v2 As Object, onCompare As Action(Of Object, ComparingDataEventArgs)) As Boolean
            ' Without a handler no comparison is ignored.
            If onCompare Is Nothing Then Return False
            ' Both names are the same property name, since the same property is read from both
            ' objects.
            Dim e As New ComparingDataEventArgs With {.ValueName1 = name, .Value1 = v1, .ValueName2 = name, .Value2 = v2}
            onCompare(sender, e)
            Return e.IgnoreComparsion
        End Function
#End Region

#Region "UI"
        Public Function GetMainWindowCaption() As String
            Dim p = Process.GetCurrentProcess()
            ' MainWindowTitle is empty when the process has no main window, and "E-Akte" is used
            ' then.
            If Not String.IsNullOrEmpty(p.MainWindowTitle) Then Return p.MainWindowTitle
            Return "E-Akte"
        End Function

        Public ReadOnly Property EAkteIcon As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property

        ''' <summary>The screen zoom in percent (96 dpi = 100).</summary>
        Public Function getScreenZoomFactor() As String
            Using g = Graphics.FromHwnd(IntPtr.Zero)
                ' The desktop's horizontal DPI is scaled to percent and returned as text: 144 dpi
                ' gives "150", 120 dpi gives "125".
                Return CInt(Math.Round(g.DpiX * 100 / 96)).ToString
            End Using
        End Function

        ''' <summary>Shows a message without blocking the caller.</summary>
        Public Sub ShowDelayedMessage(text As String, caption As String, icon As MessageBoxIcon)
            ' The box runs on its own thread, so the call returns at once. It has no owner form,
            ' and being a background thread it does not keep the process alive.
            Dim t As New Threading.Thread(Sub() MessageBox.Show(text, caption, MessageBoxButtons.OK, icon))
            t.IsBackground = True
            ' MessageBox needs an STA thread, which a new thread is not by default.
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
        End Sub

        ''' <summary>Sets a form to the bounds SaveWindowBounds stored under name (the form's name when none is given).</summary>
        Public Sub RestoreWindowBounds(frm As Form, Optional name As String = Nothing)
            If frm Is Nothing Then Return
            ' SaveWindowBounds takes no default name, so a form restored without a name must have
            ' been saved under frm.Name.
            If String.IsNullOrEmpty(name) Then name = frm.Name
            Dim parts = Main.Settings.RAGetProfile(Main.Settings.sRABenutzer, name & "_Bounds", "", Main.Settings.IniName_DP_Benutzer).Split(";"c)
            Dim v(3) As Integer
            ' Any value that does not split into four integers leaves the form where it is.
            ' "100;50;800;600" gives position 100,50 and size 800x600.
            If parts.Length <> 4 OrElse Not Enumerable.Range(0, 4).All(Function(i) Integer.TryParse(parts(i), v(i))) Then Return
            Dim b As New Rectangle(v(0), v(1), v(2), v(3))
            ' Bounds that touch no working area of the current screens are discarded, so the form
            ' never opens entirely off-screen.
            If Not Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(b)) Then Return
            ' Manual is needed, or the form's own StartPosition would override the bounds when it
            ' is shown.
            frm.StartPosition = FormStartPosition.Manual
            frm.Bounds = b
        End Sub

        ''' <summary>
        ''' Sets the document's flag of open Verfügungen after its Verfügungen (those it holds, else the
        ''' stored ones): set while one is neither done nor deleted.
        ''' </summary>
        Public Sub checkVerfuegungConsistency(doc As DMSDocument)
            ' The binary If takes the document's own collection when it is not Nothing, and only
            ' otherwise queries the stored Verfügungen.
            Dim verf As IEnumerable(Of DMSDocumentVefuegungFields) = If(doc.VerfuegungCollection, doc.QueryVerfuegungen())
            If verf Is Nothing Then Return
            ' An empty list gives False, so the flag is cleared.
            Dim hasOpen = verf.Any(Function(v) Not v.Erledigt AndAlso Not v.IsDeleted)
            ' The property is assigned only when its value changes.
            If doc.HatUnerledigteVerfugungen <> hasOpen Then doc.HatUnerledigteVerfugungen = hasOpen
        End Sub

        ''' <summary>
        ''' Leaves the document as an instant message for user toBenNr: its fields as XML in the user's
        ''' folder benutzer\[n]\Sofortnachrichten of the data path, where the user's client picks it up.
        ''' </summary>
        Public Sub SaveSofortnachricht(doc As DMSDocumentFields, toBenNr As Integer)
            ' For toBenNr 12 the file goes to "<data path>\benutzer\12\Sofortnachrichten" under a
            ' new 32-digit GUID name, so messages never overwrite each other.
            Dim dir = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "benutzer", toBenNr.ToString(), "Sofortnachrichten")
            Directory.CreateDirectory(dir)
            XMLFileSerialization.SerializeType(Of DMSDocumentFields)(New DMSDocumentFields(doc), Path.Combine(dir, Guid.NewGuid().ToString("N") & ".xml"))
            ' The flag is set only after the file was written; if serializing throws, it stays
            ' unchanged.
            doc.GesendetAls_SofortNachricht = True
        End Sub

        Public Sub ShowInfoMessage(text As String, caption As String)
            MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>Lets the UI handle its messages while a caller waits, then sleeps iSleepMillisek.</summary>
        Public Sub MyDoEvents(sModuleProcName As String, Optional iSleepMillisek As Integer = 0)
            ' Handles pending window messages on the calling thread, so UI events can run
            ' reentrantly during the wait.
            Application.DoEvents()
            If iSleepMillisek > 0 Then Threading.Thread.Sleep(iSleepMillisek)
        End Sub

        ''' <summary>Stores position and size of a form in the user's settings of the DMS.</summary>
        Public Sub SaveWindowBounds(frm As Form, name As String)
            ' Only the Normal state is stored; a maximized or minimized form leaves the stored
            ' bounds as they were.
            If frm Is Nothing OrElse frm.WindowState <> FormWindowState.Normal Then Return
            Dim b = frm.Bounds
            ' Written in the section named after the user, as "X;Y;W;H", which RestoreWindowBounds
            ' splits and parses.
            Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, name & "_Bounds", $"{b.X};{b.Y};{b.Width};{b.Height}", Main.Settings.IniName_DP_Benutzer)
        End Sub

        ''' <summary>Shows the tip of the day of the save dialog once a day.</summary>
        Public Sub ShowSaveDlgTipOfTheDay()
            ' The day as an eight-digit yyyyMMdd string, compared as text with the stored one.
            Dim today = Date.Today.ToString("yyyyMMdd")
            ' When today is already stored the method returns; otherwise it stores today, so every
            ' later call on the same day returns here.
            If Main.Settings.RAGetProfile(Main.Settings.sRABenutzer, "SaveDlgTipOfTheDay", "", Main.Settings.IniName_DP_Benutzer) = today Then Return
            Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "SaveDlgTipOfTheDay", today, Main.Settings.IniName_DP_Benutzer)
        End Sub
#End Region

    End Module

    ''' <summary>
    ''' [Else] escapes the keyword. As the first member it has the value 0, so a FileKind that was
    ''' never set is Else.
    ''' </summary>
    Public Enum FileKind
        [Else]
        Grafik
        Audio
        Text
    End Enum

End Namespace
