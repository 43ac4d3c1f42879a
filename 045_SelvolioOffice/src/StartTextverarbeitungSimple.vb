' Wraps a clsStartRaTextverarbeitung instance created in the constructor and passes its start
' call, its status and settings properties and its ready-or-timeout event through to callers. A
' start request converts the public enums to the inner class's enums by numeric value, after
' checking the window style against AppWinStyle. Each property falls back to a default, or is
' ignored on write, when the inner starter is Nothing.
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports galvolin.tvp


' Superklasse, mit der die Office-Anwendung gestartet wird


Public Class StartTextverarbeitungSimple

    ''' <summary>
    ''' WithEvents lets the Handles clause below attach to this instance, so the event relay works
    ''' only for the object assigned in New.
    ''' </summary>
    Dim WithEvents Starter As clsStartRaTextverarbeitung = Nothing
    ''' <summary> Ereignis einer Superklasse, Bereitstellung als TimeOut und ObjBereit Ereignis </summary>
    Public Event TextverarbeitungBereitOderTimeOut As EventTextverarbeitungBereit

    Public ReadOnly Property MsgHandle() As Integer ' Oberfläche im Frame
        Get
            ' Without a starter the handle reads as 0.
            If Not Starter Is Nothing Then MsgHandle = Starter.MsgHandle Else MsgHandle = 0
        End Get
    End Property

    Public ReadOnly Property wdReturn() As wdResultwert
        Get
            If Not Starter Is Nothing Then
                wdReturn = Starter.wdReturn
            Else
                wdReturn = wdResultwert.wdResult_uninitialisiert
            End If
        End Get
    End Property

    Public ReadOnly Property WordVersion() As Integer
        Get
            If Not Starter Is Nothing Then
                WordVersion = Starter.WordVersion
            Else
                WordVersion = 0
            End If
        End Get
    End Property

    Public Property sParameterAllgemein() As String
        Get
            ' With no starter the getter returns Nothing, the String default, and the setter
            ' discards the value.
            If Not Starter Is Nothing Then sParameterAllgemein = Starter.sParameterAllgemein
        End Get
        Set(ByVal sP As String)
            If Not Starter Is Nothing Then Starter.sParameterAllgemein = sP
        End Set
    End Property

    Public Property TimeOutWertInSekunden As Double
        Get
            ' With no starter this reads as 0.0 and writes are dropped.
            If Not Starter Is Nothing Then TimeOutWertInSekunden = Starter.TimeOutWertInSekunden
        End Get
        Set(ByVal sP As Double)
            If Not Starter Is Nothing Then Starter.TimeOutWertInSekunden = sP
        End Set
    End Property


    Sub New()
        Starter = New clsStartRaTextverarbeitung()
    End Sub

    Public Function StarteEineTextverarbeitung(ByVal eTextverarbeitung As Textverarbeitung, ByVal eStartoption As WindowStyle) As Boolean
        Dim bReturn As Boolean = False
        Try

            ' Int16 matches the Short underlying type of AppWinStyle, which Enum.IsDefined
            ' requires. A value such as 5, the reserved slot, fails the check.
            Dim iWinStyle As Int16 = eStartoption
            If [Enum].IsDefined(GetType(AppWinStyle), iWinStyle) Then
                Dim eWindowStyle As clsStartRaTextverarbeitung.WindowStyle = iWinStyle
                ' The numeric value is carried over unchanged, for example raTV_Winword = 1
                ' becomes inner value 1.
                Dim oTextverarbeitung As clsStartRaTextverarbeitung.raTextverarbeitung = eTextverarbeitung
                If Not Starter Is Nothing Then
                    bReturn = Starter.StarteEineTextverarbeitung(oTextverarbeitung, eWindowStyle)
                End If
            Else
                ' Raised inside the Try, so the Catch below rewraps it like any other error.
                Throw New Exception("falscher Wert für WindowStyle")
            End If

        Catch ex As Exception
            bReturn = False
            ' Every failure reaches the caller as this wrapper with the original as
            ' InnerException. A plain False result comes only from a Nothing starter or from the
            ' inner call itself.
            Throw New Exception("Fehler beim Aufruf StarteEineTextverarbeitung", ex)
        End Try
        Return bReturn

    End Function

    Private Sub Starter_TextverarbeitungBereitOderTimeOut(ByVal sender As Object, ByVal bTimeOut As Boolean) Handles Starter.TextverarbeitungBereitOderTimeOut
        ' The inner starter's sender and timeout flag are forwarded unchanged.
        RaiseEvent TextverarbeitungBereitOderTimeOut(sender, bTimeOut)
    End Sub

    Public Delegate Sub EventTextverarbeitungBereit(ByVal sender As Object, ByVal bTimeOut As Boolean)

    Public Enum Textverarbeitung
        raTV_bevorzugt = 0
        raTV_Winword = 1
        raTV_Kanzleitextverarbeitung = 2
        raTV_keine = 4
    End Enum

    Public Enum WindowStyle
        Hide = 0
        NormalFocus = 1
        MinimizedFocus = 2
        MaximizedFocus = 3
        NormalNoFocus = 4
        ' Reserviert ; ModernMouse
        MinimizedNoFocus = 6
    End Enum


    Public Enum wdResultwert
        ''' <summary>
        ''' wdReturn yields this value when no starter exists.
        ''' </summary>
        wdResult_uninitialisiert = -10
        wdResult_Ok_Libre_WarteAufDokumenteGeladen = 3
        wdResult_Ok_Libre = 2
        wdResult_Ok_KTV = 1
        wdResult_Ok_Word = 0  ' von Word bereitgestellt
        wdResult_WarteAufLibre = 12
        wdResult_WarteAufWord = 11
        wdResult_TVStartFailed = -1
        wdResult_KeineKommunikationMitTV = -2
        wdResult_Laufzeitfehler = -3
        wdResult_CreateObjectFailed = -4
        wdResult_SchnittstelleNichtEingerichtet = -5
    End Enum

End Class
