Option Strict On
Imports System.Runtime.CompilerServices

Namespace Core.Extensions

''' <summary>
''' Stellt Eigenschaften für den FokoStatusEnum bereit
''' </summary>
Public Module FokoStatusExtensions

	''' <summary>
	''' Ermittelt, ob ein FokoStatus ein Bescheid ist.
	''' </summary>
	''' <param name="fokoStatus">Der Foko - Status</param>
	''' <returns>True, wenn es sich um einen Bescheid handelt. </returns>
	<Extension()>
	Public Function IsBescheid(fokoStatus As ZvTypes.FokoStatusEnum) As Boolean
		' Only the statuses listed in FokoStatusHelper.Bescheide count. A new notice status must
		' be added there.
		Return FokoStatusHelper.Bescheide.Contains(fokoStatus)
	End Function

End Module
End Namespace
