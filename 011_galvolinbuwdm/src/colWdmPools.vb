Public Class colWdmPools
	Inherits Dictionary(Of String, WDMPoolClass)


	''' <summary>
	''' Keys are this prefix plus the pool ID, so pool 17 is stored under "Pool17".
	''' </summary>
	Const PREFIX As String = "Pool"

	''' <summary>
	''' Fügt der Sammlung einen klassenmodul für WDV Pools hinzu.
	''' </summary>
	''' <param name="lPoolId">Drin. Primärschlüssel des WDV Pools.</param>
	''' <param name="sPoolGUID">Eindeutige GUID des WDV Pools.</param>
	''' <param name="sPoolBeschreibung">Klartext Beschreibung des WDV Pools.</param>
	''' <param name="lReferat">Referat, welchem der WDV Pool zugeordnet ist.</param>
	Friend Function Add(ByVal lPoolId As Integer, ByVal sPoolGUID As String, ByVal sPoolBeschreibung As String, ByVal lReferat As Integer) As WDMPoolClass
		Dim wClass As New WDMPoolClass

		wClass.PoolId = lPoolId
		wClass.PoolGUID = sPoolGUID
		wClass.Beschreibung = sPoolBeschreibung
		wClass.Referat = lReferat
		' Every pool added here starts with EuroClean set to True.
		wClass.EuroClean = True
		' A duplicate pool ID throws ArgumentException, because the key is already present.
		MyBase.Add(PREFIX & lPoolId.ToString, wClass)

		Return wClass

	End Function

	''' <summary>
	''' Gibt den WDV-Pool mit der gegebenen ID zurück oder Nothing, wenn die ID ungültig ist.
	''' </summary>
	''' <param name="lPoolId">ID, die gesucht wird.</param>
	''' <returns>Poolklasse der gesuchten ID oder Nothing</returns>
	Default Public ReadOnly Property PoolByID(ByVal lPoolId As Integer) As WDMPoolClass
		Get
			Dim wPool As WDMPoolClass = Nothing
			Dim sKey As String = PREFIX & lPoolId.ToString

			Try
				' Checking the key first makes an unknown ID return Nothing instead of throwing
				' KeyNotFoundException.
				If ContainsKey(sKey) Then
					wPool = MyBase.Item(sKey)
				End If
			Catch ex As Exception
				' Kommt es zu einem Fehler, wird Nothing zurückgegeben.
			End Try


			Return wPool
		End Get
	End Property

	''' <summary>
	''' Gibt den WDV-Pool mit der gegebenen GUID zurück oder Nothing, wenn die GUID 
	''' ungültig ist.
	''' </summary>
	''' <param name="sPoolGUID">GUID, die gesucht wird.</param>
	''' <returns>Der WDV Pool mit der gesuchten GUID oder Nothing.</returns>
	Public ReadOnly Property PoolByGUID(ByVal sPoolGUID As String) As WDMPoolClass
		Get
			Dim wPool As WDMPoolClass = Nothing

			If Not String.IsNullOrEmpty(sPoolGUID) AndAlso sPoolGUID.StartsWith("{") Then
				For Each wEintrag As KeyValuePair(Of String, WDMPoolClass) In Me
					If wEintrag.Value.PoolGUID = sPoolGUID Then
						wPool = wEintrag.Value
						Exit For
					End If
				Next
			End If

			Return wPool

		End Get
	End Property

	''' <summary>
	''' Gibt den WDV-Pool mit dem gegebenen Referat zurück oder Nothing, wenn das Referat ungültig ist.
	''' </summary>
	''' <param name="lReferat">Referat, das gesucht wird.</param>
	''' <returns>WDV-Pool mit dem gesuchten Referat oder Nothing.</returns>
	Public ReadOnly Property PoolByReferat(ByVal lReferat As Integer) As WDMPoolClass
		Get
			Dim wPool As WDMPoolClass = Nothing

			For Each wEintrag As KeyValuePair(Of String, WDMPoolClass) In Me
				' The first pool found in enumeration order wins when several pools share a
				' department.
				If wEintrag.Value.Referat = lReferat Then
					wPool = wEintrag.Value
					Exit For
				End If
			Next

			Return wPool

		End Get
	End Property


	''' <summary>
	''' Entfernt eine Pool Klasse anhand einer bekannten ID.
	''' </summary>
	''' <param name="lPoolId">ID, deren Poolklasse entfernt werden soll.</param>

	Public Sub RemovePool(ByVal lPoolId As Integer)

		' The key has to be built the same way as in Add. Removing an ID that is not present does
		' nothing and does not throw.
		Remove(PREFIX & lPoolId)

	End Sub
End Class
