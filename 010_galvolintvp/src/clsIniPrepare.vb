Option Strict Off
Option Explicit On

Public Class clsIniPrepare
    Implements IDisposable

    ''' <summary>
    ''' Holds Benutzer\&lt;user number&gt;\RAWORD.INI; PrepareRAWORDini appends the same relative
    ''' part to the data path to find a copy of the file there.
    ''' </summary>
    Private msIniShared As String    'RAWORDini Dateiname ohne Pfad
    ''' <summary>
    ''' These fields hold raw Anschreiben values as read by GetDatenZustellanschreiben. They stay
    ''' Nothing until that method runs, and the properties below convert or return them.
    ''' </summary>
    Private msAnzahlDEF As String
    Private msBK As String
    Private msTextZUST As String
    Private msGFAnwalt As String
    Private msTextKB As String
    Private msGFfuerMandant As String
    ''' <summary>
    ''' The caller name given to the constructor; it is only written to the trace on construction
    ''' and disposal.
    ''' </summary>
    Private sAufrufInstanz As String = String.Empty
    Private oXPTrace As galvolin.common.xptrace.XPTrace
    Private _RAWRITERiniPfad As String
    Private _RAMainIniPfad As String
    Private _GlobalIniPfad As String
    Private _sRAWORDiniPfad As String
    Private _sWWDRCKiniPfad As String
    Public Sub New(Optional ByVal sAufrufer As String = Nothing)
        Dim sModulName = String.Empty
        Try
            ' Without an override, ToString returns the full type name, so the last dot segment is
            ' the class name. For example, "galvolin.tvp.clsIniPrepare" gives "clsIniPrepare".
            Dim AufrufArr() = Split(ToString(), ".")
            sModulName = AufrufArr(UBound(AufrufArr))

            If Not sAufrufer Is Nothing Then
                sAufrufInstanz = sAufrufer
            End If
            oXPTrace = New galvolin.common.xptrace.XPTrace(sModulName, galvolin.common.contracts.XPtraceAssemblyDebug.ClassStart)

            If Not oXPTrace Is Nothing AndAlso _
         oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.Construct) Then
                oXPTrace.Monitor("New", sAufrufInstanz)
            End If

            Dim RABenutzer As String
            ' The per-user files RAWORD.INI, RAMAIN.INI and RAWriter.ini go under the pool path in
            ' Benutzer\<user number>, while 32WWDRCK.INI and Global.ini are shared under the data
            ' path in Benutzer. With user number 7, RAWORD.INI becomes the pool path passed
            ' through RAAddBackSlash followed by Benutzer\7\RAWORD.INI.
            With galvolin.common.ramain.RARuntime.Instance
                RABenutzer = .RABenutzer.lNummer.ToString()
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("New", "RABenutzer: " & RABenutzer)
                End If
                msIniShared = "Benutzer\" & RABenutzer & "\RAWORD.INI"
                _sRAWORDiniPfad = .RAAddBackSlash(.RAPlatz.sPoolPath) & msIniShared
                _sWWDRCKiniPfad = .RAAddBackSlash(.RAPlatz.sDatPath) & "Benutzer\32WWDRCK.INI"
                _GlobalIniPfad = .RAAddBackSlash(.RAPlatz.sDatPath) & "Benutzer\Global.ini"

                _RAMainIniPfad = .RAAddBackSlash(.RAPlatz.sPoolPath) & "Benutzer\" & RABenutzer & "\RAMAIN.INI"
                _RAWRITERiniPfad = .RAAddBackSlash(.RAPlatz.sPoolPath) & "Benutzer\" & RABenutzer & "\RAWriter.ini"
            End With
        Catch ex As Exception
            ' A failure above is only traced, so the object is still created and any path not yet
            ' assigned stays Nothing.
            If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.Errors) Then
                oXPTrace.Monitor("New", "Fehler: " & ex.Message, ex.StackTrace)
            End If
        End Try
    End Sub

