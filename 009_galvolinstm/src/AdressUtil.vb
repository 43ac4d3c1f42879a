' Splits a trimmed street line into street name and trailing house number, and tests whether a
' phone number string occurs in any of an address's three phone fields. Both functions are shared
' and keep no state.
Imports System.Text.RegularExpressions
Imports galvolin.common.basefunctions
Imports galvolin.common.guifunctions
Imports galvolin.common.ramain
Imports talrevik.business.schriftverkehrBasic
Imports galvolin.schriftverkehr
Imports galvolin.common.productinfo

Public Class AdressUtil
	Private Const cNumbers As String = "0123456789"

	Public Shared Function TrenneStrasse(stra As String) As Strasse
		If String.IsNullOrWhiteSpace(stra)
			Return Strasse.Empty
		End If
		stra = stra.Trim
		Dim nummer As String = String.Empty, str As String = stra
		' Anchored at the end, so only a trailing number counts. It may be a range such as "12a -
		' 14" and may be followed by " // note". For "Hauptstraße 12a" the Nr group is "12a".
		Dim nummerGroup = Regex.Match(stra, "(?<Nr>(([0-9]+) ?[A-z]? *[\-/] *)?([0-9]+) ?[A-z]?)(?: // .*)?$").Groups("Nr")
		If Not nummerGroup Is Nothing AndAlso nummerGroup.Success AndAlso Not String.IsNullOrWhiteSpace(nummerGroup.Value)
			nummer = nummerGroup.Value?.Trim()
			' The street is everything before the last occurrence of the number, so "Hauptstraße
			' 12a" gives "Hauptstraße".
			str = stra.Substring(0, stra.LastIndexOf(nummer))?.Trim()
		End If
		Return New Strasse(str, nummer)
	End Function

	Public Shared Function IsTelefonrInAdresse(Adr As Adresse, sTelefonClean As String) As Boolean
		' The fields are tried in order (Tel, Tel_2, mobile), each first passed through FilterText
		' with the digit list. A substring hit in any field returns True.
		If InStr(1, FilterText(Adr.Tel, cNumbers, True, CompareMethod.Text), sTelefonClean) > 0 Then
			Return True
		ElseIf InStr(1, FilterText(Adr.Tel_2, cNumbers, True, CompareMethod.Text), sTelefonClean) > 0 Then
			Return True
		ElseIf InStr(1, FilterText(Adr.sMobilTelefon, cNumbers, True, CompareMethod.Text), sTelefonClean) > 0 Then
			Return True
		Else
			Return False
		End If
	End Function


End Class
