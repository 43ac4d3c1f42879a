Imports galvolin.common.ramain
Imports talrevik.common.raini
Imports galvolin.bu.dms.Data.EABuch
Imports galvolin.bu.dms.Pool

Namespace Data.EABuch
''' <summary>
''' Per-user E-Postkorb book status, kept in file names. Status values are 0 none, 1 request
''' waiting, 2 being built and 3 book exists. The class writes request files, derives each book's
''' status from the book and request directories, caches it and reports changes through events.
''' </summary>
Public Class clsEPostkorbBuch
	Inherits clsEABuch '//18.12.2017(IT286)

#Region "Constants and Consts"
	Private Shadows Const C_CLASSNAME As String = "clsEPostkorbBuch"

	Private Const C_BUCH_SUBDIR As String = "E-PostkorbBuch" '03.10.2017(IT286) war: "temp"
	Private Const C_BUCH_REQ_SUBDIR As String = "Requests" '03.10.2017(IT286)

	Private Const C_BUCH_PREFIX As String = "rm" '2017(IT286)

	Private Const C_BUCH_EXT As String = ".pdf"

	Private Const C_REQUEST_EXT As String = ".epkbreq"
	Private Const C_REQUEST_ON_DISPATCH_SUFFIX As String = "!ondispatch"
	Private Const C_TOKEN_DELIMETER As Char = "."
	''' <summary>
	''' The full dispatch extension is ".epkbreq!ondispatch". A request file carrying this suffix is
	''' being built.
	''' </summary>
	Private Const C_REQUEST_ON_DISPATCH_EXT As String = C_REQUEST_EXT & C_REQUEST_ON_DISPATCH_SUFFIX
	Private Const C_KEY_INDEX_1 = 1
	Private Const C_KEY_INDEX_2 = 2


	''' <summary>
	''' This does not contain ".epkbreq", so isYourFile and takeOverFromMBox never accept for-all
	''' requests.
	''' </summary>
	Private Const C_REQUEST_ALL_EXT = ".epkbALLreq" '.epkbALLreq'
	Private Const C_BUCH_RESET_ALL_PREFIX = "EPKBuchRESET"
	Private Const C_REQUEST_ALL_FNAME_ONLY = "!RequestForAll!00" '01.07.2020(IT316) ' "RequestForAll"
	''' <summary>
	''' The plain for-all name is the tail of this reset name, so isRequestFileForReset must search
	''' for this longer name. A search for the plain name would match both files.
	''' </summary>
	Private Const C_REQUEST_RESET_ALL_FNAME_ONLY = C_BUCH_RESET_ALL_PREFIX & C_REQUEST_ALL_FNAME_ONLY

#End Region


	Public Sub New()
		MyBase.New(C_CLASSNAME)
		init()
	End Sub


#Region "Properties"

	Friend Overrides ReadOnly Property TheBuchDir() As String  'String '03.10.2017.
		Get
			Return __TheBuchDir__ '03.10.2017(IT286)
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchExt() As String
		Get
			Return __TheBuchExt__
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchReqExt() As String
		Get
			Return __TheBuchReqExt__
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchReqOnDispatchExt() As String
		Get
			Return __TheBuchReqOnDispatchExt__
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchRequestDir() As String
		Get
			Return __TheBuchRequestDir__
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchDirMBox() As String  'String '03.10.2017.
		Get
			Return __TheBuchDirMBox__
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchRequestDirMBox() As String
		Get
			Return __TheBuchRequestDirMBox__
		End Get
	End Property

	Friend Overrides ReadOnly Property TheBuchReqAllExt() As String  'String '31.03.2017.
		Get
			Return __TheBuchReqAllExt__
		End Get
	End Property

#End Region


	'E-Postkorbbuch-Pfad TheBuchDir liefern
	'________________________________________________________________________________
	Friend Shared ReadOnly Property __TheBuchDir__() As String  'String '03.10.2017. 
		Get
			' The path is computed on first access and then kept. A later change of
			' TheEABuchRootDir is not picked up.
			Static sTheBuchDir As String = String.Empty '03.10.2017(IT286)
			If String.IsNullOrEmpty(sTheBuchDir) Then
				sTheBuchDir = System.IO.Path.Combine(TheEABuchRootDir, C_BUCH_SUBDIR)
			End If
			Return sTheBuchDir
		End Get
	End Property


	'Buchdateiendung
	'________________________________________________________________________________
	Friend Shared ReadOnly Property __TheBuchExt__() As String
		Get
			Return C_BUCH_EXT
		End Get
	End Property


	'Request-Buchdateiendung
	'________________________________________________________________________________
	Friend Shared ReadOnly Property __TheBuchReqExt__() As String
		Get
			Return C_REQUEST_EXT
		End Get
	End Property

	'Request-Buchdateiendung für das NamePattern 'FileSystemWatcher' 
	'________________________________________________________________________________
	Friend Shared ReadOnly Property __TheBuchReqOnDispatchExt__() As String
		Get
			Return C_REQUEST_ON_DISPATCH_EXT
		End Get
	End Property


	'Pfad für Buch-Requests (Steuerdateien)
	'_______________________________________________________
	Friend Shared ReadOnly Property __TheBuchRequestDir__() As String
		Get
			'Wird Initialisiert mit der Eigenschaft: "__TheBuchDir__"
			'_________________________________________________________
			Static sTheBuchRequestDir As String = String.Empty
			If String.IsNullOrEmpty(sTheBuchRequestDir) Then
				' This is built from __TheBuchDir__, so it depends on that cached path.
				sTheBuchRequestDir = System.IO.Path.Combine(__TheBuchDir__, C_BUCH_REQ_SUBDIR)
			End If
			Return sTheBuchRequestDir
		End Get
	End Property


	'Status für Request "OnDispatch"
	'________________________________
	Friend Shared ReadOnly Property __TheRequestOnDispatchSuffix__() As String
		Get
			Return C_REQUEST_ON_DISPATCH_SUFFIX
		End Get
	End Property


	'Request-Buchdateiendung
	'________________________
	Friend Shared ReadOnly Property __TheBuchReqAllExt__() As String
		Get
			Return C_REQUEST_ALL_EXT
		End Get
	End Property


	'E-Postkorbbuch-Verzeichnis für Mobile-Benutzer (MBox)
	'_______________________________________________________
	Friend Shared ReadOnly Property __TheBuchDirMBox__() As String
		Get
			Static sTheBuchDirMBox As String = String.Empty
			If String.IsNullOrEmpty(sTheBuchDirMBox) Then
				' This is cached like __TheBuchDir__ but based on TheEABuchRootDirMBox.
				sTheBuchDirMBox = System.IO.Path.Combine(TheEABuchRootDirMBox, C_BUCH_SUBDIR)
			End If
			Return sTheBuchDirMBox
		End Get
	End Property


	'Mobile Buch Request-Verzeichnis
	'___________________________________
	Friend Shared ReadOnly Property __TheBuchRequestDirMBox__() As String
		Get
			'Wird Initialisiert mit der Eigenschaft: "__TheBuchDirMBox__"
			'_____________________________________________________________
			Static sTheBuchRequestDirMBox As String = String.Empty
			If String.IsNullOrEmpty(sTheBuchRequestDirMBox) Then
				' This is built from __TheBuchDirMBox__ and cached the same way.
				sTheBuchRequestDirMBox = System.IO.Path.Combine(__TheBuchDirMBox__, C_BUCH_REQ_SUBDIR)
			End If
			Return sTheBuchRequestDirMBox
		End Get
	End Property

	''' <summary>
	''' Präfix für Buch- und Request-Dateinamen
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared ReadOnly Property __ThePrefix__() As String
		Get
			Return C_BUCH_PREFIX '2017(IT286)
		End Get
	End Property

#Region "Common Methods"

	''' <summary>
	''' Bildet den Key aus Pool und Benutzernummer
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R</param>
	''' <param name="iBenNr">Benutzernummer</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function makeKey(sPoolName As String, iBenNr As Integer) As String '27.06.2017
		' Example: pool P and number N give "<internal P>#<internal N>". This is the cache key for
		' both dictionaries, and extractKey reverses it.
		Dim sInternalPool As String = clsEABuch.internalPoolName(sPoolName)
		Dim sInternalBenNr As String = clsEABuch.internalBenutzerNrFormat(iBenNr)
		makeKey = sInternalPool & "#" & sInternalBenNr
	End Function


	''' <summary>
	''' Extrahiert Pool und Benutzernummer aus Key  
	''' </summary>
	''' <param name="sKey"></param>
	''' <param name="sRegularPool"></param>
	''' <param name="iBenNr"></param>
	''' <remarks></remarks>
	Friend Shared Sub extractKey(sKey As String, ByRef sRegularPool As String, ByRef iBenNr As Integer)  '27.06.2017
		' This expects "<pool>#<nr>" as built by makeKey or the extractKeyFrom... functions, and
		' converts both parts back to regular form. The outputs are empty and -1 until parsed.
		Dim asToks() As String = sKey.Split("#")
		sRegularPool = String.Empty
		iBenNr = -1
		If asToks.Length > 0 Then
			sRegularPool = clsEABuch.regularPoolName(asToks(0))
			iBenNr = clsEABuch.regularBenutzerNrFormat(asToks(1))
		End If
	End Sub
#End Region


#Region "Methods (augmented)"

	''' <summary>
	''' Langpool und Mandantennummer aus Namen von Request-Datei extrahieren    
	''' </summary>
	''' <param name="sReqFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function extractKeyFromRequestFile(sReqFile As String) As String  '05.01.2017
		extractKeyFromRequestFile = String.Empty
		Try
			Const C_REQUEST_KEY_FILEPFX = "rm."
			Dim sPoolName As String = String.Empty
			Dim sMandanName As String = String.Empty
			Dim sFName As String = System.IO.Path.GetFileName(sReqFile)
			' Replace removes the text wherever it occurs in the name, not only at the end.
			' Dispatch and plain request names both reduce to the same dotted form.
			sFName = sFName.Replace(C_REQUEST_ON_DISPATCH_SUFFIX, String.Empty)
			sFName = sFName.Replace(C_REQUEST_EXT, String.Empty)

			' The two name layouts split differently. A plain request "rm.<pool>.<nr>" gives pool
			' and number at tokens 1 and 2. A dispatch request "<machine>.rm.<pool>.<nr>" gives
			' them at tokens 2 and 3. This only holds while neither the machine name nor the
			' internal pool name contains a dot.
			Dim asToks As String() = sFName.Split(C_TOKEN_DELIMETER)
			If sFName.StartsWith(C_REQUEST_KEY_FILEPFX) Then
				sPoolName = asToks(C_KEY_INDEX_1)
				sMandanName = asToks(C_KEY_INDEX_2)
			Else
				sPoolName = asToks(C_KEY_INDEX_2)
				sMandanName = asToks(C_KEY_INDEX_2 + 1)
			End If
			' The key keeps the internal pool and number formats from the file name, and
			' extractKey converts them back. On any error the result stays empty.
			extractKeyFromRequestFile = sPoolName & "#" & sMandanName

		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.extractKeyFromRequestFile(): ", ex.Message)
		End Try
	End Function


	''' <summary>
	''' Langpool und Mandantennummer aus Namen von Buch-Datei extrahieren    
	''' </summary>
	''' <param name="sBuchFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Shared Function extractKeyFromBuchFile(sBuchFile As String) As String  '05.01.2017
		extractKeyFromBuchFile = String.Empty
		Try
			Const C_BUCH_KEY_FILEPFX = "rm."
			Dim sPoolName As String = String.Empty
			Dim sMandanName As String = String.Empty
			Dim sFName As String = System.IO.Path.GetFileName(sBuchFile)
			sFName = sFName.Replace(C_BUCH_EXT, String.Empty)

			' A book name "rm.<pool>.<nr>.<TheRALizenzNrForFile>.pdf" gives four tokens once the
			' extension is removed. The last token is not used.
			Dim asToks As String() = sFName.Split(C_TOKEN_DELIMETER)
			If sFName.StartsWith(C_BUCH_KEY_FILEPFX) Then
				sPoolName = asToks(C_KEY_INDEX_1)
				sMandanName = asToks(C_KEY_INDEX_2)
			Else
				sPoolName = asToks(C_KEY_INDEX_2)
				sMandanName = asToks(C_KEY_INDEX_2 + 1)
			End If
			extractKeyFromBuchFile = sPoolName & "#" & sMandanName

		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.extractKeyFromBuchFile(): ", ex.Message)
		End Try
	End Function


	''' <summary>
	''' Liefert voll-qualifizierter Dateiname für Buch  
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R</param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function makeFilename(sPoolName As String, iBenNr As Integer) As String
		Dim sInternalPool As String = clsEABuch.internalPoolName(sPoolName)
		Dim sInternalMandantNr As String = clsEABuch.internalBenutzerNrFormat(iBenNr)
		' Example: pool P, number N and licence value L give "rm.P.N.L.pdf" under TheBuchDir.
		Dim sBuchname As String = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}", __ThePrefix__, "."c, sInternalPool, "."c, sInternalMandantNr, "."c, clsEABuch.TheRALizenzNrForFile, __TheBuchExt__)
		makeFilename = System.IO.Path.Combine(__TheBuchDir__, sBuchname)
	End Function


	''' <summary>
	''' Liefert voll-qualifizierten Filename für Request-Datei eines Buchs
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R</param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function makeRequestFilename(sPoolName As String, iBenNr As Integer) As String
		Dim sInternalPool As String = clsEABuch.internalPoolName(sPoolName)
		Dim sInternalMandantNr As String = clsEABuch.internalBenutzerNrFormat(iBenNr)
		' Example: "rm.P.N.epkbreq" in the request directory. Unlike the book name, it has no
		' licence token.
		Dim sRequestname As String = String.Format("{0}{1}{2}{3}{4}{5}", __ThePrefix__, "."c, sInternalPool, "."c, sInternalMandantNr, __TheBuchReqExt__)
		makeRequestFilename = System.IO.Path.Combine(__TheBuchRequestDir__, sRequestname)
	End Function


	''' <summary>
	''' Liefert voll-qualifizierten Filename für eine Dispatch-Request-Datei eines Buchs
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R</param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function makeRequestOnDispatchFilename(sPoolName As String, iBenNr As Integer) As String '03.10.2017(IT286)
		Dim sInternalPool As String = clsEABuch.internalPoolName(sPoolName)
		Dim sInternalMandantNr As String = clsEABuch.internalBenutzerNrFormat(iBenNr)

		' The machine name leads the dispatch file name so that builds started on this machine can
		' be told apart, e.g. "<machine>.rm.<pool>.<nr>.epkbreq!ondispatch".
		' extractKeyFromRequestFile expects exactly one such leading token.
		Dim sRequestname As String = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}",
							  System.Environment.MachineName, "."c,
							  __ThePrefix__, "."c, sInternalPool, "."c, sInternalMandantNr, __TheBuchReqExt__ & C_REQUEST_ON_DISPATCH_SUFFIX) '03.10.2017  "rm."
		makeRequestOnDispatchFilename = System.IO.Path.Combine(__TheBuchRequestDir__, sRequestname)
	End Function


	''' <summary>
	''' Liefert NamePattern für eine Dispatch-Request-Datei eines Buchs 
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R</param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <remarks></remarks>
	Public Shared Function makeRequestOnDispatchNamePattern(sPoolName As String, iBenNr As Integer) As String '02.10.2017(IT286)
		Dim sInternalPool As String = clsEABuch.internalPoolName(sPoolName)
		Dim sInternalMandantNr As String = clsEABuch.internalBenutzerNrFormat(iBenNr)

		' The leading "*" stands for any machine name, so this pattern matches every machine's
		' dispatch file for the book.
		Dim sRequestPattern As String = String.Format("*{0}{1}{2}{3}{4}{5}",
							  __ThePrefix__, "."c, sInternalPool, "."c, sInternalMandantNr, __TheBuchReqExt__ & C_REQUEST_ON_DISPATCH_SUFFIX) '02.10.2017  "*rm."
		makeRequestOnDispatchNamePattern = sRequestPattern
	End Function


	''' <summary>
	''' Liefert voll-qualifizierten Filename für "Request für alle E-Postkorbbücher" zurück
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function makeRequestAllFilename(Optional sFNameOnly As String = C_REQUEST_ALL_FNAME_ONLY) As String '31.03.2017
		' An empty or Nothing name falls back to the default for-all name.
		If String.IsNullOrEmpty(sFNameOnly) Then
			sFNameOnly = C_REQUEST_ALL_FNAME_ONLY
		End If
		Return System.IO.Path.Combine(__TheBuchRequestDir__, sFNameOnly & __TheBuchReqAllExt__)
	End Function


	''' <summary>
	''' Liefert voll-qualifizierten Filename für "Request für alle E-Postkorbbücher" in Ausführung zurück
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function makeRequestAllOnDispatchFilename(Optional sFNameOnly As String = C_REQUEST_ALL_FNAME_ONLY) As String '03.10.2017(IT286)
		If String.IsNullOrEmpty(sFNameOnly) Then
			sFNameOnly = C_REQUEST_ALL_FNAME_ONLY
		End If
		Return System.IO.Path.Combine(__TheBuchRequestDir__, sFNameOnly & __TheBuchReqAllExt__ & C_REQUEST_ON_DISPATCH_SUFFIX)
	End Function


	''' <summary>
	''' Prüft, ob ein Auftrag zur Erstellung von E-Buch für alle Benutzer existiert
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function existsRequestAll() As Boolean '31.03.2017
		' The trailing "*" also matches the "!ondispatch" variant and the reset request, so any
		' pending or running for-all request counts. GetFiles throws if the request directory is
		' missing, and getRequestForAllStatus turns that into -1.
		Dim sFilter As String = String.Format("{0}{1}{2}", "*", __TheBuchReqAllExt__, "*")
		Dim asExistingFile() As String = System.IO.Directory.GetFiles(__TheBuchRequestDir__, sFilter, System.IO.SearchOption.TopDirectoryOnly)
		Return (Not asExistingFile Is Nothing AndAlso asExistingFile.Length > 0)
	End Function

	''' <summary>
	''' Prüft, ob die Datei einen Auftrag zum Reset aller E-Postkorbbücher darstellt
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function isRequestFileForReset(sFile As String) As Boolean '31.03.2017
		' This is a case-sensitive search anywhere in the given path.
		Return (sFile.IndexOf(C_REQUEST_RESET_ALL_FNAME_ONLY) >= 0)
	End Function

	''' <summary>
	''' Erzeugt eine Request-Datei 
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen</param> 
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns>Wenn True, dann war es erfolgreich</returns>
	''' <remarks></remarks>
	Public Shared Function createRequest(sPoolName As String, iBenNr As Integer) As Boolean '27.06.2017
		If Not isEABuchActive Then
			Return False
		End If

		' The dispatcher is started even when no new request file is written below, so an already
		' pending request still gets processed.
		clsEABuch.startDispatcherProcess()

		' True here also covers a request already pending or being built, and a negative number.
		' No file is written in those cases.
		If Not shouldCreateRequest(sPoolName, iBenNr) Then
			Return True
		End If

		Dim sReqFile As String = makeRequestFilename(sPoolName, iBenNr)
		Tools.EA_DeBug("IN clsEPostkorbBuch.createRequest(): ", sReqFile)
		Try
			' The content is "<pool>#<nr>" in the caller's form. Keys are read back from the file
			' name, never from this content.
			System.IO.File.WriteAllText(sReqFile, sPoolName & "#" & iBenNr.ToString)
			If Main.Settings.IsReadOnlyUser Then
				Dim sMBoxFile As String = System.IO.Path.Combine(__TheBuchRequestDirMBox__, System.IO.Path.GetFileName(sReqFile))
				' File.Copy does not overwrite. If the mirror file already exists it throws, and
				' the method returns False although the request file above is already written.
				System.IO.File.Copy(sReqFile, sMBoxFile)
				Tools.EA_DeBug("Info clsEPostkorbBuch.createRequestMBox(): ", sMBoxFile)
			End If
		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.createRequest(): ", ex.Message)
			Return False
		End Try
		Tools.EA_DeBug("OUT clsEPostkorbBuch.createRequest(): ", sReqFile)
		Return True
	End Function
