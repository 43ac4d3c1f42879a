' elitxml.x08.DocMgrModel extends DokMgrModel with an ElitXMLContent of type x08 Document and
' several untyped Object properties. ElitDataDocument carries XmlIgnore so XmlSerializer skips it,
' while the other Object properties stay visible to the serializer.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace elitxml.x08
Public Class DocMgrModel
    Inherits galvolin.tvp.dokmgr.model.DokMgrModel
    Implements IComponent
#Region "beschreibende Eigenschaften, Methoden zur Außendarstellung"
    Event Disposed As EventHandler Implements IComponent.Disposed

    Private _disposed As Boolean = False
#End Region

#Region "Eigenschaften und Variablen"
    ''' <summary>
    ''' ElitXMLContent here is typed as the x08 Document, not as the x06 ElitXMLContent class of the
    ''' same name.
    ''' </summary>
    Private _elitContent As Document
    Public Property ElitXMLContent() As Document
        Get
            Return Me._elitContent
        End Get
        Set(ByVal Value As Document)
            Me._elitContent = Value
        End Set
    End Property

    Private _elitDataDocument As Object
    <XmlIgnore()>
    Public Property ElitDataDocument() As Object
        Get
            Return Me._elitDataDocument
        End Get
        Set(ByVal Value As Object)
            Me._elitDataDocument = Value
        End Set
    End Property


    ''' <summary>
    ''' These auto-properties accept any object and start as Nothing.
    ''' </summary>
    Public Property id As Object
    Public Property ResolutionTime As Object
    Public Property ControlAddresses As Object
    Public Property StampOptions As Object
    Public Property DocumentsWis As Object
    Public Property DocumentsPreExam As Object
    Public Property DocumentsPostExam As Object
    Public Property Attachments As Object


#End Region

#Region "öffentliche Routinen"
#End Region

End Class
End Namespace
