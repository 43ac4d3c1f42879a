' Merges several info-text sources into one. Read concatenates every provider's number-to-text map
' and keeps only the first entry seen for each number, so earlier providers in the sequence win
' over later ones. ReadDataLastChangedDate reports the latest change date among all providers. The
' providers sequence is enumerated afresh on each call.
Option Strict On

Imports System.Collections.Generic
Imports System.Linq

Friend Class InfoTextProviderCombined
    Implements IInfoTextProvider

    Private _providers As IEnumerable(Of IInfoTextProvider)

    Public Sub New(providers As IEnumerable(Of IInfoTextProvider))
        _providers = providers
    End Sub

    Public Function Read() As Dictionary(Of Integer, String) Implements IInfoTextProvider.Read
        ' Distinct with KeyComparer compares pairs by key only, so a repeated number collapses to
        ' its first pair before ToDictionary, which would otherwise throw on the duplicate key.
        Return _providers.SelectMany(Function(p) p.Read()).Distinct(New KeyComparer(Of Integer, String)).ToDictionary()
    End Function

    Public Function ReadDataLastChangedDate() As DateTimeOffset Implements IInfoTextProvider.ReadDataLastChangedDate
        ' Max throws when the providers sequence is empty.
        Return _providers.Max(Function(p) p.ReadDataLastChangedDate())
    End Function

    Public Class KeyComparer(Of TKey, TValue)
        Implements IEqualityComparer(Of KeyValuePair(Of TKey, TValue))

        Public Function Equals(x As KeyValuePair(Of TKey, TValue), y As KeyValuePair(Of TKey, TValue)) As Boolean Implements IEqualityComparer(Of KeyValuePair(Of TKey, TValue)).Equals
            Return Object.Equals(x.Key, y.Key)
        End Function

        ''' <summary>
        ''' All Nothing keys share the hash -1, consistent with Equals treating two Nothing keys as
        ''' equal.
        ''' </summary>
        Public Function GetHashCode(obj As KeyValuePair(Of TKey, TValue)) As Integer Implements IEqualityComparer(Of KeyValuePair(Of TKey, TValue)).GetHashCode
            If obj.Key Is Nothing Then
                Return -1
            End If

            Return obj.Key.GetHashCode()
        End Function
    End Class
End Class
