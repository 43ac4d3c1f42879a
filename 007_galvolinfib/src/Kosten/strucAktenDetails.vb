Namespace Kosten
''' <summary>
''' Value type: assignment copies every field. Strings start as Nothing, not empty.
''' </summary>
Public Structure strucAktenDetails
    Public sID As String
    Public bOK As Boolean
    Public sKurzBez As String
    Public sLangBez As String
    Public sSB As String
    Public iRef As Integer
    Public dtAnlage As Date
    Public iAblageNr As Integer
    Public iMindestzeit As Integer
    Public iMdtAdr As Integer
    Public sMdtName As String
End Structure
End Namespace
