Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Bearbeitung von Lock-Dateien.
''' </summary>
''' <remarks>Alle Access auf eine Sperre-Datei muss über FileStream erfolgen.</remarks>
Public NotInheritable Class LockFile
    Implements IDisposable
    ''' <summary>
    ''' Fester Teil im Lock-File.
    ''' </summary>
    Const DateiSperre As String = "Gesperrt von User: {0}, Rechner: {1}, seit dem: {2}"

    '' Pfad der Locks
    Private mPath As String
    '' Liste aller geöffneten FileStreams.
    Private mHashList As Hashtable
    '' Default-Inhalt von Lock-Dateien.
    Private mDateiInhalt As String
    ''' <summary>
    ''' These are the format arguments for mDateiInhalt. They are only used when that text is not
    ''' empty.
    ''' </summary>
    Private mParameter() As String

#Region " Konstruktoren "

    ''' <summary>
    ''' Erzeugt ein neues Lock Kontroll-Objekt.
    ''' </summary>
    ''' <remarks>Der gespeicherte Default-Pfad ist der %TEMP%-Pfad.</remarks>
    Public Sub New()
        ' Nothing falls through to the %TEMP% path in the next constructor.
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' Erzeugt ein neues Lock Kontroll-Objekt.
    ''' </summary>
    ''' <param name="path">Der Pfad, in dem die Lock-Dateien abgelegt werden soll.</param>
    Public Sub New(ByVal path As String)
        Dim sPath As String = path

        'falls leer als Default, nochmal %TEMP%-Pfad holen
        If String.IsNullOrEmpty(path) Then sPath = Environment.GetEnvironmentVariable("TEMP")

        ' Locks always go into a "Sperren" subfolder, e.g. "C:\Temp" becomes "C:\Temp\Sperren".
        Me.mPath = GetLockfilePath(sPath)

        'System.IO.Directory.Exists(mPath) tut eigene Berechtigungen prüfen;
        'eine UnauthorizedAccessException soll implizit geworfen werden,
        'wenn ein vorhandener Pfad nicht benutzt werden kann.
        If Not Directory.Exists(mPath) Then
            Directory.CreateDirectory(mPath)
        End If

        ' The key is the resolved file name from ResolveLockname, and the value is the FileStream
        ' of each lock set by this object.
        Me.mHashList = New Hashtable
    End Sub

    ''' <summary>
    ''' Liefert den endgültigen Lock-Pfad zurück.
    ''' </summary>
    ''' <param name="basePath">Der Basis-Pfad.</param>
    ''' <returns>Liefert den Basispfad mit dem "Sperren" Unterpfad zurück.</returns>
    Private Shared Function GetLockfilePath(ByVal basePath As String) As String
        Return Path.Combine(basePath, "Sperren")
    End Function

