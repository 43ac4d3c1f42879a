' Gathers shared constants for the enforcement and dunning code: status captions, fixed text
' snippets, number format strings, single-letter booking sides and numeric codes. It also holds
' Win32 API declarations together with the structures they fill. Most constants carry Obsolete, so
' any reference to them is flagged.
Imports System.Runtime.InteropServices

Public Module MZVConst
#Region "System-Settings"

  <Obsolete>
  Public Const StatusEinstellungen As String = "Einstellungen"

#End Region

#Region "Zwangsvollstreckung"

  ''' <summary>
  ''' Several captions end in a trailing space, so comparisons or concatenations that rely on them
  ''' must keep that space exactly.
  ''' </summary>
  <Obsolete>
  Public Const StatusEVAntrag As String = _
  "Eidesstattliche Versicherung "
  <Obsolete>
  Public Const StatusFokoAnDritte As String = "Foko an Dritte "
  <Obsolete>
  Public Const StatusFokoAnzeigen As String = "Foko anzeigen"
  <Obsolete>
  Public Const StatusFokoBuchen As String = "Foko buchen"
  <Obsolete>
  Public Const StatusFokoDrucken As String = "Foko drucken"
  <Obsolete>
  Public Const StatusFokoExport As String = "Foko Export "
  <Obsolete>
  Public Const StatusFokoKlonen = "Foko klonen"
  <Obsolete>
  Public Const StatusFokoLoeschen As String = "Foko löschen"
  <Obsolete>
  Public Const StatusFokoSaldenliste As String = "Foko Saldenliste"
  <Obsolete>
  Public Const StatusFokoStammdaten As String = "Foko Stammdaten"
  <Obsolete>
  Public Const StatusGebührenBuchen As String = "Gebühren Buchen"
  <Obsolete>
  Public Const StatusGebührenBuchenMB As String = "Gebühren Buchen MB"
  <Obsolete>
  Public Const StatusGebührenBuchenVB As String = "Gebühren Buchen VB"
  <Obsolete>
  Public Const StatusGebührenBuchenVBA As String = "Gebühren Buchen aut. VB"
  <Obsolete>
  Public Const StatusLeerString As String = ""
  <Obsolete>
  Public Const StatusMahnbescheid As String = "Mahnbescheid"
  <Obsolete>
  Public Const StatusMahnbescheidAuto As String = "Automatisierter Mahnbescheid"
  <Obsolete>
  Public Const StatusMahnbescheidArbG As String = "Mahnbescheid ArbG"
  <Obsolete>
  Public Const StatusMahnbescheidHerkömmlich As String = "Herkömmlicher Mahnbescheid"
  <Obsolete>
  Public Const StatusMahnschreiben = "Vorgerichtliches Mahnschreiben "
  <Obsolete>
  Public Const StatusMahnschreibenAuto = "Automatisiertes Mahnschreiben "
  <Obsolete>
  Public Const StatusMBEditieren As String = "Bescheide ändern "
  <Obsolete>
  Public Const StatusNichtTerminieren As String = "NichtTerminieren"
  <Obsolete>
  Public Const StatusPFÜB As String = "Pfändungs- und Überweisungsbeschluss "
  <Obsolete>
  Public Const StatusSammelAusdruck As String = "Sammelausdruck"
  <Obsolete>
  Public Const StatusSonstigeMaßnahmen = "Sonstige Maßnahmen "
  <Obsolete>
  Public Const StatusTeilzahlungsVereinbarung As String = "Teilzahlungsvereinbarung "
  <Obsolete>
  Public Const StatusTilgungsplan As String = "Tilgungsplan"
  <Obsolete>
  Public Const StatusVBAuto As String = "Automatisierter VB"
  <Obsolete>
  Public Const StatusVollstreckungsAndrohung As String = _
  "Vollstreckungsandrohung "
  <Obsolete>
  Public Const StatusVollstreckungsBescheid As String = _
  "Herkömmlicher Vollstreckungsbescheid"
  <Obsolete>
  Public Const StatusVBAG As String = "Vollstreckungsbescheid ArbG"
  <Obsolete>
  Public Const StatusZustellungsAuftrag As String = "Zustellungsauftrag "
  <Obsolete>
  Public Const StatusZVAuftrag As String = "ZV-Auftrag "
  <Obsolete>
  Public Const StatusZVAuftragAuto As String = "Automatisierter ZV-Auftrag "
  <Obsolete>
  Public Const StatusCEGAuskunft As String = "CEG-Kosten buchen "
  <Obsolete>
  Public Const StatusCEGStammdaten As String = "Stammdaten CEG-Kosten buchen "
  '////////////////////////////////////////////////
  ' Konstanten in Zusammenhang mit KV-Versicherung
  '////////////////////////////////////////////////
  <Obsolete>
  Public Const sPrämienRückstand As String = _
  "Der Prämienrückstand für Krankheitskostenversicherung gem. § 193 Abs. 6 VVG ist mit 1% pro Monat zu verzinsen."

  <Obsolete>
  Public Const sSäumnisZuschlag As String = _
  "Der Säumniszuschlag für Prämienrückstand zur Krankheitskostenversicherung gem. § 193 Abs. 6 VVG ist unverzinslich."

