' RARuntime is an eagerly created singleton that gives the rest of the program one place to read
' runtime configuration, text resources, licence state and small string, path and disk helpers.
' The private constructor runs once, when the shared field is initialised. It resets the
' change-permission flags, blanks every slot of the shared dat array, determines the platform and
' reads the user ini before any caller can reach Instance. Many properties decide their result
' from single letters inside particular dat slots. Setters that change shared state check the
' ProjectConfig bit in p_lChangeProperties first and refuse the write with a message box when it
' is missing.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports galvolin.common.contracts

Partial Public NotInheritable Class RARuntime

#Region "Konstanten"
    Private Const csClassName As String = "RARuntime."
    Private Const RAREADPLATZBENUTZERINI_NAME As String = "RAReadPlatz_Benutzerini"


    Private Const csEUROZeichen As String = "€"
    ''' <summary>
    ''' Single-character constants named after their character codes; MCSASCII_077 ("M") drives
    ''' RAAppearance and MCSASCII_124 ("|") is the separator RAErrorString hands to RASplitABC.
    ''' </summary>
    Private Const mcsASCII_038 As String = "&"
    Private Const mcsASCII_044 As String = ","
    Private Const mcsASCII_049 As String = "1"
    Private Const MCSASCII_067 As String = "C"
    Private Const MCSASCII_065 As String = "A"
    Private Const MCSASCII_066 As String = "B"
    Private Const MCSASCII_070 As String = "F"
    Private Const MCSASCII_071 As String = "G"
    Private Const MCSASCII_072 As String = "H"
    Private Const MCSASCII_077 As String = "M"
    Private Const MCSASCII_078 As String = "N"
    Private Const MCSASCII_079 As String = "O"
    Private Const mcsASCII_086 As String = "V"
    Private Const mcsASCII_091 As String = "["
    Private Const mcsASCII_093 As String = "]"
    Private Const MCSASCII_110 As String = "n"
    Private Const MCSASCII_124 As String = "|"
    Private Const csASCII_128 As String = "Ç"
    ''' <summary>
    ''' A double backslash at position 1 marks a UNC path in RADiskFreeSpace and RAIsLegalDOSPath;
    ''' anywhere later it counts as an illegal path in RAIsLegalDOSPath.
    ''' </summary>
    Private Const csUNCPATHID As String = "\\"
    Private Const mcsHEXID As String = "&H"
    ''' <summary>
    ''' Used as a numeric format string, so RADllVersion pads the minor version to two digits.
    ''' </summary>
    Private Const mcsNULLNULL As String = "00"
    Private Const mcsID_RECHTEII As String = "2_"

    ''' <summary>
    ''' 5 is the Win32 CBT hook type, and BITSPIXEL 12 is the GetDeviceCaps index that returns the
    ''' colour depth of a device context.
    ''' </summary>
    Private Const WH_CBT As Short = 5
    Private Const M_CLODDCOLOR As Integer = &HE6E6E6
    Private Const M_CLODDCOLOR256 As Integer = &HC0C0C0
    Private Const mclBACKCOLOR As Integer = &HDDF5FF
    Private Const BITSPIXEL As Short = 12
    Private Const M_CLTEXTID_RADISKFREESPACE As Short = 118 'statt ID_CLTEXTID_RADISKFREESPACE
    Private Const M_CLTEXTID_RACREATEPATH As Short = 121 'statt ID_CLTEXTID_RACREATEPATH
    Private Const mclTEXTID_RATEMPPATH As Short = 125 'statt ID_CLTEXTID_RATEMPPATH
    Private Const mclTEXTID_RACODIER As Short = 126 'statt ID_CLTEXTID_RACODIER
    Private Const mclTEXTID_RADECODIER As Short = 127 'statt ID_CLTEXTID_RADECODIER
    Private Const MCLTEXTID_RAEPOST_VERWENDEN As Short = 135
    ''' <summary>
    ''' Default e-mailbox text index; GetTextPostfachIndex accepts only 140 to 144 and falls back to
    ''' this value.
    ''' </summary>
    Private Const RATEXT_E_POSTFACH As Integer = 140

    ''' <summary>
    ''' Distinct powers of two, so these flags can be combined with Or and tested with And without
    ''' overlapping.
    ''' </summary>
    Public Const GCLRMXSELVOLIO_8_KM As Long = 128
    Public Const GCLRMXMY_SELVOLIO As Long = 256
    Public Const GCLRMXSELVOLIO_1 As Long = 512

#End Region

#Region "Deklarationen"
    ''' <summary>
    ''' Lazily filled conversion rate; 0 means "not determined yet" and makes
    ''' RAdUmrechnungskurs_Euro_DM call RAErmittleUmrechnungssatz.
    ''' </summary>
    Dim Umrechnungskurs_Euro_DM As Double

    ''' <summary>
    ''' Message buffer read by RAErrorString, which passes it together with a copy to RASplitABC
    ''' using "|" as the separator.
    ''' </summary>
    Private msError As String
    ''' <summary>
    ''' These control-character and helper strings are assigned in the constructor, not at
    ''' declaration.
    ''' </summary>
    Private msASCII_001 As String
    Private msASCII_002 As String
    Private m_sASCII_003 As String
    Private m_sASCII_004 As String
    Private msASCII_160 As String
    Private msTextLinke As String
    Private ms000 As String

    'ReadIniFile-Performance: bufferimization of pathes in a dictionary.
    Private m_dicPfade As Dictionary(Of IniDateien, String)
    Private m_b256Farben As Boolean
    Private m_bBitsPerPixelReaded As Boolean

    ''' <summary>
    ''' Shared lock objects, one per guarded operation, so threads working on different operations
    ''' do not wait on each other.
    ''' </summary>
    Private Shared ReadOnly RaReadPlatzLockObject As New Object
    Private Shared ReadOnly IniReaderCacheLockObject As New Object
    Private Shared ReadOnly RaDecryptRechteIniLock As New Object
    Private Shared ReadOnly RaEncryptRechteIniLock As New Object

    ''' <summary>
    ''' The shared initializer runs the private constructor on first use of the class, so the first
    ''' Instance access already triggers tracing and ini reads.
    ''' </summary>
    Private Shared m_Instance As RARuntime = New RARuntime()

    Private m_hasCurrentUserHasAllRightsInCurrentPool As Boolean
    Private m_tempData As TempData

    ''' <summary>
    ''' Cached in the constructor before anything else; FileExist, AddBackSlash and the change
    ''' logging in RAChangeProperties depend on it.
    ''' </summary>
    Private pclsPublic As RAclsPublic

    Private sMaske As String
    Private lLastMaske As Integer
#End Region

#Region "API"
    ''' <summary>
    ''' A device context taken with GetDC must be handed back with ReleaseDC after GetDeviceCaps has
    ''' been queried.
    ''' </summary>
    Private Declare Function GetDC Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function IsNTAdmin Lib "advpack.dll" (ByVal dwReserved As Integer, ByRef lpdwReserved As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hWnd As Integer, ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' ANSI variant; fills the byte buffer with the ini section names, each ended by a null byte.
    ''' </summary>
    Private Declare Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer() As Byte, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function IsWindow Lib "user32" (ByVal hWnd As Long) As Integer
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Object) As Integer
#End Region


    Private Sub New()

        ' Must come first because later steps such as the RAChangeProperties setter log through
        ' pclsPublic.
        pclsPublic = RAclsPublic.Instance
        ' very early trace
        Trace(XPtraceSysDebug.sub_load, "RARuntime Init")

        'Guid schreiben
        TrySetGuid()

        'assembly über log
        TryLogAssemblyInfo()

        'standardmäßig ist nichts erlaubt
        p_lChangeProperties = 0

        'set everything to empty
        Dim i As Integer
        ' Every dat slot starts as an empty string instead of Nothing, so calls like
        ' dat(247).IndexOf or dat(698).Contains do not throw a NullReferenceException before the
        ' configuration is loaded.
        For i = 0 To UBound(dat)
            dat(i) = String.Empty
        Next i

        Call PLATTFORM_ERMITTELN.GetPlatForm()

        ' The 4096-character null buffer is created only when the field is still empty, so an
        ' existing buffer is kept.
        If Len(sGetProfileReturn) = 0 Then
            sGetProfileReturn = New String(Chr(0), 4096)
        End If

        msASCII_001 = Chr(1)  ' Ctrl+A
        msASCII_002 = Chr(2)  ' Ctrl+B
        m_sASCII_003 = Chr(3)  ' Ctrl+C
        m_sASCII_004 = Chr(4)  ' Ctrl+D
        msASCII_160 = Chr(160)
        msTextLinke = "Linke"
        msError = ""
        ms000 = "000"

        ' The flag is cleared right before RAReadPlatz_Benutzerini so the user ini is read here,
        ' after the control-character fields it may rely on have been set.
        bReadPlatzBenutzerAusgefuehrt = False
        RAReadPlatz_Benutzerini()
        Trace(XPtraceSysDebug.sub_unload, "RARuntime Init")
    End Sub

    Public Shared ReadOnly Property Instance As RARuntime
        Get
            Return m_Instance
        End Get
    End Property

