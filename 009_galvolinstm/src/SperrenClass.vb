' Manages lock files in a pool directory. Each file number becomes a .lck file name, and a lock is
' held by creating that file and keeping it open with a write lock, so no other process can delete
' it. The directory is sAlternativerPath when set, otherwise the station pool path, plus a
' "sperren" subfolder when bMitEigenemUnterverzeichnis is True. Sperren holds one lock at a time
' in msGesperrt and mlFileNr and releases the previous one first. The Liste methods keep any
' number of locks in ListemsGesperrt. IstGesperrt and SperrInfoLesen test and read a lock without
' taking it.
Imports System.Text.RegularExpressions
Imports galvolin.common.ramain

Public Class SperrenClass
	''' <summary>
	''' One entry of the list lock: the file number as passed in and the VB file number whose open
	''' handle keeps the lock file alive.
	''' </summary>
	Private Structure Liste_typ
		Dim sAkteNr As String
		Dim lFileNr As Integer
	End Structure

	''' <summary>
	''' State of the single lock taken by Sperren; mlFileNr is 0 whenever no handle is open.
	''' </summary>
	Private msGesperrt As String = String.Empty
	Private mlFileNr As Integer
	''' <summary>
	''' Slot 0 is never used and the last slot is always empty: ListeSperren fills the last slot and
	''' then grows the array by one.
	''' </summary>
	Private ListemsGesperrt() As Liste_typ
	Private Const sSlash As String = "/"
	''' <summary>
	''' Marker that SperrInfoLesen turns into line breaks, so lock text written by callers can hold
	''' several lines.
	''' </summary>
	Private Const msZeilenUmbruch As String = "[Zeilenumbruch]"

	Private mbMitEigenemUnterverzeichnis As Boolean = False
	Public Property bMitEigenemUnterverzeichnis() As Boolean
		Get
			Return mbMitEigenemUnterverzeichnis
		End Get
		Set(ByVal Value As Boolean)
			mbMitEigenemUnterverzeichnis = Value
			'anlegen des Verzeichnisses, wenn es dieses noch nicht gibt:
			If Value Then
				Dim sPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
				sPath = sPath & "sperren"
				RARuntime.Instance.RACreatePath(sPath)
			End If
		End Set
	End Property

	Public ReadOnly Property sZeilenUmbruch() As String
		Get
			Return msZeilenUmbruch
		End Get
	End Property

	Private msAlternativerPath As String = String.Empty
	Public Property sAlternativerPath() As String
		Get
			Return msAlternativerPath
		End Get
		Set
			msAlternativerPath = Value
		End Set
	End Property

	Public sAlternativerText As String = String.Empty

	''' <summary>
	''' Returns True when a lock file exists that cannot be removed, meaning another handle still
	''' holds it open; shows a message box and returns True on unexpected errors.
	''' </summary>
	Public Function IstGesperrt(ByVal sAktennr As String) As Boolean
		On Error GoTo FehlerBearbeitung
		IstGesperrt = False
		Dim sPath As String
		Dim sPoolPath As String
		Dim sAkteNr As String
		sAkteNr = AkteNrInDateiname(sAktennr)
		If sAkteNr.Length = 0 Then
			Exit Function
		End If

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
		End If

		If mbMitEigenemUnterverzeichnis Then
			sPoolPath = sPoolPath & "sperren\"
		End If

		sPath = sPoolPath & sAkteNr

		If RARuntime.Instance.RAFileExist(sPath) Then
			'Datei ist vorhanden, also ist die mgl. Akte gesperrt
			On Error Resume Next
			Kill(sPath)
			Select Case Err.Number
				Case 53, 70, 75 'File not found, Permission denied, Path/File access error
					'Datei kann nicht gelöscht werden, also Gesperrt
					IstGesperrt = True
				' Error 55 means the file is already open, and 0 means it was deleted; in both
				' cases only a file that still exists counts as a lock.
				Case 55, 0
					'prüfen, ob es wirklich eingetragen ist
					If FileIO.FileSystem.FileExists(sPath) Then IstGesperrt = True
				Case Else
					IstGesperrt = False
			End Select
		Else
			'keine Sperre
			IstGesperrt = False
		End If
		Exit Function

FehlerBearbeitung:
		MsgBox("Fehler: " & Err.Number & vbNewLine & Err.Description & vbNewLine & "Zeile: " & Erl(), MsgBoxStyle.Exclamation, "Fehler... Funktion: IstGesperrt")
		Err.Clear()
		IstGesperrt = True
	End Function

	''' <summary>
	''' Returns False with a readable message when the lock is taken. A text of the form
	''' "BenutzerNr:12 am &lt;date&gt;" becomes a sentence naming user 12. The date is shortened
	''' when it parses. Any other lock text is returned as stored.
	''' </summary>
	Public Function Sperren(ByVal sAktennr As String, ByRef errorText As String) As Boolean

		errorText = ""
		If Sperren(sAktennr) Then
			Sperren = True
		Else
			errorText = SperrInfoLesen(sAktennr)
			'möchte die Info "benutzerNr... als Info anzeigen
			Dim match As Match
			match = Regex.Match(errorText, "^BenutzerNr:(\d+) am (\S+)$")
			If match.Success Then
				Dim datum As DateTime = DateTime.MinValue
				Dim datumString As String = match.Groups(2).Value
				If DateTime.TryParse(datumString, datum) Then
					datumString = datum.ToShortDateString()
				End If
				errorText = String.Format("Die Akte ""{0}"" ist durch Benutzer {1} seit {2} gesperrt.", sAktennr, match.Groups(1).Value, datumString)
			End If
			Sperren = False
		End If
	End Function

	''' <summary>
	''' Takes the single lock for one file number and returns True, keeping the file open until
	''' Entsperren. Returns False for an empty number, a lock held elsewhere or any I/O error.
	''' </summary>
	Public Function Sperren(ByVal sAktennr As String) As Boolean
		Dim sAkteNr As String
		Dim sPath As String
		Dim sInfo As String
		Dim sPoolPath As String

		On Error GoTo FehlError
		Sperren = False
		' Only one single lock per instance: the previous one is released before the new one is
		' tried.
		If msGesperrt.Length > 0 And mlFileNr > 0 Then
			Entsperren(msGesperrt)
		End If

		sAkteNr = AkteNrInDateiname(sAktennr)
		If sAkteNr.Length = 0 Then
			Exit Function
		End If

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
		End If

		If mbMitEigenemUnterverzeichnis Then
			' No trailing backslash here, as the path is joined with Path.Combine below.
			sPoolPath = sPoolPath & "sperren"
		End If

		If (Not System.IO.Directory.Exists(sPoolPath)) Then
			System.IO.Directory.CreateDirectory(sPoolPath)
		End If

		sPath = System.IO.Path.Combine(sPoolPath, sAkteNr)

		If sAlternativerText.Length = 0 Then
			sInfo = "BenutzerNr:" & RARuntime.Instance.RABenutzer.lNummer & " am " & Today
		Else
			sInfo = sAlternativerText
		End If

		' A file that can be deleted is stale; if deletion fails or the file is still there,
		' another holder owns the lock and the function returns False.
		If RARuntime.Instance.RAFileExist(sPath) Then
			On Error Resume Next
			Kill(sPath)
			If Err.Number <> 0 Or RARuntime.Instance.RAFileExist(sPath) Then GoTo FehlError
			On Error GoTo FehlError
		End If


		' The handle stays open after the function returns. LockWrite is what makes Kill fail for
		' other callers, so closing it here would release the lock at once.
		mlFileNr = FreeFile()
		FileOpen(mlFileNr, sPath, OpenMode.Binary, OpenAccess.Write, OpenShare.LockWrite)
		FilePut(mlFileNr, sInfo, 1)
		msGesperrt = sAktennr
		Sperren = True
		Exit Function
