Imports galvolin.common.GenericIDValueTo

Namespace Data
''' <summary>
''' Die Value-Einheit zur Aufnahme von BetDKSKey-Daten für die Onlinespeicherung von beliebigen (auch unbekannten) Beteiligten<br/>
''' UMBENANNT: Vorher: BeteiligterDKSVonAnMappingItem
''' </summary>
Public Class DKSVonAnItem
    Inherits ColoredDataItem(Of String)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Erstellt den Value-Record
    ''' </summary>
    Public Sub New(ByVal sPrefix As String, ByVal oDKSKeyItem As DKSKeyItem)
        With oDKSKeyItem
            ' The item ID is prefix plus key ID, e.g. "Intern." and "k123" give "Intern.k123".
            ' Text and color come from the key item.
            MyBase.Initialize(sPrefix & .ID, .Text, .Color)
        End With
    End Sub

    ''' <summary>
    ''' Keys are already strings, so no conversion is needed.
    ''' </summary>
    Protected Overrides Function ConvertString(value As String) As String
        Return value
    End Function
    Friend Overrides ReadOnly Property KeyDefaultValue As String
        Get
            Return String.Empty
        End Get
    End Property

End Class
End Namespace
