' Exposes the info texts held by a colinfotexte collection as a number-to-text map. CreateReader
' builds the collection lazily on first use and points it at the alternative data pool when a
' non-blank pool path was given. The same instance then serves both Read and
' ReadDataLastChangedDate.
Option Strict On

Imports System.Collections.Generic
Imports System.Linq

Friend Class InfoTextProviderFileSystem
    Implements IInfoTextProvider

    Private _poolPath As String
    ''' <summary>
    ''' Lazy defers creating the collection until Read or ReadDataLastChangedDate first needs it,
    ''' and the constructor sets the pool path before then, so CreateReader sees it.
    ''' </summary>
    Private _dataReader As System.Lazy(Of colinfotexte)

    Private ReadOnly Property dataReader As colinfotexte
        Get
            Return _dataReader.Value
        End Get
    End Property

    Public Sub New(poolPath As String)
        _dataReader = New System.Lazy(Of colinfotexte)(AddressOf CreateReader)
        _poolPath = poolPath
    End Sub

    Public Function Read() As Dictionary(Of Integer, String) Implements IInfoTextProvider.Read
        ' Entries are deduplicated by lInfoTextNr, keeping the first, so ToDictionary never meets
        ' a repeated key; the number is converted with CInt to serve as the dictionary key.
        Dim data = dataReader.Distinct(New clsinfotextComparer()).ToDictionary(Function(it) CInt(it.lInfoTextNr), Function(it) it.sInfoText)
        Return data
    End Function

    Public Function ReadDataLastChangedDate() As DateTimeOffset Implements IInfoTextProvider.ReadDataLastChangedDate
        Return dataReader.ReadLastChangedDate()
    End Function

    Private Function CreateReader() As colinfotexte
        Dim _dataReader = New colinfotexte()

        ' A blank or Nothing path leaves the collection on its default pool.
        If Not String.IsNullOrWhiteSpace(_poolPath) Then
            _dataReader.AktenDLL_AlternativerDatenPool = _poolPath
        End If

        Return _dataReader
    End Function

    Public Class clsinfotextComparer
        Implements IEqualityComparer(Of clsinfotext)

        Public Function Equals(x As clsinfotext, y As clsinfotext) As Boolean Implements IEqualityComparer(Of clsinfotext).Equals
            If x Is Nothing Then
                Return y Is Nothing
            End If
            If y Is Nothing Then
                Return x Is Nothing
            End If

            Return x.lInfoTextNr = y.lInfoTextNr
        End Function

        Public Function GetHashCode(obj As clsinfotext) As Integer Implements IEqualityComparer(Of clsinfotext).GetHashCode
            If obj Is Nothing Then
                Return -1
            End If
            ' Equal numbers give equal hashes, matching Equals; a Nothing item uses -1.
            Return CInt(obj.lInfoTextNr)
        End Function
    End Class
End Class
