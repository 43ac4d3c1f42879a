''' <summary>
''' Plain data holder with two public string fields and no behavior.
''' </summary>
Friend Class clsVarDesc

	Public sName As String
	Public sBeschreibung As String

End Class
