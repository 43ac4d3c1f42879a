Namespace Aktenkonto
    ''' <summary>
    ''' A booking type of the case account: its key and its text.
    ''' </summary>
    Public Structure strucBuchungsArt
        Public sKey As String
        Public sText As String
    End Structure

    ''' <summary>
    ''' The catalogue of the case account's booking types, built from Buchungsarten: the key is the
    ''' type's number, the text its name. A key that is not in the catalogue gives an entry with that
    ''' key and an empty text.
    ''' </summary>
    Public Class clsBuchungsArten
        Private Shared _Instance As clsBuchungsArten
        Private ReadOnly _Arten As New Dictionary(Of String, strucBuchungsArt)

        Public Shared Function GetInstance() As clsBuchungsArten
            If _Instance Is Nothing Then _Instance = New clsBuchungsArten(eBuchungsartenView.bvAlle)
            Return _Instance
        End Function

        Public Sub New(ByVal eView As eBuchungsartenView)
            For Each eArt As Buchungsarten In [Enum].GetValues(GetType(Buchungsarten))
                If eArt <> Buchungsarten.Keine AndAlso Not _Arten.ContainsKey(CInt(eArt).ToString) Then
                    _Arten.Add(CInt(eArt).ToString, New strucBuchungsArt With {.sKey = CInt(eArt).ToString, .sText = eArt.ToString.Replace("_", " ")})
                End If
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal sKey As String) As strucBuchungsArt
            Get
                Dim art As strucBuchungsArt
                If _Arten.TryGetValue(sKey, art) Then Return art
                Return New strucBuchungsArt With {.sKey = sKey, .sText = String.Empty}
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal eArt As Buchungsarten) As strucBuchungsArt
            Get
                Return Item(CInt(eArt).ToString)
            End Get
        End Property
    End Class
End Namespace