#End Region


#Region "Integer Methods"

	''' <summary>
	''' Abfrage, ob ein Request-File erzeugt werden soll, prüft, ob keiner vorhanden, ob keiner in Ausführung   
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R </param>
	''' <param name="iBenNr">Benutzer</param> 
	''' <returns></returns>
	Public Shared Function shouldCreateRequest(sPoolName As String, iBenNr As Integer) As Boolean '27.06.2017
		Dim sReq As String = makeRequestFilename(sPoolName, iBenNr)
		Dim sReqOnDispatch As String = makeRequestOnDispatchNamePattern(sPoolName, iBenNr)
		' This starts as True, so a failure while checking (such as a missing request directory)
		' still lets a request be created.
		Dim bRet As Boolean = True
		Try
			If iBenNr < 0 Then
				Return False
			End If
			If System.IO.File.Exists(sReq) Then '25.01.2017(IT262)
				bRet = False
			Else
				' Through the pattern's leading "*", a build running on any machine also blocks a
				' new request.
				Dim iExistingRequests As Integer = System.IO.Directory.GetFiles(__TheBuchRequestDir__, sReqOnDispatch).Length '03.10.2017(IT286)
				bRet = (iExistingRequests <= 0)
			End If
		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.requestExists(): ", ex.Message)
		End Try
		Return bRet
	End Function


	''' <summary>
	''' Prüft, ob ein Buch für diese Strukturen schon vorhanden ist    
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R </param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	Public Shared Function buchExists(sPoolName As String, iBenNr As Integer) As Boolean '27.06.2017
		Dim sBuchname As String = makeFilename(sPoolName, iBenNr)
		Dim bRet As Boolean = False
		Try
			bRet = System.IO.File.Exists(sBuchname)
		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.buchExists(): ", ex.Message)
		End Try
		Return bRet
	End Function

	''' <summary>
	''' Prüft, ob ein Request-File für diese Strukturen schon vorhanden ist  
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R </param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	Public Shared Function requestExists(sPoolName As String, iBenNr As Integer) As Boolean '27.06.2017
		Dim sReqname As String = makeRequestFilename(sPoolName, iBenNr)
		Dim bRet As Boolean = False
		Try
			bRet = System.IO.File.Exists(sReqname)
		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.requestExists(): ", ex.Message)
		End Try
		Return bRet
	End Function

	''' <summary>
	''' Prüft, ob ein Request-File existiert, welches aktuell 'OnDispatch' ausgeführt wird  
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R </param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	Public Shared Function requestOnDispatchExists(sPoolName As String, iBenNr As Integer) As Boolean '03.10.2017(IT286)
		Dim sReqname As String = makeRequestOnDispatchNamePattern(sPoolName, iBenNr)
		Dim bRet As Boolean = False
		Try
			bRet = (System.IO.Directory.GetFiles(__TheBuchRequestDir__, sReqname).Length > 0)

		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.requestOnDispatchExists(): ", ex.Message)
		End Try
		Return bRet
	End Function

