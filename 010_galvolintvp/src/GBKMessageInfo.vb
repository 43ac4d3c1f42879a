''' <summary>
''' Daten die mit der Funktion DisplayGbkWindow der Schnittstelle stakcontrol gesendet werden können.
''' </summary>
Public Class GBKMessageInfo

    ''' <summary>
    ''' Every string field starts as String.Empty, so unset values read as an empty string, not
    ''' Nothing. The setters do not check their input, however, so Nothing can still be assigned.
    ''' </summary>
    Private m_verschluesselt As String = String.Empty
    ''' <summary>
    ''' Titel des Vorgangs eGBK = ZRM_ Nachricht eBGH = Angefordert von:
    ''' </summary>
    Private m_titel As String = String.Empty
    Private m_gerichtsaktenzeichen As String = String.Empty
    Private m_selvolioAktenNummer As String = String.Empty
    Private m_gerichtname As String = String.Empty
    Private m_betreff As String = String.Empty

    ''' <summary>
    ''' Backs only the obsolete gkz property and is stored separately from _GbkId, so setting one
    ''' never updates the other.
    ''' </summary>
    Private m_gkz As String = String.Empty
    ''' <summary>
    ''' Parameter für GBK Identifikation
    ''' </summary>
    Private _GbkId As Integer
    ''' <summary>
    ''' Nachricht an den Sachbearbeiter
    ''' </summary>
    Private m_message As String = String.Empty
    Private m_absender As String = String.Empty
    Private m_mailadress As String = String.Empty

    ''' <summary>
    ''' Like every property in this class, this one passes straight through to its backing field
    ''' with no validation or trimming.
    ''' </summary>
    Property verschluesselt() As String
        Get
            Return m_verschluesselt
        End Get
        Set(ByVal value As String)
            m_verschluesselt = value
        End Set
    End Property
    Property titel() As String
        Get
            Return m_titel
        End Get
        Set(ByVal value As String)
            m_titel = value
        End Set
    End Property
    Property gerichtsaktenzeichen() As String
        Get
            Return m_gerichtsaktenzeichen
        End Get
        Set(ByVal value As String)
            m_gerichtsaktenzeichen = value
        End Set
    End Property
    Property selvolioAktenNummer() As String
        Get
            Return m_selvolioAktenNummer
        End Get
        Set(ByVal value As String)
            m_selvolioAktenNummer = value
        End Set
    End Property
    Property gerichtname() As String
        Get
            Return m_gerichtname
        End Get
        Set(ByVal value As String)
            m_gerichtname = value
        End Set
    End Property
    Property betreff() As String
        Get
            Return m_betreff
        End Get
        Set(ByVal value As String)
            m_betreff = value
        End Set
    End Property
    ''' <summary>
    ''' The Obsolete attribute only makes the compiler warn callers; reading and writing gkz still
    ''' work unchanged.
    ''' </summary>
    <Obsolete("Verwende GbkId statt dessen.")> _
    Property gkz() As String
        Get
            Return m_gkz
        End Get
        Set(ByVal value As String)
            m_gkz = value
        End Set
    End Property


    ''' <summary>
    ''' Parameter für GBK Identifikation
    ''' </summary>
    Property GbkId() As Integer
        Get
            ' Returns 0 until it is assigned, because the Integer field has no initializer.
            Return _GbkId
        End Get
        Set(ByVal value As Integer)
            _GbkId = value
        End Set
    End Property

    Property message() As String
        Get
            Return m_message
        End Get
        Set(ByVal value As String)
            m_message = value
        End Set
    End Property
    Property absender() As String
        Get
            Return m_absender
        End Get
        Set(ByVal value As String)
            m_absender = value
        End Set
    End Property
    ''' <summary>
    ''' The address is stored as given, and its format is not checked.
    ''' </summary>
    Property mailadress() As String
        Get
            Return m_mailadress
        End Get
        Set(ByVal value As String)
            m_mailadress = value
        End Set
    End Property

End Class
