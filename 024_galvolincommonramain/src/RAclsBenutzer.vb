' Exposes the current user's settings as one shared instance, reading and writing values kept in
' the modVariablen module rather than in its own fields. Setters for rights and user number only
' take effect when bit 1 of modVariablen.p_lChangeProperties is set. Otherwise a system-modal
' message box is shown and the value is dropped. The user list and the AboFuncsAdapter are created
' on first use. The RABox capability check runs once per user number, and its result is cached
' until lNummer changes.
Imports galvolin.common.contracts
Imports galvolin.common.wsadapter
Imports galvolin.common
Imports System.IO
'--------------------------------------------------------------------------------------------
'    Datei:      RAclsBenutzer.cls
'
'    Content:    Functions and Attributes around the mvarsBenutzerName
'--------------------------------------------------------------------------------------------

Public NotInheritable Class RAclsBenutzer
    Private Const csClassName As String = "RAclsBenutzer."
    ''' <summary>
    ''' True once IsRaBoxCapable has asked the service about the current user number; the lNummer
    ''' setter clears it so the next read asks again.
    ''' </summary>
    Private _isWsExecuted As Boolean
    Private _wsAdapter As AboFuncsAdapter
    Private _wsAdapterLock As Object = New Object
    Private _users As RABenutzerListe
    Private _isRaBoxCapable As Boolean

    Public ReadOnly Property Users() As RABenutzerListe
        Get
            ' Created on first read; unlike WsAdapter, this check is not under a lock.
            If _users Is Nothing Then
                RAclsPublic.Instance.TryMonitorInLogFile(csClassName & "Users", "new RABenutzerListe")
                _users = New RABenutzerListe(False, False)
            End If
            Return _users
        End Get
    End Property


    Private ReadOnly Property WsAdapter() As AboFuncsAdapter
        Get
            ' The lock makes the null check and the creation one step, so concurrent first callers
            ' share a single adapter.
            SyncLock _wsAdapterLock
                If _wsAdapter Is Nothing Then
                    _wsAdapter = New AboFuncsAdapter
                End If
            End SyncLock
            Return _wsAdapter
        End Get
    End Property


    Public Shared ReadOnly Property Instance() As RAclsBenutzer
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Returns the mvar_sPasswort (RAclsBenutzer)
    ''' </summary>
    Public ReadOnly Property sPasswort() As String
        Get
            Return modVariablen.mvarsPasswort
        End Get
    End Property

    Public ReadOnly Property sLastAkte() As String
        Get
            ' Refetches the last file number on every read and stores it back into the shared
            ' module variable, so the checks below also change what other code sees there.
            modVariablen.mvarsLastAkte = RARuntime.Instance.RALetzte_Aktennummer_holen()
            Dim lLaenge As Integer
            lLaenge = Len(modVariablen.mvarsLastAkte)
            ' When this conversion bit is set, only the part before the first "-" counts, e.g.
            ' "123/45-7" gives a length of 6.
            If (modVariablen.mvarlKonvertierung _
                   And eKonvertierung.RACKONV_FREI_4_19_7_3) = eKonvertierung.RACKONV_FREI_4_19_7_3 Then
                ' Hier berücksichtigen wir Mandanten:
                Dim lPos As Integer
                lPos = InStr(modVariablen.mvarsLastAkte, "-")
                If lPos > 0 Then
                    lLaenge = lPos - 1
                End If
            End If
            ' Keeps the value only if its first "/" sits two characters before the end of the
            ' counted part. "123/45" has "/" at 4 and length 6, so it stays. "12/345" has "/" at
            ' 3, not 4, so it becomes empty, as does an empty value.
            If InStr(modVariablen.mvarsLastAkte, "/") <> lLaenge - 2 Then
                modVariablen.mvarsLastAkte = ""
            End If
            Return modVariablen.mvarsLastAkte
        End Get
    End Property


    Public Property lRechte() As Integer
        Get
            Return modVariablen.mvarlRechte
        End Get
        Set(ByVal Value As Integer)
            ' Bit 1 of p_lChangeProperties is the write switch shared by lRechte, lNummer and
            ' lRechteII.
            If (modVariablen.p_lChangeProperties And 1) = 1 Then
                modVariablen.mvarlRechte = Value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsBenutzer.lRechte")
            End If
        End Set
    End Property

    Public ReadOnly Property sDiktatzeichen() As String
        Get
            Return If(modVariablen.mvarsDiktatzeichen Is Nothing, String.Empty, modVariablen.mvarsDiktatzeichen)
        End Get
    End Property

    Public ReadOnly Property sEuroZeichen() As String
        Get
            Return modVariablen.mvarsEuroZeichen
        End Get
    End Property

    Public ReadOnly Property sName() As String
        Get
            Return modVariablen.mvarsName
        End Get
    End Property

    Public Property lNummer() As Integer
        Get
            Return modVariablen.mvarlBenutzerNr
        End Get
        Set(ByVal value As Integer)
            ' Trace and log run before the checks, so every set attempt is recorded with the
            ' calling and entry assembly versions, including unchanged or refused ones.
            RARuntime.Instance.Trace( _
                        csClassName & "lNummer", _
                        "Ca=" & SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetCallingAssembly()), _
                        "set " & modVariablen.mvarlBenutzerNr & " -> " & CStr(value), _
                        "En=" & SpecialOperationLogger.TryGetVersionInfo(System.Reflection.Assembly.GetEntryAssembly()))
            RAclsPublic.Instance.TryMonitorInLogFile(csClassName & "lNummer", True, "set " & modVariablen.mvarlBenutzerNr & " -> " & CStr(value))

            If Not (modVariablen.mvarlBenutzerNr.Equals(value)) Then
                If (modVariablen.p_lChangeProperties And 1) = 1 Then
                    modVariablen.mvarlBenutzerNr = value
                    ' A new user number invalidates the cached RABox result.
                    _isWsExecuted = False
                Else
                    MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsBenutzer.lNummer")
                End If
            End If
        End Set
    End Property


    Public Property lRechteII() As Integer
        Get
            Return modVariablen.p_lRechteII
        End Get
        Set(ByVal Value As Integer)
            If (modVariablen.p_lChangeProperties And 1) = 1 Then
                modVariablen.p_lRechteII = Value
            Else
                MsgBox("Es wurde versucht, eine schreibgeschützte Eigenschaft zu beschreiben.", MsgBoxStyle.SystemModal, "RAMainNet.RAclsBenutzer.lRechteII")
            End If
        End Set
    End Property

    Public ReadOnly Property sAppDataRABenutzerPath() As String
        Get
            Return modVariablen.gsAppDataRABenutzerPath
        End Get
    End Property

    Public ReadOnly Property sEName() As String
        Get
            Dim sResult As String = String.Empty
            ' The INI is looked up under the data path, with the user number as section and
            ' "EName" as key; when the file is missing the result stays empty.
            Dim sIniPath As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer\Benutzer.INI").ToUpper()
            If File.Exists(sIniPath) Then
                sResult = RARuntime.Instance.RAGetProfile(lNummer.ToString(), "EName", String.Empty, sIniPath)
            End If
            Return sResult
        End Get
    End Property

    ''' <summary>
    ''' Created once when the type is initialized; with the private constructor, Instance always
    ''' returns this object.
    ''' </summary>
    Private Shared _instance As New RAclsBenutzer()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Check if the customer is a RABoxNet customer.
    ''' </summary>
    ''' <returns>boolean</returns>
    Public ReadOnly Property IsRaBoxCapable() As Boolean
        Get
            If _isWsExecuted Then
                Return _isRaBoxCapable
            Else
                ' Set before the call, so a failed attempt is not repeated until lNummer changes.
                ' An AboFuncsException yields False, and other exceptions reach the caller.
                _isWsExecuted = True

                Try
                    Dim userContract As IRABenutzer
                    userContract = Users.CurrentRAUser()

                    Dim rokartengruppenname As String = userContract.OKennung
                    ' The user's OCP101PCP value goes through RADecodier and is sent with OKennung
                    ' to the web service.
                    Dim hash As String = RARuntime.Instance.RADecodier(userContract.OCP101PCP)
                    _isRaBoxCapable = WsAdapter.IsRaBoxCapable(rokartengruppenname, hash)
                Catch ex As AboFuncsException
                    _isRaBoxCapable = False
                End Try
                Return _isRaBoxCapable
            End If
        End Get
    End Property

    Public ReadOnly Property IsHauptbenutzer() As Boolean
        Get
            Return Users.CurrentRAUser.IsHauptbenutzer
        End Get
    End Property

    Public ReadOnly Property IsMobilerBenutzer() As Boolean
        Get
            Return Users.CurrentRAUser.IsMobilerBenutzer
        End Get
    End Property
End Class