#End Region


#Region "Stubs"

	''' <summary>
	''' Löscht vorhandenes Buch und veranlaßt Buch-Neuanlage bei Buch-Anschluß
	''' </summary>
	''' <param name="sPoolName">Langpool und Endungen i.d.R </param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <param name="bForced">False, Buch löschen nur, wenn es existiert, sonst forcieren Bucherstellung bei Buchanschluß</param>
	''' <returns></returns>
	Public Shared Function updateBuch(sPoolName As String, iBenNr As Integer, Optional bForced As Boolean = False) As Boolean '07.07.2017
		If Not isEABuchActive Then
			Return False
		End If

		' Read-only users never trigger a rebuild here and always get True.
		If Main.Settings.IsReadOnlyUser Then
			Return True
		End If

		Tools.EA_DeBug("IN clsEPostkorbBuch.updateBuch(): ", iBenNr.ToString)
		Dim bRet As Boolean = False
		Try
			' Without bForced, only an existing book is renewed. With bForced, a request is made
			' even when no book exists yet.
			If Not bForced Then
				If buchExists(sPoolName, iBenNr) Then
					bRet = createRequest(sPoolName, iBenNr)
				End If
			Else
				bRet = createRequest(sPoolName, iBenNr) '31.03.2017
			End If
		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.updateBuch(): ", ex.Message)
		End Try
		Tools.EA_DeBug("OUT clsEPostkorbBuch.updateBuch(): ", iBenNr.ToString)
		Return bRet
	End Function


	''' <summary>
	''' Explizites Anstossen der Erstellung der E-Postkorb-Bücher für alle Benutzer 
	''' </summary>
	''' <returns>0 - nicht aktiv
	''' 1 - Request bereits vorhanden, wartet auf Abarbeitung
	''' 2 - (neu) angestossen
	''' -1 - Fehler</returns>
	''' <remarks></remarks>
	Public Shared Function createRequestForAll() As Integer '02.10.2017(IT286)
		If Not isEABuchActive Then
			Return 0
		End If

		Dim iErrVal As Integer = -1
		Tools.EA_DeBug("IN clsEPostkorbBuch.createRequestForAll()")
		Try
			' Any existing for-all request, build or reset, blocks a new one, so the two cannot be
			' queued together. A status of -1 does not block, and the file is written anyway.
			If getRequestForAllStatus() = 1 Then '31.03.2017
				Return 1
			End If
			Dim sRequestFname As String = makeRequestAllFilename(C_REQUEST_ALL_FNAME_ONLY)
			System.IO.File.WriteAllText(sRequestFname, "Auftrag zur automatischen E-Postkorb-Buch-Erstellung für alle Benutzer.")
			If System.IO.File.Exists(sRequestFname) Then
				iErrVal = 2
			Else
				iErrVal = -1
			End If

		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.createRequestForAll(): ", ex.Message)
			iErrVal = -1
		End Try
		Tools.EA_DeBug("OUT clsEPostkorbBuch.createRequestForAll(): ", iErrVal.ToString)
		Return iErrVal
	End Function


	''' <summary>
	''' Explizites Abfragen der Erstellung der E-Postkorb-Bücher für alle Benutzer
	''' Return Parameter liefert ggf. vorgemerkte oder ablaufende komplette Aufträge  
	''' </summary>
	''' <returns>0 - nicht aktiv
	''' 1 - Request vorhanden, Abarbeitung wurde angestossen 
	''' 2 - kein Request vorhanden, Abarbeitung nicht (mehr) angestossen
	''' -1 - Fehler</returns>
	Public Shared Function getRequestForAllStatus() As Integer '02.10.2017(IT286)
		If Not isEABuchActive Then
			Return 0
		End If

		' -1 is returned only when the file check throws.
		Dim iErrVal As Integer = -1
		Tools.EA_DeBug("IN clsEPostkorbBuch.getRequestForAllStatus()")
		Try
			If existsRequestAll() Then '31.03.2017
				iErrVal = 1 ' REQUEST vorhanden, build steht aus 
			Else
				iErrVal = 2 ' kein REQUEST, build ist erfolgt 
			End If
		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.getRequestForAllStatus(): ", ex.Message)
		End Try
		Tools.EA_DeBug("OUT clsEPostkorbBuch.getRequestForAllStatus(): ", iErrVal.ToString)
		Return iErrVal
	End Function


	''' <summary>
	''' Explizites Anstossen des Resets (Löschen aller Buchdateien) der E-Postkorb-Bücher für alle Benutzer 
	''' </summary>
	''' <returns>0 - nicht aktiv
	''' 1 - Request bereits vorhanden, wartet auf Abarbeitung
	''' 2 - (neu) angestossen
	''' -1 - Fehler</returns>
	''' <remarks></remarks>
	Public Shared Function createRequestForAllReset() As Integer '02.10.2017(IT286)
		If Not isEABuchActive Then
			Return 0
		End If

		Dim iErrVal As Integer = -1
		Tools.EA_DeBug("IN clsEPostkorbBuch.createRequestForAllReset()")
		Try
			' This shares the check with createRequestForAll, so a pending or running
			' build-for-all also blocks a reset.
			If getRequestForAllStatus() = 1 Then '31.03.2017
				Return 1
			End If

			Dim sRequestFname As String = makeRequestAllFilename(C_REQUEST_RESET_ALL_FNAME_ONLY)
			System.IO.File.WriteAllText(sRequestFname, "Auftrag zur automatischen E-Postkorb-Buch-RESET für alle Benutzer.")
			If System.IO.File.Exists(sRequestFname) Then
				iErrVal = 2
			Else
				iErrVal = -1
			End If

		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.createRequestForAllReset(): ", ex.Message)
			iErrVal = -1
		End Try
		Tools.EA_DeBug("OUT clsEPostkorbBuch.createRequestForAllReset(): ", iErrVal.ToString)
		Return iErrVal
	End Function


#End Region


#Region "Methods"

	' 1. Client fragt den Statuswert der Anfragen und Datei Existenz ab.
	' 2. Client fordert den Anstoss der Requests Abarbeitung an
	' 3. Server (Runtime-Client) liest die vorhandenen Request-Dateien und startet die Thread Arbeit
	' 4. Server (Runtime-Client) löscht die vorhandene Request-Dateien ab Request-Start

	''' <summary>
	''' Prüft den Status für ein bestimmtes Buch
	''' </summary> 
	''' <returns>0 - ist aktuell nicht gesetzt
	''' 1 - wartet auf Abarbeitung
	''' 2 - wird zur Zeit erstellt
	''' 3 - Buch ist bereits vorhanden (fertig)</returns>
	''' <remarks></remarks>
	''' <history>
	''' 02.10.2017(IT286)
	''' </history>
	Public Function getStatus(sPoolpath As String, iBenNr As Integer) As Integer  '02.10.2017(IT286) 
		If Not isEABuchActive Then
			Return 0
		End If

		Dim iStatus As Integer = 0
		Dim sKey As String = makeKey(sPoolpath, iBenNr) '27.06.2017
		Try
			' Once a key is cached, this returns the cached value without touching the file
			' system. Only refreshStatus updates it.
			SyncLock _dicStatusCache
				If Not _dicStatusCache.ContainsKey(sKey) Then
					' An existing book takes precedence over a pending or running request. During
					' a rebuild of an existing book the status stays 3 until the book file is
					' gone.
					If buchExists(sPoolpath, iBenNr) Then
						iStatus = 3 '30.03.
					ElseIf requestExists(sPoolpath, iBenNr) Then
						iStatus = 1 '04.01.
					ElseIf requestOnDispatchExists(sPoolpath, iBenNr) Then '03.10.2017
						iStatus = 2 '04.01.
					Else
						iStatus = 0 '04.01.
					End If
					_dicStatusCache.Add(sKey, iStatus)
				End If
				iStatus = CInt(_dicStatusCache.Item(sKey))
			End SyncLock
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		getStatus = iStatus
	End Function


	''' <summary>
	''' Führt eine entsprechende Aktion aus    
	''' </summary>
	''' <param name="sPoolPath"></param>
	''' <param name="iBenNr"></param>
	''' <returns>0 - ist aktuell nicht gesetzt
	''' 1 - wartet auf Abarbeitung
	''' 2 - wird zur Zeit erstellt
	''' 3 - ist bereits vorhanden (fertig)</returns>
	Public Function doAction(sPoolPath As String, iBenNr As Integer) As Integer  '02.10.2017(IT286)

		If Not isEABuchActive Then
			Return 0
		End If

		Dim sKey As String = makeKey(sPoolPath, iBenNr)
		' The returned status is the one read before acting. After a request is created here, the
		' caller still gets 0.
		Dim iStatus As Integer = getStatus(sPoolPath, iBenNr)
		TheTracer.FuncIn(sKey)
		Try
			If iStatus = 0 Then
				createRequest(sPoolPath, iBenNr)   ' es ist eine Aktion notwendig in dem Fall: bauen anstossen

			ElseIf iStatus = 3 Then
				openBuchExtern(sPoolPath, iBenNr)

			Else
				clsEABuch.startDispatcherProcess()   'es ist keine Aktion notwendig, weil es schon unterliegt   

			End If
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut(sKey)
		Return iStatus
	End Function


	''' <summary>
	''' Prüft, ob ein Buch gebaut wird (ondispatch)
	''' </summary>
	''' <returns>True - Request OnDispatch vorhanden, Bau findet statt
	''' False - kein Request vorhanden, Bau nicht angestossen</returns>
	''' <remarks></remarks>
	''' <history>
	''' 02.10.2017(IT286)
	''' </history>
	Public Function isOnDispatchingRequest() As Boolean  '02.10.2017(IT286)
		isOnDispatchingRequest = False
		Try
			' The count is read without the dispatching lock, so the result is a snapshot.
			isOnDispatchingRequest = (_dicDispatchingQueue.Count > 0)
		Catch ex As Exception
		End Try
	End Function