FehlError:
		mlFileNr = 0
	End Function

	Public Function Entsperren(ByVal sAktennr As String) As Boolean
		Dim sAkteNr As String
		Dim sPath As String
		Dim sPoolPath As String

		On Error GoTo FehlerBearbeitung
		Entsperren = False

		sAkteNr = AkteNrInDateiname(sAktennr)
		' The held handle is closed before the path check, so the single lock is released even for
		' an empty number.
		If mlFileNr > 0 Then
			FileClose(mlFileNr)
			mlFileNr = 0
		End If

		If sAkteNr.Length = 0 Then
			Exit Function
		End If

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
		End If

		If mbMitEigenemUnterverzeichnis Then
			sPoolPath = sPoolPath & "sperren\"
		End If

		sPath = sPoolPath & sAkteNr
		' A missing file still clears msGesperrt but returns False.
		If Not FileIO.FileSystem.FileExists(sPath) Then
			msGesperrt = String.Empty
			Exit Function
		End If
		FileClose(mlFileNr)
		mlFileNr = 0
		Kill(sPath)
		msGesperrt = String.Empty
		Entsperren = True
		Exit Function

FehlerBearbeitung:
	End Function

	''' <summary>
	''' Adds one more lock to the list without touching the single lock. An existing file is deleted
	''' without checking the result, and the open then fails if another holder keeps it.
	''' </summary>
	Public Function ListeSperren(ByVal sAktennr As String) As Boolean
		Dim sPath As String
		Dim sPoolPath As String
		Dim sAkteNr As String
		Dim sInfo As String
		Dim lIndex As Integer
		On Error GoTo FehlerBearbeitung
		' On the first call the array is Nothing and UBound raises error 9; the handler allocates
		' slots 0 and 1 and resumes at the next line, so the first lock lands in slot 1.
		lIndex = UBound(ListemsGesperrt)
		ListeSperren = False
		sAkteNr = AkteNrInDateiname(sAktennr)
		If sAkteNr.Length = 0 Then
			Exit Function
		End If

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath)
		End If

		If mbMitEigenemUnterverzeichnis Then
			sPoolPath = sPoolPath & "sperren\"
		End If

		sPath = sPoolPath & sAkteNr

		If Len(sAlternativerText) = 0 Then
			sInfo = "BenutzerNr:" & RARuntime.Instance.RABenutzer.lNummer & " am " & Today
		Else
			sInfo = sAlternativerText
		End If
		If FileIO.FileSystem.FileExists(sPath) Then
			On Error Resume Next
			Kill(sPath)
			On Error GoTo FehlerBearbeitung
		End If
		ListemsGesperrt(lIndex).lFileNr = FreeFile()
		FileOpen(ListemsGesperrt(lIndex).lFileNr, sPath, OpenMode.Binary, OpenAccess.Write, OpenShare.LockWrite)
		FilePut(ListemsGesperrt(lIndex).lFileNr, sInfo)
		ListemsGesperrt(lIndex).sAkteNr = sAktennr
		' Example: after two locks the array has UBound 3, with slots 1 and 2 filled and slot 3
		' empty for the next call.
		ReDim Preserve ListemsGesperrt(lIndex + 1)
		ListeSperren = True
		Exit Function
