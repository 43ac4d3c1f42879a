''' <summary>
''' Masks are keyed by their name, so lookups by ID or GUID have to scan every entry.
''' </summary>
Public Class colWDMMasken
	Inherits Dictionary(Of String, WDMMaskenClass)

	''' <summary>
	''' Fügt eine neue WDV-Maske der Sammlung hinzu. 
	''' </summary>
	''' <param name="lMaskenId">Drin. Schlüssel der Maske in der Datenbank</param>
	''' <param name="sMaskenGUID">Eindeutige GUID der Maske.</param>
	''' <param name="sMaskenName">Name der Maske.</param>
	''' <param name="sMaskenBeschreibung">Beschreibung der Maske.</param>
	''' <param name="lPoolId">Drin. Schlüssel des Pools.</param>
	''' <param name="lReferat">Interne Nr. des Referates.</param>
	''' <param name="bIsText">Wahr, wenn es sich um eine Textmaske handelt, sonst falsch.</param>
	''' <param name="lStatus">Aktueller Bearbeitungsstatus der Maske.</param>
	''' <param name="sPublisher">Name des letzten Bearbeiters.</param>
	''' <param name="LastChanged">Datum der letzten Änderung der Maske.</param>
	''' <param name="lBenutzerNr">Drin Schlüssel des Benutzers.</param>
	''' <returns></returns>
	Public Overridable Shadows Function Add(ByVal lMaskenId As Integer, ByVal sMaskenGUID As String, ByVal sMaskenName As String, ByVal sMaskenBeschreibung As String, ByVal lPoolId As Integer, ByVal lReferat As Integer, ByVal bIsText As Boolean, ByVal lStatus As WDMMaskenClass.eMSKSTATUS, ByVal sPublisher As String, ByVal LastChanged As Object, ByVal lBenutzerNr As Integer) As WDMMaskenClass
		Dim wClass As New WDMMaskenClass

		wClass.MaskenId = lMaskenId
		wClass.MaskenGUID = sMaskenGUID
		wClass.Name = sMaskenName
		wClass.Beschreibung = sMaskenBeschreibung
		wClass.PoolId = lPoolId
		wClass.Referat = lReferat
		wClass.IsText = bIsText
		wClass.Status = lStatus
		wClass.Publisher = sPublisher
		wClass.LastChanged = LastChanged
		wClass.BenutzerNr = lBenutzerNr

		' The name is the dictionary key: adding a second mask with the same name throws
		' ArgumentException, and a null name throws ArgumentNullException.
		MyBase.Add(sMaskenName, wClass)

		Return wClass
	End Function

	''' <summary>
	''' Gibt den Eintrag mit der übergebenen GUID zurück oder NULL, wenn kein Eintrag 
	''' mit dieser GUID vorhanden ist.
	''' </summary>
	''' <param name="sMaskenGUID">GUID, die gesucht wird.</param>
	''' <returns>Eintrag mit gesuchter GUID oder NULL.</returns>
	Public ReadOnly Property MaskeByGUID(ByVal sMaskenGUID As String) As WDMMaskenClass
		Get
			Dim wMask As WDMMaskenClass = Nothing
			Dim wEintrag As KeyValuePair(Of String, WDMMaskenClass)

			' Only values that start with "{" are searched; any other value returns Nothing
			' without scanning.
			If sMaskenGUID.Length > 0 AndAlso sMaskenGUID.StartsWith("{") Then
				For Each wEintrag In Me
					' The match ignores case, so "{ab…}" and "{AB…}" find the same mask.
					If String.Equals(wEintrag.Value.MaskenGUID, sMaskenGUID, StringComparison.OrdinalIgnoreCase) Then
						wMask = wEintrag.Value
						Exit For
					End If
				Next wEintrag
			End If

			Return wMask
		End Get
	End Property
	''' <summary>
	''' Gibt den Eintrag mit der übergebenen ID zurück oder NULL, wenn kein Eintrag 
	''' mit dieser ID vorhanden ist.
	''' </summary>
	''' <param name="lMaskenId">Drin. Schlüssel der gesuchten Maske.</param>
	''' <returns>Maske mit gesuchter ID oder NULL.</returns>
	Default Public ReadOnly Property MaskeByID(ByVal lMaskenId As Long) As WDMMaskenClass
		Get
			Dim wMask As WDMMaskenClass = Nothing
			Dim wEintrag As KeyValuePair(Of String, WDMMaskenClass)

			' This is a linear scan, and the first mask with this ID is returned.
			For Each wEintrag In Me
				If wEintrag.Value.MaskenId = lMaskenId Then
					wMask = wEintrag.Value
					Exit For
				End If
			Next wEintrag

			Return wMask
		End Get
	End Property

End Class
