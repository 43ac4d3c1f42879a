' Serializes a DMS document tree to and from XML under the root element "document". Each node
' keeps its DMS field set under "eameta" and its child nodes under "children". Children and
' ChildrenX share one backing array, so the interface view and the typed XML view always hold the
' same nodes. Assigning the field set also links it back to the node that owns it.
Option Strict On

Namespace Data.GoZips.DMS
    <Serializable(), Xml.Serialization.XmlInclude(GetType(Selvolio.Data.Lxb.DMS.GoZips.LXBDocumentBase)), Xml.Serialization.XmlRoot("document")>
    Friend Class DMSLXBDocument
        Inherits Selvolio.Data.Lxb.DMS.GoZips.LXBDocumentBase

        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property TheGoDocument As Selvolio.Data.Lxb.DMS.GoZips.Interfaces.IGoDocument
            Get
                ' Returns the same object that is serialized as "eameta"; XmlIgnore keeps it from
                ' being written a second time.
                Return DMSDocumentFields
            End Get
        End Property

        Private m_Children As DMSLXBDocument() = Nothing

        <Xml.Serialization.XmlIgnore()>
        Public Overrides Property Children As System.Collections.Generic.IEnumerable(Of Selvolio.Data.Lxb.DMS.GoZips.Interfaces.ILXBDocument)
            Get
                Return m_Children
            End Get
            Set(value As System.Collections.Generic.IEnumerable(Of Selvolio.Data.Lxb.DMS.GoZips.Interfaces.ILXBDocument))
                ' Items that are not DMSLXBDocument become Nothing entries instead of being
                ' dropped, so the child count stays the same.
                m_Children = (From item In value Select TryCast(item, DMSLXBDocument)).ToArray()
            End Set
        End Property

        ''' <summary>
        ''' Typed array view used only for XML, which writes each child as a "document" element
        ''' inside "children"; it is hidden from designers and IntelliSense.
        ''' </summary>
        <Xml.Serialization.XmlArray("children"), Xml.Serialization.XmlArrayItem("document"), ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Property ChildrenX As DMSLXBDocument()
            Get
                Return m_Children
            End Get
            Set(ByVal value As DMSLXBDocument())
                m_Children = value
            End Set
        End Property

        Private _theDMSDocFields As DMSGoDocument = Nothing

        <Xml.Serialization.XmlElement("eameta")>
        Public Property DMSDocumentFields() As DMSGoDocument
            Get
                Return _theDMSDocFields
            End Get
            Set(ByVal value As DMSGoDocument)
                _theDMSDocFields = value
                ' Links the field set back to this node, so the setter needs a non-Nothing value.
                value.setAssociatedLXBDoc(Me)
            End Set
        End Property

        Public Shared Function deserialize(ByVal filename As String) As Selvolio.Data.Lxb.DMS.GoZips.LXBDocumentBase
            Return CType(Selvolio.Data.Lxb.DMS.GoZips.LXBDocumentBase.deserializeInstance(filename, GetType(DMSLXBDocument)), Selvolio.Data.Lxb.DMS.GoZips.LXBDocumentBase)
        End Function
    End Class
End Namespace
