' Wraps a file path so callers can work with a file that may be locked. The constructor tests the
' original for read/write access, and if that fails or a copy is forced, it copies the file to a
' temporary file with the same lowercased extension. Dispose or the finalizer later deletes that
' copy. The obsolete shared members forward to General.FileSystem, and the shared constructor
' registers a process-exit action that stops the default printer watcher and disposes the preview
' renderer factory.
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Public Class MyFile
    Implements IDisposable

    ''' <summary>
    ''' Holds either the caller's path or, after a copy, the temporary path, and File returns
    ''' whichever applies.
    ''' </summary>
    Private m_File As String
    Private m_IsTempFile As Boolean = False

    Public Sub New(ByVal sFile As String)
        Me.new(sFile, False)
    End Sub

    Public Sub New(ByVal sFile As String, ByVal bForceCopy As Boolean)
        clsDebug.Trace(XPtraceSysDebug.FUNCIN, "MyFile.New", sFile & " " & bForceCopy.ToString)
        Try
            If bForceCopy Then
                CreateCopy(sFile)
            Else
                Try
                    m_File = sFile
                    ' Opening for ReadWrite and closing at once only tests access. A locked,
                    ' read-only or missing file throws and falls back to a copy.
                    System.IO.File.Open(m_File, IO.FileMode.Open, IO.FileAccess.ReadWrite).Close()
                Catch ex As Exception
                    clsDebug.Trace("MyFile.New", "Datei kann nicht geöffnet werden. Versuche zu kopieren.")
                    ' If the copy also fails, CreateCopy reports and rethrows, and the outer catch
                    ' reports again before rethrowing, so construction fails.
                    CreateCopy(sFile)
                End Try
            End If
            clsDebug.Trace("MyFile.New", sFile & " " & bForceCopy.ToString)
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        Finally
            clsDebug.Trace(XPtraceSysDebug.FUNCOUT, "MyFile.New", m_File)
        End Try
    End Sub

    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

    ''' <summary>
    ''' Deletes a temporary copy even when Dispose was never called.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(True)
    End Sub

    Private Sub CreateCopy(ByVal sFile As String)
        clsDebug.Trace(XPtraceSysDebug.FUNCIN, "MyFile.CreateCopy", sFile)
        Try
            ' m_File points at the temp path before the copy, but m_IsTempFile is set only after
            ' the copy succeeds, so a failed copy never leads Dispose to delete anything.
            m_File = General.FileSystem.GetTempFile(RAFileHelper.GetFileExtensionLCase(sFile), "M2")
            RAFileHelper.CopyFile(sFile, m_File)
            m_IsTempFile = True
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw
        Finally
            clsDebug.Trace(XPtraceSysDebug.FUNCOUT, "MyFile.CreateCopy", sFile)
        End Try
    End Sub

    Public ReadOnly Property File As String
        Get
            Return m_File
        End Get
    End Property

    ''' <summary>
    ''' Writes the same flag a copy sets. Setting it True on an instance that kept the original path
    ''' makes Dispose delete the caller's own file, and setting it False keeps a temporary copy.
    ''' </summary>
    Public Property DeleteOnDispose As Boolean
        Get
            Return m_IsTempFile
        End Get
        Set(value As Boolean)
            m_IsTempFile = value
        End Set
    End Property

    ''' <summary>
    ''' Delete single File
    ''' </summary>
    ''' <param name="sDateiname">Full path + filename</param>
    ''' <returns>true</returns>
    ''' <remarks></remarks>
    <obsolete("Die Funktion aus dem Namespace 'galvolin.common.out.General.FileSystem' verwenden")>
    Public Shared Function KillFile(sDateiname As String, Optional throwexception As Boolean = False) As Boolean
        Return General.FileSystem.KillFile(sDateiname, throwexception)
    End Function

    ''' <summary>
    ''' Kills file on exit of call assembly, if it is the startup assembly. Otherwise
    ''' the main assembly will take care of. Solves locking of IO.File.
    ''' </summary>
    '''<remarks>Uses 'galvolin.common.out.General.FileSystem.KillFileOnProcessEnd(sFilename)' if calling assembly
    ''' is loaded in startup domain</remarks>
    <obsolete("Die Funktion aus dem Namespace 'galvolin.common.out.General.FileSystem' verwenden")>
    Public Shared Sub KillFileOnProcessEnd(sDateiname As String)
        General.FileSystem.KillFileOnProcessEnd(sDateiname)
    End Sub

    <obsolete("Die Funktion aus dem Namespace 'galvolin.common.out.General.FileSystem' verwenden")>
    Public Shared Sub KillDirectoryOnProcessEnd(sDir As String)
        General.FileSystem.KillDirectoryOnProcessEnd(sDir)
    End Sub

    Private Shared _tempPath As String = RARuntime.Instance.RATempPath
    Public Shared Property TempPath As String
        Get
            Return _tempPath
        End Get
        Set(value As String)
            _tempPath = value
        End Set
    End Property

    ''' <summary>
    ''' Runs when the action registered in the shared constructor fires at process end. Renderer
    ''' disposal errors are reported rather than thrown, so the rest of the exit work continues.
    ''' </summary>
    Private Shared Sub _OnProcessExit()
        clsDebug.Monitor("_OnProcessExit", "In")

        Printer.DefaultPrinterWatcher.Stop()

        Try
            PreviewRendererFactory.Dispose()
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
        End Try

        clsDebug.Monitor("_OnProcessExit", "Out")
    End Sub

    ''' <summary>
    ''' Methode, um den Prozess auch ohne Explizites Dispose() beenden zu können,
    ''' ansonsten wird die Exe nicht automatisch entladen
    ''' </summary>
    ''' <remarks></remarks>
    <obsolete("galvolin.common.out.General.OnProcessExit.ProcessExit benutzen")>
    Public Shared Sub ProzessEnding()
        General.OnProcessExit.ProcessExit()
    End Sub

    ''' <summary>
    ''' Runs on first use of MyFile, so the exit action is registered only once the type has been
    ''' touched.
    ''' </summary>
    Shared Sub New()
        General.OnProcessExit.AddAction(AddressOf _OnProcessExit)
    End Sub

    <ComponentModel.Description("Ermöglicht das Starten einer Exe innerhalb der Virtualisierung von Spoon")>
    <obsolete("Die Funktion aus dem Namespace 'galvolin.common.out.General.FileSystem' verwenden")>
    Public Shared Sub StartExecutableInSpoonEnvironment(executablePath As String, parameter As String)
        General.FileSystem.StartExecutableInSpoonEnvironment(executablePath, parameter)
    End Sub

    <ComponentModel.Description("Ermöglicht das Starten einer Exe innerhalb der Virtualisierung von Spoon")>
    <obsolete("Die Funktion aus dem Namespace 'galvolin.common.out.General.FileSystem' verwenden")>
    Public Shared Sub StartExecutableInSpoonEnvironment(executablePath As String)
        General.FileSystem.StartExecutableInSpoonEnvironment(executablePath, Nothing)
    End Sub

    ''' <summary>
    ''' ermittelt den evt. in der Datei vorhanden Encoding-String
    ''' </summary>
    ''' <param name="htmlFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetHTMLFileTextEncoding(htmlFile As String) As System.Text.Encoding
        Return Helper.GetFileTextEncoding(htmlFile)
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes the delete happen once. Delete failures are not thrown, because
        ' throwexception is passed as False.
        If Not Me.disposedValue Then
            If disposing Then
                If m_IsTempFile Then
                    General.FileSystem.KillFile(m_File, False)
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub
    ' So fügen Sie Code hinzu, der Dispose(disposing As Boolean) korrekt implementiert.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
