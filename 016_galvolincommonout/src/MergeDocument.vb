' Describes one source file for a merge, carrying its path, a comment, a bookmark color and
' whether the file's existing bookmarks are kept. MergeDocuments is a list of these entries;
' concrete subclasses supply the default extension, preview type and the Merge step that writes
' them to one output file. An entry flagged for deletion removes its file when disposed through
' IDisposable and then clears its path and flag, so a later disposal does nothing.
Imports System.Drawing
Imports galvolin.common.out.Printing

Public Class MergeDocument
    Implements IMergeDocument


    Private m_FileName As String
    Public Property IsChild As Boolean = False Implements IMergeDocument.IsChild


    ''' <summary>
    ''' Constructors without the bookmark argument keep existing bookmarks; BookmarkColor stays
    ''' Empty unless the four-argument form sets it.
    ''' </summary>
    Public Sub New(sFileName As String)
        m_FileName = sFileName
        IncludeExistingBookmarks = True
    End Sub
    Public Sub New(sFileName As String, comment As String)
        m_FileName = sFileName
        Me.Comment = comment
        IncludeExistingBookmarks = True
    End Sub
    Public Sub New(sFileName As String, comment As String, includeExistingBookmarks As Boolean)
        m_FileName = sFileName
        Me.Comment = comment
        Me.IncludeExistingBookmarks = includeExistingBookmarks
    End Sub

    Public Sub New(sFileName As String, comment As String, includeExistingBookmarks As Boolean, bmColor As Color)
        m_FileName = sFileName
        Me.Comment = comment
        Me.IncludeExistingBookmarks = includeExistingBookmarks
        Me.BookmarkColor = bmColor
    End Sub

    Public Property IncludeExistingBookmarks As Boolean Implements IMergeDocument.IncludeExistingBookmarks
    ''' <summary>
    ''' Private, so reachable only through an IDisposable reference; a nonzero RAFileExist result is
    ''' taken to mean the file exists.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        If Me.DeleteFileOnRelease Then
            If Not String.IsNullOrEmpty(Me.FileName) AndAlso galvolin.common.ramain.RARuntime.Instance.RAFileExist(Me.FileName) <> 0 Then
                mMain.clsDebug.Monitor("MergeDocument", "Deleting TmpFile: " + Me.FileName)
                General.FileSystem.KillFile(Me.FileName, False)
                mMain.clsDebug.Monitor("MergeDocument", "Delete complete: " + Me.FileName)
            End If
            Me.m_FileName = String.Empty
            Me.DeleteFileOnRelease = False
        End If
    End Sub
    ''' <summary>
    ''' Friend, so only code in this assembly can mark a file for deletion on Dispose.
    ''' </summary>
    Friend Property DeleteFileOnRelease As Boolean = False Implements IMergeDocument.DeleteFileOnRelease
    Public ReadOnly Property FileName As String Implements IMergeDocument.FileName
        Get
            Return Me.m_FileName
        End Get
    End Property

    Public Property BookmarkColor As Color = System.Drawing.Color.Empty Implements IMergeDocument.BookmarkColor

    Public Property Comment As String Implements IMergeDocument.Comment
End Class

Public MustInherit Class MergeDocuments
    Inherits List(Of MergeDocument)
    Public Sub New()

    End Sub
    Public Property ViewerOption_BookmarkVisible As Boolean = False
    Public Overridable Property DocumentInfo As IDocumentInfo
    Public MustOverride ReadOnly Property defaultExt As String
    Public MustOverride ReadOnly Property fileType As galvolin.common.contracts.PreviewType
    Public MustOverride Function Merge(ByVal OutputFile As String) As Boolean
End Class
