' Keeps a booking lock per account in shared random-access files of 200-byte records. There is one
' file per year suffix of the account number and one record per number before the slash. WriteLock
' opens the file exclusively and reads the record. It succeeds when the record's owner is the
' current user or is reported inactive, then raises the nesting count and stamps the current user
' and program. DeleteLock counts the lock down and clears the owner at zero. Deletelocks sweeps
' the year files for one user's or inactive users' records, and the last account locked is kept
' for the finalizer to release.
Imports galvolin.common.ramain
Imports TALREVIK_HOST = galvolin.common.ramain

Public Class clsLockAktenkonto

#Region "Constants"

    ''' <summary>
    ''' Space, hyphen and tilde: a trailing tilde marks a subaccount, and the hyphen separates the
    ''' year part from a run number in an account number.
    ''' </summary>
    Private Const _ASCII_032 As String = " "
    Private Const _ASCII_045 As String = "-"
    Private Const _ASCII_126 As String = "~"

#End Region

#Region "Variablen"

    ''' <summary>
    ''' Integer-width mirror of the lock record fields; the file itself is read and written through
    ''' LockDatType.
    ''' </summary>
    Public Class clsLock
        Public lBenutzerNr As Integer
        Public lWieOft As Integer
        Public lTask As Integer
        Public lWo As Integer
        Public sGebuehrenumsatz As String

    End Class

#End Region

    ''' <summary>
    ''' Layout of one lock record: four Shorts (8 bytes) plus fixed strings of 11 and 181 characters
    ''' give exactly the 200-byte record length used by every FileOpen, FileGet and FilePut here, so
    ''' changing any width shifts all records.
    ''' </summary>
    Private Structure LockDatType
        ''' <summary>
        ''' benutzernr holds the owning user number (0 when cleared), wieoft how often that owner
        ''' currently holds the lock, and wo the eprogram value of the locking program.
        ''' </summary>
        Dim benutzernr As Short
        Dim wieoft As Short
        Dim task As Short
        Dim wo As Short
        <VBFixedString(11), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=11)> _
        Public gebuehrenumsatz As String
        <VBFixedString(181), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=181)> _
        Public reserve As String

    End Structure

#Region "Events"

    ''' <summary>
    ''' Raised only by Deletelocks; prozent is a running counter below 100, not derived from the
    ''' share of records done.
    ''' </summary>
    Public Event Busy(ByRef prozent As Integer, ByRef statustext As String)

#End Region

#Region "Programm-Mögliche Zugriffe"

    ''' <summary>
    ''' Values are stored in the wo field of a record; Entsperrprogramm lets DeleteLock remove
    ''' another user's lock once that user is found inactive.
    ''' </summary>
    Public Enum eprogram
        Leer = 0
        Gebührenprogramm = 4
        Zwangsvollstreckung = 5
        Zahlungsverkehr = 6
        Buchen = 7
        Kostensollstellung = 8
        Aktenkonto = 9
        Finanzbuchhaltung_II = 12
        Aktenkonto_abrechnen = 15
        Entsperrprogramm = 98
    End Enum

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Program used by the finalizer when it releases msAktenNr; set by the constructor,
    ''' Changed_Programmfunction and each WriteLock.
    ''' </summary>
    Private mlProgrammnummer As eprogram
    Private mlBenutzer As Integer
    ''' <summary>
    ''' Account of the last WriteLock; every DeleteLock clears it, whichever account that call
    ''' names.
    ''' </summary>
    Private msAktenNr As String
    ''' <summary>
    ''' Name of the last lock file built, shown in WriteLock's open-failure message.
    ''' </summary>
    Private _LockFileName As String = String.Empty

