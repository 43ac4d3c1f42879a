' Loads per-user rights from a rights INI file into a bindable list of pairs, each pairing a user
' number with a dictionary of named Recht entries, and can write that list back to the pool
' directory. The constructors either resolve the file from data and pool roots through the shared
' runtime settings or take a file name directly, and they can read the file at once. ReadRechteIni
' either fills users 1 to 250 with fixed values or reads each numeric section through the private
' ReadUserRights, which decrypts and parses the values per user. GetUserRights looks up data that
' has already been loaded, while the public ReadUserRights rereads one user from disk without
' changing the list. SavingProcessEventArgs carries a percentage together with fixed bounds.
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Security.Cryptography
Imports galvolin.common.contracts

''' <summary> liefert die Rechte eines Benutzers, d.h. liefert entscheidene Informationen ueber Funktionalitaeten einer Applikation<br />
''' Rechte sind auf Grund ihrer Bedeutung in RECHTE.INI abgelegt, eine reine Textdatei, die sowohl in DAT als auch in POOL auffindbar sein kann.
''' </summary>
Public Class Rechte
	Inherits BindingList(Of KeyValuePair(Of Integer, Dictionary(Of String, Recht)))

	''' <summary>
	''' Data and pool roots resolved by GetRechteIniPath. They are set only by the path-based
	''' constructors, and WriteRechteIni writes its output into mPoolPath.
	''' </summary>
	Private mDatPath As String
	Private mPoolPath As String
	Private mChanges As Boolean = False
	''' <summary>
	''' When True, values are decrypted on read and encrypted on write, but only for users who have
	''' a password.
	''' </summary>
	Private mDecrypt As Boolean
	''' <summary>
	''' Full path of the file to read. ReadRechteIni may replace it with a local copy, so later
	''' calls of the public ReadUserRights read that copy.
	''' </summary>
	Private mRechteIniFile As String
	Private Const INI_NAME As String = "RECHTE.INI"
	''' <summary>
	''' When True, ReadRechteIni skips both the static-data shortcut and the redirect to a local
	''' copy, so the named file itself is read.
	''' </summary>
	Private _RightsAreAlwaysReadFromFile As Boolean = False

	''' <summary>
	''' Raised once per numeric section while reading from the file. It is not raised when the
	''' static data is built.
	''' </summary>
	Public Event LoadProgress(sender As Object, e As LoadProcessEventArgs)

	''' <summary>
	''' Delegates with RightsAreAlwaysReadFromFile set to False.
	''' </summary>
	Public Sub New(datPath As String, poolPath As String, readRechteIniOnStartup As Boolean, decrypt As Boolean)
		Me.New(datPath, poolPath, readRechteIniOnStartup, decrypt, False)
	End Sub

	''' <summary> constructor with file to read
	''' </summary>
	Public Sub New(rechteIniFile As String, readRechteIniOnStartup As Boolean, decrypt As Boolean)
		' Delegates with RightsAreAlwaysReadFromFile set to False.
		Me.New(rechteIniFile, readRechteIniOnStartup, decrypt, False)

	End Sub

	''' <summary> constructor mit Root-Pfade fuer relative Pfade in Dokument-Namen
	''' </summary>
	Public Sub New(DatPath As String, PoolPath As String, ReadRightsIniOnStartup As Boolean, Decrypt As Boolean, RightsAreAlwaysReadFromFile As Boolean)
		' Resolving the path can change the runtime settings, and this happens before any read.
		Me.mRechteIniFile = GetRechteIniPath(DatPath, PoolPath)
		Me.mDecrypt = Decrypt
		Me._RightsAreAlwaysReadFromFile = RightsAreAlwaysReadFromFile
		' ReadRechteIni appends to the list without clearing it, so calling it again after reading
		' at startup adds a second set of entries; GetUserRights then returns the first one found.
		If (ReadRightsIniOnStartup) Then Me.ReadRechteIni()

	End Sub

	Public Sub New(IniFileName As String, ReadRightsIniOnStartup As Boolean, Decrypt As Boolean, RightsAreAlwaysReadFromFile As Boolean)
		' The name is used as given; mDatPath and mPoolPath stay unset on this path.
		Me.mRechteIniFile = IniFileName
		Me.mDecrypt = Decrypt
		Me._RightsAreAlwaysReadFromFile = RightsAreAlwaysReadFromFile
		If (ReadRightsIniOnStartup) Then Me.ReadRechteIni()

	End Sub

	''' <summary>
	''' Verifies both paths. If they differ from the current settings, it creates the directories
	''' for datPath and stores poolPath in the runtime settings; otherwise the stored setting values
	''' replace both arguments. The file is always looked up in the pool root, and the data root is
	''' used when no pool path is present.
	''' </summary>
	Private Function GetRechteIniPath(datPath As String, poolPath As String) As String
		With RARuntime.Instance.RAPlatz

			Utils.VerifyPath(datPath)
			Utils.VerifyPath(poolPath)

			If Utils.PathesDifferFromSettings(datPath, poolPath) Then
				Utils.CreateRADirectories(datPath)

				' Changes are unlocked only around this single assignment and locked again right
				' after it.
				RARuntime.Instance.RAChangeProperties = galvolin.common.contracts.RAChangeProperties.Unlocked
				RARuntime.Instance.RAPlatz.sPoolPath = poolPath
				RARuntime.Instance.RAChangeProperties = galvolin.common.contracts.RAChangeProperties.Locked
			Else
				datPath = .sDatPath
				poolPath = .sPoolPath
			End If

			mDatPath = datPath
			mPoolPath = poolPath
		End With

		' Example: with no pool path and a data root of X\DAT, the method returns
		' X\DAT\RECHTE.INI.
		If mPoolPath Is Nothing Then mPoolPath = mDatPath
		Return Path.Combine(mPoolPath, INI_NAME)

	End Function

	''' <summary> read the data from current RECHTE.INI 
	''' </summary>
	Public Sub ReadRechteIni()
		' An empty or Nothing file name leaves the list unchanged.
		If Not String.IsNullOrEmpty(mRechteIniFile) Then
			Dim Recht As Recht = Nothing
			Dim rechteDictionary As Dictionary(Of String, Recht)
			Dim userNr As Integer
			' The static branch needs all three conditions: option M is set, reading from the file
			' is not forced, and the file lies under the configured data root (a case-insensitive
			' prefix match).
			If RARuntime.Instance.RADat(696).Contains("M") AndAlso
				Not _RightsAreAlwaysReadFromFile AndAlso
				 mRechteIniFile.StartsWith(RARuntime.Instance.RAPlatz.sDatPath, StringComparison.OrdinalIgnoreCase) Then
				' RECHTE.INI is in Dat dir and option "M" (to use RECHTE.INI information from Dat) is set, use the static data
				For userNr = 1 To 250

					' Each user gets a new dictionary and new Recht objects, so changing one
					' user's entry does not affect another. Value is parsed from the hex text with
					' base 16.
					rechteDictionary = New Dictionary(Of String, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RECHTE"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RECHTEII"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "8"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "32"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "128"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "256"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "512"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "1024"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2048"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "4096"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "16384"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "8388608"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "33554432"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_4"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_16"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_32"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_64"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_512"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_1024"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "2_2048"
					Recht.StringValue = "3FFFFFFF"
					Recht.Value = Convert.ToInt32(Recht.StringValue, 16)
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					' The ALLE entries set only the text value; their Value is left at its
					' default.
					Recht.Bezeichnung = "RADPDPPDAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEAEFAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEAEPAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEAEPIIAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEAJGAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEAPAAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEAREAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAEASBAEAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAZHIIDZIIHZAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)
					Recht = New Recht
					Recht.Bezeichnung = "RAZHIISBIIHZAR"
					Recht.StringValue = "ALLE"
					rechteDictionary.Add(Recht.Bezeichnung, Recht)

					Me.Add(New KeyValuePair(Of Integer, Dictionary(Of String, Recht))(userNr, rechteDictionary))

				Next

			Else
				' regular handling
				If UseVPNWks AndAlso Not _RightsAreAlwaysReadFromFile Then
					' The local path keeps the part of the file path after the root and drops the
					' separator through the +1. For example, a root R and a file R\RECHTE.INI give
					' the local root combined with RECHTE.INI.
					Dim pw As String = String.Empty
					If mRechteIniFile.StartsWith(mvarsDatPath, StringComparison.OrdinalIgnoreCase) Then
						pw = (Path.Combine(VPNWksLocalPath, mRechteIniFile.Substring(mvarsDatPath.Length + 1)))
					ElseIf UseVPNWksDataPool AndAlso mRechteIniFile.StartsWith(mvarsPoolPath, StringComparison.OrdinalIgnoreCase) Then
						pw = Path.Combine(VPNWksLocalPoolPath, mRechteIniFile.Substring(mvarsPoolPath.Length + 1))
					End If
					If pw.Length > 0 AndAlso File.Exists(pw) Then ' nur dann auf die lokale Kopie umlenken, wenn sie vorhanden ist, sonst out-of-office nicht nutzbar
						mRechteIniFile = pw
					End If
				End If
				' regular handling
				Dim iniReader As New IniReader(mRechteIniFile, True, False)
				' A file with no entries leaves the list untouched and writes no log entries.
				If (iniReader.Count >= 1) Then
					RAclsPublic.Instance.TryMonitorInLogFile("Rechte.ReadRechteIni", "IN", mRechteIniFile)
					Dim captions As List(Of String)
					Dim iProgress As Integer = 0
					captions = iniReader.GetCaptions()
					For Each s As String In captions
						iProgress += 1
						' Only numeric section names become users. Other sections are skipped, but
						' they still advance iProgress.
						If IsNumeric(s) Then
							userNr = Convert.ToInt32(s)
							rechteDictionary = ReadUserRights(s, iniReader)
							Me.Add(New KeyValuePair(Of Integer, Dictionary(Of String, Recht))(userNr, rechteDictionary))
							' Progress is the share of sections processed so far. With 4 sections
							' the third reports 100/4*3 = 75; with 3 sections the second gives
							' 66.67, which Convert.ToInt32 rounds to 67. If the last sections are
							' not numeric, no event reports 100.
							RaiseEvent LoadProgress(Me, New LoadProcessEventArgs(Convert.ToInt32(100 / captions.Count * iProgress)))
						End If
					Next
					RAclsPublic.Instance.TryMonitorInLogFile("Rechte.ReadRechteIni", "OUT", mRechteIniFile)
				End If
			End If
		End If
	End Sub

	Private Function ReadUserRights(userNr As String, iniReader As IniReader) As Dictionary(Of String, Recht)

		' The encryption flag comes from the user's entry in 32PA.INI, and the password comes from
		' BENUTZER.INI through RADecodier. Without a password the entries are treated as
		' unencrypted.
		Dim rechtIsEncrypted As Boolean = RARuntime.Instance.RAGetProfileBoolean(userNr, "RechteChiffriert", False, "32PA.INI")
		Dim decryptionPassword As String = RARuntime.Instance.RADecodier(RARuntime.Instance.RAGetProfile(userNr, "Passwort", String.Empty, "BENUTZER.INI"))
		If String.IsNullOrEmpty(decryptionPassword) Then rechtIsEncrypted = False

		Dim racrypto As New RAclsCrypto()
		' One decryptor is created per user and shared by all of that user's entries.
		Dim decryptor As ICryptoTransform = If(rechtIsEncrypted, racrypto.GetDecryptor(decryptionPassword), Nothing)

		Dim rechteDictionary As New Dictionary(Of String, Recht)
		For Each iniEntry As KeyValuePair(Of String, String) In iniReader.GetEntries(userNr)
			Dim newRecht As New Recht
			With newRecht
				.Bezeichnung = iniEntry.Key
				' RawString keeps the original line even when decrypting or parsing fails.
				.RawString = iniEntry.Key & "=" & iniEntry.Value

				' An empty value produces a Recht that has only its name and raw line.
				If Not String.IsNullOrEmpty(iniEntry.Value) Then
					If mDecrypt AndAlso Not String.IsNullOrEmpty(decryptionPassword) Then
						.StringValue = Utils.DecryptString(iniEntry.Value, gbUseRACrypto, rechtIsEncrypted, decryptor)
						If Not String.IsNullOrEmpty(.StringValue) Then
							' Value is set only when VerifyRights accepts the text. Otherwise a
							' warning tagged A is logged and Value keeps its default, while
							' StringValue still holds the decrypted text.
							If Utils.VerifyRights(.StringValue) Then
								.Value = Convert.ToInt32(.StringValue, 16)
							Else
								RAclsPublic.Instance.TryMonitorInLogFile("Rechte.ReadRechteIni", "WARN", $"invalid privilege (A) {userNr} - {iniEntry.Key} ({iniEntry.Value})")
							End If
						End If
					Else
						.StringValue = iniEntry.Value
						' In this branch any exception from checking or parsing is swallowed,
						' which leaves Value unset.
						Try
							If Not String.IsNullOrEmpty(.StringValue) Then
								If Utils.VerifyRights(.StringValue) Then
									.Value = Convert.ToInt32(.StringValue, 16)
								Else
									RAclsPublic.Instance.TryMonitorInLogFile("Rechte.ReadRechteIni", "WARN", $"invalid privilege (B) {userNr} - {iniEntry.Key} ({iniEntry.Value})")
								End If
							End If
						Catch
						End Try
					End If
				End If
				' If a section repeats a key, the first entry is kept and later ones are dropped.
				If Not rechteDictionary.ContainsKey(newRecht.Bezeichnung) Then rechteDictionary.Add(newRecht.Bezeichnung, newRecht)
			End With
		Next iniEntry

		Return rechteDictionary

	End Function

	''' <summary> writes current data to RECHTE.INI</summary>
	''' <param name="userPWs">dictionary with current passwords to protect RECHTE.INI</param>
	''' <remarks>if mDecrypt is false, userPWs must be Nothing!</remarks>
	Friend Function WriteRechteIni(userPWs As List(Of KeyValuePair(Of Integer, String))) As Boolean
		Try
			RARuntime.Instance.Trace(XPtraceSysDebug.XPtraceSysDebugBegin, "Rechte.WriteRechteIni")
			RAclsPublic.Instance.TryMonitorInLogFile("Rechte.WriteRechteIni", "IN")

			Dim builder As New StringBuilder
			Dim sCryptedPR As String = String.Empty
			Dim currentPassword As String
			' The global flag decides whether encryption is possible at all, and it is turned off
			' per user when that user has no password.
			Dim encrypt As Boolean = gbUseRACrypto
			For Each kv As KeyValuePair(Of Integer, Dictionary(Of String, Recht)) In Me
				Dim userNr As Integer
				Dim encryptCurrent As Boolean = encrypt
				userNr = kv.Key
				builder.Append("[")
				builder.Append(userNr.ToString())
				builder.AppendLine("]")
				If userPWs IsNot Nothing Then
					' Takes the first password listed for this user. A user with no password entry
					' gets Nothing and is written in plain text.
					currentPassword = (From entry As KeyValuePair(Of Integer, String) In userPWs Where entry.Key = userNr Select entry.Value).FirstOrDefault
				Else
					currentPassword = Nothing
				End If

				If String.IsNullOrEmpty(currentPassword) Then
					encryptCurrent = False
				End If

				Dim racrypto As New RAclsCrypto()
				' One encryptor is built per user and reused for all of that user's entries.
				Dim encryptor As ICryptoTransform = If(encryptCurrent, racrypto.GetEncryptor(currentPassword), Nothing)
				For Each userRight As KeyValuePair(Of String, Recht) In kv.Value
					Dim recht As Recht = userRight.Value

					' Entries whose value is blank or whitespace are left out completely.
					If Not String.IsNullOrEmpty(recht.StringValue.Trim) Then
						builder.Append(recht.Bezeichnung)
						builder.Append("=")
						' When the user has a password, each value is passed to EncryptString
						' together with the user number and the user's encryptor.
						If Not String.IsNullOrEmpty(currentPassword) Then
							If mDecrypt Then
								sCryptedPR = Utils.EncryptString(recht.StringValue, encryptCurrent, userNr.ToString(), encryptor)
								builder.AppendLine(sCryptedPR)
							End If
						Else
							builder.AppendLine(recht.StringValue)
						End If
					End If
				Next

			Next

			Dim content As String = builder.ToString()
			' Content is empty only when the list has no users, because every user writes a
			' section header. The backup runs before the file is overwritten.
			If Not String.IsNullOrEmpty(content) Then
				Utils.TryBackupBasicFiles()
				RARuntime.Instance.Trace("Rechte.WriteRechteIni", "Update Pool", Path.Combine(mPoolPath, "Rechte.ini"))
				RAclsPublic.Instance.TryMonitorInLogFile("Rechte.WriteRechteIni", "Update Pool", Path.Combine(mPoolPath, "Rechte.ini"))

				File.WriteAllText(Path.Combine(mPoolPath, "Rechte.ini"), content, Encoding.Default)
			End If

			Return True
		Catch ex As Exception
			RARuntime.Instance.Trace(XPtraceSysDebug.XPtraceSysDebugError, "Rechte.WriteRechteIni", ex.Message)
			RAclsPublic.Instance.TryMonitorInLogFile("Rechte.WriteRechteIni", "ERR", String.Empty, ex.Message)
			Return False
		Finally
			RARuntime.Instance.Trace(XPtraceSysDebug.XPtraceSysDebugEnd, "Rechte.WriteRechteIni")
			RAclsPublic.Instance.TryMonitorInLogFile("Rechte.WriteRechteIni", "OUT")
		End Try
	End Function

	''' <summary>
	''' Returns the first dictionary loaded for the user. An unknown user gets a new empty
	''' dictionary that is not added to the list, so any changes made to it are not kept.
	''' </summary>
	Public Function GetUserRights(benutzerNr As Integer) As Dictionary(Of String, Recht)
		Dim query As IEnumerable(Of Dictionary(Of String, Recht)) = From rechteDic As KeyValuePair(Of Integer, Dictionary(Of String, Recht)) In Me
																	Where rechteDic.Key.Equals(benutzerNr)
																	Select rechteDic.Value

		If query.Count > 0 Then
			Return query.First()
		Else
			Return New Dictionary(Of String, Recht)
		End If
	End Function

	''' <summary> reads the rights for a user from RECHTE.INI
	''' </summary>
	''' <param name="userNr">the user number the rights are read for for example 1 for USER</param>
	''' <returns>Dictionary(Of String, Recht) for clients the key is the name, the value is a Recht instance representing one value from the ini file</returns>
	Public Function ReadUserRights(userNr As Integer) As Dictionary(Of String, Recht)
		' Reads the current file on every call and leaves the loaded list unchanged. The user
		' number must be positive.
		If userNr <= 0 Then Throw New ArgumentException("userNr must be > 0")
		Dim iniReader As New IniReader(mRechteIniFile, True, False)
		' A file with no entries gives an empty dictionary instead of throwing.
		If iniReader.Count >= 1 Then
			Return ReadUserRights(userNr.ToString(), iniReader)
		Else
			Return New Dictionary(Of String, Recht)
		End If
	End Function

End Class

''' <summary> Event progress of SetRights method
''' </summary>
Public Class SavingProcessEventArgs
	Inherits EventArgs

	''' <summary> the start value in percent 0% to 100% 
	''' </summary>
	''' <remarks>in this case always 0</remarks>
	Private mMinValue As Int32 = 0

	''' <summary> the end value in percent 0% to 100% 
	''' </summary>
	''' <remarks>in this case always 100</remarks>
	Private mMaxValue As Int32 = 100

	''' <summary> the current value in percent 0% to 100% 
	''' </summary>
	Private mProzent As Int32


	''' <summary>
	''' Always 0, because nothing in this class changes mMinValue.
	''' </summary>
	Public ReadOnly Property MinValue As Int32
		Get
			Return mMinValue
		End Get
	End Property

	''' <summary>
	''' Always 100, because nothing in this class changes mMaxValue.
	''' </summary>
	Public ReadOnly Property MaxValue As Int32
		Get
			Return mMaxValue
		End Get
	End Property

	''' <summary>
	''' Only code in the same assembly can set this value, and the setter does not keep it within
	''' MinValue and MaxValue.
	''' </summary>
	Public Property _Prozent() As Int32
		Get
			Return Me.mProzent
		End Get
		Friend Set(ByVal value As Int32)
			Me.mProzent = value

		End Set
	End Property
End Class
