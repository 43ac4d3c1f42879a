' Pairs a case number with a DMS record id for XmlSerializer. The Aktennummer object itself is
' kept out of the XML, and its text form is written and read through AkteString instead.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Data
    <Serializable>
    Public Class DMSCryptFileInfo
        ''' <summary>
        ''' Starts with an empty case number, so AkteString and ToString have something to format
        ''' before any value is assigned.
        ''' </summary>
        Private _Akte As New Aktennummer

        <XmlIgnore()> Public Property Akte() As Aktennummer
            Get
                Return _Akte
            End Get
            Set(ByVal value As Aktennummer)
                _Akte = value
            End Set
        End Property

        ''' <summary>
        ''' On write, Akte.ToString gives the element text; on read, the setter parses that text
        ''' with the string constructor and replaces Akte, so the text form has to round-trip
        ''' through Aktennummer.
        ''' </summary>
        <XmlElement("Aktennummer"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property AkteString() As String
            Get
                Return Akte.ToString
            End Get
            Set(ByVal value As String)
                Akte = New Aktennummer(value)
            End Set
        End Property

        Private _DMSDocumentRecordID As Integer

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property DMSDocumentRecordID() As Integer
            Get
                Return _DMSDocumentRecordID
            End Get
            Set(value As Integer)
                _DMSDocumentRecordID = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("Akte={0}, RecordId={1}", Akte, DMSDocumentRecordID)
        End Function
    End Class
End Namespace