FehlerBearbeitung:
		If Err.Number = 9 Then
			ReDim ListemsGesperrt(1)
			lIndex = UBound(ListemsGesperrt)
			Resume Next
		End If
	End Function

	Public Function ListeEntsperren() As Boolean
		Dim sAkteNr As String
		Dim sPoolPath As String
		Dim lIndex As Integer
		Dim lDeInd As Integer
		On Error GoTo FehlerBearbeitung

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath)
		End If

		If mbMitEigenemUnterverzeichnis Then
			sPoolPath = sPoolPath & "sperren\"
		End If

		ListeEntsperren = False
		lIndex = UBound(ListemsGesperrt)
		' Runs over the filled slots only, from 1 to one below the empty last slot.
		For lDeInd = 1 To lIndex - 1
			sAkteNr = AkteNrInDateiname(ListemsGesperrt(lDeInd).sAkteNr)
			FileClose(ListemsGesperrt(lDeInd).lFileNr)
			ListemsGesperrt(lDeInd).lFileNr = 0
			ListemsGesperrt(lDeInd).sAkteNr = String.Empty
			ListeEntsperren = True
			If FileIO.FileSystem.FileExists(sPoolPath & sAkteNr) Then
				Kill(sPoolPath & sAkteNr)
			End If
		Next
		ReDim ListemsGesperrt(1)
		Exit Function
