''' <summary>
''' Holds one address number and the list of related address entries that belong to it. The
''' file-number property is visible only inside the assembly and is left out of XML serialization.
''' </summary>
Public Class clsAdrbezugItem
    Private _sDateinummer As String
    Private _Adrnr As Integer

    <System.Xml.Serialization.XmlIgnore>
    Friend Property sDateinummer() As String
        Get
            Return _sDateinummer
        End Get
        Set(ByVal value As String)
            _sDateinummer = value
        End Set
    End Property

    Public Property Adrnr() As Integer
        Get
            Return _Adrnr
        End Get
        Set(ByVal value As Integer)
            _Adrnr = value
        End Set
    End Property

    Dim m_lstBezugsadresse As List(Of clsBezugAdrItem)
    Public Property lstBezugAdr() As List(Of clsBezugAdrItem)
        Get
            ' The list is created empty on first read, so callers can add entries straight away
            ' and never get Nothing back.
            If m_lstBezugsadresse Is Nothing Then m_lstBezugsadresse = New List(Of clsBezugAdrItem)
            Return m_lstBezugsadresse
        End Get
        Set(ByVal value As List(Of clsBezugAdrItem))
            m_lstBezugsadresse = value
        End Set
    End Property
End Class
