' Keeps the installation's users in a bindable list of IRABenutzer, loaded from a user INI file
' plus an XML file beside it and written back to both. The constructor chain resolves the data and
' pool paths and loads the rights objects. It can also read the logged-in-user files, and it looks
' up the numbered pool files before importing the users. Add and Remove keep the list sorted by
' user number and record removed users. WriteBenutzer then deletes their directories, rewrites the
' rights files, the XML and the INI, and creates directories for new users. Many steps switch the
' shared RARuntime user number and pool path, and Finally blocks restore them.
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports galvolin.common.contracts
Imports talrevik.central.wsadapter
Imports System.Diagnostics.CodeAnalysis
Imports galvolin.common.ramain.Logging
Imports galvolin.common.ramain.Controller

''' <summary>
''' Derives from BindingList so that bound views see ListChanged notifications. The handlers
''' attached in the constructor turn those notifications into the change flags that WriteBenutzer
''' checks.
''' </summary>
Public Class RABenutzerListe
	Inherits BindingList(Of IRABenutzer)
	Implements IDisposable
	Public Event LoadProgress(ByVal sender As Object, ByVal e As LoadProcessEventArgs)
	Public Event SaveProgress(ByVal sender As Object, ByVal e As SavingProcessEventArgs)
	Public Event StatusMessage(ByVal message As String)
	''' <summary>
	''' Raised once per data pool before rights, user directories or deletions touch that pool. A
	''' handler that sets Cancel makes the current step skip that pool and go on with the next.
	''' </summary>
	Public Event BeforeSaveDatenpool(ByVal datenPool As IDatenPoolInfo, ByVal e As CancelEventArgs)
#Region " Private Member"
	''' <summary>
	''' Iterated by SaveDatenPoolRechte, WriteBenutzer and DeleteUserStructure. Dispose sets it to
	''' Nothing.
	''' </summary>
	Private mDatenpools As DatenPoolCollection
	''' <summary>
	''' Set by the list event handlers, Add and Remove, and cleared at the end of ImportUsersFromIni
	''' and WriteBenutzer. WriteBenutzer writes nothing when neither this flag nor any per-user flag
	''' is set.
	''' </summary>
	Private mChanged As Boolean
	''' <summary>
	''' The initial value is replaced in the constructor by the result of RestoreBenutzerIni, may
	''' then be redirected to a local VPN copy, and is reset by WriteBenutzer.
	''' </summary>
	Private mUserFile As String = "BENUTZER.INI"
	''' <summary>
	''' Name of the rights INI inside each pool. BackupRechteIni rotates copies of it before it is
	''' rewritten.
	''' </summary>
	Private mRightsFile As String = "RECHTE.INI"
	Private mDatPath As String
	Private mPoolPath As String
	''' <summary>
	''' True only while ImportUsersFromIni is running.
	''' </summary>
	Private mbIntern As Boolean
	Private mIPAdressenPruefung As Boolean
	''' <summary>
	''' Holds the text naming the pool being processed. The final StatusMessage texts of
	''' WriteBenutzer are prefixed with it.
	''' </summary>
	Private msStats As String = String.Empty
	Private mDecrypt As Boolean
	''' <summary>
	''' Rights read from the data and pool paths. ImportUsersFromIni takes each user's rights from
	''' here unless the mNbRights case applies.
	''' </summary>
	Protected mRights As Rechte
	''' <summary>
	''' Stays Nothing unless nbrechte.ini exists under the local install drive. It is consulted only
	''' for the current runtime user in ImportUsersFromIni.
	''' </summary>
	Protected mNbRights As Rechte
	Private mRAPoolInfo As FileInfo()
	''' <summary>
	''' Filled only when the constructor is asked to read logged-in users, and passed to every
	''' RABenutzer built during import.
	''' </summary>
	Private mRALoggedInUserFileInfo As FileInfo()
	''' <summary>
	''' Users removed since the last save, keyed by user number. Add drops an entry when the same
	''' number is added again, so that its directories survive. DeleteUserStructure deletes the
	''' directories of every entry.
	''' </summary>
	Private mLoeschDic As New Dictionary(Of Integer, IRABenutzer)
	''' <summary>
	''' Pool files in the data directory, keyed by the number at the start of their file name; built
	''' by GetDatenPools.
	''' </summary>
	Private mBenutzerPools As Dictionary(Of Integer, FileInfo)
	''' <summary>
	''' Set when a list change reports the passwort property. SaveDatenPoolRechte rewrites the
	''' rights INIs only while it is set, and clears it.
	''' </summary>
	Private mPasswortChanged As Boolean
	''' <summary>
	''' Filled from the XML by TryGetUserListInfo. Its DataVersion decides, during import, which
	''' fields the XML may overwrite.
	''' </summary>
	Private ReadOnly _userListInfo As New UserListInfo
	Private _disposedValue As Boolean = False
