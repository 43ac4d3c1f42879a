' Works out the running Windows platform and version, and stores both an enum value and a display
' text in public module fields for use elsewhere. GetPlatForm reads Environment.OSVersion and
' picks the platform from its PlatformID, then the version from the major and minor numbers. It
' calls GetVersionEx only to tell workstation from server editions, and GetOSArchitecture only for
' version 5.2. Fields are assigned only when a case matches, so unmatched combinations leave
' earlier values in place, and nothing is set until GetPlatForm is called.
Imports galvolin.common.contracts
Imports System.Runtime.InteropServices

Module PLATTFORM_ERMITTELN
    '
    '64 Bit Änderung
    '
    Public p_sPlatForm As String
    Public p_sWindowsVersion As String
    Public p_xPlatForm As RAPlatform 'galvolin.common.contracts
    Public p_xWindowsVersion As RAWindowsVersion 'galvolin.common.contracts

    ''' <summary>
    ''' Declared against the ANSI entry point, so the 128-character service pack text is marshaled
    ''' as single-byte characters; the structure is passed by reference and filled in place.
    ''' </summary>
    Private Declare Function GetVersionEx Lib "kernel32.dll" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFOEX) As Boolean

    ''' <summary>
    ''' Field order and types mirror the native extended version structure. Sequential layout makes
    ''' the marshaled size and offsets depend on them, so reordering would misplace wProductType.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure OSVERSIONINFOEX
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Public szCSDVersion As String
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short
        Public wProductType As Byte
        Public wReserved As Byte
    End Structure

    ''' <summary>
    ''' Compared with wProductType. Only the workstation value is tested, so every other product
    ''' type counts as a server edition.
    ''' </summary>
    Public VER_NT_WORKSTATION As Integer = 1
    Public VER_NT_DOMAIN_CONTROLLER As Integer = 2
    Public VER_NT_SERVER As Integer = 3

    Public Sub GetPlatForm()
        Dim os As OperatingSystem = Environment.OSVersion
        Dim pid As PlatformID = os.Platform

        Select Case pid
            Case PlatformID.Win32S
                p_xPlatForm = RAPlatform.WIN32s
                p_sPlatForm = "WIN32s unter Windows 3.1"

            Case PlatformID.Win32Windows
                ' A minor version below 10 counts as Windows 95 and 10 or above as Windows 98. The
                ' version text below is set separately, and only for minors 0, 10 and 90.
                If os.Version.Minor < 10 Then
                    p_xPlatForm = RAPlatform.WIN95
                    p_sPlatForm = "Windows 95"
                Else
                    p_xPlatForm = RAPlatform.WIN98
                    p_sPlatForm = "Windows 98"
                End If

                Select Case os.Version.Minor
                    Case 0
                        p_xWindowsVersion = RAWindowsVersion.WIN95
                        p_sWindowsVersion = "Windows 95"

                    Case 10
                        p_sWindowsVersion = "Windows 98"
                        Dim version = os.Version.Revision
                        If version.ToString() = "2222A" Then
                            p_xWindowsVersion = RAWindowsVersion.WIN98_SE
                            p_sWindowsVersion += " SE"
                        Else
                            p_xWindowsVersion = RAWindowsVersion.WIN98
                        End If
                    Case 90
                        p_xWindowsVersion = RAWindowsVersion.WIN_ME
                        p_sWindowsVersion = "Windows ME"
                End Select

            Case PlatformID.Win32NT
                ' Every NT release from major version 5 onward gets the same platform value and
                ' text.
                If os.Version.Major < 5 Then
                    p_xPlatForm = RAPlatform.WINNT
                    p_sPlatForm = "Windows NT"
                Else
                    p_xPlatForm = RAPlatform.WIN2003
                    p_sPlatForm = "Windows NT 5"
                End If

                Dim osinfo As New OSVERSIONINFOEX()
                ' The size field must hold the structure's marshaled size before the call, because
                ' GetVersionEx uses it to decide which structure layout it fills.
                osinfo.dwOSVersionInfoSize = Marshal.SizeOf(osinfo)

                ' The result is not checked. If the call fails, wProductType stays 0, which does
                ' not equal VER_NT_WORKSTATION, so the server names are chosen.
                GetVersionEx(osinfo)

                Select Case os.Version.Major
                    ' Cases are tried top-down, so major 10 or above is taken here before the >= 6
                    ' case, and any minor counts as Windows 10.
                    Case Is >= 10

                        p_xWindowsVersion = RAWindowsVersion.WIN10
                        p_sWindowsVersion = "Windows 10"

                    Case Is >= 6
                        Select Case os.Version.Minor
                            ' Minor 2 and above, for example 6.2 or 6.3, all map to WIN8.
                            Case Is >= 2
                                p_xWindowsVersion = RAWindowsVersion.WIN8

                                If osinfo.wProductType = VER_NT_WORKSTATION Then
                                    p_sWindowsVersion = "Windows 8"
                                Else
                                    p_sWindowsVersion = "Windows Server 8"
                                End If
                            Case 1

                                p_xWindowsVersion = RAWindowsVersion.WIN7

                                If osinfo.wProductType = VER_NT_WORKSTATION Then
                                    p_sWindowsVersion = "Windows 7"
                                Else
                                    p_sWindowsVersion = "Windows Server 2008 R2"
                                End If
                            Case 0

                                p_xWindowsVersion = RAWindowsVersion.WINVISTA
                                If osinfo.wProductType = VER_NT_WORKSTATION Then
                                    p_sWindowsVersion = "Windows Vista"
                                Else
                                    p_sWindowsVersion = "Windows Server 2008"
                                End If
                        End Select

                    Case 5
                        Select Case os.Version.Minor
                            ' Version 5.2 sets fields only when GetOSArchitecture reports 64;
                            ' otherwise the version fields keep their previous values.
                            Case Is >= 2
                                If GetOSArchitecture() = 64 Then
                                    p_xWindowsVersion = RAWindowsVersion.WINXP_x64
                                    p_sWindowsVersion = "Windows XP Professional x64 Edition"
                                End If
                            Case 1
                                p_xWindowsVersion = RAWindowsVersion.WINXP
                                p_sWindowsVersion = "Windows XP"
                            Case 0
                                p_xWindowsVersion = RAWindowsVersion.WIN2000
                                p_sWindowsVersion = "Windows 2000"
                        End Select
                    Case 4
                        p_xWindowsVersion = RAWindowsVersion.WINNT4
                        p_sWindowsVersion = "Windows NT 4.0"
                End Select
        End Select

        os = Nothing

    End Sub

    Private Function GetOSArchitecture() As Integer


        Dim pa As String = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")

        For Each de As DictionaryEntry In Environment.GetEnvironmentVariables

        Next

        ' Returns 32 when PROCESSOR_ARCHITECTURE is unset or its first three characters equal
        ' "x86" ignoring case, and 64 otherwise; "AMD64" thus gives 64.
        Return CInt(IIf(String.IsNullOrEmpty(pa) Or String.Compare(pa, 0, "x86", 0, 3, True) = 0, 32, 64))

    End Function

End Module
