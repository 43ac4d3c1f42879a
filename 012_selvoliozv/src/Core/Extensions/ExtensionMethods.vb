' Parse strings into nullable integers and test case-controlled substring presence, turning
' missing or unparsable input into Nothing or False rather than an exception.
Option Strict On
Imports System.Runtime.CompilerServices

Namespace Core.Extensions

Public Module StringExtensions

	<Extension()>
	Public Function AsNullableInt(value As String) As Integer?
		Dim temp As Integer
		If Not Integer.TryParse(value, temp) Then
			Return Nothing
		End If
		Return temp
	End Function

	<Extension()>
	Public Function Contains(source As String, toCheck As String, comparisonType As StringComparison) As Boolean
		' A null source makes index an empty Integer?, so the method returns False instead of
		' throwing.
		Dim index = source?.IndexOf(toCheck, comparisonType)
		Return (index.HasValue AndAlso index.Value >= 0)
	End Function
End Module

Public Module ReferateExtensions

	''' <summary>
	''' Ermittelt die Referatsnummer als Integer. 
	''' </summary>
	''' <returns>Null wenn kein Referat vorhanden, andernfalls die Referatsnummer als Interger</returns>
	<Extension()>
	Public Function Number(referat As galvolin.stm.Referate) As Integer?
		Dim num As Integer
		' A null referat and non-numeric Referat text both yield Nothing.
		If Not Integer.TryParse(referat?.Referat, num) Then Return Nothing
		Return num
	End Function

End Module

End Namespace
