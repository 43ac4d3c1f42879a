' Holds one stored relation: the related address number and the relation kind are written as XML
' attributes, while name, salutation and the deletion flag are excluded from XML and set at run
' time.
Imports System.Xml.Serialization

Public Class clsBezugAdrItem
    Private _AnredeBezugAdr As String
    Private _NameBezugAdr As String
    Private _BArt As clsAdressbezug.eBezugsart
    Private _BAdrNr As Integer
    Private _bLoeschen As Boolean

    ''' <summary>
    ''' Strings start empty, so unfilled display values are never Nothing.
    ''' </summary>
    Sub New()
        _AnredeBezugAdr = String.Empty
        _NameBezugAdr = String.Empty
    End Sub

    ''' <summary>
    ''' Not persisted; both Fill methods set it after loading.
    ''' </summary>
    <XmlIgnore()> _
    Public Property AnredeBezugAdr() As String
        Get
            Return _AnredeBezugAdr
        End Get
        Set(ByVal value As String)
            _AnredeBezugAdr = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property NameBezugAdr() As String
        Get
            Return _NameBezugAdr
        End Get
        Set(ByVal value As String)
            _NameBezugAdr = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property BArt() As clsAdressbezug.eBezugsart
        Get
            Return _BArt
        End Get
        Set(ByVal value As clsAdressbezug.eBezugsart)
            _BArt = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property BAdrNr() As Integer
        Get
            Return _BAdrNr
        End Get
        Set(ByVal value As Integer)
            _BAdrNr = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property bLoeschen() As Boolean
        Get
            Return _bLoeschen
        End Get
        Set(ByVal value As Boolean)
            _bLoeschen = value
        End Set
    End Property

End Class
