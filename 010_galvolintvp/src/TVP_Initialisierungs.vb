''' <summary>
''' Abstract base that stores a startup context (file number, medium id and text, command, process
''' id) for derived classes. It gives them an overridable StartFunctions hook and protected
''' constants. Dispose only sets a flag, so a second call returns at once and nothing is released
''' here.
''' </summary>
Public MustInherit Class TVP_Initialisierungs
    Implements IDisposable

#Region "Private Member"
    Private _disposed As Boolean = False
    Private _myTVFunktionen As ITVFunktionen
#End Region

#Region "Privater Satus"
#End Region

#Region "Eigenschaften der Klasse"
    ''' <summary>
    ''' These five properties match those of TVP_StartupEventArgs by name and type.
    ''' </summary>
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

#Region "Eine öffentliche Methode der Klasse..."

    ''' <summary>
    ''' Overridable, with an empty base body, so a derived class supplies any startup steps.
    ''' </summary>
    Public Overridable Sub StartFunctions()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The flag makes repeated Dispose calls return without doing anything again.
        If _disposed Then Exit Sub

        _disposed = True
    End Sub

#End Region

#Region "Private Konstanten"

    Protected Const TVP_ExtID As Integer = 130
    Protected Const NEW_THREAD_STACKSIZE As Integer = 1024

    Protected Const TVP_OPEN_WITH_PAGEPOOL_DEF As Integer = 49
    Protected Const TVP_SAVE_WITH_PAGEPOOL_DEF As Integer = 50


#End Region

End Class
