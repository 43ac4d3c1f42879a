''' <summary>
''' Event payload with a file number, a medium id and text, a command name and a process id. The
''' constructors chain through MyClass.New, each adding one value to the previous overload. As a
''' result, every overload first runs the parameterless one, which resets all fields to String.Empty
''' or 0.
''' </summary>
Public Class TVP_StartupEventArgs
    Inherits System.EventArgs

#Region "Eigenschaften der Klasse..."

    Private _strAktNr As String
    Public Property AktNr() As String
        Get
            Return _strAktNr
        End Get
        Set(ByVal value As String)
            _strAktNr = value
        End Set
    End Property

    Private _lMediumID As Long
    Public Property MediumID() As Long
        Get
            Return _lMediumID
        End Get
        Set(ByVal value As Long)
            _lMediumID = value
        End Set
    End Property

    Private _strMediumText As String
    Public Property MediumText() As String
        Get
            Return _strMediumText
        End Get
        Set(ByVal value As String)
            _strMediumText = value
        End Set
    End Property

    Private _cmdName As String
    Public Property Cmd() As String
        Get
            Return _cmdName
        End Get
        Set(ByVal value As String)
            _cmdName = value
        End Set
    End Property

    Private _pid As Integer
    Public Property ProzessID() As Integer
        Get
            Return _pid
        End Get
        Set(ByVal value As Integer)
            _pid = value
        End Set
    End Property

#End Region

#Region "Die öffentlichen Methoden der Klasse..."

    ''' <summary>
    ''' Strings start as String.Empty, not Nothing, so readers can concatenate or compare them
    ''' without a Nothing check.
    ''' </summary>
    Public Sub New()
        AktNr = String.Empty
        MediumID = 0
        MediumText = String.Empty
        ProzessID = 0

        Cmd = String.Empty
    End Sub

    Public Sub New(ByVal akt_nr As String)
        ' MyClass.New calls this class's own constructor even in a derived type, so the defaults
        ' are set before AktNr is overwritten.
        MyClass.New()
        AktNr = akt_nr
    End Sub

    Public Sub New(ByVal akt_nr As String, ByVal medium_text As String)
        MyClass.New(akt_nr)
        MediumText = medium_text

    End Sub

    ''' <summary>
    ''' Only this overload sets Cmd, and the shorter ones leave it empty. No overload sets MediumID,
    ''' so it stays 0 until assigned.
    ''' </summary>
    Public Sub New(ByVal akt_nr As String, ByVal medium_text As String, ByVal proz_id As Integer)
        MyClass.New(akt_nr, medium_text)
        ProzessID = proz_id
        Cmd = "StartTVOffice online"
    End Sub

#End Region

End Class
