' Finds the dictation player for this workstation and prepares its command line. The constructor
' decides RMX mode and the default names. PruefeObPlayerUndGgfWelcher then sets the DictaNet.ini
' path, searches for the executable and reads the licence sections. It fills the path, name,
' player ID and error text that the read-only properties expose. SwitchPlayerFlag depends on that
' ini path, so it acts only after PruefeObPlayerUndGgfWelcher has run. sDNPlayerHinweis builds a
' user message from the stored error text.
Option Strict On
Option Explicit On

Imports System.IO
Imports galvolin.common
Imports galvolin.common.formds
Imports galvolin.common.windef
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports System
Imports Microsoft.VisualBasic

Namespace dictanet

    ''' ************************************************************************************************
    Public Class clsDictaNetPlayer

        Implements IDisposable

        ''' <summary>
        ''' Full command, usually the quoted executable plus start parameters; stays Nothing until a
        ''' licensed player is found.
        ''' </summary>
        Private msDNPlayerPfad As String
        Private msDNPlayerBezeichnung As String
        Private mlDNPlayerID As DNPlayer

        Private msFehlermeldung As String
        Private msDNPlayerBezeichnungLang As String

        ''' <summary>
        ''' True only when a licensed player found in RMX mode is started with parameters.
        ''' </summary>
        Private bSwitchIsPlayer As Boolean = False
        ''' <summary>
        ''' Set once in the constructor; it selects both the search locations and the wording of
        ''' names and hints.
        ''' </summary>
        Private mbRMXmode As Boolean

        Public ReadOnly Property SwitchPlayer As Boolean
            Get
                Return bSwitchIsPlayer
            End Get

        End Property


        Public ReadOnly Property sDNPlayerPfad As String
            Get
                Return msDNPlayerPfad
            End Get

        End Property

        Public ReadOnly Property sDNPlayerBezeichnung As String
            Get
                Return msDNPlayerBezeichnung
            End Get
        End Property

        Public ReadOnly Property sDNPlayerBezeichnungLang As String
            Get
                Return msDNPlayerBezeichnungLang
            End Get
        End Property

        Public ReadOnly Property sDNPlayerFehlermeldung As String
            Get
                Return msFehlermeldung
            End Get
        End Property
        Public ReadOnly Property sDNPlayerHinweis As String
            Get
                Return _Hinweis()
            End Get
        End Property


        Public ReadOnly Property lDNPlayerID As DNPlayer
            Get
                Return mlDNPlayerID
            End Get
        End Property

        ''' <summary>
        ''' Path of DictaNet.ini in the Windows directory; empty until PruefeObPlayerUndGgfWelcher
        ''' sets it.
        ''' </summary>
        Dim sIniD As String
        ''' <summary>
        ''' Caller name, used only in trace output.
        ''' </summary>
        Dim sAufrufer As String = String.Empty
        Dim oXPTrace As XPTrace

        ''' ************************************************************************************************
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Public Sub New(Optional ByVal sAufrufInstanz As String = Nothing)

            If (sAufrufInstanz IsNot Nothing) Then sAufrufer = sAufrufInstanz
            oXPTrace = New XPTrace("clsDictaNetPlayer", XPtraceAssemblyDebug.RADebugFlag)
            If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFlagSHOW_FUNCTION) Then
                oXPTrace.Monitor("New", sAufrufer)
            End If

            msDNPlayerPfad = Nothing

            ' RMX mode requires both a nonzero RMX status and a nonzero window handle; otherwise
            ' the desktop wording and search are used.
            mbRMXmode = (RARuntime.Instance.RARMXStatus <> 0)
            If mbRMXmode = True Then mbRMXmode = (RARuntime.Instance.RAlHwnd32ra <> 0)

            If (mbRMXmode = True) Then
                msDNPlayerBezeichnung = "DictaNet Player"
                msDNPlayerBezeichnungLang = "DictaNet Player"
            Else
                msDNPlayerBezeichnung = "DictaNet WF/ RA-DIKTAT Player"
                msDNPlayerBezeichnungLang = "DictaNet Workflow Player bzw. den RA-DIKTAT Player"
            End If


            mlDNPlayerID = DNPlayer.DNPl_No

            msFehlermeldung = Nothing
        End Sub

        ''' <summary>
        ''' RA-DikTAT-Playerflag in dictanet.ini ändern
        ''' </summary>
        Public Function SwitchPlayerFlag(ByVal iMode As DNPlayerFlag) As DNPlayerFlag
            ' Default result when the ini path is not known yet.
            Dim lFlag As DNPlayerFlag = DNPlayerFlag.DNPlayerFlag_None

            If (Len(sIniD) > 0) Then
                ' Returns the previous IsPlayer value, or '1' when it is missing; CInt converts
                ' the string, so a non-numeric entry throws here.
                lFlag = CType(CInt(RARuntime.Instance.RAGetProfile("Dictanet2000", "IsPlayer", "1", sIniD)), DNPlayerFlag)
                If iMode = DNPlayerFlag.DNPlayerFlag_Player Then
                    SetIniEntryFromFile("Dictanet2000", "IsPlayer", "1", sIniD)
                Else
                    ' DNPlayerFlag_None only reads the current value and writes nothing.
                    If (iMode = DNPlayerFlag.DNPlayerFlag_Recorder) Then
                        SetIniEntryFromFile("Dictanet2000", "IsPlayer", "0", sIniD)
                    End If
                End If

            End If
            Return lFlag
        End Function

        ''' <summary>
        ''' Prüft nach Player und ob der lizenziert ist.
        ''' Setzt Player-Pfad, Player-Bez und -Version
        ''' </summary>
        ''' <returns>Bool, ob Player da und lizenziert</returns>
        Function PruefeObPlayerUndGgfWelcher() As Boolean
            Const ThisMethod As String = "PruefeObPlayer"
            Dim sPlayerPfad As String
            Dim sParams As String
            Dim sExeName As String = Nothing


            Try
                sPlayerPfad = Nothing
                ' Rebuilt on every check; SwitchPlayerFlag uses the value set here.
                sIniD = My.Application.GetEnvironmentVariable("windir") & Path.DirectorySeparatorChar & "DictaNet.ini"

                'welche Version liegt vor? prüfen
                If mbRMXmode = False Then                  '###cloudbox  jetzt in dictanet.ini suchen und vert geht eh nicht und dnp sowieso nicht, da nur win64 Server
                    ' The DNX search runs only when [DNX] LocalPath is set. It then tries six
                    ' locations in turn and keeps the last candidate even if it is missing, which
                    ' the existence check below catches.
                    sPlayerPfad = RARuntime.Instance.RAGetProfile("DNX", "LocalPath", "", sIniD)
                    If (Len(sPlayerPfad) <> 0) Then
                        sExeName = "dnx.dictanet7.exe"
                        sPlayerPfad = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sExePath) & sExeName)

                        If RARuntime.Instance.RAFileExist(sPlayerPfad) = 0 Then                 ' im WF Pfad prüffen
                            sPlayerPfad = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAGetProfile("DNX", "LocalPath", "", sIniD)) & sExeName)
                            If RARuntime.Instance.RAFileExist(sPlayerPfad) = 0 Then               ' im WF Pfad\exe prüffen
                                sPlayerPfad = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAStripFilename(RARuntime.Instance.RAPlatz.sExePath)) & "exe") & sExeName)

                                If RARuntime.Instance.RAFileExist(sPlayerPfad) = 0 Then        ' im aktuellen Pfad\exe prüffen
                                    sPlayerPfad = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sExePath) & "exe") & sExeName)

                                    If RARuntime.Instance.RAFileExist(sPlayerPfad) = 0 Then        ' im Netzpfad\winexe prüffen
                                        sPlayerPfad = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAStripFilename(RARuntime.Instance.RAPlatz.sNetRAPath)) & "winexe") & sExeName)

                                        If RARuntime.Instance.RAFileExist(sPlayerPfad) = 0 Then        ' im Netzpfad\winexe\exe prüffen
                                            sPlayerPfad = (RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAStripFilename(RARuntime.Instance.RAPlatz.sNetRAPath)) & "winexe\exe") & sExeName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' RMX mode tries fixed locations instead and leaves sExeName Nothing, so a
                    ' file found here takes the parameter branch below.
                    sPlayerPfad = "c:\dictanet\dnx.monitor.exe"
                    If (Not System.IO.File.Exists(sPlayerPfad)) Then
                        sPlayerPfad = "c:\ra\exe\dnx.dictanet7.exe"
                        If (Not System.IO.File.Exists(sPlayerPfad)) Then
                            sPlayerPfad = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & Path.DirectorySeparatorChar & "DictaNet\dnx.dictanet7.exe"
                            If (Not System.IO.File.Exists(sPlayerPfad)) Then
                                sPlayerPfad = String.Empty
                                If oXPTrace.RADebugFlag() = True Then oXPTrace.Monitor(ThisMethod, "Dictanet7 nicht gefunden")
                            Else
                                If oXPTrace.RADebugFlag() = True Then oXPTrace.Monitor(ThisMethod, "Dictanet7 gefunden")
                            End If
                        End If
                    End If
                End If

                ' Fallback to the DictaNet2000 install: its LocalPath plus DNUpdate.exe.
                If Len(sPlayerPfad) = 0 Then
                    sPlayerPfad = RARuntime.Instance.RAGetProfile("DictaNet2000", "LocalPath", "", sIniD)
                    If Len(sPlayerPfad) <> 0 Then
                        sPlayerPfad = String.Concat(RARuntime.Instance.RAAddBackSlash(sPlayerPfad), "DNUpdate.exe")
                    End If

                End If

                If oXPTrace.RADebugFlag() = True Then oXPTrace.Monitor("DictanetPlayerTV", sPlayerPfad)

                If (Len(sPlayerPfad) <> 0) Then
                    If (RARuntime.Instance.RAFileExist(sPlayerPfad) <> 0) Then
                        ' Only the DNX search sets sExeName, so IsPlayer is forced to 1 only for
                        ' that player.
                        If (Len(sExeName) <> 0) Then SetIniEntryFromFile("DictaNet2000", "IsPlayer", "1", sIniD)
                        ' Quoted so a path with spaces stays one argument when the parameters are
                        ' appended.
                        sPlayerPfad = """" & sPlayerPfad & """"
                        sParams = (" DICTANET2000_START /PLAY")

                        'wegen WF Kompakt und RADIKTAT neben bisherigem WF auch hier Namen checken
                        Dim sPlayerLizName = RARuntime.Instance.RAGetProfile("License99", "Name", "", sIniD)   'WF
                        If Len(sPlayerLizName) <> 0 Then
                            mlDNPlayerID = DNPlayer.DNPl_WF
                            msDNPlayerBezeichnung = "DictaNet WF Player"
                        Else
                            sPlayerLizName = RARuntime.Instance.RAGetProfile("License98", "Name", "", sIniD)    'Kompakt
                            If Len(sPlayerLizName) <> 0 Then                    'Lizenz Kompaktplayer
                                mlDNPlayerID = DNPlayer.DNPl_WF_kompakt
                                msDNPlayerBezeichnung = "DictaNet Kompakt Player"
                                sParams &= " /SB"
                            Else
                                sPlayerLizName = RARuntime.Instance.RAGetProfile("License96", "Name", "", sIniD)    'RADIKTAT in V6er Time bis Nov. 2017
                                If Len(sPlayerLizName) <> 0 Then
                                    mlDNPlayerID = DNPlayer.DNPl_RA_DIKTAT
                                    msDNPlayerBezeichnung = "RA-DIKTAT Player"
                                    sParams &= " /RADWF"
                                Else
                                    sPlayerLizName = RARuntime.Instance.RAGetProfile("License97", "Name", "", sIniD)    'RADIKTAT in V7er Time ab November 2017
                                    If Len(sPlayerLizName) <> 0 Then
                                        mlDNPlayerID = DNPlayer.DNPl_RA_DIKTAT
                                        msDNPlayerBezeichnung = "RA-DIKTAT Player"
                                        sParams &= " /SB2"
                                    End If
                                End If
                            End If
                        End If

                        ' Bit 1 of the RMX status replaces all parameters built so far, including
                        ' the licence switch.
                        If (RARuntime.Instance.RARMXStatus And &H1) = 1 Then
                            sParams = "/start /dnx /rmx" 'Jetzt auch RADIKTAT starten
                        End If

                        If Len(sPlayerLizName) <> 0 Then                    'Lizenz da
                            ' For the DNX player the stored path is the quoted executable without
                            ' parameters, and the ID is reset to WF whatever licence was found.
                            If (Len(sExeName) <> 0) Then
                                'jetzt Suchstring wf nehmen
                                mlDNPlayerID = DNPlayer.DNPl_WF
                                msDNPlayerPfad = sPlayerPfad
                                msDNPlayerBezeichnung = "DictaNet Player"
                                msDNPlayerBezeichnungLang = "DictaNet Player"
                            Else

                                ' Both branches store the same command; they differ only in
                                ' bSwitchIsPlayer.
                                If mbRMXmode = False Then
                                    msDNPlayerPfad = sPlayerPfad & sParams
                                    bSwitchIsPlayer = False
                                Else
                                    'jetzt aus dem RMX starten
                                    msDNPlayerPfad = sPlayerPfad & sParams

                                    bSwitchIsPlayer = True
                                End If
                                msDNPlayerBezeichnungLang = msDNPlayerBezeichnung
                            End If

                            ' Assigning the function name sets the return value; every other path,
                            ' including the catch, returns the default False.
                            PruefeObPlayerUndGgfWelcher = True
                        Else
                            ' Error texts are kept for _Hinweis, which passes licence messages
                            ' through unchanged.
                            msFehlermeldung = "DictaNet ist nicht lizenziert."
                        End If
                    Else
                        msFehlermeldung = (sPlayerPfad & " nicht vorhanden.")
                    End If
                Else
                    msFehlermeldung = ("LocalPath konnte nicht aus der DictaNet.ini ermittelt werden.")
                End If

            Catch ex As Exception
                ' Errors are reported and traced but not rethrown, so the caller only sees False.
                GenerateError("clsDictaNetPlayer")
                If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFlagERROR) = True Then
                    oXPTrace.Monitor(ThisMethod, "Fehler", ex.Message, ex.StackTrace.Replace(vbCrLf, Space(1)))
                End If
            End Try

        End Function

        ''' <summary>
        ''' An error text containing 'lizenziert' is returned as is. Otherwise a not-installed
        ''' message is built, with the stored error in parentheses when present and, outside RMX
        ''' mode, a pointer to the main menu. InStr returns 0 for a Nothing text, so with no error
        ''' stored the not-installed message is used.
        ''' </summary>
        Private Function _Hinweis() As String
            Dim sMeldung As String
            If InStr(msFehlermeldung, "lizenziert") <> 0 Then
                _Hinweis = msFehlermeldung
            Else
                If (mbRMXmode = True) Then
                    sMeldung = ("ra-dictanet 7 ist nicht installiert.")
                Else
                    sMeldung = ("DictaNet Workflow oder RA-DIKTAT sind nicht installiert.")
                End If
                If Len(msFehlermeldung) <> 0 Then
                    sMeldung &= vbCr & "(" & msFehlermeldung & ")"
                End If
                If mbRMXmode = False Then
                    sMeldung &= vbCr & vbCr & "Weitere Informationen zu diesen Produkten erhalten Sie im Programmbereich" & vbCr & "'S Diktat' des SELVOLIO Hauptmenüs."
                End If
                _Hinweis = sMeldung
            End If

        End Function

        ' To detect redundant calls
        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' disposedValue makes later calls do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    If Not oXPTrace Is Nothing Then
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFlagMONITOR_EVENTS) Then
                            oXPTrace.Monitor("Dispose", sAufrufer)
                            oXPTrace.Dispose()
                            oXPTrace = Nothing
                        End If
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region

        ''' <summary>
        ''' Player kind set by the licence check; it stays DNPl_No when no licence section has a
        ''' Name.
        ''' </summary>
        Public Enum DNPlayer As Integer
            DNPl_No = 0
            DNPl_WF = 1
            DNPl_WF_kompakt = 2
            DNPl_RA_DIKTAT = 4
        End Enum

        ''' <summary>
        ''' Recorder and Player match the 0 and 1 written to IsPlayer; None leaves the entry as it
        ''' is and is the result when no ini path is known.
        ''' </summary>
        Public Enum DNPlayerFlag As Integer
            DNPlayerFlag_Recorder = 0
            DNPlayerFlag_Player = 1
            DNPlayerFlag_None = 2
        End Enum

    End Class

End Namespace