#End Region
#Region " CTor DTor"
	''' <summary>
	''' Baut eine Liste der Benutzer auf.
	''' </summary>
	Public Sub New()
		' Every overload ends in the seven-parameter constructor. The defaults filled in on the
		' way are benutzerRechteEinlesen False, decrypt True, importBenutzerIni True and
		' RightsAreAlwaysReadFromFile False. Missing paths are passed on as Nothing.
		Me.New(False)
	End Sub 'New

	Public Sub New(ByVal angemeldeteBenutzerEinlesen As Boolean)
		Me.New(Nothing, Nothing, angemeldeteBenutzerEinlesen)
	End Sub

	Public Sub New(ByVal datPath As String, ByVal poolPath As String)
		Me.New(datPath, poolPath, False)
	End Sub 'New

	Public Sub New(ByVal datPath As String, ByVal angemeldeteBenutzerEinlesen As Boolean)
		' The one path serves as both the data path and the pool path.
		Me.New(datPath, datPath, angemeldeteBenutzerEinlesen)
	End Sub 'New

	Public Sub New(ByVal datPath As String, ByVal poolPath As String, ByVal angemeldeteBenutzerEinlesen As Boolean)
		Me.New(datPath, poolPath, angemeldeteBenutzerEinlesen, True)
	End Sub 'New

	Public Sub New(ByVal datPath As String, ByVal poolPath As String, ByVal angemeldeteBenutzerEinlesen As Boolean,
		  ByVal decrypt As Boolean)
		Me.New(datPath, poolPath, angemeldeteBenutzerEinlesen, decrypt, True)
	End Sub 'New

	Public Sub New(ByVal datPath As String, ByVal poolPath As String, ByVal angemeldeteBenutzerEinlesen As Boolean,
		  ByVal decrypt As Boolean, ByVal importBenutzerIni As Boolean)
		Me.New(False, datPath, poolPath, angemeldeteBenutzerEinlesen, decrypt, importBenutzerIni)
	End Sub 'New

	Public Sub New(ByVal benutzerRechteEinlesen As Boolean, ByVal angemeldeteBenutzerEinlesen As Boolean)
		Me.New(benutzerRechteEinlesen, Nothing, Nothing, angemeldeteBenutzerEinlesen)
	End Sub 'New

	Public Sub New(ByVal benutzerRechteEinlesen As Boolean, ByVal datPath As String, ByVal poolPath As String,
		  ByVal angemeldeteBenutzerEinlesen As Boolean)
		Me.New(benutzerRechteEinlesen, datPath, poolPath, angemeldeteBenutzerEinlesen, True)
	End Sub 'New

	Public Sub New(ByVal benutzerRechteEinlesen As Boolean, ByVal datPath As String, ByVal poolPath As String,
		  ByVal angemeldeteBenutzerEinlesen As Boolean, ByVal decrypt As Boolean)
		Me.New(benutzerRechteEinlesen, datPath, poolPath, angemeldeteBenutzerEinlesen, decrypt, True)
	End Sub 'New

	Public Sub New(ByVal benutzerRechteEinlesen As Boolean, ByVal datPath As String, ByVal poolPath As String,
		  ByVal angemeldeteBenutzerEinlesen As Boolean, ByVal decrypt As Boolean, ByVal importBenutzerIni As Boolean)
		Me.New(benutzerRechteEinlesen, datPath, poolPath, angemeldeteBenutzerEinlesen, decrypt,
			  importBenutzerIni, False)
	End Sub 'New

	Public Sub New(ByVal benutzerRechteEinlesen As Boolean, ByVal datPath As String, ByVal poolPath As String,
	   ByVal angemeldeteBenutzerEinlesen As Boolean, ByVal decrypt As Boolean, ByVal importBenutzerIni As Boolean,
	   ByVal RightsAreAlwaysReadFromFile As Boolean)
		RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.New", {"IN", "rights=" & benutzerRechteEinlesen.ToString(),
				If(datPath IsNot Nothing, "dp=" & datPath, "no dp"), If(poolPath IsNot Nothing, "pp=" & poolPath, "no pp"),
				"online=" & angemeldeteBenutzerEinlesen, "decrypt=" & decrypt.ToString(), "ini=" & importBenutzerIni.ToString()})
		Dim raPlatz As RAclsPlatz = RARuntime.Instance.RAPlatz
		mDecrypt = decrypt
		' Datenpath und Pool verifizieren.
		VerifyPath(datPath)
		VerifyPath(poolPath)
		' When the given paths differ from the workstation settings, the data directories are
		' created and the pool path is stored in RAPlatz. Otherwise the arguments are replaced by
		' the stored paths, so calls passing Nothing end up with the configured paths.
		Dim pathesDiffer As Boolean = PathesDifferFromSettings(datPath, poolPath)
		If pathesDiffer Then ' Wenn die Pfade angepasst wurden, so auch eintragen
			CreateRADirectories(datPath)
			' RAChangeProperties is set to change before runtime properties are written and back
			' to reset afterwards; this bracket recurs around runtime writes throughout the class.
			RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
			raPlatz.sPoolPath = poolPath
			RARuntime.Instance.RAChangeProperties = RAChangeProperties.reset
		Else
			datPath = raPlatz.sDatPath
			poolPath = raPlatz.sPoolPath
		End If
		'**** Felder belegen, damit alle Methoden korrekt funktionieren *******
		mDatPath = datPath
		mPoolPath = poolPath

		' An empty pool path falls back to the data path. Add copies it to users, and
		' WriteBenutzer restores it into RAPlatz.
		If String.IsNullOrEmpty(mPoolPath) Then
			mPoolPath = mDatPath
		End If
		'**********************************************************************
		mUserFile = RAclsPublic.Instance.RestoreBenutzerIni()
		' With custom paths, the pool collection and the rights are built from those paths (the
		' pool collection gets mDatPath twice). Otherwise the parameterless DatenPoolCollection
		' and a Rechte without paths are used.
		If pathesDiffer Then
			mDatenpools = New DatenPoolCollection(mDatPath, mDatPath)
			mRights = New Rechte(mDatPath, mPoolPath, benutzerRechteEinlesen, decrypt, RightsAreAlwaysReadFromFile)
		Else
			mDatenpools = New DatenPoolCollection()
			mRights = New Rechte(Nothing, Nothing, benutzerRechteEinlesen, decrypt, RightsAreAlwaysReadFromFile)
		End If

		' mNbRights is only created when this file exists. ImportUsersFromIni checks it for
		' Nothing before use.
		Dim rechteFileName As String = CombinePath(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra\nbrechte.ini")
		If File.Exists(rechteFileName) Then
			mNbRights = New Rechte(rechteFileName, benutzerRechteEinlesen, decrypt, True)

		End If

		' On a VPN workstation, unless rights must come from file, a user file under the data path
		' is swapped for a local copy at the same relative path, if that copy exists. Example:
		' mDatPath "D:\ra" and mUserFile "D:\ra\benutzer\BENUTZER.INI" give the relative part
		' "benutzer\BENUTZER.INI". The +1 skips the separator.
		If UseVPNWks AndAlso Not RightsAreAlwaysReadFromFile Then
			If mUserFile.StartsWith(mDatPath, StringComparison.OrdinalIgnoreCase) Then
				Dim localUserFileName As String = Path.Combine(VPNWksLocalPath, mUserFile.Substring(mDatPath.Length + 1))
				If File.Exists(localUserFileName) Then
					mUserFile = localUserFileName
				End If
			End If
		End If

		If angemeldeteBenutzerEinlesen Then
			mRALoggedInUserFileInfo = GetLoggedInUsers()
		End If
		' The pool lookup and the list info must be ready before the import, because
		' ImportUsersFromIni reads mBenutzerPools and UserListInfo.DataVersion.
		mBenutzerPools = GetDatenPools()
		TryGetUserListInfo()
		If importBenutzerIni Then
			ImportUsersFromIni()
		End If
		' The handlers are attached after the initial import, so the inserts made while loading do
		' not reach OnMyListChanged during construction.
		AddHandler AddingNew, AddressOf OnMyAddingNew
		AddHandler ListChanged, AddressOf OnMyListChanged
		RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.New", {"OUT", "DataVersion=" & UserListInfo.DataVersion})
	End Sub

	''' <summary>
	''' References are dropped only on the first call with disposing True, but _disposedValue is set
	''' on every call, so later calls do nothing.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If _disposedValue = False Then
			If disposing Then
				mLoeschDic = Nothing
				mDatenpools = Nothing
				mBenutzerPools = Nothing
				mRights = Nothing
			End If
		End If
		_disposedValue = True
	End Sub
	''' <summary>
	''' Freigeben aller vom Objekt verwendeten Ressourcen.
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region
#Region " Event handling methods"
	Private Sub OnMyAddingNew(ByVal sender As Object, ByVal e As AddingNewEventArgs)
		mChanged = True
	End Sub

	''' <summary>
	''' Every list change marks the list as changed. For a property change whose descriptor
	''' DisplayName is "passwort" (any case), the password flag is also set, and NewIndex names the
	''' user in the log entry.
	''' </summary>
	Private Sub OnMyListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
		mChanged = True
		If e IsNot Nothing AndAlso e.PropertyDescriptor IsNot Nothing AndAlso
		   (Not String.IsNullOrEmpty(e.PropertyDescriptor.DisplayName)) AndAlso
		   e.PropertyDescriptor.DisplayName.Equals("passwort", StringComparison.OrdinalIgnoreCase) Then
			mPasswortChanged = True
			RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.OnMyListChanged", {$"Password changed for user '{Item(e.NewIndex)}'"})
		End If
	End Sub
#End Region
	''' <summary>
	''' Reads the list metadata from the XML beside the user INI into UserListInfo. It does nothing
	''' when no user file is known, and exceptions are only logged.
	''' </summary>
	Private Sub TryGetUserListInfo()
		Try
			If String.IsNullOrEmpty(mUserFile) Then
				Exit Sub
			End If
			Dim userIniFileInfo = New FileInfo(mUserFile)
			' Swaps the extension text; for example "D:\ra\benutzer\BENUTZER.INI" becomes
			' "D:\ra\benutzer\BENUTZER.xml". ImportUsersFromIni and WriteBenutzer derive the XML
			' name the same way.
			Dim userIniXmlFileName As String = userIniFileInfo.FullName.Replace(userIniFileInfo.Extension, ".xml")
			XmlProperties.ReadUserListInfoFromXml(userIniXmlFileName, UserListInfo)
		Catch ex As Exception
			RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.TryGetXmlVersionInfo", {String.Empty, ex.Message})
		End Try
	End Sub

	Public ReadOnly Property UserListInfo As UserListInfo
		Get
			Return _userListInfo
		End Get
	End Property
#Region " properties"
	Public ReadOnly Property CurrentRAUser() As IRABenutzer
		Get
			' Matches the runtime user number and logs NOT FOUND when there is no match.
			' SingleOrDefault throws if two entries share the number, which Add prevents.
			Dim result = Me.SingleOrDefault(Function(u) u.Benutzernummer = RARuntime.Instance.RABenutzer.lNummer)
			RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.CurrentRAUser", {CStr(RARuntime.Instance.RABenutzer.lNummer), If(result Is Nothing, "NOT FOUND", "")})
			Return result
		End Get
	End Property

	Public Property IPAdressenPruefung() As Boolean
		Get
			Return mIPAdressenPruefung
		End Get
		Set(ByVal value As Boolean)
			' The new value is pushed to every user only when it actually changes. Add copies the
			' current value to each user it inserts.
			If Not mIPAdressenPruefung.Equals(value) Then
				For i As Integer = 0 To Count - 1
					Me.Item(i).IPPruefung = value
				Next
			End If
			mIPAdressenPruefung = value
		End Set
	End Property

	Friend Property _Changed() As Boolean
		Get
			Return mChanged
		End Get
		Set(ByVal value As Boolean)
			mChanged = value
		End Set
	End Property 'Changed

	Public ReadOnly Property Datenpools() As DatenPoolCollection
		Get
			Return mDatenpools
		End Get
	End Property

	''' <summary>
	''' Gibt den Benutzer zurück, der sich hinter dem Index verbirgt
	''' </summary>
	''' <param name="index">Laufendem Index</param>
	Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As IRABenutzer
		Get
			Return MyBase.Item(index)
		End Get
	End Property

	''' <summary>
	''' Gibt den Benutzer zurück, der sich hinter dem Namen verbirgt.
	''' Benutzernamen sind nicht eindeutig, es wird der erste gefundene auf den Suchtext 1:1 passende Benutzer zurückgegeben.
	''' </summary>
	''' <param name="benutzerName">Kompletter Benutzername</param>
	''' <remarks>Es wird ein IRABenutzer-Objekt zurückgegeben, wenn kein Benutzer mit dem angegebenen Namen existiert wird Nothing retourniert.</remarks>
	Default Public Shadows ReadOnly Property Item(ByVal benutzerName As String) As IRABenutzer
		Get
			' The match is exact apart from case. When names repeat, the first user in list order
			' wins.
			Dim users = From user As IRABenutzer In Me Where user.SName.Equals(benutzerName, StringComparison.OrdinalIgnoreCase) Select user
			If users.Count > 0 Then
				Return users.First
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Gibt den Benutzer mit der angeforderten Benutzernummer zurück.
	''' </summary>
	''' <param name="benutzerNr">Benutzernummer des betroffenen Users</param>
	''' <returns>Falls nicht vorhanden wird Nothing zurückgegeben.</returns>
	Public ReadOnly Property ItemBenutzerNummer(ByVal benutzerNr As Integer) As IRABenutzer
		Get
			' Returns Nothing for an unknown number. It throws if the number occurs more than
			' once.
			Return Me.SingleOrDefault(Function(user) user.Benutzernummer.Equals(benutzerNr))
		End Get
	End Property

