' Holds one participant's name variants, address number, kind and keys. The collection is keyed by
' sName, ignores repeated names and marks each added entry with its position.
Imports galvolin.stm

Namespace ui
Friend Class clsAktenBet
    'Definition der verschiedenen Auswertungen des Beteiligtennamens
    Public sName As String
    Public lAdressnummer As Integer
    Public BeteiligtenArt As RABeteiligtenArt
    Public sVor_Nachname As String
    Public sNach_Vorname As String
    Public sVorname As String
    Public sNachname As String
    Public sOrt As String
    Public Index As Integer
    Public sBetDKSKey As String
    Public sKennzeichenDK As String
End Class


Class colAktenBet
    Inherits Dictionary(Of String, galvolin.bu.dms.ui.clsAktenBet)

    Public Overloads Sub Add(item As clsAktenBet)
        ' A Nothing sName makes ContainsKey throw ArgumentNullException.
        If Not (ContainsKey(item.sName)) Then
            MyBase.Add(item.sName, item)
            ' Count is read after the add, so the first name gets 0 and the third gets 2.
            item.Index = Count - 1
        End If
    End Sub


    Private Overloads Sub Remove(item As clsAktenBet)

    End Sub

    Private Overloads Sub RemoveAt(Index As Integer)

    End Sub
End Class
End Namespace
