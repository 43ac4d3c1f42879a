' Sum the Betrag of an account's HfSätze, either all of them or only those flagged IsBestritten.
Option Strict On
Imports System.Runtime.CompilerServices

Namespace Core.Extensions

Public Module ForderungskontoExtensions

	<Extension>
	Public Function SummeHauptforderungen (foko As Foko.Forderungskonto) As Double
		Dim HauptforderungssumemnSätze = foko.HfSätze
		Return HauptforderungssumemnSätze.Sum(Function(hfSatz) hfSatz.Betrag)
	End Function

	<Extension>
	Public Function SummeHauptforderungenBestritten (foko As Foko.Forderungskonto) As Double
		Dim HauptforderungssumemnSätze = foko.HfSätze
		' With no entry flagged IsBestritten the Where yields nothing and the sum is 0.
		Return HauptforderungssumemnSätze.Where(Function(hfSatz) hfSatz.IsBestritten).Sum(Function(hfSatz) hfSatz.Betrag)
	End Function

End Module


End Namespace