#Region "Eigenschaften"

    Public ReadOnly Property RAWRITERiniPfad As String
        Get
            Return _RAWRITERiniPfad
        End Get
    End Property

    Public ReadOnly Property RAMainIniPfad As String
        Get
            Return _RAMainIniPfad
        End Get
    End Property

    Public ReadOnly Property GlobalIniPfad As String
        Get
            Return _GlobalIniPfad
        End Get
    End Property

    ''' <summary>
    ''' Val turns the stored text into a number, so empty or non-numeric text gives 0. Values
    ''' outside 0 to 2 are also forced to 0: "2" gives 2, "5" gives 0.
    ''' </summary>
    Public ReadOnly Property lAnzahlDEF() As Integer
        Get
            Dim lAnzahl As Integer
            lAnzahl = Val(msAnzahlDEF)
            If lAnzahl > 2 Or lAnzahl < 0 Then
                lAnzahl = 0
            End If
            Return lAnzahl
        End Get
    End Property

    ''' <summary>
    ''' Val of empty text is 0, so this is 0 until a BK value has been loaded. The Double from Val
    ''' is narrowed to Integer implicitly under Option Strict Off.
    ''' </summary>
    Public ReadOnly Property lBK() As Integer
        Get
            Return Val(msBK)
        End Get
    End Property

    Public ReadOnly Property sTextZUST() As String
        Get
            Return msTextZUST
        End Get
    End Property

    Public ReadOnly Property sGFAnwalt() As String
        Get
            Return msGFAnwalt
        End Get
    End Property

    Public ReadOnly Property sTextKB() As String
        Get
            Return msTextKB
        End Get
    End Property

    Public ReadOnly Property sGFfuerMandant() As String
        Get
            Return msGFfuerMandant
        End Get
    End Property

    Public ReadOnly Property sRAWORDiniPfad As String
        Get
            Return _sRAWORDiniPfad
        End Get
    End Property

    Public ReadOnly Property sWWDRCKiniPfad As String
        Get
            Return _sWWDRCKiniPfad
        End Get
    End Property

    ''' <summary>
    ''' Kept for existing callers; it returns exactly the same path as sWWDRCKiniPfad.
    ''' </summary>
    <Obsolete("Bitte nur noch Eigenschaft sWWDRCKiniPfad benutzen")>
    Public ReadOnly Property sWWDRCKiniPfadPool As String
        Get
            Return sWWDRCKiniPfad
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Overridable hook; the base version does nothing and returns an empty string.
    ''' </summary>
    Protected Overridable Function PrepareWWDRCKini() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True when RAWORD.INI already exists in the pool or has been prepared. It returns
    ''' False when the write test in LegeRAWORDiniAn fails, or when an exception occurs, in which
    ''' case a message box reports the error.
    ''' </summary>
    Public Function [PrepareRAWORDini]() As Boolean
        [PrepareRAWORDini] = False
        Try
            ' Without an active data pool, the file is only created if it is missing.
            If Not Helper.DatenpoolAktiv Then
                If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sRAWORDiniPfad) = 0 Then
                    If Not LegeRAWORDiniAn(sRAWORDiniPfad) Then
                        Exit Function
                    End If
                End If
            Else
                ' With the data pool active, a missing pool file is first seeded from the same
                ' relative path under the data path, and LastBemerk and LastFiles are then emptied
                ' in the copy. A new file is created only if no such source file exists.
                If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sRAWORDiniPfad) = 0 Then
                    Dim sTempRAWORDini = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath) & msIniShared
                    If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sTempRAWORDini) Then
                        FileCopy(sTempRAWORDini, sRAWORDiniPfad)
                        Helper.SetIniEntryFromFile("Allgemein", "LastBemerk", "", sRAWORDiniPfad)
                        Helper.SetIniEntryFromFile("Allgemein", "LastFiles", "", sRAWORDiniPfad)
                    Else
                        If Not LegeRAWORDiniAn(sRAWORDiniPfad) Then
                            Exit Function
                        End If
                    End If
                End If
            End If
            [PrepareRAWORDini] = True
        Catch ex As Exception
            MsgBox("Problem beim Zugriff auf RAWORD.INI:" & vbCr & Err.Number.ToString & ": " & Err.Description, _
              vbExclamation, "clsIniPrepare - Fehler")
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 on success, because the result is never assigned on the normal path, or the
    ''' Err.Number of the first failure. Fields set before a failure keep their new values.
    ''' </summary>
    Public Function GetDatenZustellanschreiben() As Integer
        On Error GoTo Err_GetDatenZustellanschreiben
        Dim sWert As String
        ' DEF is always read from the shared 32WWDRCK.INI, never from RAWORD.INI.
        sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "DEF", "", sWWDRCKiniPfad)
        msAnzahlDEF = sWert

        'BK update bereits gemacht?
        sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "BK", "", sRAWORDiniPfad)
        ' An empty BK in RAWORD.INI means the values have not been moved yet, so they are read
        ' from 32WWDRCK.INI and written into RAWORD.INI one by one. Once BK is present, later
        ' calls read only RAWORD.INI.
        If Len(sWert) = 0 Then
            'update durchführen
            sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "BK", "", sWWDRCKiniPfad)
            ' Len gives a non-zero count for any text, which counts as True here.
            If Len(sWert) Then
                Call Helper.SetIniEntryFromFile("Anschreiben", "BK", sWert, sRAWORDiniPfad)
                msBK = sWert
                sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "ZUST", "textl16", sWWDRCKiniPfad)
                Call Helper.SetIniEntryFromFile("Anschreiben", "ZUST", sWert, sRAWORDiniPfad)
                msTextZUST = sWert
                sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "GFA", "", sWWDRCKiniPfad)
                Call Helper.SetIniEntryFromFile("Anschreiben", "GFA", sWert, sRAWORDiniPfad)
                msGFAnwalt = sWert
                ' An empty GFA is written to the file as empty but kept in memory as a single
                ' space; GFM below is handled the same way.
                If Len(msGFAnwalt) = 0 Then
                    msGFAnwalt = " "
                End If
                sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "KB", "textl1", sWWDRCKiniPfad)
                Call Helper.SetIniEntryFromFile("Anschreiben", "KB", sWert, sRAWORDiniPfad)
                msTextKB = sWert
                sWert = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "GFM", "", sWWDRCKiniPfad)
                Call Helper.SetIniEntryFromFile("Anschreiben", "GFM", sWert, sRAWORDiniPfad)
                msGFfuerMandant = sWert
                If Len(msGFfuerMandant) = 0 Then
                    msGFfuerMandant = " "
                End If
            Else
                ' When neither file has BK, nothing is written and only the two text defaults are
                ' set. msBK, msGFAnwalt and msGFfuerMandant keep their earlier values, which are
                ' Nothing on a first call.
                msTextZUST = "textl16"
                msTextKB = "textl1"
            End If

        Else
            msBK = sWert
            ' RAWORD.INI already holds the values. ZUST and KB fall back to the same defaults as
            ' in the copy branch when they are missing.
            msTextZUST = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "ZUST", "textl16", sRAWORDiniPfad)
            msGFAnwalt = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "GFA", "", sRAWORDiniPfad)
            If Len(msGFAnwalt) = 0 Then
                msGFAnwalt = " "
            End If
            msTextKB = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "KB", "textl1", sRAWORDiniPfad)
            msGFfuerMandant = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Anschreiben", "GFM", "", sRAWORDiniPfad)
            If Len(msGFfuerMandant) = 0 Then
                msGFfuerMandant = " "
            End If
        End If

        Exit Function

Err_GetDatenZustellanschreiben:
        ' Clearing the error lets the caller continue; the returned number is the only sign of
        ' failure.
        GetDatenZustellanschreiben = Err.Number
        Err.Clear()

    End Function

    ''' <summary>
    ''' Checks that the file can be written and read back. It writes Testwert=5 into section Test,
    ''' waits with RABSleep(10) and reads the value again. Any exception leaves lWert at 0, so the
    ''' result is True only when exactly 5 is read; the test entry stays in the file.
    ''' </summary>
    Private Function LegeRAWORDiniAn(ByVal vsINIname As String) As Boolean

        Dim lWert As Integer = 0
        Try
            Call Helper.SetIniEntryFromFile("Test", "Testwert", "5", vsINIname)
            galvolin.common.ramain.RARuntime.Instance.RABSleep(10)
            lWert = Val(galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Test", "Testwert", "", vsINIname))
        Catch ex As Exception

        End Try
        If lWert = 5 Then
            Return True
        End If
        Return False

    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing AndAlso oXPTrace IsNot Nothing Then
                If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.Dispose) Then
                    oXPTrace.Monitor("Dispose", sAufrufInstanz)
                End If
                oXPTrace.Dispose()
                oXPTrace = Nothing
            End If
        End If
        ' disposedValue is set even when disposing is False, so a later Dispose(True) no longer
        ' releases the trace object.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