#Region "EPostfach Text"
    Private ReadOnly Property TextEPostfachIndex As Integer
        Get
            Return GetTextPostfachIndex()
        End Get
    End Property
    ''' <summary>
    ''' Reads PENameIdx from section SELVOLIO_DMS of benutzer\global.ini under RAPlatz.sDatPath on
    ''' every call, with "140" as the default.
    ''' </summary>
    Private Function GetTextPostfachIndex() As Integer
        Dim dblPostfach As Double
        Dim strFile As String
        ' global.ini lesen
        strFile = Path.Combine(RAPlatz.sDatPath, "benutzer\global.ini")
        ' Val takes the leading number, so "abc" gives 0 and is replaced by 140 below, while
        ' "142.6" stays in range and CInt rounds it to 143.
        dblPostfach = Val(RAGetProfile("SELVOLIO_DMS", "PENameIdx", CStr(RATEXT_E_POSTFACH), strFile))
        If dblPostfach < 140 Or dblPostfach > 144 Then
            dblPostfach = 140
        End If
        Return CInt(dblPostfach)
    End Function
    Public ReadOnly Property TextEPostfach As String
        Get
            Dim lPostfach As Integer = TextEPostfachIndex
            ' Maps the validated index 140 to 144 onto the matching resource string; the Else
            ' branch repeats the 140 fallback.
            Select Case lPostfach
                Case 140
                    Return My.Resources.str140
                Case 141
                    Return My.Resources.str141
                Case 142
                    Return My.Resources.str142
                Case 143
                    Return My.Resources.str143
                Case 144
                    Return My.Resources.str144
                Case Else
                    Return My.Resources.str140
            End Select
        End Get
    End Property
