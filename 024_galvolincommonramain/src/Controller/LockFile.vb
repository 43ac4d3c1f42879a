Imports System.IO

Namespace Controller


    ''' <summary>
    ''' Bietet statische Methoden zur Erzeugung von Sperr-Dateien.
    ''' </summary>
    Friend NotInheritable Class LockFile

        ''' <summary>
        ''' Gibt den Pfad zum Sperr-Ordner zurück.
        ''' Dieser Ordner wird anhand des Datenpfads gebildet.
        ''' </summary>
        Private Shared ReadOnly LockFilePath As String = ""

        ''' <summary>
        ''' Die Erweiterung der Sperr-Datei.
        ''' </summary>
        Private Const LockFileExtension As String = ".lck"

        ''' <summary>
        ''' Eine Liste der aktuell gelockten Dateien.
        ''' </summary>
        Private Shared ReadOnly LockedFiles As Dictionary(Of String, StreamWriter) = Nothing

        ''' <summary>
        ''' Statischer Konstrukor zur Generierung des Sperr-Ordners.
        ''' </summary>
        Shared Sub New()
            ' A failure in this static constructor makes every later use of LockFile throw
            ' TypeInitializationException.
            LockFilePath = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Sperren")
            If Not Directory.Exists(LockFilePath) Then
                Directory.CreateDirectory(LockFilePath)
            End If
            LockedFiles = New Dictionary(Of String, StreamWriter)
        End Sub

        ''' <summary>
        ''' Mit einer privaten Konstruktor wird vermieden, dass dieses Objekt instanziert werden kann.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Versucht die Datei mit Hilfe eines Streams zu sperren.
        ''' </summary>
        ''' <param name="fileNameWithoutExtension">Dateiname</param>
        ''' <returns>Returns True bei Erfolg, False andernfalls.</returns>
        Public Shared Function Lock(ByVal fileNameWithoutExtension As String) As Boolean
            ' File.CreateText holds the marker open for writing, so any other attempt to open it
            ' for writing fails here and yields False. A leftover marker that nobody holds open is
            ' overwritten, so it never blocks.
            Try
                'Open the StreamWriter.
                Dim sr As StreamWriter = File.CreateText(Path.Combine(LockFilePath, fileNameWithoutExtension & LockFileExtension))
                'Add StreamWriter to List.
                LockedFiles.Add(fileNameWithoutExtension, sr)
                'Return success.
                Return True
            Catch ex As Exception
                'Return failure.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Versucht die Datei mit Hilfe eines Streams zu sperren. Hierbei werden aber bis zu einer bestimmten Zeit, Wiederholungen durchgeführt.
        ''' </summary>
        ''' <param name="file">Dateiname</param>
        ''' <param name="waitTime">Zeit in Millisekunden</param>
        ''' <returns>Returns True bei Erfolg, False andernfalls.</returns>
        Public Shared Function Lock(ByVal file As String, ByVal waitTime As Integer) As Boolean
            ' The number of attempts is CInt(waitTime / 50), rounded to even. For example, 1000
            ' gives 20 tries and 125 gives 2. Any waitTime below 25 gives no try at all, so the
            ' method returns False.
            Dim loop_Renamed As Boolean = False
            'Check the file every 50 milliseconds until locked.
            For i As Integer = 0 To CInt(waitTime / 50.0) - 1
                'Try to lock file again.
                loop_Renamed = Lock(file)
                'If success, finish this method.
                If loop_Renamed Then Exit For
                'Wait for 50 milliseconds before next try.
                Threading.Thread.Sleep(50)
            Next i
            'Return success / failure.
            Return loop_Renamed
        End Function


        ''' <summary>
        ''' Entfernt die Sperre von der Datei.
        ''' </summary>
        ''' <param name="fileNameWithoutExtension">Dateiname</param>
        ''' <returns>Returns True bei Erfolg, False andernfalls.</returns>
        Public Shared Function Unlock(ByVal fileNameWithoutExtension As String) As Boolean
            ' The writer must be closed before File.Delete, because Windows refuses to delete a
            ' file held open this way. If the delete fails, the lock is already released but False
            ' is returned.
            Try
                'Check if the file is locked.
                If Not LockedFiles.ContainsKey(fileNameWithoutExtension) Then
                    ' Only names locked through this class in this process can be unlocked; for
                    ' any other name the marker is left untouched.
                    Return False
                End If
                'Close the StreamWriter.
                LockedFiles.Item(fileNameWithoutExtension).Close()
                'Remove StreamWriter from List.
                LockedFiles.Remove(fileNameWithoutExtension)
                'Delete the realted lock-file on filesystem.
                File.Delete(Path.Combine(LockFilePath, fileNameWithoutExtension & LockFileExtension))
                'Return success.
                Return True
            Catch ex As Exception
                'Return failure.
                Return False
            End Try
        End Function

    End Class

End Namespace