#End Region
#Region " Public Methods"
	'Wird benötigt für RM/Platz, StammdatenZuordnen
#Region " Add "

	''' <summary>
	''' Fügt einen Benutzer der Liste hinzu. Ist die Benutzernummer bereits vorhanden, wird eine ArgumentException ausgelöst.
	''' Anhand der Benutzernummer wird die Überprüfung des Vorhandenseins festgestellt.
	''' </summary>
	''' <param name="user">Der hinzuzufügende User</param>
	''' <returns>Der Benutzer der neu zur Liste hinzugefügt wurde.</returns>
	Public Function Add(ByVal user As RABenutzer) As RABenutzer
		'Benutzer eintragen
		Dim pos = -1
		RAclsPublic.Instance.TryMonitorInLogFile("Add", {"Eintragen des Users: " & user.Benutzernummer.ToString()})
		' New users take over the list's paths and IP check setting before any checks run.
		user._DatPath = mDatPath
		user._PoolPath = mPoolPath
		user.IPPruefung = mIPAdressenPruefung
		' A number of zero or below is replaced by the lowest free number from 1 to 250. For
		' example, with users 1, 2 and 4 the new user gets 3, and an empty abbreviation becomes
		' "??". If all 250 numbers are taken, the number is left as it is.
		If user.Benutzernummer <= 0 Then
			' evtl. letzte User auf K3 vor 20.07.2001, Nummernvergabe
			For i = 1 To 250
				If (ItemBenutzerNummer(i) Is Nothing) Then
					user.Benutzernummer = i
					If (user.BenutzerKuerzel.Length = 0) Then user.BenutzerKuerzel = "??"
					Exit For
				End If
			Next i
		End If
		' An empty name becomes "Benutzer " plus the number, e.g. "Benutzer 3".
		If user.SName.Length = 0 Then
			user.SName = "Benutzer " & user.Benutzernummer.ToString()
		End If
		' A duplicate number throws an ArgumentException before the list is touched.
		Dim exist = (From u As IRABenutzer In Me
					 Where u.Benutzernummer.Equals(user.Benutzernummer) Select u).Count <> 0
		If exist Then
			Throw New ArgumentException(
				"Das Element wurde bereits hinzugefügt. Schlüssel im  Wörterbuch: """ & user.Benutzernummer.ToString() &
				""" Hinzuzufügender Schlüssel: """ & user.Benutzernummer.ToString() & """")
		End If
		If exist = False Then
			' Finds the first user with a larger number and inserts before it, which keeps the
			' list in ascending order. Example: for 1, 3, 7 and a new 5, pos is 2; with no larger
			' number the user is appended.
			For i As Integer = 0 To Count - 1
				If Item(i).Benutzernummer > user.Benutzernummer Then
					pos = i
					Exit For
				End If
			Next
		End If
		If pos > -1 Then
			If (Not exist) Then
				' Adding a number again after removing it cancels that number's pending directory
				' deletion.
				If mLoeschDic.ContainsKey(user.Benutzernummer) Then mLoeschDic.Remove(user.Benutzernummer)
			End If
			MyBase.Insert(pos, user)
			mChanged = True
			' _Added makes WriteBenutzer create the user's directories and Datum files at the next
			' save.
			user._Added = True
		Else
			If (Not exist) Then
				If mLoeschDic.ContainsKey(user.Benutzernummer) Then mLoeschDic.Remove(user.Benutzernummer)
			End If
			MyBase.Add(DirectCast(user, IRABenutzer))
			mChanged = True
			user._Added = True
		End If
		Return user
	End Function

	Public Function Exists(ByVal benutzerNr As Integer) As Boolean
		Return (From user As IRABenutzer In Me
				Where user.Benutzernummer.Equals(benutzerNr) Select user).Count > 0
	End Function
#End Region

	''' <summary>
	''' Returns a new list snapshot, so later changes to this collection do not show in it.
	''' </summary>
	Public Function Filter(ByVal predicate As Func(Of IRABenutzer, Boolean)) As IList(Of IRABenutzer)
		Return (From user As IRABenutzer In Me Where predicate(user)).ToList
	End Function

	Public Function FilterNet20(ByVal [match] As Predicate(Of IRABenutzer)) As IList(Of IRABenutzer)
		' Copies the users into a List and lets List.FindAll apply the Predicate.
		Return [Enumerable].ToList(Of IRABenutzer)(Me).FindAll([match])
	End Function

	''' <summary>
	''' Unknown numbers are ignored. A removed user is remembered in mLoeschDic, and its directories
	''' are deleted only at the next WriteBenutzer.
	''' </summary>
	Public Overloads Sub Remove(ByVal benutzerNr As Integer)
		Dim ok = False
		Dim poolUser = ItemBenutzerNummer(benutzerNr)
		If poolUser Is Nothing Then
			Return
		End If

		RAclsPublic.Instance.TryMonitorInLogFile("Remove", {"User mit Nummer: " & benutzerNr.ToString() & " löschen."})
		If Not poolUser Is Nothing Then
			If Not mLoeschDic.ContainsKey(benutzerNr) Then
				mLoeschDic.Add(benutzerNr, poolUser)
			End If

			MyBase.Remove(poolUser)
			ok = True
			mChanged = ok
		End If
		If ok Then RARuntime.Instance.Trace("Remove", New String() {"User mit Nummer: " & benutzerNr.ToString() & " zum löschen vorgemerkt."})
	End Sub

	''' <summary>
	''' Deletes pool\Benutzer\number, and only if that succeeded, the file numberDatum in the pool
	''' root, appending a line to protocol for each deletion. It returns True when the directory is
	''' missing and False only on an exception, which is traced.
	''' </summary>
	Private Shared Function KillUserPath(ByVal pathToDelete As String, ByVal userNumber As Integer, ByVal protocol As System.Text.StringBuilder) As Boolean
		Try
			If KillUserPath(Path.Combine(pathToDelete, "Benutzer\" & userNumber.ToString())) = True Then
				protocol.Append(Path.Combine(pathToDelete, "Benutzer\" & userNumber.ToString()) & " gelöscht." & Environment.NewLine)
				If File.Exists(Path.Combine(pathToDelete, userNumber.ToString() & "Datum")) Then
					File.Delete(Path.Combine(pathToDelete, userNumber.ToString() & "Datum"))
					protocol.Append(Path.Combine(pathToDelete, userNumber.ToString() & "Datum") & " gelöscht." & Environment.NewLine)
				End If
			End If
			Return True
		Catch ex As Exception
			RARuntime.Instance.Trace("KillUserPath", New String() {"Fehler beim Löschen des Benutzerverzeichnisses " & Path.Combine(pathToDelete, "Benutzer\" & userNumber.ToString()) & ":" & Environment.NewLine & ex.ToString()})
			Return False
		End Try
	End Function

	''' <summary>
	''' Löschen eines Pfades (rekursiv).
	''' </summary>
	''' <param name="pathToDelete">Der zu löschende Pfad.</param>
	''' <returns>Erfolg oder Misserfolg?</returns>
	Private Shared Function KillUserPath(ByVal pathToDelete As String) As Boolean
		' Deletes depth first: the files, then each subdirectory recursively, then the directory
		' itself. It returns False when the directory does not exist or on any exception.
		Try
			If Directory.Exists(pathToDelete) Then
				Dim files As String() = Directory.GetFiles(pathToDelete)
				For i As Integer = 0 To files.Length - 1
					If File.Exists(files(i)) Then File.Delete(files(i))
				Next
				Dim subdirs As String() = Directory.GetDirectories(pathToDelete)
				For i As Integer = 0 To subdirs.Length - 1
					If KillUserPath(subdirs(i)) Then
						' The recursive call has already removed the subdirectory, so the Exists
						' check prevents a second delete.
						If Directory.Exists(subdirs(i)) Then Directory.Delete(subdirs(i))
					End If
				Next
				Directory.Delete(pathToDelete)
				Return True
			Else
				Return False
			End If
		Catch exc As Exception
			RARuntime.Instance.Trace("KillUserPath", New String() {exc.Message & Environment.NewLine & exc.StackTrace})
			Return False
		End Try
	End Function

	''' <summary>
	''' Reimports the INI into the current list. Numbers already present are skipped by the import,
	''' so existing entries keep their values.
	''' </summary>
	Public Function ReadBenutzer() As Boolean
		Return ImportUsersFromIni()
	End Function

	''' <summary>
	''' Speichert die Benutzerliste und löscht die Struktur entfernter Benutzer.
	''' </summary>
	''' <returns>Erfolgreich gespeichert oder nicht.</returns>
	''' <remarks>Hier wird auch die Benutzer.ini neu erstellt.</remarks>
	Public Function WriteBenutzer(Optional ByVal bDecrypt As Boolean = True) As Boolean
		Dim ok = False
		Dim filePath As String
		Dim protokoll As New System.Text.StringBuilder
		RARuntime.Instance.Trace(XPtraceSysDebug.cmnt, "WriteBenutzer", New String() {"RABenutzerListe speichern"})
		RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", True, "IN")
		Dim bno As Network
		' Holds the runtime user number because the per-user loop switches lNummer to each user;
		' the Finally block restores it.
		Dim bnr As Integer = RARuntime.Instance.RABenutzer.lNummer
		Try
			'Gibt es überhaupt Veränderungen gegenüber dem Ausgangszustand?
			If Not (HasChanged() OrElse mChanged) Then
				RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "OUT", "No changes")
				Return True
			End If

			' Picks the INI target: data path\benutzer\BENUTZER.INI when a user file is known or
			' on a VPN workstation, otherwise mUserFile. mUserFile follows the choice, so the XML
			' lands beside the same file.
			If Not String.IsNullOrEmpty(mUserFile) OrElse UseVPNWks Then
				filePath = Path.Combine(mDatPath, "benutzer", "BENUTZER.INI")
				mUserFile = filePath
			Else
				filePath = mUserFile
			End If
			' before making changes, backup existing files
			TryBackupBasicFiles()

			bnr = RARuntime.Instance.RABenutzer.lNummer
			RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "FilePath=" & filePath, "BenutzerNr=" & bnr.ToString())
			' Löschen der User Struktur mit Protokoll
			DeleteUserStructure(protokoll)
			RARuntime.Instance.Trace("Benutzerumschaltung vorbereiten.")
			RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
			Dim pool As DatenPoolCollection = mDatenpools
			'*** Erstellen der BENUTZER.INI
			'INI-Datei wird weiter unten geschrieben
			Dim sb = New System.Text.StringBuilder
			Dim prozent As Double
			Dim usedPoolPath As String = mPoolPath
			Dim bcea As SavingProcessEventArgs

			' All the following per-user work needs at least one user. With an empty list and
			' mChanged set, only the INI step below runs, and it writes an empty file.
			If Count > 0 Then
				' Progress share per user. With 4 users, prozent is 25 and the reported values are
				' 0, 25, 50 and 75; the loop never reports 100.
				prozent = 100 / Count

				' Rewrites the pools' rights INIs, but only if a password changed since the last
				' save.
				SaveDatenPoolRechte(bDecrypt, protokoll)
				RARuntime.Instance.Trace("WriteBenutzer", "Benutzer.ini erstellen")
				RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "Benutzer.ini erstellen")
				RaiseEvent StatusMessage("WriteBenutzer: Benutzer.ini erstellen")
				Dim bf As New FileInfo(mUserFile)
				bno = Nothing
				' A Network instance with timeout 50 is created only when IP addresses are
				' checked. The XML writer and GetMachineNameForIni both receive it.
				If mIPAdressenPruefung Then
					bno = New Network()
					bno.TimeOut = 50
				End If
				RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "Benutzer.xml erstellen")
				XmlProperties.WriteUserListXml(Me, bf.FullName.Replace(bf.Extension, ".xml"), UserListInfo, bno, mIPAdressenPruefung)
				RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "Benutzer.xml erstellt")
				For i As Integer = 0 To Count - 1
					bcea = New SavingProcessEventArgs()
					bcea._Prozent = Convert.ToInt32(i * prozent)
					RaiseEvent SaveProgress(Me, bcea)

					RARuntime.Instance.Trace("WriteBenutzer", {"Benutzer.ini erstellen", (i + 1).ToString() & "/" & Count & " Benutzer"})
					RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", {"Benutzer.ini erstellen", (i + 1).ToString() & "/" & Count & " Benutzer"})

					' Each user becomes a section "[number]" followed by key=value lines, and
					' empty values are left out. Office AnwaltsAP, Typ and MachineName are always
					' written. Password-like fields equal to the literal !" are skipped.
					With Me(i)
						sb.Append("[" & .Benutzernummer.ToString() & "]" & Environment.NewLine)
						If Not String.IsNullOrEmpty(.SName) Then sb.Append("Name=" & .SName & Environment.NewLine)
						If (Not ._Passwort Is Nothing) AndAlso Not ._Passwort = "!""" Then sb.Append("Passwort=" & ._Passwort & Environment.NewLine)
						If Not String.IsNullOrEmpty(.Durchwahl) Then sb.Append("Durchwahl=" & .Durchwahl & Environment.NewLine)
						If Not String.IsNullOrEmpty(.OKennung) Then sb.Append("OKennung=" & .OKennung & Environment.NewLine)
						If (Not ._OCP101PCP Is Nothing) AndAlso Not ._OCP101PCP = "!""" Then sb.Append("OCP101PCO=" & ._OCP101PCP & Environment.NewLine)
						If Not String.IsNullOrEmpty(.RAOKennung) Then sb.Append("RAOKennung=" & .RAOKennung & Environment.NewLine)
						If (Not ._RAOC2COAR Is Nothing) AndAlso Not ._RAOC2COAR = "!""" Then sb.Append("RAOC2COAR=" & ._RAOC2COAR & Environment.NewLine)
						If Not String.IsNullOrEmpty(.Notiz) Then sb.Append("Notiz=" & .Notiz & Environment.NewLine)
						If Not .BenutzerGUID.Equals(Guid.Empty) Then sb.Append("BenutzerGUID=" & .BenutzerGUID.ToString() & Environment.NewLine)
						sb.Append("Office AnwaltsAP=" & If(.bOfficeAAP, "ja", "nein") & Environment.NewLine)
						If Not String.IsNullOrEmpty(.sRAEName) Then sb.Append("RAEName=" & .sRAEName & Environment.NewLine)
						sb.Append("Typ=" & GetUserTypeForIni(Me(i)) & Environment.NewLine)
						sb.Append("MachineName=" & GetMachineNameForIni(Me(i), bno, mIPAdressenPruefung) & Environment.NewLine)
						If Not String.IsNullOrEmpty(.EName) Then sb.Append("EName=" & .EName & Environment.NewLine)
						If Not String.IsNullOrEmpty(.Titel) Then sb.Append("Titel=" & .Titel & Environment.NewLine)
						If Not String.IsNullOrEmpty(.Vorname) Then sb.Append("Vorname=" & .Vorname & Environment.NewLine)
						If Not String.IsNullOrEmpty(.Nachname) Then sb.Append("Nachname=" & .Nachname & Environment.NewLine)
						If Not String.IsNullOrEmpty(.EMail) Then sb.Append("EMail=" & .EMail & Environment.NewLine)
						If Not String.IsNullOrEmpty(.Standort) Then sb.Append("Standort=" & .Standort & Environment.NewLine)
						If Not String.IsNullOrEmpty(.VidyoDurchwahl) Then sb.Append("VidyoDurchwahl=" & .VidyoDurchwahl & Environment.NewLine)
						If Not String.IsNullOrEmpty(.AdressNr) Then sb.Append("AdressNr=" & .AdressNr & Environment.NewLine)
						If Not .ChangedAt = DateTime.MinValue Then sb.Append("ChangedAt=" & .ChangedAt.ToString() & Environment.NewLine)
						If Not String.IsNullOrEmpty(.SecumonNr) Then sb.Append("SecumonNr=" & .SecumonNr & Environment.NewLine)
						If Not String.IsNullOrEmpty(.SecumonPath) Then sb.Append("SecumonPath=" & .SecumonPath & Environment.NewLine)
						If Not String.IsNullOrEmpty(.RAOKdNr) Then sb.Append("RAOKdNr=" & .RAOKdNr & Environment.NewLine)

						' The runtime user number is switched to this user before the per-user
						' directory and file work.
						RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
						RARuntime.Instance.RABenutzer.lNummer = .Benutzernummer
						' Only new users and users whose abbreviation changed get directories,
						' Datum files and an abbreviation write.
						If ._KuerzelChanged OrElse ._Added Then
							' Verzeichnisse anlegen
							CreateUserDirectory(Me(i).Benutzernummer)
							' A missing numberDatum file is created as a copy of the shared Datum
							' file when that file exists and is not empty. Otherwise it is a
							' zero-filled file of 20480 bytes. Only in this case is the
							' abbreviation written for the data path.
							If Not File.Exists(Path.Combine(mDatPath, CStr(Me(i).Benutzernummer) & "Datum")) Then
								If File.Exists(Path.Combine(mDatPath, "Datum")) AndAlso
								   (New FileInfo(Path.Combine(mDatPath, "Datum")).Length > 0) Then
									File.Copy(Path.Combine(mDatPath, "Datum"), Path.Combine(mDatPath, CStr(Me(i).Benutzernummer) & "Datum"))
								Else
									Dim FullFileName As String = Path.Combine(mDatPath, CStr(Me(i).Benutzernummer) & "Datum")
									Dim datumContent As Byte() = New Byte(20479) {}
									Dim stream As New FileStream(FullFileName, FileMode.Create)
									Dim binWrite As New BinaryWriter(stream)
									binWrite.Write(datumContent, 0, datumContent.Length)
									binWrite.Close()
									stream.Close()
								End If
								RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
								RARuntime.Instance.RAPlatz.sPoolPath = mDatPath
								RARuntime.Instance.RAWriteDatDollar(116, ConvertTo850(Me(i).BenutzerKuerzel))
							End If
							' For each pool that BeforeSaveDatenpool does not cancel, the step
							' creates the user directory and copies the Datum file if it is
							' absent; copy errors are ignored. It then writes the abbreviation
							' with the pool path set to sPath minus its last character, e.g.
							' "E:\pool\" becomes "E:\pool".
							For folder As Integer = 0 To pool.Count - 1
								Dim cea As New CancelEventArgs(False)
								RaiseEvent BeforeSaveDatenpool(pool(folder), cea)
								If cea.Cancel Then Continue For
								With pool(folder)
									msStats = "Datenpool " & .sDatenPoolName & " wird verarbeitet (Schritt 2)"
									CreateUserDirectory(.sPath, Me(i).Benutzernummer)
									Try
										If Not File.Exists(Path.Combine(.sPath, CStr(Me(i).Benutzernummer) & "Datum")) Then
											File.Copy(Path.Combine(mDatPath, CStr(Me(i).Benutzernummer) & "Datum"), Path.Combine(.sPath, CStr(Me(i).Benutzernummer) & "Datum"))
										End If
									Catch exc1 As Exception
									End Try
									RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
									RARuntime.Instance.RAPlatz.sPoolPath = mDatPath
									RARuntime.Instance.RAPlatz.sPoolPath = .sPath.Substring(0, .sPath.Length - 1)
									RARuntime.Instance.RAWriteDatDollar(116, ConvertTo850(Me(i).BenutzerKuerzel))
								End With
							Next
						End If
						' The pool path is restored after each user, and the user's _Changed is
						' cleared. Then, if 32PA.INI has RechteChiffriert set for the user and the
						' password is empty, that entry is removed.
						RARuntime.Instance.RAPlatz.sPoolPath = usedPoolPath
						._Changed = False
						' Löschen des temporären Rechte-Flag
						If RARuntime.Instance.RAGetProfileBoolean(.Benutzernummer.ToString(), "RechteChiffriert", False, "32PA.INI") And String.IsNullOrEmpty(.Passwort) Then RARuntime.Instance.RAPutProfile(.Benutzernummer.ToString(), "RechteChiffriert", Nothing, "32PA.INI")
					End With
				Next i
			End If
			' Rotates the backups before writing: an existing .SIC is deleted, .BAK becomes .SIC
			' and the current INI becomes .BAK. The new content is then written to the upper-cased
			' path in the system default encoding. Exceptions in this block are swallowed.
			If mChanged Then
				Try
					If File.Exists(filePath) Then
						RaiseEvent StatusMessage(Me.msStats & ", alte Benutzer.ini sichern")
						RARuntime.Instance.Trace("Alte Benutzer.ini sichern", New String() {filePath})
						RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "alte Benutzer.ini sichern", filePath)
						If File.Exists(filePath.Replace(".INI", ".BAK")) Then
							If File.Exists(filePath.Replace(".INI", ".SIC")) Then
								File.Delete(filePath.Replace(".INI", ".SIC"))
							End If
							File.Move(filePath.Replace(".INI", ".BAK"), filePath.Replace(".INI", ".SIC"))
						End If
						File.Move(filePath, filePath.Replace(".INI", ".BAK"))
					End If
					RaiseEvent StatusMessage(Me.msStats & ", Benutzer.ini Schreiben")
					Using sW As StreamWriter = New StreamWriter(filePath.ToUpper(), False, System.Text.Encoding.Default)
						sW.Write(sb.ToString())
					End Using
					TryBackupBasicFiles()
				Catch
				End Try
			End If
			' Once the steps above finish, the list flag is cleared and success is reported.
			mChanged = False
			ok = True
		Catch exc As Exception
			ok = False
			RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "ERR", exc.Message)
		Finally
			' Runs on success and on error: the pool path goes back to mPoolPath and the runtime
			' user number to bnr, inside a change/reset bracket.
			RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
			RARuntime.Instance.RAPlatz.sPoolPath = mPoolPath
			RARuntime.Instance.RABenutzer.lNummer = bnr
			RARuntime.Instance.RAChangeProperties = RAChangeProperties.reset
		End Try
		RARuntime.Instance.Trace(XPtraceSysDebug.schr, "WriteBenutzer", "Speichern " & If(ok, String.Empty, "nicht ") & "erfolgreich!")
		RAclsPublic.Instance.TryMonitorInLogFile("WriteBenutzer", "OUT", "Speichern " & If(ok, String.Empty, "nicht ") & "erfolgreich!")
		Return ok
	End Function

	''' <summary>
	''' Returns the Typ code for the INI: 0 for Nothing or a user who is not a main user, 1 for a
	''' main user, and 2 for a main user who is also mobile.
	''' </summary>
	Friend Shared Function GetUserTypeForIni(ByVal user As IRABenutzer) As Integer
		If user Is Nothing Then
			Return 0
		ElseIf user.IsHauptbenutzer = False Then
			Return 0
		Else
			Return If(user.IsMobilerBenutzer, 2, 1)
		End If
	End Function

	Friend Shared Function GetMachineNameForIni(ByVal user As IRABenutzer, ByVal ipTest As Network, ByVal checkIpAddresses As Boolean) As String
		If user Is Nothing Then
			Return String.Empty
		End If
		Dim machinenList As String = String.Empty

		If String.IsNullOrEmpty(user.MachineName) = False Then
			If (Not user.MachineIP Is Nothing) Then
				machinenList = user.MachineName
				If (user.MachineIP.Length > 0) Then
					For z As Integer = 0 To user.MachineIP.Length - 1
						machinenList = machinenList & "," & user.MachineIP(z).ToString()
					Next z
				Else
					machinenList = machinenList & ","
				End If
			Else
				machinenList = user.MachineName & ","
			End If
		ElseIf Not user.MachineIP Is Nothing Then
			Dim ipString As New System.Text.StringBuilder
			Dim s As String = String.Empty
			If user.MachineIP.Length > 0 Then
				If ipTest Is Nothing Then
					' Without a given Network instance, one with timeout 50 is created here when
					' checking is on.
					If checkIpAddresses Then
						ipTest = New Network()
						ipTest.TimeOut = 50
					End If
				End If
				For z As Integer = 0 To user.MachineIP.Length - 1
					If checkIpAddresses Then
						Try
							If ipTest.Ping(user.MachineIP(z).ToString()) Then
								s = System.Net.Dns.GetHostEntry(user.MachineIP(z)).HostName.Split(New Char() {"."c})(0)
								ipString.Append("," & user.MachineIP(z).ToString())
							End If
						Catch exc As Exception
						End Try
					Else
						ipString.Append("," & user.MachineIP(z).ToString())
					End If
				Next z
				' Stays empty when no IP survives the checks.
				If (s.Length > 0 OrElse ipString.Length > 0) Then
					machinenList = s & ipString.ToString()
				End If
			End If
		End If

		Return machinenList
	End Function

	''' <summary>
	''' Löscht die Struktur der Benutzer (Verzeichnisse) falls erforderlich. 
	''' </summary>
	''' <param name="protokoll">Speichert Informationen in ein Protokoll</param>
	Private Sub DeleteUserStructure(ByVal protokoll As System.Text.StringBuilder)
		Dim ri As IRABenutzer
		RARuntime.Instance.Trace("Löschen der Benutzerstruktur")
		RAclsPublic.Instance.TryMonitorInLogFile("DeleteUserStructure", "IN")
		' For each removed user, the directories are deleted in every pool not cancelled by
		' BeforeSaveDatenpool, or in the data path when there are no pools.
		If mLoeschDic.Count > 0 Then
			For Each eintrag As Integer In mLoeschDic.Keys
				ri = mLoeschDic(eintrag)
				RaiseEvent StatusMessage("Löschen der Benutzerstruktur des Benutzers " & ri.Benutzernummer.ToString())
				RARuntime.Instance.Trace("Löschen der Benutzerstruktur", New String() {"Benutzer " & ri.Benutzernummer.ToString()})
				RAclsPublic.Instance.TryMonitorInLogFile("DeleteUserStructure", New String() {"Delete user structure " & ri.Benutzernummer.ToString()})

				If mDatenpools.Count > 0 Then
					For index As Integer = 0 To mDatenpools.Count - 1
						Dim cea As New CancelEventArgs(False)
						RaiseEvent BeforeSaveDatenpool(mDatenpools.Item(index), cea)
						If cea.Cancel Then Continue For
						KillUserPath(mDatenpools(index).sPath, ri.Benutzernummer, protokoll)
					Next
				Else
					KillUserPath(mDatPath, ri.Benutzernummer, protokoll)
				End If
			Next eintrag
		End If
		RAclsPublic.Instance.TryMonitorInLogFile("DeleteUserStructure", "OUT")
	End Sub

	''' <summary>
	''' Speichert die Rechte in die jeweiligen Datenpools.
	''' </summary>
	Private Sub SaveDatenPoolRechte(ByVal bDecrypt As Boolean, ByVal protokoll As System.Text.StringBuilder)
		' The flag is cleared before the loop, so a pool that fails is not retried at the next
		' save unless a password changes again.
		If Not mPasswortChanged Then
			Return
		End If
		mPasswortChanged = False

		For Each info As DatenPoolInfo In mDatenpools
			Dim cea As New CancelEventArgs(False)
			RaiseEvent BeforeSaveDatenpool(info, cea)
			If cea.Cancel Then Continue For

			With info
				msStats = "Datenpool " & .sDatenPoolName & " wird verarbeitet (1)"
				RARuntime.Instance.Trace("WriteBenutzer", msStats)
				RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.SaveDatenPoolRechte", msStats)
				WriteRechteIni(info.sPath, bDecrypt, True)
			End With
		Next
	End Sub

	''' <summary>
	''' Backs up the pool's rights INI, then has a new Rechte for that pool write the pairs of user
	''' number and password, in ascending number order. Exceptions are swallowed.
	''' </summary>
	Private Function WriteRechteIni(ByVal poolPath As String, ByVal bDecrypt As Boolean,
			ByVal readFromFile As Boolean) As Boolean
		Dim ok As Boolean = False

		Try
			RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.WriteRechteIni", poolPath, "decrypt=" & bDecrypt)
			BackupRechteIni(Path.Combine(poolPath, mRightsFile))
			Dim rechte As New Rechte(mDatPath, poolPath, True, bDecrypt, readFromFile)

			Dim userPwds = (From user As IRABenutzer In Me
							Order By user.Benutzernummer
							Select New KeyValuePair(Of Integer, String)(user.Benutzernummer, user.Passwort)).ToList()

			rechte.WriteRechteIni(userPwds)

		Catch exc As Exception
		End Try
		Return ok
	End Function

	''' <summary>
	''' Keeps two generations. An existing .BAK is copied to .SIC, replacing any old .SIC, and then
	''' the INI is copied to .BAK; the INI itself stays. Example: "P:\POOL\RECHTE.INI" becomes
	''' "P:\POOL\RECHTE.BAK".
	''' </summary>
	Private Shared Sub BackupRechteIni(ByVal rechteIniFullName As String)
		If Not File.Exists(rechteIniFullName) Then
			Return
		End If
		Dim rechteBakFile = rechteIniFullName.Replace("INI", "BAK")
		Dim rechteSicFile = rechteIniFullName.Replace("INI", "SIC")
		RAclsPublic.Instance.TryMonitorInLogFile("RABenutzerListe.BackupRechteIni", rechteIniFullName)
		If File.Exists(rechteBakFile) Then
			If File.Exists(rechteSicFile) Then
				File.Delete(rechteSicFile)
			End If
			File.Copy(rechteBakFile, rechteSicFile)
			File.Delete(rechteBakFile)
		End If
		File.Copy(rechteIniFullName, rechteBakFile)
	End Sub

	Private Function CreateUserDirectory(ByVal pool As String, ByVal userNumber As Integer) As Boolean
		Try
			Dim userPath As String
			' An empty pool string means the data path. The directory is created only if it is
			' missing, and any exception returns False.
			If pool.Length > 0 Then
				userPath = Path.Combine(Path.Combine(pool, "Benutzer"), userNumber.ToString())
			Else
				userPath = Path.Combine(Path.Combine(mDatPath, "Benutzer"), userNumber.ToString())
			End If
			If Not Directory.Exists(userPath) Then Directory.CreateDirectory(userPath)
			Return True
		Catch exc As Exception
			Return False
		End Try
	End Function

	Private Function CreateUserDirectory(ByVal userNumber As Integer) As Boolean
		Return CreateUserDirectory("", userNumber)
	End Function

