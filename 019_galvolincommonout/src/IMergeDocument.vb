' Describes one disposable merge input: its file, comment, child flag, bookmark handling and
' color, and deletion on release.
Imports System.Drawing

Friend Interface IMergeDocument
  Inherits IDisposable

  Property Comment As String
  ReadOnly Property FileName As String
  Property IncludeExistingBookmarks As Boolean
  Property IsChild As Boolean

  Property BookmarkColor As Color

  Property DeleteFileOnRelease As Boolean


End Interface
