' Declares a cloneable full-text index engine. It opens an index at DataPath, adds, removes and
' reads document text keyed by path, and answers searches with matching paths. IsUpToDate compares
' a file's date with its indexed record.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.ComponentModel

Namespace Data.Fulltext
  ''' <summary>
  ''' Succeeded and None are aliases with the same values as Success and NotReady, so a comparison
  ''' cannot tell an alias from its original.
  ''' </summary>
  Public Enum FullTextResult
    Success
    NotReady
    Succeeded = Success
    None = NotReady
  End Enum

  Public Interface IFullTextEngine
    Inherits ICloneable
    Property CommandTimeout As Integer

    Function Open() As Boolean
    Sub Close()
    Function AddDocument(ByVal sPath As String, ByVal sTextContent As String, ByVal lastChangeDate As DateTime) As FullTextResult
    Sub DeleteDocument(ByVal sPath As String)

    Function QueryFulltext(ByVal sPath As String) As String
    Function QueryDocuments(ByVal searchtext As String) As IEnumerable(Of String)
    ''' <summary>
    ''' The search terms come as nested sequences; by the parameter name, the outer level is
    ''' OR-combined and each inner list is AND-combined.
    ''' </summary>
    Function QueryDocuments(ByVal orListOfAndListOfSearchText As IEnumerable(Of IEnumerable(Of String))) As IEnumerable(Of String)

    Function Identifier() As String

    ''' <summary>
    ''' Überprüft die Datumsgleichheit mit Fulltaxt-Index Datensatz (nach Dokumentalter)
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <param name="lastChangeDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsUpToDate(ByVal filename As String,
                         ByVal lastChangeDate As DateTime) As Boolean

    Property DataPath As String

    ''' <summary>
    ''' The event uses CancelEventHandler, so a subscriber can set e.Cancel during a long operation.
    ''' </summary>
    Event CancelLongOperation As CancelEventHandler

    Function CheckIndex() As Boolean
    Function createBackup(sBackupDir As String) As Boolean
    Function removeFullTextDB(bInclPath As Boolean) As Boolean
  End Interface
End Namespace