#End Region

#Region "Sonstige"

  ''' <summary>
  ''' This value is just under 0.005, half a cent, so any amount smaller than it in magnitude rounds
  ''' to 0.00 at two decimals.
  ''' </summary>
  <Obsolete("Use NullCent")>
  Public Const dblNullCent As Double = 0.004999999999999

  ''' <summary>
  ''' Groups thousands and always shows two decimals. For example, 1234567.5 formats as 1,234,567.50
  ''' under an invariant culture and as 1.234.567,50 under a German culture.
  ''' </summary>
  <Obsolete("Siehe Core.Consts")>
  Public Const sDMFormatString As String = "#,###,##0.00"

  ''' <summary>
  ''' Shows at least one integer digit, at least one decimal and at most three. For example, 2
  ''' becomes 2.0, 0.5 becomes 0.5 and 1.23456 becomes 1.235.
  ''' </summary>
  <Obsolete("Core.Consts.QuotenFormatstring")>
  Public Const sQuotenFormatString As String = "#0.0##"

  ''' <summary>
  ''' The leading space lets the suffix be appended directly after other text.
  ''' </summary>
  <Obsolete>
  Public Const csUnterkonto As String = " Ukto."

  <Obsolete>
  Public Const lColorLightGreen As Integer = 13696976

  ''' <summary>
  ''' This is the layout filled by GetVersionEx. Per the Win32 contract, dwOSVersionInfoSize must
  ''' hold the structure size before the call. The 128-element inline array keeps the managed size
  ''' equal to the native one.
  ''' </summary>
  Public Structure OSVERSIONINFO
    Public dwOSVersionInfoSize As Integer
    Public dwMajorVersion As Integer
    Public dwMinorVersion As Integer
    Public dwBuildNumber As Integer
    Public dwPlatformId As Integer
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> <VBFixedString(128)> Public szCSDVersion() As Char
  End Structure


  ''' <summary>
  ''' This is the layout filled by GlobalMemoryStatus, and dwLength is set to the structure size
  ''' before the call.
  ''' </summary>
  Public Structure MEMORYSTATUS
    Public dwLength As Integer '/* sizeof(MEMORYSTATUS) */
    Public dwMemoryLoad As Integer
    Public dwTotalPhys As Integer
    Public dwAvailPhys As Integer
    Public dwTotalPageFile As Integer
    Public dwAvailPageFile As Integer
    Public dwTotalVirtual As Integer
    Public dwAvailVirtual As Integer
  End Structure


  ''' <summary>
  ''' Window handles are passed as Int32. Declare statements marshal strings as ANSI, which matches
  ''' the "A" aliases used below.
  ''' </summary>
  Public Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As Int32) As Int32

  Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Int32

  ''' <summary>
  ''' The free space in bytes is sectors per cluster times bytes per sector times free clusters. For
  ''' example, 8 × 512 × 1000 gives 4,096,000 bytes.
  ''' </summary>
  Public Declare Function GetDiskFreeSpace Lib "kernel32" Alias "GetDiskFreeSpaceA" _
  (ByVal lpRootPathName As String, _
   ByRef lpSectorsPerCluster As Int32, _
   ByRef lpBytesPerSector As Int32, _
   ByRef lpNumberOfFreeClusters As Int32, _
   ByRef lpTtoalNumberOfClusters As Int32) As Int32

  Public Declare Function GetParent Lib "user32" (ByVal hwnd As Int32) As Int32

  ''' <summary>
  ''' The caller passes a string already filled to the buffer length and the same length as nSize.
  ''' The return value is the number of characters written, so the string is cut to that length
  ''' afterwards.
  ''' </summary>
  Public Declare Function GetPrivateProfileString Lib "kernel32" Alias _
  "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
  ByVal lpKeyName As String, _
  ByVal lpDefault As String, _
  ByVal lpReturnedString As String, _
  ByVal nSize As Int32, _
  ByVal lpFileName As String) As Int32

  Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Int32) As Int32

  ''' <summary>
  ''' lpTempFileName must be pre-filled long enough to receive a full path, as with the other
  ''' buffer-returning calls here.
  ''' </summary>
  Public Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" _
  (ByVal lpszPath As String, _
   ByVal lpPrefixString As String, _
   ByVal wUnique As Int32, _
   ByVal lpTempFileName As String) As Int32

  Public Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" _
  (ByRef lpVersionInformation As OSVERSIONINFO) As Boolean

  ''' <summary>
  ''' Returns the length written into lpBuffer, which must already be nSize characters long.
  ''' </summary>
  Public Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" _
  (ByVal lpBuffer As String, _
   ByVal nSize As Int32) As Int32

  Public Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUS)

  Public Declare Function IsIconic Lib "user32" (ByVal hwnd As Int32) As Int32

  ''' <summary>
  ''' Converts OEM-code-page text in lpszSrc into lpszDst, which must be pre-filled at least as long
  ''' as the source.
  ''' </summary>
  Public Declare Function OemToChar Lib "user32" Alias "OemToCharA" _
  (ByVal lpszSrc As String, _
   ByVal lpszDst As String) As Int32

  Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Int32) As Int32

  ''' <summary>
  ''' The Alias exposes the user32 export SetFocus under the name SetFocusAPI.
  ''' </summary>
  Public Declare Function SetFocusAPI Lib "user32" Alias "SetFocus" (ByVal hwnd As Int32) As Int32

  ''' <summary>
  ''' nCmdShow takes the SW_ values declared below, for example SW_RESTORE (9) for a minimized
  ''' window reported by IsIconic.
  ''' </summary>
  Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Int32, ByVal nCmdShow As Int32) As Int32

  ''' <summary>
  ''' These are window message ids for combo boxes, edit controls and list boxes. The FINDSTRING
  ''' variants match a prefix, while the FINDSTRINGEXACT variants require the whole entry.
  ''' </summary>
  <Obsolete>
  Public Const CB_FINDSTRING As Int32 = &H14C
  <Obsolete>
  Public Const CB_FINDSTRINGEXACT As Int32 = &H158
  <Obsolete>
  Public Const CB_LIMITTEXT As Int32 = &H141
  <Obsolete>
  Public Const EM_GETLINE As Int32 = &HC4
  <Obsolete>
  Public Const EM_GETLINECOUNT As Int32 = &HBA
  <Obsolete>
  Public Const LB_FINDSTRING As Int32 = &H18F
  <Obsolete>
  Public Const LB_FINDSTRINGEXACT As Int32 = &H1A2
  <Obsolete>
  Public Const SW_HIDE As Int32 = 0
  <Obsolete>
  Public Const SW_SHOW As Int32 = 5
  <Obsolete>
  Public Const SW_RESTORE As Int32 = 9
  <Obsolete>
  Public Const WM_SETTEXT As Int32 = &HC
  ''' <summary>
  ''' These values are compared against OSVERSIONINFO.dwPlatformId after GetVersionEx.
  ''' </summary>
  <Obsolete>
  Public Const VER_PLATFORM_WIN32s As Integer = 0
  <Obsolete>
  Public Const VER_PLATFORM_WIN32_WINDOWS As Integer = 1
  <Obsolete>
  Public Const VER_PLATFORM_WIN32_NT As Integer = 2
  <Obsolete>
  Public Const VER_PLATFORM_WIN32_CE As Integer = 3

  <Obsolete>
  Public Const cBreiteNachkomma As Double = 6.2
  <Obsolete>
  Public Const cMindestBreiteFoko As Integer = 170 '170 ggf. erhöhen, wenn Lücken
  '                Spalten hat !!
  <Obsolete>
  Public dtBasisKosten As Date = "01.10.2001"
  <Obsolete>
  Public Const csRestforderung As String = "Die Restforderung beträgt"

  <Obsolete>
  Public Const csForderungGegenSchuldner As String = "Forderung gegen Schuldner"

  <Obsolete>
  Public Const csGuthaben As String = "GUTHABEN:"

  <Obsolete>
  Public Const csGesamtforderung As String = "GESAMTFORDERUNG:"
  'Pseudo-Datum des Beginns der Verzugszinsen oder der Nichterfüllung des Unterlassensanspruchs:
  'alt: 00.00.00
  'neu: 44.44.44
  'vorläufig-Status: "Dann erst mit Zustelldatum"
  <Obsolete>
  Public Const csZinsenAbZustellung As String = "00.00.00"
  <Obsolete>
  Public Const csZinsenAbMBAntrag As String = "44.44.44"

  ''' <summary>
  ''' The text ends in "um " so that the increase value can be appended directly.
  ''' </summary>
  <Obsolete>
  Public Const sGebErhRVG As String = _
  "- Gebührenerhöhung Nr. 1008 VV RVG um "
  <Obsolete>
  Public Const sGebErhBRAGO As String = "- Gebührenerhöhung § 6 BRAGO um "


#Region "Foko - Buchungskreise"

  ''' <summary>
  ''' These are the single-letter codes for the debit (Soll) and credit (Haben) sides of a booking.
  ''' </summary>
  <Obsolete>
  Public Const SOLL As String = "S"
  <Obsolete>
  Public Const HABEN As String = "H"

#End Region

  ''' <summary>
  ''' The DrA_ codes run from 1 to 9 with no gaps or duplicates.
  ''' </summary>
  <Obsolete>
  Public Const DrA_H_MB As Integer = 1

  <Obsolete>
  Public Const DrA_AMB_n As Integer = 2

  <Obsolete>
  Public Const DrA_AMB_v As Integer = 3

  <Obsolete>
  Public Const DrA_VB As Integer = 4

  <Obsolete>
  Public Const DrA_AG_MB As Integer = 5

  <Obsolete>
  Public Const DrA_Anl As Integer = 6

  <Obsolete>
  Public Const DrA_VBA As Integer = 7

  <Obsolete>
  Public Const DrA_AG_VB As Integer = 8

  <Obsolete>
  Public Const DrA_ErgBL As Integer = 9

#End Region

End Module