#End Region

    ''' <summary>
    ''' trennt alle Parameter aus einem Text
    ''' </summary>
    ''' <param name="sText">der zu untersuchende Text</param>
    ''' <param name="lElement">Positionsnummer des Elementes, das gefunden werden soll</param>
    ''' <returns>String: gefunden Parameter</returns>
    ''' <remarks>das Fragment kann nur gefunden werden, wenn vorher z.B. Funktion 
    ''' RARuntime.FragmentCount(sTest) aufgerufen wurde, um die Anzahl Parameter, 
    ''' die Reihenfolge, das Trennzeichen und die Fragmente Array zu besetzen.</remarks>
    Private ReadOnly Property Fragment(ByVal sText As String, Optional ByVal lElement As Integer = -1, Optional Trennzeichen As Object = Nothing) As String
        Get
            ' Holds the one-character separator used to split sText.
            Dim StringLength1 As New StringLength1
            Dim sSplitArray() As String
            StringLength1.Value = New String(" "c, 1)
            Fragment = String.Empty
            ' Trennzeichen ermitteln
            If IsNothing(Trennzeichen) Then
                StringLength1.Value = " "
            ElseIf Not IsNumeric(Trennzeichen) Then 'Trennzeichen ist key. kein numerischer Wert
                Dim csTrennzeichen As String
                csTrennzeichen = CStr(Trennzeichen)
                StringLength1.Value = Microsoft.VisualBasic.Left(csTrennzeichen, 1)
            Else 'Trennzeichen ist numerischer Wert
                Dim nTrennzeichen As Integer
                If Integer.TryParse(CStr(Trennzeichen), nTrennzeichen) Then
                    If nTrennzeichen > 0 Then
                        'Es wird keine Fehlermeldung ausgegeben, wenn das Trennzeichen z.B. 300 ist.
                        StringLength1.Value = Chr(nTrennzeichen Mod 256)
                    Else 'negative Werte werden als illegale Functionalen gemeldet
                        ' Zero or negative codes raise run-time error 5, as does a numeric value
                        ' that is not an integer, such as "1.5".
                        Err.Raise(5)
                    End If
                Else 'nicht konvertierbare Werte
                    Err.Raise(5)
                End If
            End If
            ' A negative lElement splits fully and returns the last fragment; for "a b c" that is
            ' "c".
            If lElement < 0 Then 'alle Parameter
                sSplitArray = Split(sText, StringLength1.Value)
                lElement = UBound(sSplitArray)
            Else 'nur bis lElement, Returns always the remainder of the string. 
                ' The split limit lElement + 2 keeps the requested element intact and puts the
                ' rest into the final element: "a b c d" with lElement 1 gives {"a","b","c d"} and
                ' returns "b".
                sSplitArray = Split(sText, StringLength1.Value, lElement + 2)
            End If
            ' When RABetween rejects the index, the result stays the empty string set at the
            ' start.
            If RABetween(lElement, 0, UBound(sSplitArray)) Then
                Fragment = sSplitArray(lElement)
            End If
        End Get
    End Property

    Private msRAFibu_Zwei_Ausrufer As String
    Public RAbFibu_Zwei_ohne_Meldung As Boolean

    Public WriteOnly Property RAFibu_Zwei_Ausrufer As String
        Set(ByVal value As String)
            msRAFibu_Zwei_Ausrufer = value
        End Set
    End Property

#Region " Common LeadingZeros "
    Private ReadOnly Property LeadingZeros(ByVal lExpectedLen As Integer, ByVal lActualLen As Integer) As String
        Get
            Trace("LeadingZeros")
            ' lExpectedLen must not be smaller than lActualLen, because a negative count makes the
            ' String constructor throw; (5, 3) returns "00".
            Dim sHelp As String = New String("0"c, (lExpectedLen - lActualLen))
            LeadingZeros = sHelp
        End Get
    End Property
    ' LeadingZeros vorläufig
#End Region

    ''' <summary>
    ''' ermittelt, ob die aktuelle Benutzeroberfläche MS- oder Lotus Notes Style hat
    ''' </summary>
    ''' <value>ergebnis: [MS-Windows-Style] oder [Lotus-Notes]</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RAAppearance() As RAAppearance
        Get
            ' A capital "M" anywhere in dat(247) selects the Lotus Notes appearance; anything
            ' else, including an empty slot, selects the Windows style.
            Return IIf(dat(247).IndexOf(MCSASCII_077) = -1, RAAppearance.MSWindows, RAAppearance.LotusNotes)
        End Get
    End Property

    Public ReadOnly Property RABenutzer As RAclsBenutzer
        Get
            ' Resolved on first access and reused afterwards.
            If mvarBenutzer Is Nothing Then
                mvarBenutzer = ramain.RAclsBenutzer.Instance
            End If

            Return mvarBenutzer
        End Get
    End Property
    ''' <summary>
    ''' Überprüft ob die Lizenz eine RM-Start-Version ist und returned dann true
    ''' </summary>
    Public ReadOnly Property RAbIsStartVersion() As Boolean
        Get
            Return IsStartVersion()
        End Get
    End Property
    Private Function IsStartVersion() As Boolean
        IsStartVersion = False
        ' All conditions must hold and AndAlso evaluates them left to right, so the ramain.ini
        ' read is only reached when the licence, module, conversion-state, RMX and dat(698) checks
        ' have already passed.
        If RAlLizenz2001 = 2 AndAlso RAb_ModulIstLizenziert(52) AndAlso _
            RAb_ModulIstLizenziert(58) = False AndAlso RAbWelcherKonvertierungsStand(Konvertierungsstand.K_7_25_00) AndAlso _
            RMX_Definitions.glRMX.Contains(RARMXStatus.RIC_Main) AndAlso _
            dat(698).Contains("K") = False AndAlso _
            RAGetProfileBoolean("ProgrammStart", "Essentials", False, "ramain.ini") = False AndAlso _
            dat(698).Contains("O") = False Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' prüft, ob dieses Programm im Terminal-Server-Modus läuft
    ''' </summary>
    ''' <value>ergebnis: Status des Laufzeitsystems (flag)</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RAbIsTerminalServer() As Boolean
        Get
            ' Returns the stored flag only; this property does not detect terminal-server mode
            ' itself.
            RAbIsTerminalServer = mvarbIsTerminalServer
        End Get
    End Property

    ''' <summary>
    ''' prüft, ob der Kolli-Server aktiv ist
    ''' </summary>
    ''' <value>OK: ergebnis = kolliserver ist aktiviert
    ''' Fail: ergibt nichts</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RAbKolliServerAktiv() As Boolean
        Get
            RAbKolliServerAktiv = False
            ' Active only when slot 172 contains "K", slot 246 contains "T" and the program is not
            ' the internal mobile box. The inner And evaluates IsMobileBoxIntern even when "T" is
            ' missing.
            If InStr(RADatDollarDatPath(172), "K") > 0 AndAlso (InStr(RADatDollarDatPath(246), "T") > 0 And Not IsMobileBoxIntern) Then
                RAbKolliServerAktiv = True
            End If
            ' Every evaluation is traced together with its result.
            Trace("RAbKolliServerAktiv", CStr(RAbKolliServerAktiv))

        End Get
    End Property

    ''' <summary>
    ''' ermittelt die Eigenschaften der aktuell benutzten UI.
    ''' </summary>
    ''' <value>ergebnis: Status des Laufzeitsystems (ChangeProperties)</value>
    ''' <remarks></remarks>
    Public Property RAChangeProperties() As RAChangeProperties
        Get
            Return p_lChangeProperties
        End Get
        Set(ByVal value As RAChangeProperties)
            ' The old and new flag values are logged before assignment, so the log shows each
            ' permission change as "old => new".
            pclsPublic.TryMonitorInLogFile("RARuntime.RAChangeProperties", True, p_lChangeProperties.ToString & " => " & value.ToString)
            p_lChangeProperties = value
        End Set
    End Property

    ''' <summary>
    ''' prüft, ob eine Zeichenkette in der Art einer Kundennummer ab HWWDD/YY (oder HWWDDDD/YYYY) aufgebaut ist
    ''' </summary>
    ''' <param name="sKundenNr">zu prüfender Text</param>
    ''' <param name="lYearDigits">Optional: Anzahl der Jahresziffern: 2 statt 4: lYearDigits = 2, bei 3: lYearDigits = 3</param>
    ''' <value>ergebnis: [=0] falsches Format, [<>0] Kundennummer-Format OK</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RACheckKndNr(ByVal sKundenNr As String, Optional ByVal lYearDigits As Integer = 2) As Boolean
        Get
            Dim lWortL As Integer = Len(sKundenNr)
            ' True when the first "/" sits exactly lYearDigits characters before the end and at
            ' least one character precedes it: "12345/24" gives position 6 = 8 - 2, so true; "/24"
            ' fails the length test, and "1/2/24" fails because the first slash is at 2, not 4.
            RACheckKndNr = (InStr(sKundenNr, "/") = lWortL - lYearDigits) And (lWortL > lYearDigits + 1)
        End Get
    End Property

    ''' <summary>Address number of the logged-in user (0 when none is set or the user is unknown).</summary>
    Public ReadOnly Property UserAdressnummer As Integer
        Get
            Dim user As IRABenutzer = RABenutzer.Users.CurrentRAUser
            If user Is Nothing Then Return 0
            ' Val stops at the first non-numeric character, so an address number "12A" yields 12
            ' and a non-numeric one yields 0.
            Return CInt(Val(user.AdressNr))
        End Get
    End Property

    Public Property RADat(ByVal lIndex As Integer) As String
        Get

            ' Valid indexes run from 1 to the upper bound; slot 0 and any out-of-range index read
            ' as an empty string.
            Select Case lIndex
                Case 1 To UBound(ramain.dat)
                    RADat = dat(lIndex)
                Case Else
                    RADat = ""
            End Select
        End Get
        Set(ByVal value As String)
            ' Writes need the ProjectConfig bit. Out-of-range indexes are silently ignored, and
            ' without the bit a system-modal message appears and the value is discarded.
            If (p_lChangeProperties And RAChangeProperties.ProjectConfig) = RAChangeProperties.ProjectConfig Then
                Select Case lIndex
                    Case 1 To UBound(ramain.dat)
                        dat(lIndex) = value
                    Case Else
                        'Do Nothing
                End Select
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "RAMainNet.RARuntime.RADat")
            End If
        End Set
    End Property
    ' The whole text of a file, read in the system's default encoding.
    Public Function FileToString(ByVal sFile As String) As String
        ' File.ReadAllText throws when the file is missing or cannot be read; no error handling
        ' happens here.
        Return System.IO.File.ReadAllText(sFile, System.Text.Encoding.Default)
    End Function


    ''' <summary>
    ''' Diese Routine prüft, ob eine Directory existiert
    ''' </summary>
    ''' <param name="sPath">Directory-Path; sPath muss ohne '\' enden</param>
    ''' <value>ergebnis: [<>0] - Directory existiert; [=0] - Directory existiert nicht</value>
    Public ReadOnly Property RADirExist(ByVal sPath As String) As Integer
        Get
            Trace(XPtraceSysDebug.sub_load, "RADirExist", sPath, "", "RADirExist")

            ' Returns VB-style -1 for an existing directory and 0 otherwise, and 0 at once for
            ' Nothing or an empty string.
            If String.IsNullOrEmpty(sPath) Then Return 0

            Dim di As DirectoryInfo = New DirectoryInfo(sPath)

            ' For a bare drive root such as "C:\" the drive's IsReady state decides, so an empty
            ' removable drive reports 0 even though its root path exists.
            If di.Root.Name.Equals(sPath, StringComparison.OrdinalIgnoreCase) Then
                Return CInt(IIf(New DriveInfo(sPath).IsReady, -1, 0))
            End If

            Return CInt(IIf(Directory.Exists(sPath), -1, 0))
        End Get
    End Property

    ''' <summary>
    ''' das Procedere liefert für den Datenträger mit dem angegebene Namen die Information über den freien Speicherplatz.
    ''' </summary>
    ''' <param name="sDrive">enthält den Datenträgernamen (=Laufwerk/Verzeichnis)</param>
    ''' <param name="bGetTotalSize">Flag, mit dem die Gesamtkapazität des Laufwerks ermittelt wird und nicht die für Aufgabe bereitstehende Kapazität.</param>
    ''' <param name="bShowErrors">Flag, ob Fehlermeldungen angezeigt werden</param>
    ''' <value>ergebnis: Freier Plattenplatz des kennzeichnenden Laufwerks in Bytes
    '''-1: ungültiges Laufwerk
    '''-2: Fehler bei Ermittlung der freien Plattenkapazität
    '''-3: Ausnahme bei der Ermittlung</value>
    Public ReadOnly Property RADiskFreeSpace(ByVal sDrive As String, Optional ByVal bGetTotalSize As Boolean = False, Optional ByVal bShowErrors As Boolean = False) As Decimal
        Get
            Dim bIsNT As Boolean = False
            Dim bShowDlgSmall As Boolean = True

            Try

                Trace(XPtraceSysDebug.sub_load, "RADiskFreeSpace", My.Resources.str118, sDrive, bGetTotalSize.ToString, bGetTotalSize.ToString)

                ' bIsNT chooses the older cluster-based GetDiskFreeSpace call, for old NT versions
                ' or when RALowWord of the build number is below 1000; all other systems use
                ' GetDiskFreeSpaceEx.
                If System.Environment.OSVersion.Platform = System.PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major < 4 Then
                    bIsNT = True
                ElseIf RALowWord(Environment.OSVersion.Version.Build) < 1000 Then
                    bIsNT = True
                End If

                ' With both ProjectConfig and PlatzIniDat set, the drive string is not shortened,
                ' so the caller's full path reaches the API.
                If ((p_lChangeProperties And RAChangeProperties.ProjectConfig) = RAChangeProperties.ProjectConfig AndAlso (p_lChangeProperties And RAChangeProperties.PlatzIniDat) = RAChangeProperties.PlatzIniDat) Then
                    'bei Installation aus Register Setups oder bei Einrichtung bei erstem Start über Desktop
                    bShowDlgSmall = False
                End If
                Dim iUNCPathPtr As Integer = InStr(sDrive, csUNCPATHID)

                ' A non-UNC path is cut to its drive letter, so " D:\Daten\x" becomes "D:", and
                ' then "D:\" when bShowDlgSmall adds the backslash below.
                If iUNCPathPtr <> 1 And (bIsNT Or bShowDlgSmall) Then sDrive = Microsoft.VisualBasic.Left(Trim(sDrive), 1) & ":"

                ' UNC paths keep their full form but always get a trailing backslash.
                If iUNCPathPtr = 1 Or bShowDlgSmall Then
                    sDrive = pclsPublic.AddBackSlash(sDrive)
                End If

                If bIsNT Then
                    Dim sectorSize As System.Int32
                    Dim bytesPerSector As System.Int32
                    Dim totalClusters As System.Int32
                    Dim freeClusters As System.Int32

                    If GetDiskFreeSpace(sDrive, sectorSize, bytesPerSector, freeClusters, totalClusters) > 0 Then
                        ' Starting with 1D makes the product Decimal, so 8 * 512 * 1,000,000 =
                        ' 4,096,000,000 does not overflow Int32. This branch reports free space
                        ' whatever bGetTotalSize says.
                        RADiskFreeSpace = 1D * sectorSize * bytesPerSector * freeClusters
                    Else
                        If bShowErrors Then
                            MsgBox(My.Resources.str119, MsgBoxStyle.Critical, "RAMainNet.RARuntime." & My.Resources.str118)
                        End If
                        RADiskFreeSpace = -1
                    End If
                Else
                    Dim ld_free_bytes As Int64 'Long
                    Dim ld_total_bytes As Int64 'Long
                    Dim ld_free_bytes_current_user As Int64 'Long
                    Dim b As Boolean
                    b = GetDiskFreeSpaceEx(sDrive, ld_free_bytes, ld_total_bytes, ld_free_bytes_current_user)
                    If b Then
                        ' Total size wins when requested; otherwise a "T" in dat(259) selects the
                        ' per-user free bytes, which respect disk quotas, and any other value
                        ' selects the volume's free bytes.
                        If bGetTotalSize Then
                            RADiskFreeSpace = ld_total_bytes
                        ElseIf dat(259).Contains("T") Then
                            'Ermittlung der freien Plattenkapazität unter Berücksichtigung der Benutzerquotierung erzwungen.
                            RADiskFreeSpace = ld_free_bytes_current_user
                        Else
                            'Standardverhalten ohne Benutzerquotierung
                            RADiskFreeSpace = ld_free_bytes
                        End If
                    Else
                        If bShowErrors Then
                            MsgBox(My.Resources.str120, MsgBoxStyle.Critical, "RAMainNet.RARuntime." & My.Resources.str118)
                        End If
                        RADiskFreeSpace = -2
                    End If
                End If
            Catch
                ' Any exception becomes -3. The Finally block traces the value the property will
                ' return, including these error codes.
                RADiskFreeSpace = -3
            Finally
                Trace(XPtraceSysDebug.sub_unload, "RADiskFreeSpace", My.Resources.str118, bIsNT.ToString, RADiskFreeSpace.ToString)
            End Try
        End Get
    End Property

    Public ReadOnly Property RADllVersion As String
        Get
            Return My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString(mcsNULLNULL) & "." & My.Application.Info.Version.Revision.ToString("0000")
        End Get
    End Property

    Public ReadOnly Property RAdUmrechnungskurs_Euro_DM() As Double
        Get
            ' If RAErmittleUmrechnungssatz leaves the rate at 0, every later access tries again.
            If Umrechnungskurs_Euro_DM = 0 Then
                RAErmittleUmrechnungssatz()
            End If
            RAdUmrechnungskurs_Euro_DM = Umrechnungskurs_Euro_DM
        End Get
    End Property

    Public ReadOnly Property RAErrorString() As String
        Get
            Dim sHelp As String = msError
            ' The text returned is whatever RASplitABC leaves in the local copy, and msError is
            ' passed in the same call.
            RASplitABC(sHelp, msError, MCSASCII_124)
            RAErrorString = sHelp
        End Get
    End Property

    Public ReadOnly Property RAFileExist(ByVal sPath As String) As Integer
        Get
            Trace(XPtraceSysDebug.sub_load, "RAFileExist", sPath)
            ' Wraps pclsPublic.FileExist with entry and exit traces and converts its result to
            ' Integer.
            RAFileExist = CInt(pclsPublic.FileExist(sPath))
            Trace(XPtraceSysDebug.sub_unload, "RAFileExist", sPath, RAFileExist.ToString)
        End Get
    End Property

    Public ReadOnly Property RAFillLeftChar(ByVal sToFill As String, ByVal lFillToLen As Integer, Optional ByVal lASCII As Integer = 32) As String
        Get
            Dim lDiff As Integer
            Dim sbHelp As New StringBuilder(sToFill)
            Trace("RAFillLeftChar")
            lDiff = lFillToLen - Len(sToFill)
            If lDiff > 0 Then
                ' The fill characters are appended after the text: ("AB", 5) gives "AB   ". A text
                ' that is already longer is returned unchanged, not cut.
                sbHelp.Append(New String(Chr(lASCII), lDiff))
            End If
            sToFill = sbHelp.ToString
            RAFillLeftChar = sToFill
            sbHelp = Nothing
        End Get
    End Property

    Public ReadOnly Property RAFillMid0(ByVal sToFill As String, ByVal lBeginFillAt As Integer, ByVal lFillToLen As Integer) As String
        Get
            ' On Error Resume Next skips a failing statement. When lFillToLen is below the length,
            ' the zero string is never built and the original text comes back unchanged.
            On Error Resume Next
            Dim lLen As Integer = Len(sToFill)
            Dim sLeft As String = Left(sToFill, lBeginFillAt)
            Dim sRight As String = Right(sToFill, lLen - lBeginFillAt)
            Dim sZeros As String = New String("0"c, lFillToLen - lLen)
            ' Zeros go in after position lBeginFillAt: ("12345", 2, 8) gives "12" & "000" & "345"
            ' = "12000345".
            RAFillMid0 = sLeft & sZeros & sRight
        End Get
    End Property

    Public ReadOnly Property RAFindeDivisor(ByVal lHöchstwert As Integer, ByVal lGrenzwert As Integer) As Integer
        Get
            Dim lDivisor As Integer = 1
            ' Finds the smallest power of ten that brings the integer quotient down to lGrenzwert
            ' or below: (12345, 99) tries 1, 10 and 100, then stops at 1000 because 12 <= 99.
            ' lGrenzwert must be at least the smallest reachable quotient, or lDivisor grows until
            ' Integer overflow.
            Do While lHöchstwert \ lDivisor > lGrenzwert
                lDivisor = 10 * lDivisor
            Loop
            RAFindeDivisor = lDivisor
        End Get
    End Property

    Public ReadOnly Property RAGetLastPathElement(ByVal sPath As String) As String
        Get
            Trace("RAGetLastPathElement", sPath)
            Dim lLast As Integer
            ' Splitting on "\" means a trailing backslash yields an empty last element, so "C:\a\"
            ' returns "".
            Dim sParts() As String = Split(sPath, "\")
            lLast = UBound(sParts)
            If lLast >= 0 Then
                RAGetLastPathElement = sParts(lLast)
            Else
                RAGetLastPathElement = String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property RAGetScrollbarWidth(ByVal bHorizontal As Boolean) As Integer
        Get
            If bHorizontal Then
                ' For a horizontal bar the relevant size is its height, meaning its thickness,
                ' just as the width is for a vertical bar.
                RAGetScrollbarWidth = SystemInformation.HorizontalScrollBarHeight
            Else
                RAGetScrollbarWidth = SystemInformation.VerticalScrollBarWidth
            End If
        End Get
    End Property

    Public ReadOnly Property RAHighByte(ByVal iWord As Short) As Byte
        Get
            ' The Short is widened to Integer before masking, so even a negative value yields 0 to
            ' 255; &H1234 gives &H12, which is 18.
            RAHighByte = CByte((iWord And &HFF00) \ 256 And 255)
        End Get
    End Property

    Public ReadOnly Property RAHighWord(ByVal lDoubleWord As Integer) As Integer
        Get
            RAHighWord = (lDoubleWord And &HFFFF0000) \ 65535 And 65535
        End Get
    End Property

    Public ReadOnly Property RAIsBitSet(ByVal BitNr As Byte, ByVal iValue As Integer) As Boolean
        Get
            ' Bit 0 is the lowest bit: BitNr 3 with iValue 10 (binary 1010) masks with 8 and
            ' returns True.
            RAIsBitSet = (iValue And CLng(2 ^ BitNr)) <> 0
        End Get
    End Property

    Public ReadOnly Property RAIsLegalDOSPath(ByVal sPath As String, Optional ByVal bCheckForDrive As Boolean = False, Optional ByVal bMessages As Boolean = False) As Integer
        Get
            Dim lLastPos As Integer
            Dim lResult As Integer = 0
            Dim lLen As Integer = Len(sPath)

            ' Checks run in a fixed order and the first failure decides the negative code; 0 and 1
            ' both mean the path is legal.
            If lLen > 256 Then
                lResult = -1
            ElseIf sPath Like "*[/| [?*<>]*" Then
                lResult = -2
            ElseIf InStr(sPath, csUNCPATHID) > 1 Then
                lResult = -3
            ElseIf InStr(sPath, vbNullChar) <> 0 Then
                lResult = -4
            Else
                ' With bCheckForDrive, two- and three-character paths must end in ":" or ":\",
                ' longer ones need ":\" at positions 2 to 3 or a leading UNC marker, and a drive
                ' letter must lie between A and Z.
                If bCheckForDrive Then
                    If lLen = 2 AndAlso Right(sPath, 1) <> ":" Then
                        lResult = -8
                    ElseIf lLen = 3 AndAlso Right(sPath, 2) <> ":\" Then
                        lResult = -9
                    ElseIf Mid(sPath, 2, 2) <> ":\" And Left(sPath, 2) <> csUNCPATHID Then
                        lResult = -5
                    ElseIf Mid(sPath, 2, 1) = ":" AndAlso (Asc(UCase(sPath)) < 65 Or Asc(UCase(sPath)) > 90) Then
                        lResult = -6
                    End If
                End If
                If lResult = 0 Then
                    Dim lPos As Integer
                    For lPos = 1 To lLen
                        ' lPos jumps to the next backslash and Next then moves past it. Each
                        ' distance between backslashes, counted from 0 for the first one, must not
                        ' exceed 13: "C:\ABCDEFGHIJKLMN\x" has backslashes at 3 and 18, giving 15
                        ' and therefore -7. Text after the last backslash is not measured.
                        lPos = InStr(lPos, sPath, "\")
                        If lPos = 0 Then Exit For
                        If lPos - lLastPos > 13 Then
                            lResult = -7
                            Exit For
                        End If
                        lLastPos = lPos
                    Next lPos
                End If
            End If

            ' A legal path with a trailing backslash returns 1 instead of 0.
            If lResult = 0 AndAlso Right(sPath, 1) = "\" Then
                lResult = 1
            End If

            ' Messages appear only on request and only for negative codes.
            If bMessages Then
                Select Case lResult
                    Case -1
                        MsgBox("Pfad ist zu lang", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -2
                        MsgBox("Pfad enthält ungültige Zeichen", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -3
                        MsgBox("Pfad enthält Doppelbackslash (\\)", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -4
                        MsgBox("Pfad enthält ASCII 0", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -5
                        MsgBox("Laufwerk- oder Serverangabe fehlt", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -6
                        MsgBox("ungültiger Laufwerksbezeichner (Relaubt sind A: bis Z:)", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -7
                        MsgBox("Ein Pfadbestandteil ist länger als 13 Zeichen", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -8
                        MsgBox("Doppelpunkt fehlt", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                    Case -9
                        MsgBox("Backslash fehlt", MsgBoxStyle.Exclamation, "Ungültiger Pfad")
                End Select
            End If

            RAIsLegalDOSPath = lResult
        End Get
    End Property

    Public ReadOnly Property RAIstEuroZeit() As Boolean
        Get
            ' Compares the local system date with the fixed cut-over date in the code.
            RAIstEuroZeit = Today >= DateSerial(2002, 1, 1)
        End Get
    End Property

    Public ReadOnly Property RAKeepDigits(ByVal sString As String) As String
        Get
            Dim sResult As String = String.Empty
            ' The uppercased text is turned into UTF-16 bytes and only bytes 48 to 57 are kept as
            ' characters, so "A1-b2" yields "12".
            Dim bytes() As Byte = Encoding.Unicode.GetBytes(StrConv(sString, VbStrConv.Uppercase))
            Dim i As Integer
            For i = 0 To UBound(bytes)
                Select Case bytes(i)
                    Case 48 To 57
                        sResult &= Chr(bytes(i))
                End Select
            Next i
            RAKeepDigits = sResult
        End Get
    End Property

    Public Property RAlHwnd32ra() As Integer
        Get
            RAlHwnd32ra = mvarlHwnd32ra
        End Get
        Set(ByVal value As Integer)
            ' Same write guard as RADat: without the ProjectConfig bit the handle is not stored.
            If (p_lChangeProperties And RAChangeProperties.ProjectConfig) = RAChangeProperties.ProjectConfig Then
                mvarlHwnd32ra = value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RARuntime.RAlHwnd32ra")
            End If
        End Set
    End Property

    Public ReadOnly Property RAlLizensierteArbeitsplaetze() As Integer
        Get
            Return modLizenzpruefung.LizenzierteArbeitsplaetze
        End Get
    End Property

    Public ReadOnly Property RALieferAdrNr(ByVal sAdrNr As String) As Integer
        Get
            If Len(sAdrNr) <> 0 Then
                ' Combines the first and last character codes: "AB" gives 65 * 256 + 66 = 16706,
                ' and one character "A" gives 16705. 8224 is 32 * 256 + 32, a blank at both ends,
                ' and is reported as 0. An empty string leaves the default 0.
                RALieferAdrNr = 256 * Asc(Left(sAdrNr, 1)) + Asc(Right(sAdrNr, 1))
                If RALieferAdrNr = 8224 Then
                    RALieferAdrNr = 0
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property RALizenz() As LizenzTyp
        Get
            ' Both licence properties return values held by modLizenzpruefung and module fields;
            ' nothing is checked here.
            Return modLizenzpruefung.gLizenz
        End Get
    End Property

    Public ReadOnly Property RAlLizenz2001() As Integer
        Get
            RAlLizenz2001 = mvarlLizenz2001
        End Get
    End Property

End Class
