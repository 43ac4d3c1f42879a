' Declares the path-based members that files and directories share: existence checks, UTC
' creation, access and write times, attributes, and deletion. IFileSystemInfo groups those times
' and attributes with name, full name and length, so GetFileSystemInfo and SetFileSystemInfo can
' read or apply them as one object.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.IO


Namespace Data.FileSystem

  Public Interface IFileSystemInfo

    Property CreationTimeUtc() As Date
    Property LastAccessTimeUtc() As Date
    Property LastWriteTimeUtc() As Date
    ReadOnly Property Name() As String
    ReadOnly Property FullName() As String
    ReadOnly Property Length() As Int64
    Property Attributes As FileAttributes
  End Interface

  Public Interface IFileSystem
    Function Exists(path As String) As Boolean
    ''' <summary>
    ''' This overload takes a search pattern as well as the path; how the pattern is matched is left
    ''' to the implementing class.
    ''' </summary>
    Function Exists(path As String, searchPattern As String) As Boolean

    Function GetCreationTimeUtc(ByVal path As String) As Date
    Sub SetCreationTimeUtc(ByVal path As String, ByVal creationTime As Date)
    Function GetLastAccessTimeUtc(path As String) As Date
    Sub SetLastAccessTimeUtc(ByVal path As String, ByVal lastAccessTimeUtc As Date)
    Function GetLastWriteTimeUtc(ByVal path As String) As Date
    ''' <summary>
    ''' DateTime here is the same type as Date in the other members, so callers pass the same
    ''' values.
    ''' </summary>
    Sub SetLastWriteTimeUtc(ByVal path As String, ByVal lastWriteTime As DateTime)

    Function GetAttributes(path As String) As FileAttributes
    Sub SetAttributes(path As String, fileAttributes As FileAttributes)

    Function GetFileSystemInfo(path As String) As IFileSystemInfo
    Sub SetFileSystemInfo(path As String, infos As IFileSystemInfo)

    Sub Delete(path As String)

  End Interface

End Namespace
