''' <summary>
''' Holds search results. colNamSuche is only a typed list of clsGefundeneAkte and adds no members
''' of its own. Each clsGefundeneAkte is a plain record whose properties store and return values
''' with no checks and no derived data. The numeric properties default to 0, the text properties
''' default to Nothing, and bAbgelegt defaults to False.
''' </summary>
Public Class colNamSuche
    Inherits List(Of clsGefundeneAkte)
End Class
Public Class clsGefundeneAkte


    Private m_bAbgelegt As Boolean
    ''' <summary>
    ''' Auto-properties and the properties with explicit backing fields behave the same for callers.
    ''' </summary>
    Public Property lAblagenummer() As Integer
    Public Property llaufendenummer() As Integer
    Public Property iAktenjahrgang() As Integer
    ''' <summary>
    ''' Declared as a Byte, so only values from 0 to 255 fit. Converting a larger Integer into it
    ''' throws an OverflowException.
    ''' </summary>
    Public Property yUnterakte() As Byte
    Property bAbgelegt() As Boolean
        Get
            bAbgelegt = m_bAbgelegt
        End Get
        Set(ByVal Value As Boolean)
            m_bAbgelegt = Value
        End Set
    End Property

    Private m_lReferat As Integer
    Property lReferat() As Integer
        Get
            lReferat = m_lReferat
        End Get
        Set(ByVal Value As Integer)
            m_lReferat = Value
        End Set
    End Property


    Private m_sAktenArt As String
    Property sAktenArt() As String
        Get
            sAktenArt = m_sAktenArt
        End Get
        Set(ByVal Value As String)
            m_sAktenArt = Value
        End Set
    End Property
    Private m_sAktenkurzbezeichnung As String
    Property sAktenkurzbezeichnung() As String
        Get
            sAktenkurzbezeichnung = m_sAktenkurzbezeichnung
        End Get
        Set(ByVal Value As String)
            m_sAktenkurzbezeichnung = Value
        End Set
    End Property
    Private m_sAktenlangbezeichnung As String
    Property sAktenlangbezeichnung() As String
        Get
            sAktenlangbezeichnung = m_sAktenlangbezeichnung
        End Get
        Set(ByVal Value As String)
            m_sAktenlangbezeichnung = Value
        End Set
    End Property

    Private m_sAktenNr As String
    Property sAktenNr() As String
        Get
            sAktenNr = m_sAktenNr
        End Get
        Set(ByVal Value As String)
            m_sAktenNr = Value
        End Set
    End Property
    Private m_sAktensachbearbeiter As String
    Property sAktensachbearbeiter() As String
        Get
            sAktensachbearbeiter = m_sAktensachbearbeiter
        End Get
        Set(ByVal Value As String)
            m_sAktensachbearbeiter = Value
        End Set
    End Property
    Private m_sZeile As String
    ''' <summary>
    ''' Free display text for the hit, stored as given.
    ''' </summary>
    Property sZeile() As String
        Get
            sZeile = m_sZeile
        End Get
        Set(ByVal Value As String)
            m_sZeile = Value
        End Set
    End Property

End Class