#End Region

#Region " Private Methods"

	''' <summary>
	''' Laden der Benutzer aus der INI. 
	''' </summary>
	''' <returns>Erfolgreich geladen oder nicht.</returns>
	Public Function LoadUsersFromIni() As Boolean
		Return ImportUsersFromIni()
	End Function

	Private Function ImportUsersFromIni() As Boolean
		Return ImportUsersFromIni(True)
	End Function

	Private Function ImportUsersFromIni(ByVal benutzerRechteEinlesen As Boolean) As Boolean
		Try
			RAclsPublic.Instance.TryMonitorInLogFile("ImportUsersFromIni", "IN")
			Logger.Debug((XPtraceSysDebug.cmnt), New String() {"ImportUsersFromIni"})
			' fastPath is always True. The data path's Benutzer subdirectories are listed once. If
			' that listing fails, gotFullInfo stays False and each user's directory is checked one
			' by one instead.
			Dim fastPath As Boolean = True
			Dim gotFullInfo = False
			Dim fullInfoDirEntries As String() = New String() {}
			Try
				If fastPath Then
					fullInfoDirEntries = Directory.GetDirectories(Path.Combine(mDatPath, "Benutzer"))
					gotFullInfo = True
				End If
			Catch ex As Exception
				Logger.Debug("ex in fast path check prep", ex)
			End Try

			Dim bOK As Boolean = False
			mbIntern = True
			Dim lakt As Integer, lFakt As Integer
			Try
				'*****************************************
				'* Ramsact-Datei lesen und Pool einlesen *
				'*****************************************
				RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
				'Merken des aktuellen Users
				lakt = RARuntime.Instance.RABenutzer.lNummer
				Using iniReader = New IniReader(mUserFile, False, False)
					' starten der Pools
					Dim captions = iniReader.GetCaptions()
					' Every section caption counts toward progress, but only captions that parse
					' as a positive integer become users.
					For Each caption In captions
						lFakt += 1
						Dim nbr As Integer
						If Integer.TryParse(caption, nbr) AndAlso nbr > 0 Then
							Dim userEntries = iniReader.GetEntries(caption)
							Dim userPoolPath As FileInfo = Nothing
							If mBenutzerPools IsNot Nothing Then
								If mBenutzerPools.ContainsKey(nbr) Then userPoolPath = mBenutzerPools(nbr)
							End If
							Dim rechte As Dictionary(Of String, Recht)
							' For users of Typ 1 or 2, or with no Typ at all, the current runtime
							' user can take the rights from mNbRights. This needs status bit value
							' 512, an entry 664 that contains "pb", and non-empty rights there.
							' Every other user gets rights from mRights.
							If (Not userEntries.ContainsKey("Typ")) OrElse userEntries("Typ") = "1" OrElse userEntries("Typ") = "2" Then
								If (lakt = nbr) AndAlso (RARuntime.Instance.RARMXStatus And 512) = 512 Then
									If dat(664).Contains("pb") Then
										If Not mNbRights Is Nothing Then
											If mNbRights.Count > 0 Then
												If mNbRights.GetUserRights(nbr).Count > 0 Then
													rechte = mNbRights.GetUserRights(nbr)
													GoTo WIEDER
												End If
											End If
										End If
									End If
								End If
							End If
							rechte = mRights.GetUserRights(nbr)
