' Contract for a list of clsAktoListItem entries: Fill loads it, ListItems exposes it, and Save
' writes everything while SaveChanges writes only the given changed items, both returning an
' Integer. Its events let a progress dialog follow reading files, adding and testing Akten, with
' Ready reporting the final count.
Imports System.Windows.Forms
Imports galvolin.stm
Namespace Aktenkonto
'** @pattern Iterator
'** @pattern Observer
Public Interface IAktoList

#Region " ProgressDialog "

    Event ReadingFile(ByVal sFile As String)
    Event AddingAkte(ByVal sAkte As String)
    Event Ready(ByVal iCount As Integer)
    Event Testing(ByVal sAkte As String, ByVal iCurrent As Integer, ByVal iCount As Integer)

#End Region

    Sub Fill()
    Function Save() As Integer
    Function SaveChanges(
    lstChanged As List(Of clsAktoListItem)
    ) As Integer

    Function GetBebuchteAkten() As List(Of String)

    Function FindAktenClass(
        ByVal sAkte As String
    ) As clsAkte

    ''' <summary>
    ''' sAktennummer is passed ByRef, so an implementation may change the caller's variable while
    ''' building the file name.
    ''' </summary>
    Function AktenkontoDateiName(ByRef sAktennummer As String) As String


    ReadOnly Property ListItems() As List(Of clsAktoListItem)

    ''' <summary>
    ''' Returns an Integer code and fills text and icon ByRef, so the caller can show a MessageBox.
    ''' </summary>
    Function CheckDataSource(ByRef text As String, ByRef icon As MessageBoxIcon) As Integer

End Interface
End Namespace