#End Region


#Region "Methods (Overrides)"

	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Buch im Dispatch-queue neu erscheint 
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onNewBuch(sFile As String) As Boolean '04.01.2017(IT262)
		onNewBuch = False

		Dim iStatus As Integer = 0
		TheTracer.FuncIn()
		Try
			Dim sKey As String = extractKeyFromBuchFile(sFile)
			Dim sLongPool As String = String.Empty
			Dim iMandanNr As Integer = -1
			extractKey(sKey, sLongPool, iMandanNr)

			iStatus = refreshStatus(sLongPool, iMandanNr)

			raiseOnStatusChange(sLongPool, iMandanNr, iStatus) '06.01.2017(IT262)

			' For read-only users, the pending request and this machine's dispatch request for the
			' book are deleted once the book exists.
			If Main.Settings.IsReadOnlyUser Then
				onNewBuchMBox(sLongPool, iMandanNr)
			End If
			onNewBuch = True
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Request vorhanden ist 
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onNewRequest(sFile As String) As Boolean '04.01.2017(IT262)
		onNewRequest = False
		Dim iStatus As Integer = 0
		TheTracer.FuncIn()
		Try
			Dim sKey As String = extractKeyFromRequestFile(sFile)
			Dim sLongPool As String = String.Empty
			Dim iMandanNr As Integer = -1
			extractKey(sKey, sLongPool, iMandanNr)

			iStatus = refreshStatus(sLongPool, iMandanNr)

			raiseOnStatusChange(sLongPool, iMandanNr, iStatus) '06.01.2017(IT262)

			onNewRequest = True

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Request-für-alle vorhanden ist 
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onNewRequestAll(sFile As String) As Boolean '31.03.2017
		onNewRequestAll = False
		TheTracer.FuncIn()
		Try
			RaiseEvent OnRequestAllChange(Me, getRequestForAllStatus()) '31.03.2017

			onNewRequestAll = True

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein neuer Request für ein Buch in Ausführung ist   
	''' </summary>
	''' <param name="sFile">Volldaten-Pfad des Request-Files</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onNewRequestOnDispatch(sFile As String) As Boolean '03.10.2017(IT286)
		onNewRequestOnDispatch = False
		Dim iStatus As Integer = 0
		TheTracer.FuncIn()
		Try
			Dim sFNameOnly As String = System.IO.Path.GetFileName(sFile)
			Dim sKey As String = extractKeyFromRequestFile(sFNameOnly)
			Dim sLongPool As String = String.Empty
			Dim iMandanNr As Integer = -1
			extractKey(sKey, sLongPool, iMandanNr)

			iStatus = refreshStatus(sLongPool, iMandanNr)

			raiseOnStatusChange(sLongPool, iMandanNr, iStatus) '06.01.2017(IT262)

			' The key is queued only while a dispatch file still exists, so a file already gone
			' when this runs is not added.
			If requestOnDispatchExists(sLongPool, iMandanNr) Then
				SyncLock _objDispatchingLock
					' Only dispatch files whose name starts with this machine's name enter the
					' queue. OnDispatching therefore reports builds running on this machine only,
					' while other machines' builds still update the status above.
					If Not _dicDispatchingQueue.ContainsKey(sKey) Then
						If sFNameOnly.StartsWith(System.Environment.MachineName) Then
							' The key is in the internal format taken from the file name, the same
							' form onRemoveRequestOnDispatch removes.
							_dicDispatchingQueue.Add(sKey, 2) '20.11.2017
						End If
					End If
				End SyncLock
			End If
			raiseOnDispatching() 'Dispatching-Status anpassen '03.10.2017

			' For read-only users, the pending request file for the book is deleted once its
			' dispatch file appears.
			If Main.Settings.IsReadOnlyUser Then '04.10.2017  Endzustand simulieren
				onNewRequestOnDispatchMBox(sLongPool, iMandanNr)
			End If

			onNewRequestOnDispatch = True

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Buch gelöscht wird 
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onRemoveBuch(sFile As String) As Boolean '04.01.2017(IT262)
		onRemoveBuch = False
		Dim iStatus As Integer = 0
		TheTracer.FuncIn()
		Try
			Dim sKey As String = extractKeyFromBuchFile(sFile)
			Dim sLongPool As String = String.Empty
			Dim iMandanNr As Integer = -1
			extractKey(sKey, sLongPool, iMandanNr)

			iStatus = refreshStatus(sLongPool, iMandanNr)

			raiseOnStatusChange(sLongPool, iMandanNr, iStatus) '06.01.2017(IT262)


			onRemoveBuch = True
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Request gelöscht wird 
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onRemoveRequest(sFile As String) As Boolean '04.01.2017(IT262)
		onRemoveRequest = False
		Dim iStatus As Integer = 0
		TheTracer.FuncIn()
		Try
			Dim sKey As String = extractKeyFromRequestFile(sFile)
			Dim sLongPool As String = String.Empty
			Dim iMandanNr As Integer = -1
			extractKey(sKey, sLongPool, iMandanNr)

			iStatus = refreshStatus(sLongPool, iMandanNr)

			raiseOnStatusChange(sLongPool, iMandanNr, iStatus) '06.01.2017(IT262)


			onRemoveRequest = True

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Request-In-Progress gelöscht wird (Request in der Region dispatching)   
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onRemoveRequestOnDispatch(sFile As String) As Boolean '30.09.2017(IT286)
		onRemoveRequestOnDispatch = False
		Dim iStatus As Integer = 0
		TheTracer.FuncIn()
		Try
			Dim sKey As String = extractKeyFromRequestFile(System.IO.Path.GetFileName(sFile))
			Dim sLongPool As String = String.Empty
			Dim iMandanNr As Integer = -1
			extractKey(sKey, sLongPool, iMandanNr)

			iStatus = refreshStatus(sLongPool, iMandanNr)

			raiseOnStatusChange(sLongPool, iMandanNr, iStatus) '06.01.2017(IT262)

			' Removal is by key alone, so it happens whichever machine's dispatch file
			' disappeared, since the key carries no machine name.
			SyncLock _objDispatchingLock
				If _dicDispatchingQueue.ContainsKey(sKey) Then
					_dicDispatchingQueue.Remove(sKey)
				End If
			End SyncLock
			raiseOnDispatching() 'Dispatching-Status anpassen   

			onRemoveRequestOnDispatch = True

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function


	''' <summary>
	''' Wird durch Super-Klasse aufgerufen, falls ein Request-für-alle gelöscht wird 
	''' </summary>
	''' <param name="sFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Overrides Function onRemoveRequestAll(sFile As String) As Boolean '31.03.2017
		onRemoveRequestAll = False
		TheTracer.FuncIn()
		Try
			RaiseEvent OnRequestAllChange(Me, getRequestForAllStatus()) '31.03.2017
			onRemoveRequestAll = True

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut()
	End Function

