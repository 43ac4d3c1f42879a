' Keeps a per-file lock register in random-access files of 200-byte records, where the record
' number is the numeric part of the file number and each record holds the owning user, a re-entry
' count, a task and a program code. OpenLock derives the lock file from the year part of the file
' number and opens it exclusively. SchreibLock and LoeschLock each open, read with GetLockIntern,
' decide with PruefLock and write back with PutLockIntern before closing. GetLock, PutLock and
' CloseLockDat expose the read, write and close steps to callers that hold a number from OpenLock.
' The last file locked through SchreibLock is remembered so that finalization releases it through
' LoeschLock.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class RAclsSperren

    Private Const _ASCII_032 = " "
    Private Const _ASCII_045 = "-"
    Private Const _ASCII_126 = "~"

    'Dimensionierung der Strukture LOCKDAT - Zugriff erfolt bitweise
    '------------------------------------------------------------
    Private Structure LockDatType
        ''' <summary>
        ''' The four Shorts (8 bytes) plus the fixed strings of 11 and 181 characters give 200
        ''' bytes, which matches the record length in OpenLock and the 200 used in every offset
        ''' check.
        ''' </summary>
        Dim benutzernr As Short '(2)
        Dim wieoft As Short '(2)
        Dim task As Short '(2)
        ''' <summary>
        ''' PruefLock treats any wo of 16 or more as an unoccupied entry.
        ''' </summary>
        Dim wo As Short '(2)                    '7 = Buchen
        '                                       '14 = Umbuchen per Drag und Drop
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=11), VBFixedString(11)>
        Dim gebuehrenumsatz As String '(11)
        ''' <summary>
        ''' VBFixedString makes FileGet and FilePut read and write these strings at exactly their
        ''' declared widths, so the record size stays fixed.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=181), VBFixedString(181)>
        Dim reserve As String '(181)
    End Structure

    ''' <summary>
    ''' Program code and file number of the last SchreibLock call, which Class_Terminate_Renamed
    ''' uses to release the lock automatically.
    ''' </summary>
    Private mlProgrammnummer As Short
    Private mlBenutzer As Integer
    Private msAktenNr As String
    ''' <summary>
    ''' Only the file name part, without the pool path; SchreibLock shows it in its error text when
    ''' opening fails.
    ''' </summary>
    Private _LockFileName As String = String.Empty

    '------------------------------------------------------------------------------
    '
    '   löscht gesamte Satzstruktur (Setzt alle Felder auf Null)
    '
    '------------------------------------------------------------------------------
    Private Sub ClearLock(ByRef lockdat As LockDatType)

        lockdat.task = 0
        lockdat.wo = 0
        lockdat.benutzernr = 0
        lockdat.wieoft = 0
        lockdat.gebuehrenumsatz = Nothing
        lockdat.reserve = Nothing

    End Sub

    '------------------------------------------------------------------------------
    '
    ' Lock-Datei eines Programms, wenn bereits geöffnet, schliessen
    '
    Public Sub CloseLockDat(ByRef ka As Short)

        ' ka is a file number returned by OpenLock.
        FileClose(ka)

    End Sub

    '------------------------------------------------------------------------------
    '
    '   Sperreintrag holen
    '   funktioniert nicht richtig, wenn Sperren noch nicht init !!!!!!!!!
    '
    Public Sub GetLock(ByRef sAktNr As String, ByRef ka As Short, ByRef ClassLockDat As RAclsLockDat)

        ' Copies the record into RAclsLockDat field by field; reserve is not passed on.
        Dim lockdat As LockDatType

        lockdat = New LockDatType

        GetLockIntern(sAktNr, ka, lockdat)

        ClassLockDat.lBenutzerNr = lockdat.benutzernr
        ClassLockDat.lWieOft = lockdat.wieoft
        ClassLockDat.lTask = lockdat.task
        ClassLockDat.lWo = lockdat.wo
        ClassLockDat.sGebuehrenumsatz = lockdat.gebuehrenumsatz

    End Sub

    '------------------------------------------------------------------------------
    '
    '   Liest Sperr-Eintrag aus LockDatei
    '
    Private Sub GetLockIntern(ByVal sAktNr As String, ByVal ka As Short, ByRef lockdat As LockDatType)

        Dim lsatznr As Integer
        Dim clock As LockDatType

        clock = New LockDatType
        ClearLock(lockdat)

        lsatznr = CInt(Val(sAktNr))
        ' Record n begins at byte (n-1)*200, so it exists only if n*200 fits in the file length;
        ' for 123/21 the number 123 needs at least 24600 bytes. A record that does not exist yet
        ' comes back as an all-zero default, and PruefLock treats that as free because benutzernr
        ' is 0.
        If (lsatznr * 200 <= LOF(ka)) And lsatznr > 0 Then
            FileGet(ka, clock, lsatznr)
        End If
        lockdat = clock

    End Sub

    '------------------------------------------------------------------------------
    '
    '   Liest Sperr-Eintrag aus LockDatei
    '
    Private Sub GetLockInternEx(ByVal sAktNr As String, ByVal ka As Short, ByRef lockdat As LockDatType)

        Dim lsatznr As Integer
        Dim clock As LockDatType

        clock = New LockDatType

        ClearLock(lockdat)

        lsatznr = CInt(Val(sAktNr))

        If (lsatznr * 200 <= LOF(ka)) And lsatznr > 0 Then
        Else
        End If
        lockdat = clock

    End Sub

    '------------------------------------------------------------------------------
    '
    '   Alle Sperren löschen
    '   Füllt Sperrdatei (alle Locks auf Null)
    '
    Public Sub LoeschAlleLocks()

        ' Shows frmWarten modally; this class writes nothing to the lock file here.
        Dim ofrm As New frmWarten
        ofrm.ShowDialog()

    End Sub

    '------------------------------------------------------------------------------
    '
    '   Sperre löschen
    '   Aktennummer wird nach / konvertiert!
    '
    Public Sub LoeschLock(ByRef sAktNr As String, ByRef iWo As Short, ByRef sFehlertext As String)

        Dim bInitKA As Boolean
        Dim ka As Short
        Dim clock As LockDatType

        clock = New LockDatType

        ' A file number with no numeric value has no record, so nothing is released and
        ' sFehlertext is left unchanged.
        If Val(sAktNr) = 0 Then Exit Sub

        OpenLock(sAktNr, ka)

        If ka = 0 Then
            sFehlertext = "Datei-Lock der Akte " & Trim(sAktNr) & " konnte nicht gelöscht werden"
            Exit Sub
        End If

        ' A record beyond the end of the file was never written, so there is nothing to release
        ' and the file is only closed.
        If CInt(Val(sAktNr)) * 200 > LOF(ka) Then GoTo SprungLoeschLock

        GetLockIntern(sAktNr, ka, clock)

        ' iWo is ByRef, so for 99 and 97 the caller's variable is also changed to the mapped
        ' program code. All three special codes force a full release whatever the count.
        Select Case iWo
            Case 99   'wird aus "Akten freigeben" aufgerufen !

                iWo = 7
                bInitKA = True
            Case 98   'wird aus Gebührenrechner/-Drucken aufgerufen !
                bInitKA = True
            Case 97   'wird aus  dispo.frm aufgerufen !

                iWo = 12
                bInitKA = True
        End Select

        ' If another logged-in user holds the record, PruefLock fills sFehlertext and nothing is
        ' written.
        If PruefLock(sAktNr, iWo, sFehlertext, clock) Then GoTo SprungLoeschLock
        ' wieoft counts nested SchreibLock calls. Two locks by the same user followed by one
        ' release leave 1, so the file stays locked until the second release.
        clock.wieoft = clock.wieoft - 1

        'DispoDatei, die 97 übergibt, sperrt die Akten nicht beim anlegen
        If bInitKA = True Then
            clock.wieoft = 0
        End If

        ' When the count drops to zero the owner fields are cleared, so later checks see a free
        ' entry; gebuehrenumsatz is kept.
        If clock.wieoft < 1 Then
            clock.wieoft = 0
            clock.wo = 0
            clock.task = 0
            clock.benutzernr = 0
        End If
        PutLockIntern(sAktNr, ka, clock)

SprungLoeschLock:
        FileClose(ka)
        ' Clearing the remembered file keeps Class_Terminate_Renamed from releasing the same lock
        ' again.
        msAktenNr = vbNullString
        mlProgrammnummer = 0

    End Sub

    '------------------------------------------------------------------------------
    '
    '   öffnet Locktatei
    '   Lock_Datei für Sperren öffnen (im Netz)
    '   aber: einzeln öffnen nur wenn nur ein Programmaufruf !
    '
    '   Vorsicht wg Aktennummernlöschung bei Dispo-Datei
    '
    Public Sub OpenLock(ByVal sAktNr As String, ByRef ka As Short)

        Dim bAktenkonto As Boolean = False

        On Error GoTo errHandler


        Dim strLock As String
        Dim jahr As String = String.Empty

        _LockFileName = String.Empty
        ' A trailing tilde selects the separate lock file with the u suffix.
        If sAktNr.EndsWith("~", StringComparison.InvariantCulture) Then
            'Nur bei Aktensammlungen
            bAktenkonto = True
            sAktNr = sAktNr.TrimEnd("~".ToCharArray)
        End If

        'PAN - 29394
        'Aktennummer nach Jahr
        Dim idx As Integer = sAktNr.IndexOf("/")
        ' For 123/21-5 the year text is 21-5; the dash cut below leaves 21.
        If idx > 0 Then
            jahr = sAktNr.Substring(idx + 1)
        End If
        idx = jahr.IndexOf("-")
        If idx > 0 Then
            jahr = jahr.Substring(0, idx)
        End If
        jahr = jahr.Trim
        Dim katjahr As Integer
        If Not Integer.TryParse(jahr, katjahr) Then
            katjahr = 0
        End If

        ' Before the cutoff date, or for years below the cutoff year, only the last two characters
        ' are used (pl-21). Otherwise the full four-digit year is kept, as in pl-2023. A year text
        ' shorter than two characters makes Substring fail, which errHandler handles.
        If Date.Today < New Date(2021, 1, 1) OrElse katjahr < 2021 Then
            jahr = jahr.Substring(jahr.Length - 2, 2)
        End If

        ' A year that does not parse gives no lock file unless it is literally 00. ka is left
        ' unchanged, and SchreibLock and LoeschLock pass 0, which they read as failure.
        If katjahr = 0 And jahr <> "00" Then Exit Sub

        'Pfad kann abweichen f. TechMandanten
        strLock = Path.Combine(mvarsPoolPath, "pr", "pl")
        If bAktenkonto Then strLock += "u"
        strLock += "-" & jahr
        _LockFileName = Path.GetFileName(strLock)

        ka = FreeFile()

        ' LockReadWrite opens the file exclusively, so other processes cannot open it until
        ' FileClose. This is why each public operation opens, works and closes at once. The record
        ' length of 200 must equal the size of LockDatType.
        FileOpen(ka, strLock, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, 200)

SprungEnde:
        Exit Sub

errHandler:
        ' Any runtime error in this method ends here; setting ka to 0 is the failure signal the
        ' callers check.
        MsgBox("Fehler:" & Err.Number & " beim Öffnen der Datei: " & strLock)
        ka = 0

    End Sub

    '------------------------------------------------------------------------------
    '
    '   testet, ob der durch die benutzernr angegebene Benutzer eingeloggt ist.
    '
    Private Function PruefeBenutzer(ByVal benutzernr As Short) As Boolean

        Try
            ' A successful delete, which also happens when the file does not exist, means the user
            ' is not logged in. An IOException is taken as the file still being held by that
            ' user's session. For user 7 the name is rawm007.l00; other exception types are not
            ' caught here.
            File.Delete(mvarsDatPath & "\" & "rawm" & Format(benutzernr, "000") & ".l00")

            Return False
        Catch ex As IOException


            Return True
        End Try

    End Function

    '------------------------------------------------------------------------------
    '
    '   überprüft, ob Sperre gesetzt werden kann (schreibt nix fort)
    '   testet anhand übergebendem Lockdat, Aktennummer, Programmnummer
    '   und gewünschtem Sperrtyp, ob Sperre gesetzt werden kann. Der Fehlertext
    '   wird mit zurückgegeben, das sFehlertext selber nicht überschrieben wird.
    '   Es kann also ein Fehlertext aus anderer Quelle übergeben werden, z.B. weil
    '   eine Akte nicht vorhanden ist.
    '
    '   true = Fehler, false!= Fehler (wurde programmlogisch auch so gewählt!!!)

    '30.08.2016 PAN: AC8927: über diverse weitere Sperrmechanismen wurde keine Akte freigegeben!
    '17.06.2013 PAN - 119815 


    Private Function PruefLock(ByVal sAktNr As String, ByVal iWo As Short, ByRef sFehlertext As String, ByRef lockdat As LockDatType) As Boolean


        Dim bFehler As Boolean = False

        ' User numbers outside 1 to 254 mean the entry is empty, so the lock is allowed.
        If (lockdat.benutzernr <= 0) OrElse (lockdat.benutzernr >= 255) Then
            GoTo ende
        End If

        ' The same user using the same program code, or code 98, may re-enter their own lock.
        If (lockdat.wo = iWo OrElse iWo = 98) AndAlso lockdat.benutzernr = mvarlBenutzerNr Then GoTo inlock
        If lockdat.wo >= 16 Then
            'Sperreintrag NICHT besetzt
            ClearLock(lockdat)
            GoTo ende
        End If
        ' The same user may also take the lock under a different program code; the caller then
        ' overwrites wo.
        If lockdat.benutzernr = mvarlBenutzerNr Then GoTo inlock

        'Von anderem Benutzer gesperrt

        If PruefeBenutzer(lockdat.benutzernr) = False Then
            ' The owner is no longer logged in, so the stale lock is taken over and its count is
            ' reset before the caller increments or decrements it.
            lockdat.wieoft = 0
        Else
            sFehlertext = "Akte " & Trim(sAktNr)

            ' The stored task is written out one lower than its stored value.
            If lockdat.task > 0 Then sFehlertext = sFehlertext & " im TASK:" & Str(lockdat.task - 1) & "!"
            If iWo = 98 Then
                sFehlertext = sFehlertext & vbCr & "Die Sperre kann nur durch Benutzer" & Str(lockdat.benutzernr) & " aufgehoben werden!"
            Else
                ' The user's display name is looked up by number in benutzer.ini under the data
                ' path.
                Dim l_benutzername = GetPrivateProfileStringEx(lockdat.benutzernr.ToString, "Name", String.Empty, Path.Combine(mvarsDatPath, "benutzer\benutzer.ini"))
                sFehlertext = sFehlertext & " ist für Programme mit Buchungsfunktionen gesperrt, da der Benutzer " & l_benutzername & " (Benutzer Nr." & lockdat.benutzernr.ToString & ") derzeit Buchungen in dieser Akte vornimmt."
                sFehlertext = sFehlertext & vbCr & vbCr & "Nach Beendigung der Buchungen durch den anderen Benutzer wird die Akte automatisch wieder entsperrt. Bitte wenden Sie sich erforderlichenfalls an den anderen Benutzer."
            End If

            bFehler = True
            GoTo ende
        End If

inlock:
ende:
        ' True means blocked and False means allowed, the reverse of the usual success value.
        PruefLock = bFehler

    End Function

    '------------------------------------------------------------------------------
    '
    '   schreibt Informationen in einen Sperreigenschaft
    '
    Public Sub PutLock(ByRef sAktNr As String, ByRef ka As Short, ByRef ClassLockDat As RAclsLockDat)
        Dim lockdat As LockDatType

        lockdat = New LockDatType

        ' Builds the record from RAclsLockDat; reserve stays at its default, and ka must come from
        ' OpenLock.
        lockdat.benutzernr = ClassLockDat.lBenutzerNr
        lockdat.wieoft = ClassLockDat.lWieOft
        lockdat.task = ClassLockDat.lTask
        lockdat.wo = ClassLockDat.lWo
        lockdat.gebuehrenumsatz = ClassLockDat.sGebuehrenumsatz

        PutLockIntern(sAktNr, ka, lockdat)

    End Sub

    '------------------------------------------------------------------------------
    '
    '
    '   Setzt Sperr-Eintrag in LockDatei
    '
    Private Sub PutLockIntern(ByVal sAktNr As String, ByVal ka As Short, ByRef lockdat As LockDatType)


        Dim lsatznr As Integer
        Dim i As Integer
        Dim clock As LockDatType

        clock = New LockDatType

        lsatznr = CInt(Val(sAktNr))
        ' Record numbers above 99999, a file that failed to open (ka 0) and non-positive numbers
        ' are silently not written.
        If lsatznr > 99999 Then GoTo SprungPutLock
        If ka = 0 Then GoTo SprungPutLock
        If lsatznr <= 0 Then GoTo SprungPutLock

        ' Writing past the end would leave a gap, so every missing record is first filled with an
        ' empty entry. With a 1000-byte file (5 records), writing record 8 first writes empty
        ' records 6 and 7.
        If lsatznr > LOF(ka) / 200 Then
            clock.wieoft = 0
            clock.task = 0
            clock.benutzernr = 0
            clock.wo = 0
            clock.reserve = vbNullString

            For i = LOF(ka) / 200 + 1 To lsatznr - 1
                FilePut(ka, clock, i)
            Next i
        End If
        FilePut(ka, lockdat, lsatznr)
SprungPutLock:
        Return

    End Sub

    '------------------------------------------------------------------------------
    '
    '   sperrt eine Akte
    '
    '   ( Akte öffnen, falls noch nicht offen, Sperre setzen )
    '
    Public Sub SchreibLock(ByRef sAktNr As String, ByRef iWo As Short, ByRef iSperr As Short, ByRef sFehlertext As String)


        Dim ka As Short

        Dim clock As LockDatType

        clock = New LockDatType


        If Val(sAktNr) = 0 Then
            Exit Sub
        End If


        ' Remembered before the open succeeds, so finalization later calls LoeschLock for this
        ' file and program code.
        msAktenNr = sAktNr
        mlProgrammnummer = iWo


        'init Ergebnis
        iSperr = 0


        'Sperre öffnen
        OpenLock(sAktNr, ka)

        If ka = 0 Then
            sFehlertext = "Datei " & Path.Combine("pr", _LockFileName) & " konnte nicht geöffnet werden"
            iSperr = 1
            Exit Sub
        End If

        GetLockIntern(sAktNr, ka, clock)

        'prüfen, ob gesperrt oder aufgebucht werden kann
        If PruefLock(sAktNr, iWo, sFehlertext, clock) Then
            iSperr = 1
        Else
            ' Raising the count instead of setting it to 1 lets the same user lock repeatedly;
            ' each lock needs its own LoeschLock.
            clock.wieoft = clock.wieoft + 1
            clock.task = 0
            clock.benutzernr = mvarlBenutzerNr
            clock.wo = iWo
            PutLockIntern(sAktNr, ka, clock)
        End If
        FileClose(ka)

    End Sub

    '------------------------------------------------------------------------------
    '
    '   Hilfsfunktion für Lock-Fehlermeldung zum Beantworten
    '   der Frage: welches Programm sperrt die Akte ?
    '
    Private Function WelchesProgramm(ByRef iWo As Short) As String

        ' Maps a program code to a display name; codes 4 and 10, and 5 and 11, give the same
        ' names, and any other code gives unbekannt.
        Dim s, sName As String
        Select Case iWo
            'PAN: wird wahrscheinlich nirgends aufgerufen!!!
            Case 4
                sName = "Gebührenprogramm"
            Case 5
                sName = "Zwangsvollstreckung"
            Case 6
                sName = "Dispo-Datei"
            Case 7
                sName = "Buchen"
            Case 8
                sName = "Kostensollstellung"
            Case 9
                sName = "Aktenkonto buchen"
            Case 10
                sName = "Gebührenprogramm"
            Case 11
                sName = "Zwangsvollstreckung"
            Case 12
                sName = "Finanzbuchhaltung II"
            Case 13
                sName = "Bearbeiten Aktenkonto"
            Case 14 'PAN - 17472
                sName = "Umbuchen Drag und Drop"
            Case 15
                sName = "Aktenkonto abrechnen"
            Case Else
                sName = "unbekannt"
        End Select

        s = " durch Programm: " & sName
        WelchesProgramm = s

    End Function

    '------------------------------------------------------------------------------
    '
    '  Initialisierung der Akten-Treiber-Klasse
    '
    Private Sub Class_Initialize_Renamed()

        msAktenNr = vbNullString
        mlBenutzer = 0
        mlProgrammnummer = 0

    End Sub


    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()
    End Sub

    '------------------------------------------------------------------------------
    '
    '   Freigabe Objekt
    '
    Private Sub Class_Terminate_Renamed()

        Dim sFehlertext As String = String.Empty

        ' If a SchreibLock was never balanced by LoeschLock, the lock is released here with the
        ' remembered program code.
        If Len(msAktenNr) > 0 Then
            LoeschLock(msAktenNr, mlProgrammnummer, sFehlertext)
        End If

        msAktenNr = vbNullString
        mlBenutzer = 0
        mlProgrammnummer = 0

    End Sub

    ''' <summary>
    ''' Ties the release to garbage collection, so a forgotten lock is only released when the
    ''' finalizer runs.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