#End Region

    ''' <summary>
    ''' Ermittelt, welches Programm aktuell läuft, wenn der Kontoauszug gedruckt wird
    ''' </summary>
    Public ReadOnly Property Programmfunction() As eprogram
        Get
            Return mlProgrammnummer
        End Get
    End Property

    Public Sub Changed_Programmfunction(ByVal programm As eprogram)
        Me.mlProgrammnummer = programm
    End Sub

    ''' <summary>
    ''' Probes another user by deleting that user's rawm file in the data path, the number padded to
    ''' three digits (user 7 gives rawm007.l00). If the delete throws, for example while the file is
    ''' still open, the user counts as active; a successful delete, or the current user's own
    ''' number, yields False.
    ''' </summary>
    Public Function IsUserActive(ByVal Usernumber As Integer) As Boolean

        Try
            If TALREVIK_HOST.RARuntime.Instance.RABenutzer.lNummer <> Usernumber Then
                IO.File.Delete(TALREVIK_HOST.RARuntime.Instance.RAPlatz.sDatPath & "\rawm" & String.Format("{0:000}.l00", Usernumber))
            End If

            Return False
        Catch ex As Exception

            Return True
        End Try
    End Function

    ''' <summary>
    ''' Allows the lock when the record belongs to the current user or IsUserActive reports its
    ''' owner inactive; a cleared record (user 0) also goes through that check. Otherwise
    ''' sFehlertext names the owner and False is returned.
    ''' </summary>
    Private Function CanWriteLock(ByVal sAktNr As String, ByRef sFehlertext As String, ByRef lockdat As LockDatType) As Boolean

        Try
            If lockdat.benutzernr <> TALREVIK_HOST.RARuntime.Instance.RABenutzer.lNummer Then
                If IsUserActive(lockdat.benutzernr) Then
                    sFehlertext = "Auf Akte " & Trim(sAktNr)
                    sFehlertext = sFehlertext & " kann nicht gebucht werden, da der Benutzer "
                    ' User numbers are 1-based, so the owner's entry sits at index benutzernr - 1.
                    sFehlertext = sFehlertext & "" & TALREVIK_HOST.RARuntime.Instance.RABenutzer.Users(lockdat.benutzernr - 1).SName & " "
                    sFehlertext = sFehlertext & "(Benutzer Nr." & lockdat.benutzernr.ToString & ") "
                    sFehlertext = sFehlertext & "derzeit Buchungen in dieser Akte vornimmt."
                    sFehlertext = sFehlertext & vbCr & vbCr & "Nach Beendigung der Buchungen durch den anderen "
                    sFehlertext = sFehlertext & "Benutzer wird die Akte automatisch wieder entsperrt. "
                    sFehlertext = sFehlertext & "Bitte wenden Sie sich erforderlichenfalls an den anderen Benutzer."

                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            sFehlertext = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The unlock program may remove another user's lock once that user is inactive; every other
    ''' program may release only a lock owned by the current user. An exception gives False without
    ''' a message.
    ''' </summary>
    Private Function CanDeleteLock(ByVal sAktNr As String, ByVal Programmfunktion As eprogram, ByRef sFehlertext As String, ByRef lockdat As LockDatType) As Boolean
        Dim bCanDelete As Boolean = True

        Try

            If Programmfunktion = eprogram.Entsperrprogramm Then

                If lockdat.benutzernr <> TALREVIK_HOST.RARuntime.Instance.RABenutzer.lNummer Then
                    If IsUserActive(lockdat.benutzernr) Then
                        sFehlertext = "Die Sperre der Akte " & Trim(sAktNr)
                        sFehlertext = sFehlertext & " kann nicht gelöscht werden, da der Benutzer "
                        sFehlertext = sFehlertext & "" & TALREVIK_HOST.RARuntime.Instance.RABenutzer.Users(lockdat.benutzernr - 1).SName & " "
                        sFehlertext = sFehlertext & "(Benutzer Nr. " & lockdat.benutzernr.ToString & ") derzeit aktiv ist."
                        sFehlertext = sFehlertext & vbCr & vbCr & "Bitte wenden Sie sich erforderlichenfalls an diesen Benutzer."

                        Return False
                    End If
                End If

                Return True

            End If

            ' Outside the unlock program the owner's activity is not checked: any foreign owner
            ' blocks the release.
            If lockdat.benutzernr <> TALREVIK_HOST.RARuntime.Instance.RABenutzer.lNummer Then
                sFehlertext = "Akte " & Trim(sAktNr)
                sFehlertext = sFehlertext & " kann nicht gelöscht werden, da der Benutzer, "
                sFehlertext = sFehlertext & "da der Benutzer " & TALREVIK_HOST.RARuntime.Instance.RABenutzer.sName & " "
                sFehlertext = sFehlertext & "(Benutzer Nr." & lockdat.benutzernr.ToString & ") derzeit "
                sFehlertext = sFehlertext & "Buchungen in dieser Akte vornimmt."
                sFehlertext = sFehlertext & vbCr & vbCr & "Nach Beendigung der Buchungen durch den anderen "
                sFehlertext = sFehlertext & "Benutzer wird die Akte automatisch wieder entsperrt. Bitte wenden "
                sFehlertext = sFehlertext & "Sie sich erforderlichenfalls an den anderen Benutzer."

                Return False

            End If

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Maps an account number to its lock file and opens it exclusively as channel ka. ka keeps its
    ''' incoming value when the year cannot be used and is 0 after an open error.
    ''' </summary>
    Private Sub OpenLockFile(ByVal sAktNr As String, ByRef ka As Integer)

        Dim _LockFile As String
        Dim _IsUnterkonto As Boolean = False
        Dim _JahrAlsZahl As String = String.Empty
        Dim _Jahr As Integer
        Dim _PosSchraegstrich As Integer

        On Error GoTo Fehler

        _LockFileName = String.Empty

        ' A trailing tilde selects the subaccount file, whose name gets an extra u.
        If sAktNr.EndsWith(_ASCII_126) Then
            _IsUnterkonto = True
            sAktNr = sAktNr.TrimEnd(_ASCII_126.ToCharArray)
        End If

        ' Example: for 45/07-3 the text after the slash is 07-3, the hyphen cut leaves 07, which
        ' parses to 7 and, being below the cutoff year, keeps its last two characters, giving
        ' pool\pr\pl-07.
        _PosSchraegstrich = sAktNr.IndexOf("/")

        If _PosSchraegstrich > 0 Then
            _JahrAlsZahl = sAktNr.Substring(_PosSchraegstrich + 1)
        End If

        ' remove run number
        _PosSchraegstrich = _JahrAlsZahl.IndexOf(_ASCII_045)
        If _PosSchraegstrich > 0 Then
            _JahrAlsZahl = _JahrAlsZahl.Substring(0, _PosSchraegstrich)
        End If

        _JahrAlsZahl = _JahrAlsZahl.Trim

        If Not Int32.TryParse(_JahrAlsZahl, _Jahr) Then
            _Jahr = 0
        End If

        ' Before the cutoff date, or for any year below the cutoff, only the last two characters
        ' name the file; later four-digit years keep all digits.
        If Date.Today < New Date(2021, 1, 1) OrElse _Jahr < 2021 Then
            _JahrAlsZahl = _JahrAlsZahl.Substring(_JahrAlsZahl.Length - 2, 2)
        End If

        ' A year value of 0 is accepted only when the text is 00; anything else returns without
        ' opening a file.
        If _Jahr = 0 And _JahrAlsZahl <> "00" Then
            Return
        End If

        _LockFile = IO.Path.Combine(TALREVIK_HOST.RARuntime.Instance.RAPlatz.sPoolPath, "pr", "pl")

        If _IsUnterkonto = True Then
            _LockFile += "u"
        End If

        _LockFile = String.Concat(_LockFile, _ASCII_045, _JahrAlsZahl)
        _LockFileName = IO.Path.GetFileName(_LockFile)

        ' OpenShare.LockReadWrite keeps other openers out until FileClose, which serializes the
        ' read-modify-write of a record between processes.
        ka = FreeFile()

        ' lock_rec_length = 200
        FileOpen(ka, _LockFile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, 200)
        Return

Fehler:
        MsgBox("Fehler:" & Str(Err.Number) & " beim Öffnen der Datei: " & _LockFile)

        ka = 0

    End Sub

    ''' <summary>
    ''' The record number is the integer before the slash (45 for 45/07-3). A number of 0 or less,
    ''' or a record past the file end, yields a cleared record, and errors are rethrown carrying
    ''' only the message.
    ''' </summary>
    Private Function GetLockType(ByVal sAktNr As String, ByVal ka As Integer) As LockDatType

        Dim _Lockdat As New clsLock
        Dim satznummer As Integer
        Dim locktype As New LockDatType

        Try

            ClearLock(locktype)
            satznummer = TALREVIK_HOST.RARuntime.Instance.RASubString(sAktNr, 0, sAktNr.IndexOf("/")).RAToInteger(0)

            ' Example: record 45 needs at least 45 * 200 = 9000 bytes in the file.
            If (satznummer * 200 <= FileSystem.LOF(ka) And satznummer > 0) Then
                FileSystem.FileGet(ka, locktype, satznummer)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        GetLockType = locktype

    End Function

    ''' <summary>
    ''' Zeros the numeric fields and drops both strings; this is the default for records that are
    ''' not read.
    ''' </summary>
    Private Sub ClearLock(ByRef lockdat As LockDatType)

        lockdat.task = 0
        lockdat.wo = 0
        lockdat.benutzernr = 0
        lockdat.wieoft = 0
        lockdat.gebuehrenumsatz = Nothing
        lockdat.reserve = Nothing

    End Sub

    ''' <summary>
    ''' Writes the record at the account's number, skipping numbers above 99999 or at most 0 and
    ''' channel 0.
    ''' </summary>
    Private Sub PutLockData(ByVal sAktNr As String, ByVal ka As Integer, ByRef lockdat As LockDatType)

        Dim i As Integer
        Dim satznummer As Integer
        Dim _clear As LockDatType

        satznummer = TALREVIK_HOST.RARuntime.Instance.RASubString(sAktNr, 0, sAktNr.IndexOf("/")).RAToInteger(0)

        'satznummer kann höchstens 5stellig sein
        If satznummer > 99999 Then Exit Sub

        'kann nicht vorkommen
        If ka = Nothing Then Exit Sub

        'satz 0 hat keinen Eintrag
        If satznummer <= 0 Then Exit Sub

        ' When the record lies past the end, the gap is filled first: a 1000-byte file holds 5
        ' records, so writing record 8 first writes cleared records 6 and 7.
        If satznummer > FileSystem.LOF(ka) / 200 Then

            '22.03.13 PT109497

            'Aktenkonten die erst später angelegt wurden und keinen Lock haben
            '   erhalten dann einen Clear () Lock
            '   Die Sperrdatei wächst damit entsprechend an

            _clear.wieoft = 0
            _clear.task = 0
            _clear.benutzernr = 0
            _clear.wo = 0
            _clear.reserve = Nothing

            For i = CInt(FileSystem.LOF(ka) / 200) + 1 To satznummer - 1

                FilePut(ka, _clear, i)
            Next i

        End If

        FilePut(ka, lockdat, satznummer)

    End Sub

    ''' <summary>
    ''' Releases one nesting level of the account's lock; owner, task and program are cleared only
    ''' when the count drops below 1. Returns False also when the record lies past the file end.
    ''' </summary>
    Public Function DeleteLock(ByVal sAktNr As String, ByVal progfkt As eprogram, ByRef sFehlertext As String) As Boolean

        Dim ka As Integer
        Dim lockdat As New LockDatType
        Dim tmpReturn As Boolean = False

        ' Val of an account number without a leading number is 0, and Nothing converts to False
        ' here.
        If Val(sAktNr) = 0 Then Return Nothing

        Try

            'Datei öffnen
            OpenLockFile(sAktNr, ka)

            If (ka = Nothing) Then
                sFehlertext = "Datei-Lock der Akte " & Trim(sAktNr) & " konnte nicht gelöscht werden"
                Return tmpReturn
            End If

            ' A record past the file end was never written, so nothing is changed and the result
            ' stays False.
            If TALREVIK_HOST.RARuntime.Instance.RASubString(sAktNr, 0, sAktNr.IndexOf("/")).RAToInteger(0) * 200 <= FileSystem.LOF(ka) Then

                lockdat = GetLockType(sAktNr, ka)

                If CanDeleteLock(sAktNr, progfkt, sFehlertext, lockdat) Then
                    lockdat.wieoft = lockdat.wieoft - 1

                    If (lockdat.wieoft < 1) Then
                        lockdat.wieoft = 0
                        lockdat.wo = 0
                        lockdat.task = 0
                        lockdat.benutzernr = 0
                    End If

                    PutLockData(sAktNr, ka, lockdat)
                    tmpReturn = True
                Else
                    tmpReturn = False
                End If

            End If

            Return tmpReturn

        Catch ex As Exception
            Return tmpReturn
        Finally

            ' Clearing msAktenNr keeps the finalizer from releasing the account again.
            FileClose(ka)

            msAktenNr = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Records the program that the finalizer passes to DeleteLock.
    ''' </summary>
    Public Sub New(ByVal programmfunktion As eprogram)
        Class_Initialize_Renamed()
        mlProgrammnummer = programmfunktion
    End Sub 'New

    Private Sub Class_Initialize_Renamed()

        Try
            msAktenNr = Nothing
            mlBenutzer = 0
        Catch ex As Exception
        End Try

    End Sub 'Class_Initialize_Renamed

    ''' <summary>
    ''' Releases the last WriteLock account if it is still recorded, ignoring any failure; it runs
    ''' from Finalize, so only when the garbage collector reaches the object.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        Dim sFehlertext As String = String.Empty

        Try
            If (Len(msAktenNr) > 0) Then
                DeleteLock(msAktenNr, mlProgrammnummer, sFehlertext)
            End If

            msAktenNr = Nothing
            mlBenutzer = 0
            mlProgrammnummer = eprogram.Leer

        Catch

        End Try
    End Sub 'Class_Terminate_Renamed

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub 'Finalize

    ''' <summary>
    ''' -1 matches no owner directly, so only records whose owner is reported inactive are cleared.
    ''' </summary>
    Public Function Deletelocks() As Integer
        Return Deletelocks(-1)
    End Function

    ''' <summary>
    ''' Clears owner, task, count and program of each matching record in the two-digit year files
    ''' pl-NN, from the loop's start year to the current year, and returns how many records were
    ''' cleared.
    ''' </summary>
    Public Function Deletelocks(ByVal Usernumber As Integer) As Integer

        Dim i As Integer
        Dim lockdat As New LockDatType
        Dim lAktenNr As Integer = 0
        Dim iFile As Integer
        Dim sAusgabeDatei As String = String.Empty
        Dim iLock As Integer = 0
        Dim iCnt As Integer = 0
        Dim lMaxAktenNr As Integer

        Try

            RaiseEvent Busy(0, "Löschen der Aktenkontosperre")

            lMaxAktenNr = Year(Now)

            'für alle bis jetzt verwendeten Jahrgänge
            For lAktenNr = 1970 To lMaxAktenNr

                sAusgabeDatei = IO.Path.Combine(TALREVIK_HOST.RARuntime.Instance.RAPlatz.sPoolPath, "pr", "pl")
                ' Characters 2 and 3 of the four-digit year give the suffix, the same short form
                ' OpenLockFile uses for years below its cutoff.
                sAusgabeDatei = sAusgabeDatei & "-" & lAktenNr.ToString().Substring(2, 2)
                _LockFileName = IO.Path.GetFileName(sAusgabeDatei)

                iFile = FreeFile()

                'dateien für jeden jahrgang öffnen
                FileOpen(iFile, sAusgabeDatei, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, 200)

                Application.DoEvents()

                Dim iAnzahl As Integer = CInt(FileSystem.LOF(iFile) \ 200)

                If iAnzahl > 1 Then
                    RaiseEvent Busy(1, "Löschen der Aktensperre des Jahrgang " & lAktenNr.ToString)
                End If

                'für alle bis jetzt verwendeten Aktennummern
                For i = 1 To iAnzahl

                    'Daten aus Sperrdatei lesen
                    FileGet(iFile, lockdat, CLng(i))

                    ' iCnt grows by the record index and wraps at 100: records 1 to 4 give 1, 3,
                    ' 6, 10, so the event fires at 10.
                    iCnt = iCnt + i

                    If iCnt >= 100 Then
                        iCnt = 0
                    End If

                    If (iCnt Mod 10 = 0) Then
                        RaiseEvent Busy(iCnt, "Löschen der Aktensperre des Jahrgang " & lAktenNr.ToString)
                    End If

                    'Daten des aktuell angemeldeten Benutzers lesen
                    If lockdat.benutzernr = Usernumber OrElse (Usernumber = -1 AndAlso Not IsUserActive(lockdat.benutzernr)) Then
                        lockdat.benutzernr = 0
                        lockdat.task = 0
                        lockdat.wieoft = 0
                        lockdat.wo = 0
                        FilePut(iFile, lockdat, CLng(i))

                        iLock = iLock + 1

                    End If
                Next i

                FileClose(iFile)

            Next

        Catch ex As Exception
            Throw New Exception(ex.Message)

        Finally
            ' Resets the progress display even when an exception is rethrown.
            RaiseEvent Busy(0, "")
        End Try

        Return iLock

    End Function

    ''' <summary>
    ''' The same user may lock repeatedly, each call raising the count, so each successful call
    ''' needs a matching DeleteLock. iSperr is always set to 0.
    ''' </summary>
    Public Function WriteLock(ByRef sAktNr As String, ByVal progfkt As eprogram, _
                              ByRef iSperr As Short, ByRef sFehlertext As String) As Boolean
        '16.03.2016 Optimierung und Angleichung der Aktenkontensperren an die 'Rampper-Logik'
        '               siehe auch clsRampper -> Public Function GetOZ(.....) und Sub LockKonto(....)
        '                         clsKostenbuchung -> Public Sub Speicher_Kostenbuchung(....)
        Dim ka As Integer = 0
        Dim Lockdat As New LockDatType
        Dim iViversuche As Integer = 0
        Dim tmpResult As Boolean = False

        If Val(sAktNr) = 0 Then Return False

        Try
            'Aktenkonto für absolutes Ende
            'Je nach aufrufendem Programm sofortiges Ende verhindern bzw. ausnützen
            msAktenNr = sAktNr
            mlProgrammnummer = progfkt
            iSperr = 0

            ' Up to 11 open attempts with no pause between them; ka stays 0 if all fail.
            For iViversuche = 0 To 10

                OpenLockFile(sAktNr, ka)

                If ka > 0 Then
                    Exit For
                End If

            Next

            If (ka = Nothing) Then
                sFehlertext = "Datei " & IO.Path.Combine("pr", _LockFileName) & " konnte nicht geöffnet werden"
            Else
                Lockdat = GetLockType(sAktNr, ka)

                If CanWriteLock(sAktNr, sFehlertext, Lockdat) Then
                    ' task is reset and wo takes the calling program; the fee text read from the
                    ' record is written back unchanged.
                    Lockdat.wieoft = Lockdat.wieoft + 1
                    Lockdat.task = 0
                    Lockdat.benutzernr = TALREVIK_HOST.RARuntime.Instance.RABenutzer.lNummer
                    Lockdat.wo = CShort(progfkt)

                    PutLockData(sAktNr, ka, Lockdat)
                    tmpResult = True
                End If
            End If

        Catch ex As Exception

            sFehlertext = ex.Message
            tmpResult = False

        Finally
            FileClose(ka)
        End Try

        Return tmpResult

    End Function

End Class