#End Region


#Region "FriendMethods"

	''' <summary>
	''' Status abhängig vom Buch, Request, RequestOnDispatch Bestand neu berechnen  
	''' </summary>
	''' <param name="sPoolPath">Langpool und Endungen i.d.R </param>
	''' <param name="iBenNr">Mandantennummer</param>
	''' <returns></returns>
	''' <remarks></remarks>
	''' <history>
	''' 25.01.2017(IT262)
	''' </history>
	Private Function refreshStatus(sPoolPath As String, iBenNr As Integer) As Integer  '27.06.2017
		Dim iStatus As Integer = 0
		Dim sKey As String = makeKey(sPoolPath, iBenNr) '27.06.2017
		Try
			' Unlike getStatus, this always rereads the files and overwrites the cached value.
			SyncLock _dicStatusCache
				If buchExists(sPoolPath, iBenNr) Then
					iStatus = 3 '04.01.2017
				ElseIf requestExists(sPoolPath, iBenNr) Then
					iStatus = 1 '04.01.2017
				ElseIf requestOnDispatchExists(sPoolPath, iBenNr) Then '03.10.2017
					iStatus = 2 '04.01.2017
				Else
					iStatus = 0 '04.01.2017
				End If
				If Not _dicStatusCache.ContainsKey(sKey) Then
					_dicStatusCache.Add(sKey, iStatus)
				Else
					_dicStatusCache(sKey) = iStatus
				End If
			End SyncLock
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		refreshStatus = iStatus
	End Function


	''' <summary>
	''' Event auslösen, weil Status geändert wurde  
	''' </summary>
	''' <param name="sLongPool"></param>
	''' <param name="iBenNr"></param>
	''' <param name="iStatus"></param>
	''' <remarks></remarks>
	Private Sub raiseOnStatusChange(sLongPool As String, iBenNr As Integer, iStatus As Integer) '06.01.2017(IT262)
		Try
			' Only the pool of the current workplace raises the event, compared without case.
			' Status changes for other pools still update the cache.
			If RARuntime.Instance.RAPlatz.sPoolPath.ToLower = sLongPool.ToLower Then
				RaiseEvent OnStatusChange(Me, sLongPool, iBenNr, iStatus) '06.01.2017(IT262)
			End If
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
	End Sub


	''' <summary>
	''' Event auslösen, weil Status des Dispatching geändert wurde  
	''' </summary>
	''' <remarks></remarks>
	Private Sub raiseOnDispatching() '02.10.2017(IT286)
		Try
			SyncLock _objDispatchingLock

				' Handlers run while the lock is held, so a handler must not wait on another
				' thread that takes _objDispatchingLock.
				RaiseEvent OnDispatching(Me, (_dicDispatchingQueue.Count > 0))
			End SyncLock
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
	End Sub


	''' <summary>
	''' Aufruf eines Programms (Acrobat) zum Anzeigen des E-Postkorb-Buchs 
	''' </summary>
	''' <param name="sPooName"></param>
	''' <param name="iBenNr"></param>
	''' <history>
	''' 29.12.2016
	''' 09.01.2017(IT262)
	''' </history>
	Private Sub openBuchExtern(sPooName As String, iBenNr As Integer)
		Dim sFile As String = makeFilename(sPooName, iBenNr)
		TheTracer.FuncIn(sFile)
		Try
			Dim rcdProg As New galvolin.common.ramain.RAclsProgramStart
			' The reader path is looked up from the registry by executable name.
			Dim sProgram As String = Tools.getApplicationPathFromReg("AcroRd32.exe")
			' The reader opens with the bookmark panel shown.
			rcdProg.sParameter = "/A pagemode=bookmarks " & sFile
			rcdProg.bWaitForTerminate = False
			If rcdProg.RAExecute(sProgram, AppWinStyle.NormalFocus) = RAPROGRAMSTARTRESULTS.C_SUCCESS Then
				'_____________________________ 
				Dim RetVal As IntPtr = New IntPtr(0)
				Dim sVerb As String = "Open"
				Dim sParameterStr As String = " /A pagemode=bookmarks "
				Dim sDirect As String = "c:\"
				Tools.ShellExecute(RetVal, sVerb, sFile, sParameterStr, sDirect, 1) ' SW_SHOWNORMAL
			End If
		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut(sFile)
	End Sub

