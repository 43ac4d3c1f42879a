' Forwards keyboard handling to the modRAKeys module. Each RA_Keys overload copies this instance's
' caller name, reset flag and stored screen and main-app objects into module-level variables, then
' calls modRAKeys.RAKeys and returns its result. Because that state is shared across the module,
' the most recent call from any instance decides what RAKeys sees, so RAScreen and RAMainApp
' should be set before the first call.
Imports System.Windows.Forms

''' <summary>What RA_Keys returns: 1 for the OK key (Alt+Enter), 2 for the cancel key (Escape, Alt+F4), else 0.</summary>
Public Enum enumRAKeysReturn As Short
    None = 0
    YES = 1
    NO = 2
End Enum

Public Class RAclsRAKeys
    ''' <summary>
    ''' Set through RAMainApp and RAScreen, and pushed into the shared mvarMainApp and mvarScreen on
    ''' every call.
    ''' </summary>
    Private mvarMainAppCls As Object

    Private mvarScreenCls As Object

    ''' <summary>
    ''' Copied to modRAKeys.p_sAufrufer on every call; the overloads with an aufrufer argument
    ''' overwrite it first.
    ''' </summary>
    Public RAsAufrufer As String = ""
    Public RAbResetKeyboard As Boolean = True

    Function RA_Keys(ByVal bSendTabs As Boolean, ByVal e As KeyEventArgs) As Short

        modRAKeys.p_sAufrufer = Me.RAsAufrufer
        modRAKeys.p_bResetKeyboard = Me.RAbResetKeyboard
        mvarScreen = mvarScreenCls
        mvarMainApp = mvarMainAppCls

        RA_Keys = modRAKeys.RAKeys(bSendTabs, e)

    End Function
    ''' <summary>
    ''' The ByRef arguments go straight to RAKeys, so any change it makes to the key code, shift
    ''' state or SendTabs reaches the caller.
    ''' </summary>
    Function RA_Keys(ByRef SendTabs As Boolean, ByRef KeyCode As Short, ByRef Shift As Short) As Short

        modRAKeys.p_sAufrufer = Me.RAsAufrufer
        modRAKeys.p_bResetKeyboard = Me.RAbResetKeyboard
        mvarScreen = mvarScreenCls
        mvarMainApp = mvarMainAppCls

        RA_Keys = modRAKeys.RAKeys(SendTabs, KeyCode, Shift)


    End Function
    Function RA_Keys(ByVal bSendTabs As Boolean, ByVal e As KeyEventArgs, ByVal aufrufer As String) As Short

        Me.RAsAufrufer = aufrufer
        modRAKeys.p_sAufrufer = Me.RAsAufrufer
        modRAKeys.p_bResetKeyboard = Me.RAbResetKeyboard
        mvarScreen = mvarScreenCls
        mvarMainApp = mvarMainAppCls

        RA_Keys = modRAKeys.RAKeys(bSendTabs, e)

    End Function
    Function RA_Keys(ByRef SendTabs As Boolean, ByRef KeyCode As Short, ByRef Shift As Short, ByVal aufrufer As String) As Short

        Me.RAsAufrufer = aufrufer
        modRAKeys.p_sAufrufer = Me.RAsAufrufer
        modRAKeys.p_bResetKeyboard = Me.RAbResetKeyboard
        mvarScreen = mvarScreenCls
        mvarMainApp = mvarMainAppCls

        RA_Keys = modRAKeys.RAKeys(SendTabs, KeyCode, Shift)

    End Function



    ''' <summary>
    ''' Reads and writes modRAKeys.mvariSperrenKeys directly, so the value is shared by all
    ''' instances.
    ''' </summary>
    Public Property RA_KeysiSpeerenKeys() As Short
        Set(ByVal Value As Short)

            modRAKeys.mvariSperrenKeys = Value

        End Set
        Get
            RA_KeysiSpeerenKeys = modRAKeys.mvariSperrenKeys
        End Get
    End Property
    ''' <summary>
    ''' Refreshes the shared screen and main-app variables before calling ZeigeallesEx, the same way
    ''' RA_Keys does.
    ''' </summary>
    Public Sub RAZeigeAlles()

        mvarScreen = Me.mvarScreenCls
        mvarMainApp = Me.mvarMainAppCls
        modRAKeys.ZeigeallesEx()

    End Sub
    ''' <summary>
    ''' Wraps mvarbDebugMessages, a variable declared outside this class, so it is shared as well.
    ''' </summary>
    Public Property RADebugMessages() As Boolean
        Set(value As Boolean)
            mvarbDebugMessages = value
        End Set
        Get
            Return mvarbDebugMessages
        End Get
    End Property

    Public Property RAMainApp() As Object
        Set(value As Object)
            mvarMainAppCls = value
        End Set
        Get
            ' Throws instead of returning Nothing, so a missing setup shows up at the first read.
            If mvarMainAppCls Is Nothing Then
                Throw New NullReferenceException("Objekt RAMainApp nicht initialisiert")
            Else
                Return mvarMainAppCls
            End If

        End Get
    End Property
    Public Property RAScreen() As Object
        Set(value As Object)
            mvarScreenCls = value
        End Set
        Get
            ' Unlike the setter, the getter reads the shared mvarScreen, which only RA_Keys or
            ' RAZeigeAlles fill from mvarScreenCls. Until one of them has run, the getter throws
            ' even if a screen was set.
            If mvarScreen Is Nothing Then
                Throw New NullReferenceException("Objekt RAScreen nicht initialisiert")
            Else
                Return mvarScreen
            End If

        End Get
    End Property

End Class