FehlerBearbeitung:
		' Every error resumes at the next line, so one failing entry does not stop the others from
		' being released.
		Resume Next
	End Function

	Public Function ListeEintragEntsperren(ByVal sAktennr As String) As Boolean
		Dim sAkteNr As String
		Dim sPoolPath As String
		Dim lIndex As Integer
		Dim lDeInd As Integer
		On Error GoTo FehlerBearbeitung

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath)
		End If

		If mbMitEigenemUnterverzeichnis Then
			sPoolPath = sPoolPath & "sperren\"
		End If

		ListeEintragEntsperren = False
		lIndex = UBound(ListemsGesperrt)
		For lDeInd = 1 To lIndex - 1
			' Numbers are compared after trimming. Only the first match is released, and its slot
			' stays in the array with an empty number.
			If ListemsGesperrt(lDeInd).sAkteNr.Trim = sAktennr.Trim Then
				sAkteNr = AkteNrInDateiname(ListemsGesperrt(lDeInd).sAkteNr)
				FileClose(ListemsGesperrt(lDeInd).lFileNr)
				ListemsGesperrt(lDeInd).lFileNr = 0
				ListemsGesperrt(lDeInd).sAkteNr = String.Empty
				ListeEintragEntsperren = True
				If FileIO.FileSystem.FileExists(sPoolPath & sAkteNr) Then
					Kill(sPoolPath & sAkteNr)
				End If
				Exit For
			End If
		Next
FehlerBearbeitung:
	End Function


	''' <summary>
	''' Example: "123/4 " is trimmed to "123/4" and becomes "123-4.lck"; only the first slash is
	''' replaced, so "1/2/3" gives "1-2/3.lck".
	''' </summary>
	Private Function AkteNrInDateiname(ByVal sAktennr As String) As String
		Dim sAkteNr As String
		Dim lSlash As Integer

		AkteNrInDateiname = String.Empty
		sAkteNr = Trim(sAktennr)
		If sAkteNr.Length = 0 Then
			Exit Function
		End If
		lSlash = InStr(sAkteNr, sSlash)
		If lSlash = 0 Then
			' keine Unterakte
			sAkteNr = sAkteNr & ".lck"
			AkteNrInDateiname = sAkteNr
		Else
			' Unterakte
			' den Slash in sAkteNr wird durch ein Minus ersetzt
			Mid(sAkteNr, lSlash, 1) = "-"
			sAkteNr = sAkteNr & ".lck"
			AkteNrInDateiname = sAkteNr
		End If
	End Function

	Public Function SperrInfoLesen(ByVal Aktennr As String) As String
		Dim sInfo As String = String.Empty
		Dim sAkteNr As String
		Dim sPoolPath As String
		On Error GoTo FehlerBearbeitung
		SperrInfoLesen = String.Empty


		sAkteNr = AkteNrInDateiname(Aktennr)


		If sAkteNr.Length = 0 Then
			Exit Function
		End If

		If Len(msAlternativerPath) > 0 Then
			sPoolPath = RARuntime.Instance.RAAddBackSlash(msAlternativerPath)
		Else
			sPoolPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath)
		End If


		If mbMitEigenemUnterverzeichnis Then
			sPoolPath = sPoolPath & "sperren\"
		End If
		If FileIO.FileSystem.FileExists(sPoolPath & sAkteNr) Then
			' FileShare.ReadWrite is needed because the lock holder keeps the file open for
			' writing.
			Using sr As New IO.StreamReader((New IO.FileStream(sPoolPath & sAkteNr, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)), System.Text.Encoding.Default)
				sInfo = sr.ReadToEnd()
			End Using

			SperrInfoLesen = Replace(sInfo, msZeilenUmbruch, vbNewLine)
		End If

FehlerBearbeitung:
	End Function

	Public Sub New()
		msGesperrt = String.Empty
		mlFileNr = 0
	End Sub

End Class