#End Region

    ''' <summary>
    ''' Gibt die Locks und alle Ressourcen frei.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim aKeys() As String
        Dim I As Integer

        'purge zombie locks if necessary
        If (mHashList IsNot Nothing) AndAlso (mHashList.Count > 0) Then
            ' The keys are copied first because entries are removed inside the loop, which would
            ' break an enumeration over the live Keys collection.
            ReDim aKeys(mHashList.Keys.Count - 1)
            mHashList.Keys.CopyTo(aKeys, 0)
            Try
                If aKeys.Length > 0 Then
                    For I = 0 To (aKeys.Length - 1)
                        ' Each lock has its own Try so one failing delete does not stop the rest.
                        ' An entry that fails stays in the list.
                        Try
                            With CType(mHashList(aKeys(I)), FileStream)
                                'zuerst den Stream freigeben damit die Datei gelöscht werden kann
                                .Close()
                                File.Delete(.Name)
                                mHashList.Remove(aKeys(I))
                            End With
                        Catch ioex As IOException
                            MsgBox(ioex.Message)
                        Catch secEx As System.Security.SecurityException
                            MsgBox(secEx.Message)
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Next I
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lock-Dateiinhalt definieren.
    ''' </summary>
    Public Sub FileText(ByVal Value As String, ByVal ParamArray Parameter() As String)
        mDateiInhalt = Value
        mParameter = Parameter
    End Sub

    ''' <summary>
    ''' Sperre mit dem angegebenen Namen erzeugen.
    ''' </summary>
    ''' <param name="lockName">Der Name der Lock.</param>
    ''' <returns>True wenn Lock erzeugt werden konnte, false bei Fehler.</returns>
    Public Function SetLock(ByVal lockName As String) As Boolean
        Dim bResult As Boolean

        If String.IsNullOrEmpty(lockName) Then Return bResult

        'Name aufbereiten
        Dim stem As String = ResolveLockname(lockName)
        Dim fileName As String = Path.Combine(mPath, stem)

        ' A lock this object already holds is not set again, and the call returns False.
        If (Not mHashList.ContainsKey(stem)) Then
            If File.Exists(fileName) Then
                Try
                    ' A leftover file is removed first. If it cannot be deleted, no lock is taken.
                    File.Delete(fileName)
                Catch ex As Exception
                    bResult = False
                    Return bResult
                End Try
            End If

            Try
                ' CreateNew throws if the file reappeared after the delete, so the call returns
                ' False instead of overwriting it.
                Using stream As FileStream = New FileStream(fileName, FileMode.CreateNew, FileAccess.Write, FileShare.ReadWrite)
                    Using sw As StreamWriter = New StreamWriter(stream, System.Text.Encoding.Default)
                        If mDateiInhalt IsNot Nothing AndAlso mDateiInhalt.Length > 0 Then
                            If mParameter IsNot Nothing AndAlso mParameter.Length > 0 Then
                                ' Here mDateiInhalt acts as a composite format string, e.g. "Akte
                                ' {0}" with "12/24" writes "Akte 12/24". A bad placeholder throws,
                                ' and the call returns False.
                                sw.WriteLine(mDateiInhalt, mParameter)
                            Else
                                sw.WriteLine(mDateiInhalt)
                            End If
                        Else
                            sw.WriteLine(DateiSperre, Environment.UserName _
                                    , Environment.MachineName _
                                    , DateTime.Now.ToString)
                        End If
                        sw.Flush()
                        ' The lock is registered only after the text was written, so a failed
                        ' write leaves no entry.
                        Me.mHashList.Add(stem, stream)
                        bResult = True
                    End Using
                End Using
            Catch ex As Exception
                bResult = False
            End Try
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Die Sperre mit dem angegebenen Namen entfernen.
    ''' </summary>
    ''' <param name="lockName">Der Name der Lock, die entfernt werden soll.</param>
    ''' <returns>True wenn Lock entfernt werden konnte, false bei Fehler.</returns>
    Public Function DeleteLock(ByVal lockName As String) As Boolean
        If String.IsNullOrEmpty(lockName) Then Return False

        'Name aufbereiten
        Dim stem As String = ResolveLockname(lockName)

        Dim bResult As Boolean = False

        ' Returns True whenever this object held the lock, even if closing or deleting failed. The
        ' entry is dropped in every case.
        If Me.mHashList.ContainsKey(stem) Then
            Try
                'freigeben und löschen
                CType(Me.mHashList(stem), FileStream).Close()
                File.Delete(CType(Me.mHashList(stem), FileStream).Name)
            Catch ioex As IOException
                'Beim Löschen der Datei ist ein Fehler aufgetreten
            Catch uaex As UnauthorizedAccessException
                'Besitzrechte reichen nicht aus um auf die Datei zuzugreifen.
            Catch ex As Exception
                'erst mal weiter
            Finally
                bResult = True
            End Try
            'Stream aus der Liste entfernen
            Me.mHashList.Remove(stem)
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Testet auf vorhandensein einer Sperre.
    ''' </summary>
    ''' <param name="path">Der Basis-Lockpath.</param>
    ''' <param name="name">Der Name des Locks.</param>
    Public Shared Function Exists(ByVal path As String, ByVal name As String) As Boolean
        Dim lockname As String = ResolveLockname(name)
        ' Checks only that the file exists, whoever created it. The path given is the base path,
        ' and "Sperren" is appended.
        Return File.Exists(System.IO.Path.Combine(GetLockfilePath(path), lockname))
    End Function

    ''' <summary>
    ''' Liefert die Lock Informationen.
    ''' </summary>
    ''' <param name="lockName">Name der LockDatei.</param>
    ''' <returns>Die Daten der Lock Datei.</returns>
    ''' <remarks>Es werden in der Datei enthaltene Informationen gelesen nicht vom FileStream selbst!</remarks>
    Public Function GetLockInfo(ByVal lockName As String) As String
        Dim sLock As String
        Dim sLockDatei As String
        Dim sDateiInhalt As String = ""

        If String.IsNullOrEmpty(lockName) Then Return String.Empty

        'Name aufbereiten
        sLock = ResolveLockname(lockName)

        sLockDatei = Path.Combine(Me.mPath, sLock)

        Try
            ' Any lock file in the folder can be read, not only those set by this object. A
            ' missing file or an IOException gives an empty string.
            If File.Exists(sLockDatei) Then
                sDateiInhalt = System.IO.File.ReadAllText(sLockDatei, System.Text.Encoding.Default)
            End If
        Catch fnfex As IOException
        End Try

        Return sDateiInhalt
    End Function

    ''' <summary>
    ''' Liefert alle Locks in einem Array.
    ''' </summary>
    ''' <returns>Liefert die verwalteten Locks oder ein leeres Array (nicht NOTHING)</returns>
    ''' <remarks>Die Anzahl und Namen der verwalteten Sperren können dem Array entnommen werden.</remarks>
    Public Function GetLockKeys() As String()
        Dim aKeys() As String

        If Me.mHashList.Count > 0 Then
            ' The keys are resolved file names such as "12-24.LCK", not the names that were passed
            ' to SetLock.
            ReDim aKeys(Me.mHashList.Keys.Count - 1)
            Me.mHashList.Keys.CopyTo(aKeys, 0)
            Return aKeys
        Else
            Return New String() {}
        End If
    End Function

    ''' <summary>
    ''' Liefert die Anzahl der Sperren.
    ''' </summary>
    ''' <returns>Gibt die Anzahl der Sperren zurück.</returns>
    Public Function CountLocks() As Integer
        Return Me.mHashList.Count
    End Function

    ''' <summary>
    ''' Löst einen Lockname in der Lock Datei auf
    ''' </summary>
    ''' <param name="lockname">Der Lockname der Auf Dateiname Aufgelöst werden soll</param>
    ''' <returns>Liefert den Lockname der als Dateiname verwendet werden soll.</returns>
    Private Shared Function ResolveLockname(ByVal lockname As String) As String
        Return AkteNrInDateiname(lockname)
    End Function

    ''' <summary>
    ''' Konvertiert einen Aktenzeichen in einen Dateinamen.
    ''' </summary>
    ''' <param name="sAktennr">Das Aktenzeichen.</param>
    ''' <returns>Der Dateiname.</returns>
    Private Shared Function AkteNrInDateiname(ByVal sAktennr As String) As String
        Dim sRet As String

        If String.IsNullOrEmpty(sAktennr) Then Return String.Empty

        'ist es eine Aktennummer?
        If sAktennr.IndexOf("."c) > 0 Then
            ' Index 0 is excluded above, so a name starting with a dot keeps its full text. Names
            ' ending in .LVM or .LCK are returned unchanged, without trimming or upper-casing, and
            ' any other extension is dropped.
            Select Case Path.GetExtension(sAktennr).ToUpper()
                Case ".LVM", ".LCK"
                    'ja, ist eine Lock-Datei
                    Return sAktennr
            End Select
            'Nein dann von Null weiterverarbeiten:
            sAktennr = Path.GetFileNameWithoutExtension(sAktennr)
        End If

        sRet = sAktennr.Trim()

        ' The check sees the untrimmed value, so surrounding spaces make a case number fail it.
        If IsAktenNr(sAktennr) Then
            ' A case number keeps its parts, e.g. "12/24" gives "12-24.LCK". Other names lose
            ' their dashes, so "12-24" gives "1224.LCK", which is a different lock.
            sRet = sRet.Replace("/", "-") + ".lck"
        Else
            sRet = sRet.Replace("-", "") + ".lck"
        End If

        Return sRet.ToUpper()
    End Function

    ''' <summary>
    ''' Stellt fest, ob ein String eine Aktennummer sein könnte.
    ''' </summary>
    ''' <returns>True, wenn die Aktennummer formal korrekt ist, False sonst.</returns>
    Private Shared Function IsAktenNr(ByVal Value As String) As Boolean
        Dim sPattern As String = ""
        ' Accepts 3 to 8 digits, or 1 to 6 digits followed by a slash and a 2- or 4-digit year,
        ' e.g. "123", "12/24", "12/2024".
        sPattern = "^([0-9]{3,8})$|^([0-9]{1,6}/[0-9]{2})$|^([0-9]{1,6}/[0-9]{4})$"
        Return Regex.IsMatch(Value, sPattern)
    End Function
End Class