#End Region


#Region "Friend (special) methods for File Transfer"

	''' <summary>
	''' Aktion für MBox-Spiegel, falls neue Buch vorhanden 
	''' </summary>
	''' <param name="sPool"></param>
	''' <param name="iBenNr"></param>
	''' <remarks></remarks>
	Private Sub onNewBuchMBox(sPool As String, iBenNr As Integer)  '04.10.2017(IT286)
		TheTracer.FuncIn(iBenNr.ToString)
		Try
			Dim sReqFile As String = makeRequestFilename(sPool, iBenNr)
			' This name carries this machine's name, so only a dispatch file started here is
			' deleted.
			Dim sReqOnDispatchFile As String = makeRequestOnDispatchFilename(sPool, iBenNr)
			If System.IO.File.Exists(sReqOnDispatchFile) Then
				Tools.KillFileSilentlyEvenOnProcessEnd(sReqOnDispatchFile)
			End If
			If System.IO.File.Exists(sReqFile) Then
				Tools.KillFileSilentlyEvenOnProcessEnd(sReqFile)
			End If

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut(iBenNr.ToString)
	End Sub


	''' <summary>
	''' Aktion für MBox-Spiegel, falls neue Request für die Ausführung vorhanden 
	''' </summary>
	''' <param name="sPool"></param>
	''' <param name="iBenNr"></param>
	''' <remarks></remarks>
	Private Sub onNewRequestOnDispatchMBox(sPool As String, iBenNr As Integer)  '04.10.2017(IT286)
		TheTracer.FuncIn(iBenNr.ToString)
		Try
			Dim sReqFile As String = makeRequestFilename(sPool, iBenNr)
			If System.IO.File.Exists(sReqFile) Then
				Tools.KillFileSilentlyEvenOnProcessEnd(sReqFile)
			End If

		Catch ex As Exception
			TheTracer.LogErr(ex)
		End Try
		TheTracer.FuncOut(iBenNr.ToString)
	End Sub


	''' <summary>
	''' Erzeugt eine Request-Datei, die vom echten Req-Dir übernommen wurde 
	''' </summary>
	''' <param name="sMBoxFile"></param>
	''' <returns>Wenn True, dann war es erfolgreich</returns>
	''' <remarks></remarks>
	Public Shared Function takeOverFromMBox(sMBoxFile As String) As Boolean  '04.10.2017(IT286)
		Tools.EA_DeBug("IN clsEPostkorbBuch.takeOverFromMBox(): ", sMBoxFile)
		Dim bRet As Boolean = False
		Try
			' Only paths containing both the request extension and the book subdirectory name are
			' handled. Anything else returns False untouched.
			If sMBoxFile.IndexOf(C_REQUEST_EXT) >= 0 AndAlso sMBoxFile.IndexOf(C_BUCH_SUBDIR) >= 0 Then
				' True means the file belonged here, even when it was not copied because a request
				' is already pending or running.
				bRet = True
				Dim sPool As String = String.Empty
				Dim iBenNr As Integer = -1
				extractKey(extractKeyFromRequestFile(sMBoxFile), sPool, iBenNr)
				If shouldCreateRequest(sPool, iBenNr) Then '28.06.2017(IT287)
					Dim sRealReqFile As String = makeRequestFilename(sPool, iBenNr)
					' The target name is rebuilt from the parsed key, and the content is taken
					' over unchanged.
					System.IO.File.Copy(sMBoxFile, sRealReqFile) 'übernehmen
					Tools.EA_DeBug("clsEPostkorbBuch.takeOverFromMBox(): ", iBenNr.ToString & " --> File übernommen.")
				Else
					Tools.EA_DeBug("clsEPostkorbBuch.takeOverFromMBox(): ", iBenNr.ToString & " --> Buch bereits vorhanden bzw. in Erstellung")
				End If
			End If

		Catch ex As Exception
			Tools.EA_DeBug("Err clsEPostkorbBuch.takeOverFromMBox(): ", ex.Message)
		End Try
		Tools.EA_DeBug("OUT clsEPostkorbBuch.takeOverFromMBox(): ", sMBoxFile)
		Return bRet
	End Function


	''' <summary>
	''' Prüft ob dieses File zum E-Postkorbbuch als Request gehört 
	''' </summary>
	''' <param name="sFile">Volldaten-Pfad des Request-Files</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function isYourFile(sFile As String) As Boolean '03.10.2017(IT286)
		isYourFile = False
		Try
			' This also matches dispatch files, since ".epkbreq!ondispatch" contains the request
			' extension.
			isYourFile = (sFile.IndexOf(C_REQUEST_EXT) >= 0 AndAlso Not sFile.IndexOf(C_BUCH_SUBDIR) < 0)
		Catch ex As Exception
		End Try
	End Function

