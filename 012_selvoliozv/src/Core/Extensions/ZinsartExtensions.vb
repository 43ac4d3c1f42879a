' Classify a Zinsart by membership in ZinsartHelper.Sonderzinsarten or
' ZinsartHelper.ZyklischeZinsen; Friend limits these extensions to the assembly.
Imports System.Runtime.CompilerServices

Namespace Core.Extensions
Friend Module ZinsartExtensions

	<Extension()> 
	Public Function IsSonderzins (zinsart As Zinsart) As Boolean
		Return ZinsartHelper.Sonderzinsarten.Contains(zinsart)
	End Function 

	<Extension()> 
	Public Function IsZyklischerZins (zinsart As Zinsart) As Boolean
		Return ZinsartHelper.ZyklischeZinsen.Contains(zinsart)
	End Function
End Module
End Namespace
