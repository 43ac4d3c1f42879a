' Declares file operations on path strings: copy with an overwrite flag, move, whole-file text
' reads and writes with an explicit encoding, byte reads and writes, and creating a file from a
' byte array.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.IO

Namespace Data.FileSystem

  ''' <summary>
  ''' Because it inherits IFileSystem, a file implementation must also supply the existence, UTC
  ''' timestamp, attribute, info and Delete members.
  ''' </summary>
  Public Interface IFile
    Inherits IFileSystem

    Sub Copy(sourceFileName As String, destFileName As String, overwrite As Boolean)
    Sub WriteAllText(path As String, contents As String, encoding As System.Text.Encoding)
    Function ReadAllText(path As String, encoding As System.Text.Encoding) As String
    Sub WriteAllBytes(path As String, contents As Byte())
    Sub CreateFile(path As String, contents As Byte())
    Function ReadAllBytes(path As String) As Byte()
    Sub Move(sourcePath As String, destPath As String)

  End Interface

End Namespace
