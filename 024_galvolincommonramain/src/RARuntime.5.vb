' Provides file-size lookup, rounding helpers, GUID text, drive and OS-version queries,
' colour-scheme (style) path handling and a family of INI profile readers. Most settings are read
' through RAGetProfile. It can answer RECHTE.INI entries with fixed values, redirect the read to a
' local nb-prefixed or VPN copy when one exists, and then read through an IniReader from a shared,
' lock-guarded cache that is refreshed when the file on disk is newer. The typed readers, the
' style-path lookups and the DMS-mode lookup call into RAGetProfile. RAGetPoolOrDatFileName picks
' the pool directory before the data directory, based on which file exists.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports galvolin.common.contracts
Imports galvolin.bu.dms

Partial Public NotInheritable Class RARuntime

    ''' <summary>
    ''' ermittelt die Dateigröße einer Datei
    ''' </summary>
    ''' <param name="sPath">Pfad mit Dateiname</param>
    ''' <returns>Integer-Wert für die Dateigröße</returns>
    Public Function RAFileSize(ByVal sPath As String) As Integer
        Trace(XPtraceSysDebug.Routines, NameOf(RAFileSize), sPath)
        ' Any failure in FileLen or in the CInt conversion is turned into a negative error number
        ' instead of an exception: a missing file gives Err.Number 53 and so -53, and a file
        ' larger than Integer.MaxValue bytes overflows CInt (error 6) and gives -6.
        On Error Resume Next
        ' Clearing first means a non-zero Err.Number below can only come from the FileLen line.
        Err.Clear()
        RAFileSize = CInt(FileLen(sPath))
        If Err.Number <> 0 Then
            RAFileSize = -Err.Number
        End If
        ' Restores normal exception propagation before the exit trace runs.
        On Error GoTo 0
        Trace(XPtraceSysDebug.ExitMethods, NameOf(RAFileSize), CStr(RAFileSize))
    End Function

    ''' <summary>
    ''' 4/5 Rundung
    ''' </summary>
    Public Function RAfnr(ByRef x)
        ' Rounds half-up to two decimals by splitting off the floored integer part, adding 0.005
        ' to the fraction and truncating after scaling by 100. Example: 2.346 gives 2 +
        ' Int(35.1)/100 = 2.35. For negatives Int floors, so -1.234 gives -2 + Int(77.1)/100 =
        ' -1.23.
        RAfnr = Int(CDbl(x)) + Int(((x - Int(CDbl(x))) + 0.005) * 100) / 100
    End Function
    Public Function RAfnrd(ByRef x)
        ' Works like RAfnr but with one decimal and an offset of 0.095. A fraction of 0.26 becomes
        ' 0.3 (0.355 * 10 truncated to 3), while 0.204 stays 0.2 (0.299 * 10 truncated to 2).
        RAfnrd = Int(CDbl(x)) + Int(((x - Int(CDbl(x))) + 0.095) * 10) / 10
    End Function
    Public Function RAFxnr(ByVal Fi#) As Double

        ' CInt rounds half to even, so 2.125 (212.5) becomes 2.12 while 2.375 (237.5) becomes
        ' 2.38. Magnitudes above about 21.4 million overflow CInt and throw.
        RAFxnr = CInt(Fi# * 100) / 100

    End Function

    ''' <summary>
    ''' ermittelt, welcher Zugriffsmodus erlaubt ist
    ''' </summary>
    Public Function RAGetActiveDMSModes() As DMSModes

        ' Returned unchanged if anything below throws, so a failure always yields the minimal
        ' permissions.
        Dim bCheckMode As DMSModes = DMSModes.Die_Minimalen_DMS_Berechtigungen
        Try
            Dim iZugriffAktLaufwerk As Integer = 0
            Dim iStandardZugriff As DMSModes = DMSModes.Die_Minimalen_DMS_Berechtigungen

            Trace(XPtraceSysDebug.AccessCheck, NameOf(RAGetActiveDMSModes))

            ' An empty value at index 264 makes the own-documents-only mode the fallback; any
            ' content makes full rights per organisation the fallback.
            If Instance.RADat(264).Length = 0 Then
                iStandardZugriff = DMSModes.Minimaler_Zugriff_auf_eigene_Dokumente
            Else
                iStandardZugriff = DMSModes.Volle_Rechte_laut_MA_Organisation
            End If

            ' Reads the DMS entry of section SELVOLIO_DMS from Benutzer\global.ini under the data
            ' path, with the fallback's numeric value as default. Non-numeric text makes CInt
            ' throw, which ends in the Catch with minimal permissions.
            iZugriffAktLaufwerk = CInt(Instance.RAGetProfile("SELVOLIO_DMS", "DMS", CStr(CInt(iStandardZugriff)), IO.Path.Combine(IO.Path.Combine(Instance.RAPlatz.sDatPath, "Benutzer"), "global.ini")))

            'maximale Summe aller verfügbaren Flags ermitteln oder alle Flags setzen
            Dim iMaxFlagValue As Integer = (From enumValue As Integer In System.Enum.GetValues(GetType(DMSModes)) Select enumValue).Sum

            ' A stored value above that total falls back to the mode chosen from index 264, not to
            ' the stored number.
            If iZugriffAktLaufwerk > iMaxFlagValue Then
                'Die Bits sind abgeschnitten-> Mindestberechtigung einsetzen.
                bCheckMode = iStandardZugriff
            Else
                bCheckMode = CType(iZugriffAktLaufwerk, DMSModes)
                ' When AddRMXStatus is present, the read flag is OR-ed onto whatever was
                ' configured.
                If Me.RARMXStatus.Contains(RARMXStatus.AddRMXStatus) Then
                    'Auto-Modus: immer auch mit Lesen
                    bCheckMode = bCheckMode Or DMSModes.Mit_Lesen
                End If
            End If
            Trace(XPtraceSysDebug.ExitMethods, NameOf(RAGetActiveDMSModes))
        Catch ex As Exception
            ' The exception is only traced; whichever value bCheckMode already held is returned.
            Trace(XPtraceSysDebug.exceptions, NameOf(RAGetActiveDMSModes), "Fehler : " & ex.Message)
        End Try
        Return bCheckMode
    End Function


    ''' <summary>
    ''' erzeugt eine Guid im Formatwie z.B. F27C82D91BA84D11B4100080AD78BDBD (ohne Bindestriche)
    ''' </summary>
    ''' <returns>neue Guid</returns>
    Public Function RAGetGuid() As String
        ' Delegates with False, so the parameterless call yields the 32-digit form without
        ' hyphens.
        RAGetGuid = RAGetGuid(False)
    End Function

    ''' <summary>
    ''' erzeugt eine Guid im Formatwie z.B. F27C82D9-1BA8-4D11-B410-0080AD78BDBD
    ''' (ohne Bindestriche- wie früher üblich mit Bindestriche) 
    ''' </summary>
    ''' <param name="mitBindestrich">bei True kommt eine Guid mit Bindestriche</param>
    ''' <returns>neue Guid</returns>
    Public Function RAGetGuid(ByVal mitBindestrich As Boolean) As String

        Dim g As Guid = Guid.NewGuid
            ' Guid.ToString yields lowercase hex digits in the 8-4-4-4-12 layout (36 characters).
            ' Removing the hyphens leaves 32 characters. IIf evaluates both branches, so both
            ' strings are built on every call.
            Return CType(IIf(mitBindestrich, g.ToString, g.ToString.Replace("-", "")), String)

    End Function
    Public Function RAGetInfragisticsStyles() As SortedList(Of String, String)

        ' Each key is a full .isl path and each value is its display name; the "<Kein>" key holds
        ' the no-scheme entry.
        RAGetInfragisticsStyles = New SortedList(Of String, String)

        'Der Ordner wird immer mitgeliefert und angelegt.
        'Wenn die style.dll installiert ist und mehr als das Standardschema vorhanden ist-> Liste anzeigen
        If IO.Directory.Exists(RAGetInfragisticsStylesFolder()) Then
            RAGetInfragisticsStyles.Add("<Kein>", "<Kein Farbschema verwenden>")
            For Each sStylePath As String In IO.Directory.GetFiles(RAGetInfragisticsStylesFolder(), "*.isl")
                With New FileInfo(sStylePath)
                    ' The display name is the file name without extension, e.g. Dark.isl is listed
                    ' as Dark.
                    RAGetInfragisticsStyles.Add(.FullName, .Name.Substring(0, .Name.Length - .Extension.Length))
                End With
            Next
                Else
                RAGetInfragisticsStyles.Add("<Kein>", "<Keine Farbschemata installiert>")
        End If

    End Function

    Friend Function RAGetInfragisticsStylesFolder() As String
        ' Callers depend on the empty-string result when the Styles folder under the common
        ' program files directory does not exist.
        If Directory.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "SELVOLIO Shared\Styles")) Then
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "SELVOLIO Shared\Styles")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' As the default property, the instance can be indexed by module: reading or assigning
    ''' runtime(app) uses the application-wide section "RAStyles" in styles.ini.
    ''' </summary>
    Default Public Property RAInfragisticsAppStylePath(app As RAModule) As String
        Get
            Return GetStylePath("RAStyles", app)
        End Get
        Set(value As String)
            SetStylePath("RAStyles", app, value)
        End Set
    End Property

    Friend Function RAGetInfragisticsUserAppStylePath(app As RAModule) As String
        ' The per-user variant uses the user number as the section name, so each user can override
        ' the application-wide scheme.
        Return GetStylePath(mvarlBenutzerNr, app)
    End Function

    ''' <summary>
    ''' ermittelt den Style-Pfad für das aktuelle Programm bzw. 1 (Standard, da zentral definiert.
    ''' </summary>
    Private Function GetStylePath(sSection As String, app As RAModule) As String
        Dim sStyleName As String = ""
        Dim sPath As String = ""
        Dim sININame As String = ""

        ' No module means no style, and no INI file is read.
        If app = RAModule.Keine Then Return ""
        ' Looks in the Benutzer subfolder of the pool first, then of the data path. An empty name
        ' means neither file exists.
        sININame = RAGetPoolOrDatFileName("styles.ini", "Benutzer")
        sStyleName = RAGetProfile(sSection, app.ToString, Nothing, sININame)
        ' A missing entry leaves sStyleName empty, and combining with "" yields the folder itself;
        ' File.Exists is False for a folder, so the search continues with the central entry.
        sPath = Path.Combine(RAGetInfragisticsStylesFolder(), sStyleName)
        If File.Exists(sPath) Then
            Return sPath
        End If

        ' Without a located styles.ini, the second read is given the bare file name.
        If String.IsNullOrEmpty(sININame) Then
            'Muss sowieso leer sein.
            sININame = "styles.ini"
        End If
        ' The fallback is the entry stored for Zentral_Definitionen in the same section.
        sStyleName = RAGetProfile(sSection, RAModule.Zentral_Definitionen.ToString, Nothing, sININame)
        sPath = Path.Combine(RAGetInfragisticsStylesFolder(), sStyleName)
        ' A configured name whose file is gone yields "", the same result as no configuration.
        If File.Exists(sPath) = False Then sPath = ""
        Return sPath
    End Function

    Private Function SetStylePath(sSection As String, app As RAModule, sValue As String) As Boolean
        Dim sININame As String

        Try

            ' Writes go to whichever styles.ini the reader would find. If none exists, the target
            ' is the pool's Benutzer\styles.ini, so a new file is created there rather than under
            ' the data path.
            sININame = RAGetPoolOrDatFileName("styles.ini", "Benutzer")
            If String.IsNullOrEmpty(sININame) Then
                sININame = Path.Combine(Me.RAPlatz.sPoolPath, "Benutzer\styles.ini")
            End If
            If app <> RAModule.Keine Then
                ' Only the file name is stored; GetStylePath later rejoins it with the Styles
                ' folder. An empty sValue makes the FileInfo constructor throw, which returns
                ' False. For Keine nothing is written, yet True is returned.
                RAPutProfile(sSection, app.ToString, New FileInfo(sValue).Name, sININame)
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub GetLizenz2()
        modLizenzpruefung.GetLizenz2()
    End Sub

    Public Sub Set_Modus()
        modLizenzpruefung.Set_Modus()
    End Sub
    ''' <summary>
    ''' Liefert Werte (String) wie: c:\
    ''' </summary>
    ''' <param name="colEmptyCollection">muss per ref übergeben werden/add x="C:\"</param>
    ''' <returns>True/False</returns>
    Public Function RAGetLogicalDrives(ByRef colEmptyCollection) As Boolean
        ' Only a Microsoft.VisualBasic Collection is filled; any other argument leaves it
        ' untouched and returns False.
        Dim bReturnValue As Boolean = TypeOf colEmptyCollection Is Collection

        If bReturnValue = True Then
            Dim sDrive As String = ""
            Trace("RAGetLogicalDrives")
            For Each s As DriveInfo In DriveInfo.GetDrives
                ' "C:\" becomes "C:, Typ ", and a fixed disk ends as "C:, Typ 3 (Festplatte)".
                sDrive = s.Name.Replace("\", "") & ", Typ "
                Select Case CType(s.DriveType, DriveType)
                    Case DriveType.Unknown
                        sDrive += "0 (unbekannt)"
                    Case DriveType.NoRootDirectory
                        sDrive += "1 (ungültig oder defekt oder hat kein Root)"
                    Case DriveType.Removable
                        sDrive += "2 (Wechselmedium)"
                    Case DriveType.Fixed
                        sDrive += "3 (Festplatte)"
                    Case DriveType.Network
                        sDrive += "4 (Netzlaufwerk)"
                    Case DriveType.CDRom
                        sDrive += "5 (CD-ROM)"
                    Case DriveType.Ram
                        sDrive += "6 (RAM-Disk)"
                    Case Else
                        sDrive += ", unbekannter Rückgabewert".Replace(", Typ ", "")
                End Select
                ' The key is the first two characters, e.g. "C:". A key already present in the
                ' passed collection makes Add throw, and nothing here catches it.
                colEmptyCollection.Add(sDrive, Left(sDrive, 2))
            Next
        Else
            'z.B. Array oder was auch immer uebergeben. Abbruch.
        End If

        Return bReturnValue

    End Function


    ''' <summary>
    ''' liefert zum besseren Vergleich die OS-Informationen als Zahl.
    ''' </summary>
    ''' <remarks>
    ''' xxyyy
    ''' - xx as the platform major version
    ''' -  y as the major version
    ''' -  y as the minor version (0 for none, eg, pre-release).
    ''' 
    ''' Win 8.1 liefert 60x3
    ''' Win 8 liefert 60x2
    ''' Win 7 liefert 60x1
    ''' Win 2008 R (entspricht Vista)
    ''' </remarks>
    Public Function RAGetOSVersion() As Integer
        ' Packs the version as Platform*10000 + Major*100 + Minor. On Win32NT (platform 2),
        ' version 6.1 gives 20601 and 10.0 gives 21000. A platform value of 4 or more exceeds
        ' Short's 32767, and CShort throws OverflowException.
        Dim iVersion As Short
        With Environment.OSVersion
            iVersion = CShort(.Version.Minor)
            iVersion = CShort(iVersion + .Version.Major * 100)
            iVersion = CShort(iVersion + CType(.Platform, Integer) * 10000)
        End With
        Return iVersion
    End Function
    Public Function RAGetPoolOrDatFileName(ByVal sFile As String, ByVal sExt As String) As String
        Trace("RAGetPoolOrDatFileName")
        ' Any non-empty sExt compares greater than vbNullString, so ("styles.ini", "Benutzer")
        ' becomes a Benutzer-relative name joined through RAAddBackSlash.
        If sExt > vbNullString Then sFile = RAAddBackSlash(sExt) & sFile

        ' The pool copy wins over the data copy. When neither file exists the result is
        ' String.Empty, which callers test for.
        RAGetPoolOrDatFileName = RAAddBackSlash(RAPlatz.sPoolPath) & sFile
        If RAFileExist(RAGetPoolOrDatFileName) = False Then
            RAGetPoolOrDatFileName = RAAddBackSlash(RAPlatz.sDatPath) & sFile
            If RAFileExist(RAGetPoolOrDatFileName) = False Then
                RAGetPoolOrDatFileName = String.Empty
            End If
        End If
    End Function

    ''' <summary>
    ''' Liest einen Eintrag aus einem Ini-Abschnitt bzw. der Registry
    ''' </summary>
    ''' <param name="sSection">Abschnitt</param>
    ''' <param name="sEntry">auszulesender Eintrag</param>
    ''' <param name="sDefault">Standardwert</param>
    ''' <param name="sIniDatei">Dateiname</param>
    ''' <returns>ausgelesener Eintrag</returns>
    ''' <remarks>
    ''' Anmerkung Drehpunkt:
    ''' Busy-Anzeige läuft nicht flüssig nach dem rauswerfen von claims.ini, profile.ini etc.
    ''' Wenn die Datei von hand verändert wird, dann gibt es keine Zugriffseinschränkung
    ''' (beim Speichern (in notepad) wird eine Kopie angelegt, andernfalls tritt beim
    ''' Löschen eine Zugriffsfehlermeldung auf.
    ''' </remarks>
    Public Function RAGetProfile(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String, ByVal sIniDatei As String) As String

        Dim sVPNDateiName As String
        Dim sNBDateiName As String
        Dim bRechteDatei, bEntryExistiert As Boolean
        Dim sDefaultWert As String
        Dim objIniReader As IniReader
        Try

            Trace(XPtraceSysDebug.AccessCheck, NameOf(RAGetProfile), sSection, sEntry, sDefault, sIniDatei)

            RAPrepareIniName(sIniDatei)

            ' When dat(696) contains "M" and the file lies under the data path, the listed
            ' RECHTE.INI entries are answered with fixed values without touching the file.
            If dat(696).Contains("M") AndAlso sIniDatei.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase) Then
                If Path.GetFileName(sIniDatei).ToUpper = "RECHTE.INI" Then
                    'Renamed: #mvarRAListBox-RechteKurzFeld -> _Get_ServeGroupRight_Result_AccessRights
                    If sEntry = "Rechte" OrElse sEntry = "RechteII" Then
                        Return "3FFFFFFF"
                    End If

                    'Renamed: #mvarRAListBox-RechteOberflaeche -> _Get_ServeGroupRight_Result_GuiRights
                    If sEntry = "RAEAEFAEAR" _
                       OrElse sEntry = "RAEAEPAEAR" _
                       OrElse sEntry = "RAEAEPIIAEAR" _
                       OrElse sEntry = "RAEAJGAEAR" _
                       OrElse sEntry = "RAEAPAAEAR" _
                       OrElse sEntry = "RAEAREAEAR" _
                       OrElse sEntry = "RAEASBAEAR" _
                       OrElse sEntry = "RAZHIIDZIIHZAR" _
                       OrElse sEntry = "RAZHIISBIIHZAR" _
                      OrElse sEntry = "RADPDPPDAR" Then
                        Return "Alle"
                    End If
                End If
            End If

            ' Matches only the exact data-path RECHTE.INI, compared in upper case.
            If sIniDatei.ToUpper() = RAAddBackSlash(mvarsDatPath.ToUpper) & "RECHTE.INI" Then 'VIT-4097
                ' For the current user's own section, the fixed list of interface-right entries
                ' returns "Alle" when HasCurrentUserHasAllRightsInCurrentPool is True.
                If HasCurrentUserHasAllRightsInCurrentPool() And (sSection = CStr(mvarlBenutzerNr)) Then

                    Select Case sEntry

                    'Oberflächenrechte
                        Case "RAEAEFAEAR", _
                            "RAEAEPAEAR", _
                            "RAEAEPIIAEAR", _
                            "RAEAJGAEAR", _
                            "RAEAPAAEAR", _
                            "RAEAREAEAR", _
                            "RAEASBAEAR", _
                            "RAZHIIDZIIHZAR", _
                            "RAZHIISBIIHZAR", _
                            "RADPDPPDAR"
                            Return "Alle"

                    End Select

                End If
                ' A local copy named nb plus the lower-cased file name, e.g. nbrechte.ini in the
                ' ra folder of gsLocalInstallDrive, replaces the data-path file whenever it
                ' exists.
                sNBDateiName = Path.Combine(gsLocalInstallDrive, "ra", "nb" & Path.GetFileName(sIniDatei).ToLower)
                If File.Exists(sNBDateiName) Then
                    sIniDatei = sNBDateiName.ToUpper
                End If
            End If

            'VPN Support: ganzes verzeichnis
            If UseVPNWks Then
                sVPNDateiName = String.Empty
                If sIniDatei.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase) Then
                    sVPNDateiName = Path.Combine(VPNWksLocalPath, sIniDatei.Substring(mvarsDatPath.Length + 1))
                ElseIf UseVPNWksDataPool AndAlso sIniDatei.StartsWith(mvarsPoolPath, StringComparison.OrdinalIgnoreCase) Then
                    sVPNDateiName = Path.Combine(VPNWksLocalPoolPath, sIniDatei.Substring(mvarsPoolPath.Length + 1))
                End If
                If sVPNDateiName.Length > 0 AndAlso File.Exists(sVPNDateiName) Then
                    sIniDatei = sVPNDateiName.ToUpper
                End If
            End If
            'VPN Support: ganzes verzeichnis ENDE
            If sDefault = vbNullString Then sDefault = String.Empty

            ' RECHTE.INI is read with an empty default so that only a stored, non-empty value
            ' reaches decryption. The caller's default is restored afterwards only when the entry
            ' is missing.
            bRechteDatei = (Path.GetFileName(sIniDatei).ToUpper = "RECHTE.INI")
            If bRechteDatei Then
                sDefaultWert = String.Empty
            Else
                sDefaultWert = sDefault
            End If


            ' The cached reader is reused; it is reloaded only when the file's write time is newer
            ' than its load time.
            objIniReader = GetIniReader(sIniDatei, False)

            ' Entry names are upper-cased for both the existence test and the read.
            bEntryExistiert = objIniReader.EntryExists(sSection, sEntry.ToUpper)

            RAGetProfile = objIniReader.Entry(sSection, sEntry.ToUpper, sDefaultWert).Value

            If bRechteDatei Then
                If gbUseRACrypto Then
                    Dim sPasswort As String = ""
                    ' Decryption needs all of the following: crypto enabled, a non-empty value,
                    ' RechteChiffriert set in 32PA.INI for the same section, a non-empty decoded
                    ' password from BENUTZER.INI, an entry other than msTextLinke, and a crypto
                    ' instance. The nested RAGetProfile calls read other files, not RECHTE.INI.
                    If RAGetProfile.Length > 0 AndAlso RAGetProfileBoolean(sSection, "RechteChiffriert", False, "32PA.INI") Then
                        sPasswort = RADecodier(RAGetProfile(sSection, "Passwort", String.Empty, "BENUTZER.INI"))
                        If sPasswort.Length > 0 AndAlso sEntry.ToLower <> msTextLinke.ToLower Then
                            If gclsRACrypto IsNot Nothing Then
                                RAGetProfile = gclsRACrypto.DecryptString(RAGetProfile, sPasswort, mvarbDebugMessages)
                            End If
                        End If
                    End If
                End If
                If Not bEntryExistiert Then
                    RAGetProfile = sDefault
                End If
            End If

            If RAGetProfile Is Nothing Then RAGetProfile = String.Empty
            ' The value is masked in the trace whenever the entry name contains PASSWORT.
            Trace(XPtraceSysDebug.ExitMethods, NameOf(RAGetProfile), sIniDatei, If(sEntry.ToUpper.Contains("PASSWORT"), "***", RAGetProfile), RAGetProfile.Length.ToString)

        Catch ex As Exception
            ' Any failure returns an empty string, not the caller's default.
            Trace(XPtraceSysDebug.exceptions, NameOf(RAGetProfile), "Fehler: " & ex.Message)
            pclsPublic.TryMonitorInLogFile("RARuntime.RAGetProfile", "ERR", ex.ToString)
            RAGetProfile = String.Empty
        End Try
    End Function

    Private Function GetIniReader(iniFilePath As String, refresh As Boolean) As IniReader
        ' The lock makes lookup, creation and refresh atomic, so concurrent callers share one
        ' reader per path.
        SyncLock IniReaderCacheLockObject
            Dim objIniReader As IniReader = Nothing
            ' Keys are upper-cased paths, so paths differing only in case share one reader.
            If IniReaderCache.ContainsKey(iniFilePath.ToUpper) Then
                objIniReader = IniReaderCache.Item(iniFilePath.ToUpper)
            End If
            If objIniReader Is Nothing Then
                objIniReader = New IniReader(iniFilePath, False, False)
                If objIniReader IsNot Nothing Then
                    pclsPublic.TryMonitorInLogFile(NameOf(RARuntime) & "." & NameOf(GetIniReader), "add " & iniFilePath)
                    IniReaderCache.Add(iniFilePath.ToUpper, objIniReader)
                End If
            ElseIf refresh OrElse IsFileNewer(iniFilePath, objIniReader.InitializedLastWrite) Then
                objIniReader.Refresh()
                pclsPublic.TryMonitorInLogFile(NameOf(RARuntime) & "." & NameOf(GetIniReader), "refresh " & iniFilePath)
            End If
            Return objIniReader
        End SyncLock
    End Function

    Private Function IsFileNewer(compareFile As String, compareDate As Date) As Boolean
        ' A file that cannot be found reports False, so the cached reader keeps its old contents.
        compareFile = RAclsPublic.ResolvePath(compareFile)
        If File.Exists(compareFile) Then
            Return File.GetLastWriteTimeUtc(compareFile) > compareDate
        End If
        Return False
    End Function


    ''' <summary>
    ''' Die String bzw. Flag Werte für Wahr/Ja/1/+++ auf True sonst False setzen und zurückliefern
    ''' </summary>
    ''' <param name="sSection">Sektion</param>
    ''' <param name="sEntry">Parameter</param>
    ''' <param name="bDefault">Standard Wert</param>
    ''' <param name="sIniDatei">Pfad und Dateiname</param>
    ''' <returns>True/False</returns>
    Public Function RAGetProfileBoolean(ByVal sSection As String, ByVal sEntry As String, ByVal bDefault As Boolean, ByVal sIniDatei As String) As Boolean
        ' The default is passed as "True" or "False", which the cases below recognise. Any other
        ' text, digits included, yields bDefault.
        Select Case Trim(RAGetProfile(sSection, sEntry, CStr(bDefault), sIniDatei)).ToUpper
            Case "YES", "JA", "J", "TRUE", "WAHR"
                RAGetProfileBoolean = True
            Case "NO", "NEIN", "N", "FALSE", "FALSCH"
                RAGetProfileBoolean = False
            Case Else
                RAGetProfileBoolean = bDefault
        End Select
    End Function

    Public Function RAGetProfileEx(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String, ByVal eINI As IniDateien) As String
        Dim sIni As String
        ' The resolved name is used only for the trace; the read passes the enum itself to
        ' RAGetProfile.
        sIni = RAPrepareIniNameEx(eINI)
        Trace("RAGetProfileEx", sSection, sEntry, sIni)
        RAGetProfileEx = RAGetProfile(sSection, sEntry, sDefault, eINI)
    End Function

    ''' <summary>
    ''' Lesen eines double-Wertes
    ''' </summary>
    ''' <param name="sSection">Abschnitt</param>
    ''' <param name="sEntry">auszulesender Eintrag</param>
    ''' <param name="iDefault">Standardwert</param>
    ''' <param name="sIniDatei">Dateiname</param>
    ''' <returns>gelesener double-Wert</returns>
    Public Function RAGetProfileDouble(ByVal sSection As String, ByVal sEntry As String, ByVal iDefault As Double, ByVal sIniDatei As String) As Double
        Dim sValue As String = RAGetProfile(sSection, sEntry, CStr(iDefault), sIniDatei)
        ' Val understands only '.' as a decimal point, so a single comma is swapped: "1,5" becomes
        ' 1.5. "1.234,5" turns into "1.234.5", which Val reads as 1.234. With two commas nothing
        ' is swapped, so "1,234,5" reads as 1.
        If sValue IsNot Nothing AndAlso sValue.Count(Function(c As Char) c = ","c) = 1 Then
            sValue = sValue.Replace(","c, "."c)
        End If
        RAGetProfileDouble = CDbl(Val(sValue))
    End Function


    ''' <summary>
    ''' Lesen eines short-Wertes
    ''' </summary>
    ''' <param name="sSection">Abschnitt</param>
    ''' <param name="sEntry">auszulesender Eintrag</param>
    ''' <param name="iDefault">Standardwert</param>
    ''' <param name="sIniDatei">Dateiname</param>
    ''' <returns>gelesener short-Wert</returns>
    Public Function RAGetProfileShort(ByVal sSection As String, ByVal sEntry As String, ByVal iDefault As Short, ByVal sIniDatei As String) As Short
        ' A missing entry yields the default's text, but a present non-numeric value makes Val
        ' return 0. CShort rounds half to even and throws outside -32768..32767.
        RAGetProfileShort = CShort(Val(RAGetProfile(sSection, sEntry, CStr(iDefault), sIniDatei)))
    End Function

    ''' <summary>
    ''' Lesen eines integer-Wertes
    ''' </summary>
    ''' <param name="sSection">Abschnitt</param>
    ''' <param name="sEntry">auszulesender Eintrag</param>
    ''' <param name="iDefault">Standardwert</param>
    ''' <param name="sIniDatei">Dateiname</param>
    ''' <returns>gelesener integer-Wert</returns>
    Public Function RAGetProfileInteger(ByVal sSection As String, ByVal sEntry As String, ByVal iDefault As Integer, ByVal sIniDatei As String) As Integer
        ' Same as the Short reader: non-numeric text gives 0, and values outside the Integer range
        ' make CInt throw.
        RAGetProfileInteger = CInt(Val(RAGetProfile(sSection, sEntry, CStr(iDefault), sIniDatei)))
    End Function
    ''' <summary>
    ''' Liest einen Eintrag aus einem Abschnitt einer INI-Datei
    ''' </summary>
    ''' <param name="sRawFile">INI-Datei</param>
    ''' <param name="sEntry">auszulesender Eintrag</param>
    ''' <param name="sDefault">Standardwert</param>
    ''' <returns>Der ausgelesene Eintrag</returns>
    Private Function RAGetProfileRaw(ByVal sRawFile As String, ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String) As String

        RAGetProfileRaw = Trim(sDefault)

    End Function

    ''' <summary>
    ''' nur die Namen der Sektionen sind ausgewertet und liegen im Array vor
    ''' </summary>
    ''' <param name="iniFile">z.B. "BENUTZER.INI"</param>
    ''' <returns>ein Array mit allen Section-Namen der ini-Datei, ansonsten Nothing bei Fehler oder Datei nicht gefunden</returns>
    Public Function RAGetIniSectionNames(ByVal iniFile As String) As String()

        Trace("RAGetSectionNames")
        Dim byBuf() As Byte

        ' Holds the NUL-separated list of section names that the API fills in.
        ReDim byBuf(32768)

        RAPrepareIniName(iniFile)

        GetPrivateProfileSectionNames(byBuf, 32768, iniFile)

        ' Decoded as ASCII, so non-ASCII characters in section names become '?'.
        Dim temp As String = System.Text.Encoding.ASCII.GetString(byBuf)

        ' Trailing NULs are trimmed before splitting on NUL. A file without sections yields an
        ' array holding one empty string.
        Return temp.Trim(ChrW(0)).Split(ChrW(0))

    End Function
    Public Function RAGetWindowsDir() As String

        Trace("RAGetWindowsDir")
        ' The parent of the System folder, e.g. C:\Windows for C:\Windows\System32, passed through
        ' RAAddBackSlash.
        Return RAAddBackSlash(Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).FullName)

    End Function

End Class
