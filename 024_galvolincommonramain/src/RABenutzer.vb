' Builds a user object from a key/value property dictionary plus a data directory, and exposes it
' with change notifications. Init runs in a fixed order: it sets the user number, then applies the
' dictionary through SetProperties, then derives the user folder and online-marker path in
' SetPathDependentProperties, both of which need the number. The machine entry is split into a
' host name and IP list by SetMachineInfo, which can fill either side from DNS. The user type and
' runtime settings decide the main and mobile flags, and the online state comes from matching the
' marker path against a file list.
Imports System.Drawing
Imports System.IO
Imports System.ComponentModel
Imports System.Net
Imports System.Windows.Forms

Imports galvolin.common.contracts

Public NotInheritable Class RABenutzer
	Inherits RABenutzerBase

	''' <summary>
	''' Leaves every field at its default; nothing is loaded until Init runs.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Always checks that the user folder exists, because Init's verifyPath defaults to True.
	''' </summary>
	Public Sub New(ByVal benutzerNr As Integer, _
				   ByVal datPath As String, _
				   ByVal properties As Dictionary(Of String, String), _
				   ByVal rechte As Dictionary(Of String, Recht), _
				   ByVal datenPools As DatenPoolCollection, _
				   ByVal loggedInUsers As FileInfo(), _
				   ByVal pool As FileInfo)
		Init(benutzerNr, datPath, properties, rechte, datenPools, loggedInUsers, pool)
	End Sub

	''' <summary>
	''' Lets callers inside the assembly skip the folder check, so path-dependent values are set
	''' even when the folder is missing.
	''' </summary>
	Friend Sub New(ByVal benutzerNr As Integer, _
				   ByVal datPath As String, _
				   ByVal properties As Dictionary(Of String, String), _
				   ByVal rechte As Dictionary(Of String, Recht), _
				   ByVal datenPools As DatenPoolCollection, _
				   ByVal loggedInUsers As FileInfo(), _
				   ByVal pool As FileInfo, _
				   ByVal verifyPath As Boolean)
		Init(benutzerNr, datPath, properties, rechte, datenPools, loggedInUsers, pool, verifyPath)
	End Sub

	Private Sub Init(ByVal benutzerNr As Integer, _
					 ByVal datPath As String, _
					 ByVal properties As Dictionary(Of String, String), _
					 ByVal rechte As Dictionary(Of String, Recht), _
					 ByVal datenPools As DatenPoolCollection, _
					 ByVal loggedInUsers As FileInfo(), _
					 ByVal pool As FileInfo, _
					 Optional ByVal verifyPath As Boolean = True)

		' IsInitializing stays True while all values are assigned and is reset only after the path
		' step has finished.
		IsInitializing = True
		Benutzernummer = benutzerNr
		SetProperties(properties)
		SetPathDependentProperties(datPath, rechte, datenPools, loggedInUsers, pool, verifyPath)
		IsInitializing = False

	End Sub

	Private mOCP101PCP As String = "" ' RABenutzercode
#Region "Properties"

	''' <summary>
	''' The field holds the value after it has passed through RACodier, and the getter passes it
	''' back through RADecodier. The setter compares the coded forms ignoring case and only notifies
	''' when they differ.
	''' </summary>
	Public Overrides Property RAOC2COAR() As String
		Get
			Return RARuntime.Instance.RADecodier(mRAOC2COAR)
		End Get
		Set(ByVal value As String)
			If Not mRAOC2COAR.Equals(RARuntime.Instance.RACodier(value), StringComparison.OrdinalIgnoreCase) Then
				mRAOC2COAR = RARuntime.Instance.RACodier(value)
				NotifyPropertyChanged("RAOC2COAR")
			End If
		End Set
	End Property

	''' <summary>
	''' Holds the full path of the online-marker file, which IsBenutzerOnline compares against the
	''' logged-in file list.
	''' </summary>
	Friend Property _BenutzerOnlineString() As String
		Get
			Return mBenutzerOnlineIcon
		End Get
		Set(ByVal value As String)
			If Not mBenutzerOnlineIcon.Equals(value, StringComparison.OrdinalIgnoreCase) Then
				mBenutzerOnlineIcon = value
				NotifyPropertyChanged("_BenutzerOnlineString")
			End If
		End Set
	End Property
	Private mBenutzerOnlineIcon As String = ""
	Private mRAOC2COAR As String = ""

	''' <summary>
	''' Reads the embedded online or offline resource again on each call and returns Nothing if that
	''' resource is not in the assembly.
	''' </summary>
	Public Overrides ReadOnly Property BenutzerOnlineIcon() As Drawing.Icon
		Get
			Dim assem As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
			Dim icon As Icon = Nothing
			Dim resourceName As String = "galvolin.common.ramain.offline.ico"
			If IsBenutzerOnline Then
				resourceName = "galvolin.common.ramain.online.ico"
			End If
			Using oData As IO.Stream = assem.GetManifestResourceStream(resourceName)
				If oData IsNot Nothing Then
					icon = New Icon(oData, 16, 16)
				End If
			End Using

			Return icon
		End Get
	End Property

	''' <summary>
	''' True only when some non-null entry of mRAFileInfo has a FullName equal, ignoring case, to
	''' the stored marker path.
	''' </summary>
	Public Overrides ReadOnly Property IsBenutzerOnline() As Boolean
		Get
			Dim retval = False
			If mRAFileInfo IsNot Nothing Then
				For i As Integer = 0 To mRAFileInfo.Length - 1
					If mRAFileInfo(i) IsNot Nothing Then
						If mRAFileInfo(i).FullName.Equals(mBenutzerOnlineIcon, StringComparison.OrdinalIgnoreCase) Then
							retval = True
							Exit For
						End If
					End If
				Next
			End If
			Return retval
		End Get
	End Property

	''' <summary>
	''' Works like RAOC2COAR: the value is stored in coded form, decoded on read, and a change is
	''' notified only when the coded form changes.
	''' </summary>
	Public Overrides Property OCP101PCP() As String
		Get
			Return RARuntime.Instance.RADecodier(mOCP101PCP)
		End Get
		Set(ByVal value As String)
			If Not mOCP101PCP.Equals(RARuntime.Instance.RACodier(value), StringComparison.OrdinalIgnoreCase) Then
				mOCP101PCP = RARuntime.Instance.RACodier(value)
				NotifyPropertyChanged("OCP101PCP")
			End If
		End Set
	End Property

	Private mMachineName As String = ""
	Private mMachineIPs As IPAddress() = New IPAddress(-1) {}
	Private mMachineInfo As String() = New String(-1) {}

	Friend Overrides Property _MachineInfo() As String()
		Get
			Return mMachineInfo
		End Get
		Set(value As String())
			SetMachineInfo(value)
		End Set
	End Property

	''' <summary>
	''' Notifies only on a change that ignores case, so "PC1" to "pc1" raises no event.
	''' </summary>
	Public Overrides Property MachineName() As String
		Get
			Return mMachineName
		End Get
		Set(value As String)
			If Not mMachineName.Equals(value, StringComparison.OrdinalIgnoreCase) Then
				mMachineName = value
				NotifyPropertyChanged("MachineName")
			End If
		End Set
	End Property

	Public Overrides Property MachineIP() As IPAddress()
		Get
			Try
				If Not mbMachineInfoGelesen Then
					If mMachineIPs Is Nothing OrElse mMachineIPs.Length = 0 Then
						mbMachineInfoGelesen = True
					End If
				End If
				Return mMachineIPs
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
		Set(value As IPAddress())
			' Equals on an array compares references, so assigning a new array with the same
			' addresses still notifies.
			If Not mMachineIPs.Equals(value) Then
				mMachineIPs = value
				NotifyPropertyChanged("MachineIP")
			End If
		End Set
	End Property

	Private Sub SetMachineInfo(value As String())
		Try
			mMachineInfo = value
			' An empty or missing list clears the name and sets the address list to Nothing.
			If value Is Nothing OrElse value.Length = 0 Then
				mMachineName = ""
				mMachineIPs = Nothing
				Return
			End If
			If value.Length > 0 Then
				Dim lIP As IPAddress = Nothing
				Dim IPs As IPAddress() = New IPAddress(-1) {}
				Dim hostEntry As IPHostEntry

				mMachineName = value(0)
				For i As Integer = 1 To value.Length - 1
					Try
						lIP = IPAddress.Parse(value(i))
						If IPs Is Nothing Then
							ReDim Preserve IPs(0)
						Else
							' IPs starts as an empty array, so each parsed address grows it by
							' exactly one slot.
							ReDim Preserve IPs(IPs.Length)
						End If
						IPs(IPs.Length - 1) = lIP
					Catch ex As Exception
					End Try
				Next
				hostEntry = Nothing

				If IPs.Length > 0 Then

					mMachineIPs = IPs
					' Machinename ist nicht bekannt, prüfen wir, ob wir an anderer Stelle etwas hinterlegt haben
					If String.IsNullOrEmpty(mMachineName) AndAlso SystemInformation.Network AndAlso m_IPPruefung Then
						Dim MachineName As String
						Dim chkPing As New Network
						chkPing.TimeOut = 50
						For Each IP As IPAddress In IPs
							If chkPing.Ping(IP.ToString) Then
								hostEntry = Dns.GetHostEntry(IP.ToString)
								MachineName = hostEntry.HostName.Split("."c)(0)
								If Not String.IsNullOrEmpty(MachineName) Then
									mMachineName = MachineName
								End If
							End If
						Next
					End If
				Else
					' wir haben eine Machine ohne eigene IP-Adresse, wir versuchen die Adressen aus der DNS zu bekommen
					If Not String.IsNullOrEmpty(mMachineName) Then
						' With a name but no addresses, a name that answers the ping is resolved
						' forward and its address list is used. Any DNS or ping exception leaves
						' the list as Nothing.
						Try
							If SystemInformation.Network AndAlso m_IPPruefung Then
								Dim chkPing As New Network
								chkPing.TimeOut = 50
								If chkPing.Ping(mMachineName) Then
									hostEntry = Dns.GetHostEntry(mMachineName)
									mMachineIPs = hostEntry.AddressList
								End If
							End If
						Catch ex As Exception
							mMachineIPs = Nothing
						End Try
					End If
				End If
			End If
		Catch ex As Exception
			Console.WriteLine(ex.Message)
		End Try
	End Sub

	Public ReadOnly Property TextSearchString() As String
		Get
			' Uses the unpadded number, so user 7 named "Max" gives "7 Max".
			Return Benutzernummer & " " & SName
		End Get
	End Property
#End Region

	Private Sub SetProperties(ByVal properties As Dictionary(Of String, String))

		' Keys are upper-cased, so matching ignores case; keys that are not listed are ignored.
		' Values are trimmed except for OCP101PCO and CHANGEDAT.
		For Each property_item In properties
			Select Case property_item.Key.ToUpper()
				Case "NAME"
					SName = property_item.Value.Trim()
				Case "PASSWORT"
					_Passwort = property_item.Value.Trim()
				Case "LASTAKTE"
					LastAktenNr = property_item.Value.Trim()
				Case "DURCHWAHL"
					Durchwahl = property_item.Value.Trim()
				Case "OKENNUNG"
					OKennung = property_item.Value.Trim()
				Case "OCP101PCO"
					' The raw value is written to the backing member and then again through the
					' coding setter, which compares it and may notify.
					_OCP101PCP = property_item.Value
					OCP101PCP = property_item.Value

				Case "NOTIZ"
					Notiz = property_item.Value.Trim()
				Case "RAOKENNUNG"
					RAOKennung = property_item.Value.Trim()
				Case "RAOC2COAR"
					_RAOC2COAR = property_item.Value.Trim()
				Case "MACHINENAME"
					' The comma-separated value goes through the _MachineInfo setter, which runs
					' SetMachineInfo and may trigger ping and DNS lookups.
					_MachineInfo = property_item.Value.Trim().Split(","c)
				Case "BENUTZERGUID"
					Try
						' A value that is not a valid GUID is ignored and leaves BenutzerGUID
						' unchanged.
						BenutzerGUID = New Guid(property_item.Value.Trim())
					Catch ex As Exception
					End Try

				Case "OFFICE ANWALTSAP"
					' Anything except "nein" or "false" (ignoring case) enables the flag,
					' including an empty value.
					bOfficeAAP = Not (property_item.Value.Trim.Equals("nein", StringComparison.OrdinalIgnoreCase) OrElse property_item.Value.Trim.Equals("false", StringComparison.OrdinalIgnoreCase))
				Case "RAENAME"
					sRAEName = property_item.Value.Trim()
				Case "ENAME"
					EName = property_item.Value.Trim()
				Case "TITEL"
					Titel = property_item.Value.Trim()
				Case "VORNAME"
					Vorname = property_item.Value.Trim()
				Case "NACHNAME"
					Nachname = property_item.Value.Trim()
				Case "EMAIL"
					EMail = property_item.Value.Trim()
				Case "STANDORT"
					Standort = property_item.Value.Trim()
				Case "VIDYODURCHWAHL"
					VidyoDurchwahl = property_item.Value.Trim()
				Case "ADRESSNR"
					AdressNr = property_item.Value.Trim()
				Case "CHANGEDAT"
					ChangedAt = Convert.ToDateTime(property_item.Value)
				Case "SECUMONNR"
					SecumonNr = property_item.Value.Trim()
				Case "SECUMONPATH"
					SecumonPath = property_item.Value.Trim()
				Case "RAOKDNR"
					RAOKdNr = property_item.Value.Trim()
				Case "TYP"
					SetType(property_item.Value.Trim())
				Case "RMOSERVICESETTINGS"
					SetRmoServiceSettings(property_item.Value.Trim())
			End Select
		Next

	End Sub

	Private Sub SetRmoServiceSettings(value As String)
		If String.IsNullOrEmpty(value) Then
			value = String.Empty
		Else
			value = value.Trim()
		End If
		' A missing value is passed on as String.Empty, so LoadServiceSettings always receives a
		' non-null string.
		Controller.RmoServiceSettings.LoadServiceSettings(Me, value)
	End Sub

	Private Sub SetType(value As String)
		If String.IsNullOrEmpty(value) Then
			value = String.Empty
		Else
			value = value.Trim()
		End If

		' When RADat(696) contains "M", the type value is ignored and the user is both main and
		' mobile.
		If RARuntime.Instance.RADat(696).Contains("M") Then
			Me.IsHauptbenutzer = True
			Me.IsMobilerBenutzer = True
		Else
			' An empty value, "1" or "2" makes a main user, and "0" or "2" makes a mobile user, so
			' "2" sets both flags and "0" sets only mobile.
			Me.IsHauptbenutzer = String.IsNullOrEmpty(value) OrElse value = "1" OrElse value = "2"
			Me.IsMobilerBenutzer = value = "0" OrElse value = "2"
		End If

		' These checks can only clear the main flag. An active mobile box clears it, and an active
		' cloud box clears it only when the NbRechte file exists.
		If Me.IsHauptbenutzer Then
			If SystemInfo.IsMobileBoxActive Then
				Me.IsHauptbenutzer = False
			ElseIf SystemInfo.IsCloudBoxActive Then
				If SystemInfo.IsNbRechteFileExisting Then
					Me.IsHauptbenutzer = False
				End If
			ElseIf PLATTFORM_ERMITTELN.p_xWindowsVersion > RAWindowsVersion.Windows7 OrElse (PLATTFORM_ERMITTELN.p_xWindowsVersion = RAWindowsVersion.Windows7 AndAlso InStr(dat(667), "C") > 0) Then
				' ab Windows 7 darf nicht mehr als nur ein talrevik mit Schreibrechten auf die Datenbasis laufen.
				' der erste startet im Schreib-, der alle anderen im Lese-Modus
				If Me.IsHauptbenutzer AndAlso Me.IsMobilerBenutzer AndAlso SystemInfo.IsNbRechteFileExisting Then
					Me.IsHauptbenutzer = False
				End If
			End If
		End If
	End Sub

	Private Sub SetPathDependentProperties(ByVal datPath As String, _
										   ByVal privileges As Dictionary(Of String, Recht), _
										   ByVal pools As DatenPoolCollection, _
										   ByVal loggedInUsers As FileInfo(), _
										   ByVal poolPath As FileInfo, Optional ByVal verifyPathExists As Boolean = True)

		' The user folder is datPath\Benutzer\<number> with no padding, so user 7 gets
		' "...\Benutzer\7".
		Dim basePath = Path.Combine(datPath, "Benutzer")
		' When the check is on and the folder is missing, none of the path-dependent values are
		' assigned.
		If Not verifyPathExists OrElse Directory.Exists(Path.Combine(basePath, Benutzernummer.ToString())) Then
			BenutzerPfad = Path.Combine(basePath, Benutzernummer.ToString())
			Rechte = privileges
			DatenPools = pools
			OnlineUserList = loggedInUsers

			Pool = poolPath
			If loggedInUsers IsNot Nothing AndAlso loggedInUsers.Length > 0 Then
				' Takes the first file whose name starts with "rawm" plus the three-digit number
				' and ".l0". For user 7 it looks for "rawm007.l0…".
				Dim onlineFile As FileInfo = (From filePath In loggedInUsers Where filePath.Name.StartsWith(String.Format("rawm{0:000}.l0", Benutzernummer)) _
											  Select filePath).FirstOrDefault()
				If onlineFile IsNot Nothing Then
					_BenutzerOnlineString = onlineFile.FullName
				End If
			End If
			If String.IsNullOrEmpty(_BenutzerOnlineString) Then
				' With no match, the marker falls back to datPath\rawm007.l00 for user 7.
				_BenutzerOnlineString = Path.Combine(datPath, String.Format("rawm{0:000}.l00", Benutzernummer))
			End If

		End If
	End Sub

	''' <summary>
	''' Pads the number to three digits and adds first and last name, else the last name alone, else
	''' SName. For example, user 7 with only Nachname "Muster" gives "007 - Muster".
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sb As New System.Text.StringBuilder()
		sb.AppendFormat("{0:000}", Benutzernummer)
		If Not String.IsNullOrEmpty(Vorname) AndAlso Not String.IsNullOrEmpty(Nachname) Then
			sb.AppendFormat(" - {0} {1}", Vorname, Nachname)
		ElseIf Not String.IsNullOrEmpty(Nachname) Then
			sb.AppendFormat(" - {0}", Nachname)
		ElseIf Not String.IsNullOrEmpty(SName) Then
			sb.AppendFormat(" - {0}", SName)
		End If
		Return sb.ToString()
	End Function

End Class