WIEDER:
							' A user is loaded only if the directory data path\Benutzer\number
							' exists. The listed paths are built from the same base as
							' GetUserPath, so the case-insensitive Contains can match full paths.
							If If(gotFullInfo, fullInfoDirEntries.Contains(GetUserPath(nbr), StringComparer.OrdinalIgnoreCase), UserPathExists(nbr)) Then
								Dim tmpUser = New RABenutzer(nbr, mDatPath, userEntries, rechte, mDatenpools, mRALoggedInUserFileInfo, userPoolPath, If(fastPath, 0, 1))
								' Numbers already in the list are skipped, which keeps a second
								' import from duplicating users. Add places new ones in number
								' order.
								If Me.ItemBenutzerNummer(tmpUser.Benutzernummer) Is Nothing Then
									tmpUser = Add(tmpUser)
									tmpUser._Changed = False
								End If
							End If
						End If
						' Progress is the share of captions processed so far; e.g. the third of
						' four captions gives 75.
						RaiseEvent LoadProgress(Me, New LoadProcessEventArgs(Convert.ToInt32(100 * lFakt / captions.Count)))
					Next caption
				End Using

				RAclsPublic.Instance.TryMonitorInLogFile("ImportUsersFromIni", "catch xml")
				Dim userIniInfo = New FileInfo(mUserFile)
				' Only XML users whose number is already in the list from the INI are merged.
				Dim xmlUsers = XmlProperties.ReadUserListFromXml(userIniInfo.FullName.Replace(userIniInfo.Extension, ".xml")).Where(Function(user) ItemBenutzerNummer(user.Benutzernummer) IsNot Nothing).Select(Function(user) user).ToList()


				RAclsPublic.Instance.TryMonitorInLogFile("ImportUsersFromIni", "process xml")
				For Each xmlUser As RABenutzer In xmlUsers.Select(Function(item) item)
					Dim user As IRABenutzer = ItemBenutzerNummer(xmlUser.Benutzernummer)
					'Die Aufruffolge liest andernsfalls (hier wird OCP101PCP zurückgesetzt) die alten werte falsch aus!
					With user
						' For UserListInfo.DataVersion below 0.2, the listed user keeps its INI
						' values for the core fields, and only four of them are copied onto the
						' XML object. From 0.2 on, the XML overwrites those core fields. The
						' fields below are always taken from the XML.
						If UserListInfo.DataVersion < 0.2 Then
							xmlUser.OKennung = .OKennung
							xmlUser.OCP101PCP = .OCP101PCP
							xmlUser._OCP101PCP = ._OCP101PCP
							xmlUser.RAOKdNr = .RAOKdNr
						Else
							.BenutzerGUID = xmlUser.BenutzerGUID
							.SName = xmlUser.SName
							.EName = xmlUser.EName
							.Passwort = xmlUser.Passwort
							.Durchwahl = xmlUser.Durchwahl
							.BenutzerKuerzel = xmlUser.BenutzerKuerzel
							.OKennung = xmlUser.OKennung
							.OCP101PCP = xmlUser.OCP101PCP
							._OCP101PCP = xmlUser._OCP101PCP
							.RAOKennung = xmlUser.RAOKennung
							.RAOC2COAR = xmlUser.RAOC2COAR
							._RAOC2COAR = xmlUser._RAOC2COAR
							.Notiz = xmlUser.Notiz
							.bOfficeAAP = xmlUser.bOfficeAAP
							.sRAEName = xmlUser.sRAEName
							.IsMobilerBenutzer = xmlUser.IsMobilerBenutzer
							.IsHauptbenutzer = xmlUser.IsHauptbenutzer
							.RAOKdNr = xmlUser.RAOKdNr
						End If
						.Vorname = xmlUser.Vorname
						.Nachname = xmlUser.Nachname
						.Titel = xmlUser.Titel
						.EMail = xmlUser.EMail
						.Standort = xmlUser.Standort
						.VidyoDurchwahl = xmlUser.VidyoDurchwahl
						.AdressNr = xmlUser.AdressNr
						.ChangedAt = xmlUser.ChangedAt
						.SecumonNr = xmlUser.SecumonNr
						.SecumonPath = xmlUser.SecumonPath
						.RmoServiceSettings = xmlUser.RmoServiceSettings
						' Gives the service settings a back reference to the user they belong to.
						If (.RmoServiceSettings IsNot Nothing) Then .RmoServiceSettings.User = user

						' Cleared so that values merged from the XML do not count as edits at the
						' next WriteBenutzer.
						._Changed = False
					End With
				Next xmlUser

				bOK = True
			Catch exc As Exception
				Logger.Error(XPtraceSysDebug.err, {"ImportUsersFromIni", "Fehler in der benutzer.ini", exc.ToString()})
				RAclsPublic.Instance.TryMonitorInLogFile("ImportUsersFromIni", "ERR", "inner", exc.ToString())
			Finally
				' Runs on success and on error: the import flag is reset, the runtime user is
				' restored if it was switched, and the list is marked unchanged.
				mbIntern = False
				'Wiederherstellen des aktuellen Users
				If Not RARuntime.Instance.RABenutzer.lNummer.Equals(lakt) Then
					RARuntime.Instance.RAChangeProperties = RAChangeProperties.change
					RARuntime.Instance.RABenutzer.lNummer = lakt
					RARuntime.Instance.RAChangeProperties = RAChangeProperties.reset
				End If
				mChanged = False
			End Try
			RAclsPublic.Instance.TryMonitorInLogFile("ImportUsersFromIni", "OUT")
			Logger.Debug(XPtraceSysDebug.schr, {"ImportUsersFromIni OK"})
			Return bOK
		Catch ex As Exception
			RAclsPublic.Instance.TryMonitorInLogFile("ImportUsersFromIni", "ERR", "outer", ex.ToString())
			Logger.Error((XPtraceSysDebug.err), {"ImportUsersFromIni", "outer", ex.ToString()})
		End Try
	End Function

	''' <summary>
	''' Gibt den Pfad ausgbaend vom Daten-Pfad zurück.
	''' </summary>
	''' <param name="userNumber">Benutzernummer</param>
	''' <returns>Den Pfad.</returns>
	Private Function GetUserPath(ByVal userNumber As Integer) As String
		Return Path.Combine(Path.Combine(mDatPath, "Benutzer"), userNumber.ToString())
	End Function

	''' <summary>
	''' Prüft, ob der Benutzerpfad existiert oder nicht.
	''' </summary>
	Private Function UserPathExists(ByVal userNumber As Integer) As Boolean
		Return New DirectoryInfo(Path.Combine(Path.Combine(mDatPath, "Benutzer"), userNumber.ToString())).Exists
	End Function

	Private Function GetLoggedInUsers() As FileInfo()
		' Prüfen ob User im NW angemeldet sind
		If String.IsNullOrEmpty(mDatPath) Then Return New FileInfo() {}
		' Logged-in marker files match rawm*.l0* directly in the data path. Files last written
		' before today are deleted, with errors ignored, and only files written today are
		' returned.
		Dim usrList = New DirectoryInfo(mDatPath).GetFiles(String.Format("rawm{0}", "*.l0*"), SearchOption.TopDirectoryOnly)
		Dim loggedInOlds = From fi As FileInfo In usrList Where fi.LastWriteTime.Date < DateTime.Now.Date Select fi
		For Each fi As FileInfo In loggedInOlds
			Try
				fi.Delete()
			Catch
			End Try
		Next
		Dim loggedIn = New FileInfo() {}
		Dim loggedInnow = From fi As FileInfo In usrList Where fi.LastWriteTime.Date = DateTime.Now.Date Select fi
		If loggedInnow.Count > 0 Then loggedIn = loggedInnow.ToArray()
		Return loggedIn
	End Function

	''' <summary>
	''' Gibt die Pool-Dateien innerhalb des Datenpfades nach ihrer Nummer zurück
	''' </summary>
	Private Function GetDatenPools() As Dictionary(Of Integer, System.IO.FileInfo)
		Dim pools = New Dictionary(Of Integer, System.IO.FileInfo)
		Try
			If String.IsNullOrEmpty(mDatPath) OrElse Not Directory.Exists(mDatPath) Then Return pools
			Dim poolNbr As Integer = 0
			' Takes files whose names end in Pool and whose name minus "pool" is an integer, keyed
			' by Val of the name. Example: "3Pool" gives key 3, while a bare "Pool" is excluded. A
			' repeated key such as "3Pool" and "03Pool" throws, and only the pools added so far
			' are returned.
			Dim poolList = From poolFile As FileInfo In New System.IO.DirectoryInfo(mDatPath).GetFiles("*Pool", SearchOption.TopDirectoryOnly)
						   Where Integer.TryParse(poolFile.Name.ToLower().Replace("pool", String.Empty), poolNbr)
						   Select New With {.Key = Convert.ToInt32(Val(poolFile.Name)), .Value = poolFile}
			For Each de In poolList
				pools.Add(de.Key, de.Value)
			Next
		Catch ex As Exception
			RAclsPublic.Instance.TryMonitorInLogFile("GetDatenPools", "ERR", String.Empty, ex.Message)
		End Try
		Return pools
	End Function

	Private Function HasChanged() As Boolean
		' True if any user is edited, has a changed abbreviation, was added, or has changed
		' service settings.
		Dim result = (From user As IRABenutzer In Me Where user._Changed OrElse user._KuerzelChanged OrElse user._Added OrElse user.RmoServiceSettings.IsChanged Select user).Count > 0
		Return result
	End Function

#End Region

#Region "TSC9-Aktualisierung"
	Public Sub UpdateRmoServiceSettingsIfNecessary()
		' Delegates to the controller singleton, and runs the update only when the controller
		' reports it is needed.
		If Controller.RmoServiceSettings.Instance.HaveToUpdateServiceSettings(Me) Then
			RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoServiceSettingsIfNecessary", True)
			UpdateRmoServiceSettings()
		End If
	End Sub
	Public Sub UpdateRmoServiceSettings()
		RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoServiceSettings", True)
		Controller.RmoServiceSettings.Instance.UpdateServiceSettings(Me)
	End Sub


	Public Sub UpdateRmoServiceSettingsAsync()
		RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoServiceSettingsAsync", True)
		' Same as UpdateRmoServiceSettings, but goes through the controller's asynchronous update.
		Controller.RmoServiceSettings.Instance.UpdateServiceSettingsAsync(Me)
	End Sub

	Public Sub UpdateRmoServiceSettings(ByVal user As IRABenutzer)
		RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoServiceSettings (user)", True)
		' Limits the update to a single user instead of the whole list.
		Controller.RmoServiceSettings.Instance.UpdateServiceSettings(user)
	End Sub

	Public Function HaveToUpdateServiceSettings() As Boolean
		Return Controller.RmoServiceSettings.Instance.HaveToUpdateServiceSettings(Me)
	End Function


#End Region
End Class
