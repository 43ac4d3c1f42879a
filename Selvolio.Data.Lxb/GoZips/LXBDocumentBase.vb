' Selvolio.Data.Lxb (no part holds it): a document description of an LXB container, stored as XML beside the document.
Imports System.IO
Imports System.Xml.Serialization
Imports Selvolio.Data.Lxb.DMS.GoZips.Interfaces

Namespace DMS.GoZips

    <Serializable>
    Public MustInherit Class LXBDocumentBase
        Implements ILXBDocument

        <XmlIgnore>
        Public MustOverride ReadOnly Property TheGoDocument As IGoDocument Implements ILXBDocument.TheGoDocument

        <XmlIgnore>
        Public MustOverride Property Children As IEnumerable(Of ILXBDocument) Implements ILXBDocument.Children

        ''' <summary>The document's file: its name in the container, its full path once unpacked.</summary>
        <XmlAttribute("file")>
        Public Property DocumentFilename As String Implements ILXBDocument.DocumentFilename

        ''' <summary>Reads a description written for the given type (a subclass of this one).</summary>
        Public Shared Function deserializeInstance(filename As String, type As Type) As Object
            Using reader = File.OpenRead(filename)
                Return New XmlSerializer(type).Deserialize(reader)
            End Using
        End Function

        Public Sub serialize(filename As String)
            Using writer = File.Create(filename)
                Dim serializer As New XmlSerializer(Me.GetType())
                serializer.Serialize(writer, Me)
            End Using
        End Sub
    End Class

    ''' <summary>The plain view of a contained document: the document itself if it is a PDF, else its PDF copy.</summary>
    Public Class GoDocumentBase
        Implements IGoDocument

        Private ReadOnly _lxbDoc As ILXBDocument

        Public Sub New(lxbDoc As ILXBDocument)
            _lxbDoc = lxbDoc
        End Sub

        Public Property PDFFile As String = String.Empty Implements IGoDocument.PDFFile

        Public ReadOnly Property LXBDocument As ILXBDocument Implements IGoDocument.LXBDocument
            Get
                Return _lxbDoc
            End Get
        End Property

        Public Function ToPDF(ByRef filename As String) As Integer Implements IGoDocument.ToPDF
            If Not String.IsNullOrEmpty(PDFFile) AndAlso File.Exists(PDFFile) Then
                filename = PDFFile
                Return 0
            End If
            Dim doc = _lxbDoc?.DocumentFilename
            If Not String.IsNullOrEmpty(doc) AndAlso String.Equals(Path.GetExtension(doc), ".pdf", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(doc) Then
                filename = doc
                Return 0
            End If
            Return -1
        End Function
    End Class
End Namespace
