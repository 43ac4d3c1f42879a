' Selvolio.Data.Lxb (no part holds it): the parts of an LXB case container (GoZips) as the DMS sees them.
Namespace DMS.GoZips.Interfaces

    ''' <summary>A document described inside a container: its file and the documents attached to it.</summary>
    Public Interface ILXBDocument
        ReadOnly Property TheGoDocument As IGoDocument
        Property DocumentFilename As String
        Property Children As IEnumerable(Of ILXBDocument)
    End Interface

    ''' <summary>The application's view of a contained document.</summary>
    Public Interface IGoDocument
        Property PDFFile As String
        ''' <summary>Sets filename to a PDF of the document; 0 on success.</summary>
        Function ToPDF(ByRef filename As String) As Integer
        ReadOnly Property LXBDocument As ILXBDocument
    End Interface

    ''' <summary>One container file (a folder of the case file).</summary>
    Public Interface IGoFolder
        Inherits IDisposable
        ReadOnly Property FileName As String
        Function GetFolders() As IEnumerable(Of IGoFolder)
        Function GetDocuments() As IEnumerable(Of IGoDocument)
        Sub DisposeWithChildren()
    End Interface

    ''' <summary>The trace a container's reader writes to.</summary>
    Public Interface ILXBFuncTracer
        Sub funcIn()
        Sub funcIn(strFormat As String, ParamArray params() As Object)
        Sub funcOut()
        Sub funcOut(strFormat As String, ParamArray params() As Object)
        Sub logErr(strFormat As String, ParamArray params() As Object)
        Sub logErr(ex As Exception)
        Sub logInfo(sInfo As String)
        Sub logInfo(strFormat As String, ParamArray params() As Object)
    End Interface
End Namespace
