' Data holder for one full-text queue item, exchanged as XML whose root element is fulltextq_item.
' Every member is a plain get/set over its own field with no checks, so any mix of values,
' including Nothing, can be stored and serialized.
Imports System.Xml.Serialization
Namespace Data.Fulltext
    ''' <summary>
    ''' Serializable allows field-based binary serialization. XmlSerializer writes the XmlRoot name
    ''' as the document element and uses the lower-case property names unchanged as child element
    ''' names.
    ''' </summary>
    <Serializable()> _
    <XmlRoot("fulltextq_item")> _
    Public Class FulltextRequest
        Private _file As String
        Private _altfile As String

        Private _pool As String
        Private _recordid As Integer
        Private _reason As String
        Private _fulltextcontents As String

        Private _FilesToDelete As String()

        Public Property file As String
            Get
                Return Me._file
            End Get
            Set(ByVal value As String)
                Me._file = value
            End Set
        End Property

        Public Property altfile As String
            Get
                Return Me._altfile
            End Get
            Set(ByVal value As String)
                Me._altfile = value
            End Set
        End Property

        Public Property pool As String
            Get
                Return Me._pool
            End Get
            Set(ByVal value As String)
                Me._pool = value
            End Set
        End Property

        ''' <summary>
        ''' An unset record id serializes as 0, since Integer has no Nothing state.
        ''' </summary>
        Public Property recordid As Integer
            Get
                Return Me._recordid
            End Get
            Set(ByVal value As Integer)
                Me._recordid = value
            End Set
        End Property

        Public Property reason As String
            Get
                Return Me._reason
            End Get
            Set(ByVal value As String)
                Me._reason = value
            End Set
        End Property

        Public Property fulltextcontents As String
            Get
                Return Me._fulltextcontents
            End Get
            Set(ByVal value As String)
                Me._fulltextcontents = value
            End Set
        End Property

        ''' <summary>
        ''' The array is passed by reference in both directions, so element changes made through one
        ''' holder are seen by the other.
        ''' </summary>
        Public Property FilesToDelete As String()
            Get
                Return _FilesToDelete
            End Get
            Set(value As String())
                _FilesToDelete = value
            End Set
        End Property
    End Class
End Namespace
