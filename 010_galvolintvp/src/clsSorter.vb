' Provides IComparer sorters for grid and list rows. AktenNrSortieren orders DataGridViewRow
' values written as "LfNr/Jahr", by year first and then by running number. ListViewItemSortieren
' orders ListViewItem subitems either as text or as numbers.
Imports System.Windows.Forms

Public Class clsSorter
    Public Class AktenNrSortieren
        Implements IComparer

        Private iCol As Integer

        Public Sub New(ByVal iColumnNr As Integer)
            iCol = iColumnNr
        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            'Akt.Nr. ist aufgebaut: LfNr/Jahr

            Dim iReturn As Integer = 0
            ' Any other object types compare as equal (0).
            If x.GetType Is GetType(DataGridViewRow) And y.GetType Is GetType(DataGridViewRow) Then

                Dim asAktenNr1() As String = Split(CType(x, DataGridViewRow).Cells(iCol).Value.ToString, "/")
                Dim asAktenNr2() As String = Split(CType(y, DataGridViewRow).Cells(iCol).Value.ToString, "/")
                ' A value without "/" compares equal to every other value, so such rows keep no
                ' defined order.
                If asAktenNr1.Length < 2 Or asAktenNr2.Length < 2 Then
                    iReturn = 0
                Else
                    'Year sort first
                    iReturn = asAktenNr1(1).CompareTo(asAktenNr2(1))
                    ' Both parts are compared as strings, not numbers, so "10/2023" sorts before
                    ' "9/2023" because "1" comes before "9".
                    If iReturn = 0 Then
                        'then Lfd.Nr. sort
                        iReturn = asAktenNr1(0).CompareTo(asAktenNr2(0))
                    End If
                End If

            End If
            Return iReturn

        End Function
    End Class

    Public Class ListViewItemSortieren
        Implements IComparer

        Private iCol As Integer = 0
        Private bNum As Boolean = False

        Public Sub New(ByVal iSubItemNr As Integer, Optional ByVal bNumeric As Boolean = False)
            iCol = iSubItemNr
            bNum = bNumeric
        End Sub

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            Dim iReturn As Integer = 0

            If x.GetType Is GetType(ListViewItem) AndAlso y.GetType Is GetType(ListViewItem) Then
                Dim l1 As ListViewItem = CType(x, ListViewItem)
                Dim l2 As ListViewItem = CType(y, ListViewItem)
                If bNum = True Then
                    ' Val reads the leading number of the text, so "12 Stk" gives 12 and
                    ' non-numeric text gives 0, and the resulting Doubles are compared.
                    iReturn = Val(l1.SubItems(iCol).Text).CompareTo(Val(l2.SubItems(iCol).Text))
                Else
                    ' Text comparison puts "10" before "9", which is why the numeric mode exists.
                    iReturn = l1.SubItems(iCol).Text.CompareTo(l2.SubItems(iCol).Text)
                End If
            End If

            Return iReturn

        End Function

    End Class

End Class