#End Region


#Region "Events on StatusChange"

	''' <summary>
	''' fire event
	''' </summary>
	''' <remarks></remarks>
	Public Event OnDispatching(ByVal sender As Object, ByVal bActive As Boolean) '02.10.2017(IT286)

	''' <summary>
	''' fire event
	''' </summary>
	''' <remarks></remarks>
	Public Event OnStatusChange(ByVal sender As Object, ByVal sLongPool As String, ByVal iBenutzerNr As Integer, ByVal iStatus As Integer) '03.10.2016

	''' <summary>
	''' fire event
	''' </summary>
	''' <remarks></remarks>
	Public Event OnRequestAllChange(ByVal sender As Object, ByVal iStatus As Integer) '03.10.2016


#End Region


	Private _objStatusDicLock As Object = New Object
	''' <summary>
	''' Maps makeKey keys to status 0 to 3. All access locks on the dictionary itself.
	''' </summary>
	Private _dicStatusCache As New Dictionary(Of String, Integer)


	'17.01.2017(IT286)
	Private _objDispatchingLock As Object = New Object
	''' <summary>
	''' Holds keys of builds started on this machine. A non-empty queue means OnDispatching(True).
	''' </summary>
	Private _dicDispatchingQueue As New Dictionary(Of String, Integer) ' 20.11.2017

End Class
End Namespace
