' Stores and loads claim accounts (Forderungskonto) as ISO-8859-1 text files located by the
' injected IZFileLocator, where an account is an 11-line master record plus booking records whose
' header line carries their line count. Reading splits a file into lines, GetNextRecord and
' CopyRecord cut out the records whose header starts with the account's prefix, and the
' IRecordConverter fills the Forderungskonto from them. Write takes a per-account file lock and
' lets a PrepareLines delegate drop the account's old records and, when saving, prepend new ones.
' It then rewrites or deletes the file and checks its length. Bulk loads report through OnProgress
' and ErrorOccurred.
#Region "Imports"

Imports Selvolio.Common.Settings
Imports Selvolio.ZV.Settings
Imports talrevik.business.zwangsvollstreckung
Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Events
Imports Selvolio.ZV.Settings.Factory
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports talrevik.central.global.styles
Imports talrevik.central.routines
Imports Selvolio.ZV.Settings.Mahnverfahren
Imports talrevik.business.factory
Imports galvolin.stm
Imports galvolin.stm.clsAktenroutinen

#End Region

Namespace Foko.IO.File

''' <summary>
''' IO-Manager welcher auf filebasierte Foko-Daten operiert.
''' </summary>
''' <remarks>
''' ClsZFoko
''' </remarks>
Friend Class FokoManagerFileDI
	Implements IDisposable
	Implements IFokoManagerIO

#Region "Private members"

	''' <summary>
	''' ISO-8859-1 encodes every character in one byte, so the character counts summed in the
	''' PrepareLines methods equal the byte length of the written file, which Write compares
	''' against.
	''' </summary>
	Private ReadOnly _defaultEncoding As Encoding = Encoding.GetEncoding("iso-8859-1")
	Private ReadOnly _zFileLocker As New ZFileLocker
	Private ReadOnly _logger As log4net.ILog = LibFactory.GetLogger
	''' <summary>
	''' Write retries the lock this many times after the first failed attempt, sleeping
	''' LockSleepTimeMilliSeconds in between, so a held lock is waited on for about 12 × 250 ms = 3
	''' seconds before Write gives up.
	''' </summary>
	Private Const DefaultRetrys As Integer = 12
	Private Const LockSleepTimeMilliSeconds As Integer = 250
	''' <summary>
	''' Fixed by the constructor; it selects the clearing strategy in ClearData and is handed to
	''' ZvAktennummernFinder in LoadAllInternal.
	''' </summary>
	Private _Speicherort As ZvTypes.ZvDatenSpeicherOrtEnum

	Private ReadOnly Property Speicherort As ZvTypes.ZvDatenSpeicherOrtEnum
		Get
			Return _Speicherort
		End Get
	End Property

	''' <summary>
	''' The settings are fetched from the factory on first access and then reused; every
	''' Forderungskonto created here receives them together with the Mahnverfahren settings.
	''' </summary>
	Private ReadOnly _zvSettings As Lazy(Of ZvSettings) = New Lazy(Of ZvSettings)(AddressOf Factory.LibFactory.GetZvSettings)

	Private ReadOnly Property ZvSettings As ZvSettings
		Get
			Return _zvSettings.Value
		End Get
	End Property

	Private ReadOnly _mahnverfahrenSettings As Lazy(Of MahnverfahrenSettings) =
			New Lazy(Of MahnverfahrenSettings)(AddressOf Factory.LibFactory.GetMahnverfahrenSettings)

	Private ReadOnly Property MahnverfahrenSettings As MahnverfahrenSettings
		Get
			Return _mahnverfahrenSettings.Value
		End Get
	End Property


#Region "Serviceklassen"

	Private ReadOnly _recordConverter As IRecordConverter
	Private ReadOnly _zFileLocator As IZFileLocator

#End Region

#End Region

#Region "Konstruktor(en)"

	''' <summary>
	''' The converter translates between text records and Forderungskonto data, and the locator maps
	''' account numbers to file paths; every read and write path uses both, and neither is checked
	''' for Nothing here.
	''' </summary>
	Friend Sub New(datenSpeicherOrt As ZvTypes.ZvDatenSpeicherOrtEnum, recordConverter As IRecordConverter,
						 zFileLocator As IZFileLocator)
		_Speicherort = datenSpeicherOrt
		_recordConverter = recordConverter
		_zFileLocator = zFileLocator
	End Sub

#End Region

#Region "Interface implementation"

	Public Event OnProgress(position As Integer, max As Integer, info As String) _
		Implements IFokoManagerIO.OnProgress

	Public Event ErrorOccurred(sender As Object, e As InfoEventArgs) _
		Implements IFokoManagerIO.ErrorOccurred

	''' <summary>
	''' Upper bound of the numeric sub-account suffixes that GetUnterkontenInternal probes.
	''' </summary>
	Const _maxUnterkonten As UInteger = 99

	Public ReadOnly Property MaxUnterkonten As UInteger Implements IFokoManagerIO.MaxUnterkonten
		Get
			Return _maxUnterkonten
		End Get
	End Property

	''' <summary>
	''' Base directory that ClearData empties; it comes from the locator, not from the storage kind.
	''' </summary>
	Public ReadOnly Property ZvDataPath As String Implements IFokoManagerIO.ZvDataPath
		Get
			Return _zFileLocator.ZvDataPath
		End Get
	End Property

	''' <summary>
	''' Default read mode; LoadBulkFilesFirst ORs it into the reader filter's lLeseArt, so it has to
	''' be set before a bulk load.
	''' </summary>
	Public Property AktenLeseart As raEnumlleseart = raEnumlleseart.lsalle Implements IFokoManagerIO.AktenLeseart

	Public Function ClearData(ByRef errorText As String) As Boolean _
		Implements IFokoManagerIO.ClearData

		errorText = String.Empty

		Try
			' ZVT keeps accounts as loose files directly in the data path, ZVTneu in numbered
			' subdirectories; any other value throws, and that exception, like any IO error during
			' deletion, becomes errorText with a False result.
			Select Case Speicherort
				Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVT
					ClearDataZvt()
				Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu
					ClearDataNeu()
				Case Else
					Throw New InvalidOperationException(String.Format("Invalid Speicherort {0}", Speicherort))
			End Select
			Return True
		Catch ex As Exception
			errorText = ex.Message
			_logger.Error(ex.Message, ex)
			Return False
		End Try

	End Function

	''' <summary>
	''' Marked obsolete as an error, so calls to it do not compile; it parses the string in
	''' file-control format and delegates to the ZvAktennummer overload.
	''' </summary>
	<Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
	Public Function Exists(zvAktennummerString As String) As Boolean Implements IFokoManagerIO.Exists
		_logger.Debug(String.Format("FokoManagerFile.Exists({0})..", zvAktennummerString))
		Dim zvAkte As ZvAktennummer = ZvAktennummer.GetFromFileControlFormat(zvAktennummerString)
		Return Me.Exists(zvAkte)
	End Function

	Public Function Exists(aktennummer As Aktennummer) As Boolean Implements IFokoManagerIO.Exists
		If aktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(aktennummer))
		Return Exists(New ZvAktennummer(aktennummer))
	End Function

	Public Function Exists(zvAktennummer As ZvAktennummer) As Boolean Implements IFokoManagerIO.Exists
		If zvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(zvAktennummer))

		' A missing file answers False without reading it; an existing file only counts if it also
		' contains this account's master header line, because the file can hold other lines that
		' the write path keeps.
		Dim filePath As String = _zFileLocator.GetZFilePath(zvAktennummer)
		If Not System.IO.File.Exists(filePath) Then
			Return False
		End If

		Dim result As Boolean = ExistsInternal(zvAktennummer, filePath)
		_logger.Debug(String.Format("FokoManagerFile.Exists..{0}", result))
		Return result
	End Function

	<Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
	Public Function GetUnterkonten(zvAktennummerString As String) As IList(Of String) Implements _
		IFokoManagerIO.GetUnterkonten
		Dim zvAkte As ZvAktennummer = ZvAktennummer.GetFromFileControlFormat(zvAktennummerString)
		Return GetUnterkonten(zvAkte)
	End Function

	Public Function GetUnterkonten(aktennummer As Aktennummer) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
		Return GetUnterkonten(New ZvAktennummer(aktennummer))
	End Function

	Public Function GetUnterkonten(zvAktennummer As ZvAktennummer) As IList(Of String) _
		Implements IFokoManagerIO.GetUnterkonten
		Return GetUnterkontenInternal(zvAktennummer)
	End Function

	Public Function Save(foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Save
		' foko must not be Nothing; the debug line already dereferences it.
		_logger.Debug(String.Format("FokoManagerFile.Save({0})..", foko.ZvAktennummer.AsAnzeige))

		Dim saveParams As WriteParams = New WriteParams(foko)
		' PrepareLinesForSaving replaces this account's records in the file while keeping every
		' other line.
		Dim result = Write(saveParams, AddressOf Me.PrepareLinesForSaving, errorText)

		_logger.Debug(String.Format("FokoManagerFile.Save..{0}", result))
		Return result
	End Function


	<Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
	Public Function Load(
			zvAktennummerString As String,
			ByRef foko As Forderungskonto,
			aktenleseart As raEnumlleseart,
			ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load

		errorText = String.Empty

		_logger.Debug(String.Format("FokoManagerFile.Load({0})..", zvAktennummerString))

		' A string failing CheckZvAktennummer returns False with an error text and is never
		' parsed.
		If Not ZvAktennummer.CheckZvAktennummer(zvAktennummerString) Then
			errorText = String.Format("Die Aktennummer ""{0}"" hat ein falsches Format.", zvAktennummerString)
			_logger.Error(errorText)
			Return False
		End If

		Return Load(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), foko, aktenleseart, errorText)
	End Function


	Public Function Load(
			aktennummer As Aktennummer,
			ByRef foko As Forderungskonto,
			aktenleseart As raEnumlleseart,
			ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
		Return Load(New ZvAktennummer(aktennummer), foko, aktenleseart, errorText)
	End Function

	Public Function Load(
			zvAktennummer As ZvAktennummer,
			ByRef foko As Forderungskonto,
			aktenleseart As raEnumlleseart,
			ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load

		' On failure the caller's reference is set to Nothing, even when a Forderungskonto was
		' passed in; on success the read mode is stored on it before FixInconsistentData runs.
		Dim result As Boolean = LoadInternalWithoutAkte(zvAktennummer, foko, errorText)
		If Not result Then
			foko = Nothing
		Else
			foko.AktenLesart = aktenleseart
			FixInconsistentData(foko)
		End If
		_logger.Debug("FokoManagerFile.Load..done")
		Return result
	End Function

	Public Function LoadBulk(
		cancelToken As CancellationToken35,
		filter As FokoFilter,
		ByRef errorText As String
	) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk

		_logger.Debug(String.Format("FokoManagerFile.LoadBulk({0})..", filter))
		Dim result As IList(Of Forderungskonto) = LoadBulkFilesFirst(cancelToken, filter, errorText)
		_logger.DebugFormat("FokoManagerFile.LoadBulk:{0}..done", result.Count)
		Return result
	End Function

	Public Function LoadFokosFromList(
		aktenliste As IList(Of adrAkte),
		mitUnterkonten As Boolean,
		aktenleseart As raEnumlleseart) As IList(Of Forderungskonto) _
		Implements IFokoManagerIO.LoadFokosFromList

		Dim aktenliste2 As IList(Of ZvAktennummer) = AktenUtils.GetZvAktennummernFromAdrAkt(aktenliste)
		Return LoadFokosFromList(aktenliste2, mitUnterkonten, aktenleseart)

	End Function

	Public Function LoadFokosFromList(
		aktenliste As IList(Of ZvAktennummer),
		mitUnterkonten As Boolean,
		aktenleseart As raEnumlleseart) As IList(Of Forderungskonto) _
		Implements IFokoManagerIO.LoadFokosFromList

		Dim result As New List(Of Forderungskonto)
		Dim errors As New List(Of String)

		' The progress maximum starts at the list size and grows by each main account's
		' sub-account count, so it rises while loading.
		Dim maxCount As Integer = aktenliste.Count

		For Each zvAkte As ZvAktennummer In aktenliste
			Dim errorText As String = String.Empty

			' The Akte is loaded once per listed number and shared by the main account and all of
			' its sub-accounts.
			Dim akte As clsAkte = AktenUtils.LoadAkte(zvAkte.Aktennummer, aktenleseart)

			LoadFokoInternalForLoadingFromList(zvAkte, akte, result, maxCount, errors)

			' A number that already names a sub-account (Unteraktennummer > 0) is loaded alone;
			' sub-accounts are only searched for main accounts.
			If zvAkte.Unteraktennummer > 0 Then
				'habe schon ein spezifischen Unterkonto.
				Continue For
			End If

			If mitUnterkonten Then

				Dim unterkonten As IList(Of String) = GetUnterkontenInternal(zvAkte)
				maxCount += unterkonten.Count

				For Each unterkonto As String In unterkonten
					' GetUnterkontenInternal returns suffix strings; each is combined with the
					' Aktennummer into a new ZvAktennummer before loading.
					Dim zvAktennummer2 As New ZvAktennummer(zvAkte.Aktennummer, unterkonto)

					LoadFokoInternalForLoadingFromList(zvAktennummer2, akte, result, maxCount, errors)
				Next

			End If

		Next

		Return result
	End Function

	<Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
	Public Function Delete(zvAktennummerString As String, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
		_logger.Debug(String.Format("FokoManagerFile.Delete({0})..", zvAktennummerString))
		Dim zvAkte As ZvAktennummer = ZvAktennummer.GetFromFileControlFormat(zvAktennummerString)
		Return Delete(zvAkte, errorText)
	End Function

	Public Function Delete(aktennummer As Aktennummer, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
		Return Delete(New ZvAktennummer(aktennummer), errorText)
	End Function

	Public Function Delete(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean Implements _
		IFokoManagerIO.Delete

		' This WriteParams carries no Foko; PrepareLinesForDeleting removes only this account's
		' records, and Write deletes the file when no lines remain.
		Dim params As WriteParams = New WriteParams(zvAktennummer)
		Dim result = Write(params, AddressOf Me.PrepareLinesForDeleting, errorText)
		_logger.Debug(String.Format("FokoManagerFile.Delete..{0}", result))

		' Drafts are only deleted after the account itself was removed; a draft failure is
		' appended to errorText on a new line but leaves the result True.
		If result Then 'Das Foko wurde gut gelöscht..

			Dim deleteResult As OperationResult = DeleteDrafts(zvAktennummer)
			If Not deleteResult.Good Then
				Dim msg As String =
						String.Format("Forderungskonto {0}, Fehler bei Löschung von Entwürfen ({1})", zvAktennummer.AsAnzeige,
										  deleteResult.Message)
				_logger.Error(msg)
				errorText &= If(String.IsNullOrWhiteSpace(errorText), String.Empty, vbNewLine) & msg
			End If

		End If

		Return result

	End Function

	Public Function DeleteDrafts(ByVal zvAktennummer As ZvAktennummer) As OperationResult _
		Implements IFokoManagerIO.DeleteDrafts
		Return ZvDraftUtils.DeleteDrafts(zvAktennummer)
	End Function


	Public Function LoadAll(cancellationToken As CancellationToken) As IFokoCollectionIOResult Implements IFokoManagerIO.LoadAll
		Try
			' An exception while listing or loading becomes a Fatal result with an empty sequence;
			' failures of single accounts stay inside their own FokoIOResult entries instead.
			Dim results = LoadAllInternal(cancellationToken)
			Return New FokoCollectionIOResult(New OperationResult(ResultState.Good, ""), results)
		Catch ex As Exception
			_logger.Error("LoadAll Caused Exception", ex)
			Dim msg = "Fehler bei der Ermittlung aller Forderungskonten."
			Return New FokoCollectionIOResult(New OperationResult(ResultState.Fatal, msg), Enumerable.Empty(Of FokoIOResult))
		End Try
	End Function

	<Obsolete("Da potentiell über LoadBulk mit Filter auch erreichbar, ist es unnötig, diese Methode in das Grundinterface des Repositories zu implementieren. Wird eh nicht genutzt")>
	Public Function LoadBulk(
		vonFoko As String,
		bisFoko As String,
		ByRef errorText As String
	) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
		' Builds a range filter from the two strings; the token passed on is never cancelled.
		Dim filter As FokoFilter = New FokoFilter(False)
		filter.AkteVon = ZvAktennummer.GetFromFileControlFormat(vonFoko)
		filter.AkteBis = ZvAktennummer.GetFromFileControlFormat(bisFoko)
		Dim token As New CancellationToken35(False)
		Return LoadBulk(token, filter, errorText)
	End Function

	<Obsolete>
	Public Function LoadBulk(filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto) _
		Implements IFokoManagerIO.LoadBulk
		Throw New NotImplementedException
	End Function

	<Obsolete>
	Public Function ExistsBackup(zvAktennummerString As String) As Boolean Implements IFokoManagerIO.ExistsBackup
		Throw New NotImplementedException
	End Function

	<Obsolete>
	Public Function Backup(foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Backup
		Throw New NotImplementedException
	End Function

	<Obsolete>
	Public Function Restore(zvAktennummerString As String, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Restore
		Throw New NotImplementedException
	End Function

#End Region

#Region "Prüf-, Lade und Speicherroutinen"

	Private Function ExistsInternal(zvAktennummer As ZvAktennummer, zFilePath As String) As Boolean

		' Example: LaufendeNummer 123, Jahrgang 2019, Unteraktennummer 2 give ^123\/19-2z\*\s*$;
		' with Unteraktennummer 0 the "-2" part is left out. With Multiline the match needs a
		' whole line holding exactly that header, ending in the asterisk and optional whitespace.
		Dim testSachstandString = $"^{zvAktennummer.LaufendeNummer}\/{zvAktennummer.Jahrgang Mod 100:00}{If(zvAktennummer.Unteraktennummer > 0, $"-{zvAktennummer.Unteraktennummer}", String.Empty)}z\*\s*$"
		' The whole file is read on each call.
		Dim result As Boolean = Regex.IsMatch(System.IO.File.ReadAllText(zFilePath, _defaultEncoding), testSachstandString, RegexOptions.Multiline)
		Return result

	End Function


	''' <summary>
	''' Ermittelt vorhandene Unterkonten (zugriff auf Dateiebene) 
	''' </summary>
	''' <param name="zvAktennummer"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetUnterkontenInternal(zvAktennummer As ZvAktennummer) As IList(Of String)

		Dim result As IList(Of String)

		Dim alleUnterkonten As New List(Of String)

		' A number that already names a sub-account has no sub-accounts of its own, so an empty
		' list is returned.
		If zvAktennummer.Unteraktennummer > 0 Then
			result = alleUnterkonten
		Else

			Dim filenameProtot As String = _zFileLocator.GetZFilePath(zvAktennummer)
			' 100 unpadded suffixes "0" to "99" plus 10 padded ones "00" to "09" give 110
			' candidate file names.
			For i As Integer = 0 To _maxUnterkonten
				alleUnterkonten.Add($"{i}")
				If i < 10 Then
					alleUnterkonten.Add($"0{i}")
				End If
			Next

			Dim unterkonten As New List(Of String)

			For Each unterkonto In alleUnterkonten
				' Each candidate is the main account's path plus "-" and the suffix; it counts
				' only if the file exists and contains the main account's master header, since
				' ExistsInternal gets the main account number here.
				Dim filename As String = filenameProtot & "-" & unterkonto
				If System.IO.File.Exists(filename) AndAlso ExistsInternal(zvAktennummer, filename) Then
					unterkonten.Add(unterkonto)
				End If
			Next
			' This is a string sort, so found suffixes "2", "10" and "1" come back as "1", "10",
			' "2".
			unterkonten.Sort()

			result = unterkonten

		End If

		Return result

	End Function

	''' <summary>
	''' Laden eines Forderungskontos, aber AKTendaten sind 
	''' einfach nicht verfügbar. 
	''' </summary>
	''' <param name="zvAktennummer"></param>
	''' <param name="foko"></param>
	''' <param name="errorText"></param>
	''' <returns></returns>
	Private Function LoadInternalWithoutAkte(
		zvAktennummer As ZvAktennummer,
		ByRef foko As Forderungskonto,
		ByRef errorText As String
	) As Boolean

		errorText = String.Empty

		' A Forderungskonto passed in is reused and reinitialised by Init; otherwise a new one is
		' built with the lazily fetched settings.
		If foko Is Nothing Then foko = New Forderungskonto(ZvSettings, MahnverfahrenSettings)
		foko.Init(zvAktennummer, False)
		Dim zFile1 As String = _zFileLocator.GetZFilePath(foko.ZvAktennummer)
		' A missing file returns False but leaves foko set; only read exceptions below set it to
		' Nothing.
		If Not System.IO.File.Exists(zFile1) Then
			errorText = $"Forderungskonto {foko.ZvAktennummer.AsAnzeige} nicht vorhanden."
			_logger.Fatal(errorText & String.Format(" Die Fokodatei ""{0}"" existiert nicht.", zFile1))
			Return False
		End If

		Dim lines() As String = {}

		Try
			foko.LetzteÄnderung = System.IO.File.GetLastWriteTime(zFile1)
			lines = GetZFileLines(zFile1)
		Catch ex As Exception
			' Read exceptions are turned into German error text chosen by exception type.
			errorText = GetErrorFromException(ex, zFile1, FileOperation.Read)
			foko = Nothing
			Return False
		End Try

		If Not ReadFokoStammsatz(foko, lines, errorText) Then
			Return False
		End If

		If Not ReadFokoBuchungen(foko, lines, errorText) Then
			Return False
		End If

		' After LöseAufHfTextzeilen the bookings are numbered 1, 2, 3 … in list order, and each
		' Hauptforderung's Forderungsbezeichnung is run through the one reused catalog object to
		' set Katalognummer and the invoice date range.
		foko.Buchungen.LöseAufHfTextzeilen()

		Dim n As Integer = 1
		Dim cKatalog As New clsForderungsbezeichnung
		For Each oBuch As ClsFokoBuchung In foko.Buchungen
			oBuch.LaufendeNummer = n
			n += 1

			' Forderungsbezeichnung verarbeiten
			If oBuch.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
				Call cKatalog.Fill(oBuch.Forderungsbezeichnung)
				oBuch.Katalognummer = cKatalog.Katalognummer
				oBuch.Rechnungsdatum = cKatalog.VonDatum
				oBuch.RechnungsdatumBis = cKatalog.BisDatum
			End If
		Next

		Return True

	End Function


	Private Function ReadFokoStammsatz(
		foko As Forderungskonto,
		ByRef lines() As String,
		ByRef errorText As String
	) As Boolean

		Dim record As String()
		Dim pos = 0

		' Only the first master record matching the account is used; an empty record without error
		' text becomes the "not present" message.
		record = GetNextRecord(foko.ZvAktennummer, True, pos, lines, errorText)
		If record.Length = 0 Then
			If String.IsNullOrEmpty(errorText) Then
				errorText = String.Format("Forderungskonto {0} nicht vorhanden.", foko.ZvAktennummer.AsAnzeige)
			End If
			Return False
		End If

		_recordConverter.AssignStammsatzrecordToFoko(record, foko)
		Return True

	End Function


	Private Function ReadFokoBuchungen(
		foko As Forderungskonto,
		ByRef lines() As String,
		ByRef errorText As String
	) As Boolean

		errorText = String.Empty

		Dim pos = 0
		Dim record As String()
		Do
			' The non-master prefix also matches the master header, so the master record comes
			' back here too; booking headers end in a digit, giving 1 to 10 lines, so length 11
			' identifies the master and it is skipped.
			record = GetNextRecord(foko.ZvAktennummer, False, pos, lines, errorText)
			If record.Length = 0 Then Exit Do
			If record.Length <> 11 Then
				_recordConverter.AssignRecordToFoko(record, foko)
			End If
		Loop

		Return True

	End Function

	Private Sub FixInconsistentData(foko As Forderungskonto)
	End Sub

	Private Function LoadInternal(
		zvAktennummer As ZvAktennummer,
		akte As clsAkte,
		ByRef foko As Forderungskonto,
		ByRef errorText As String
	) As Boolean

		' Same steps as LoadInternalWithoutAkte, except that the Akte is assigned first and read
		' exceptions are not caught here but propagate to the caller.
		errorText = String.Empty

		If foko Is Nothing Then foko = New Forderungskonto(ZvSettings, MahnverfahrenSettings)
		foko.Init(zvAktennummer, False)
		Dim zFile1 As String = _zFileLocator.GetZFilePath(foko.ZvAktennummer)
		If Not System.IO.File.Exists(zFile1) Then
			errorText = String.Format("Forderungskonto {0} nicht vorhanden.", foko.ZvAktennummer.AsAnzeige)
			_logger.Fatal(errorText & String.Format(" Die Fokodatei ""{0}"" existiert nicht.", zFile1))
			Return False
		End If

		foko.LetzteÄnderung = System.IO.File.GetLastWriteTime(zFile1)
		foko.Assign(akte, False)

		Dim lines() As String = GetZFileLines(zFile1)

		If Not ReadFokoStammsatz(foko, lines, errorText) Then
			Return False
		End If

		If Not ReadFokoBuchungen(foko, lines, errorText) Then
			Return False
		End If

		foko.Buchungen.LöseAufHfTextzeilen()
		Dim n As Integer = 1
		Dim cKatalog As New clsForderungsbezeichnung
		For Each oBuch As ClsFokoBuchung In foko.Buchungen
			oBuch.LaufendeNummer = n
			n += 1

			' Forderungsbezeichnung verarbeiten
			If oBuch.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
				Call cKatalog.Fill(oBuch.Forderungsbezeichnung)
				oBuch.Katalognummer = cKatalog.Katalognummer
				oBuch.Rechnungsdatum = cKatalog.VonDatum
				oBuch.RechnungsdatumBis = cKatalog.BisDatum
			End If
		Next

		Return True

	End Function


#End Region

#Region "Hilfsroutinen"

	Private Sub LoadFokoInternalForLoadingFromList(
		zvAktennummer As ZvAktennummer,
		akte As clsAkte,
		result As ICollection(Of Forderungskonto),
		maxCount As Integer,
		errors As ICollection(Of String)
	)

		' Numbers without a file or master header are skipped silently, with no error and no
		' progress step.
		If Not Exists(zvAktennummer) Then
			Exit Sub
		End If

		Dim errorText As String = String.Empty

		Dim foko As Forderungskonto = Nothing
		' The progress position is the number of accounts loaded so far, so skipped or failed ones
		' do not advance it.
		DoProgress(result.Count, maxCount, String.Format("Lade Forderungskonto {0}", zvAktennummer.AsAnzeige))
		If LoadInternal(zvAktennummer, akte, foko, errorText) Then
			result.Add(foko)
		Else
			errorText = String.Format("Laden des Forderungskontos {0}, Fehler '{1}'.", zvAktennummer.AsAnzeige, errorText)
			_logger.Error(errorText)
			' A failure is logged, raised through ErrorOccurred and added to errors; the loop goes
			' on with the next account.
			RaiseEvent ErrorOccurred(Me, New InfoEventArgs(errorText))
			errors.Add(errorText)
		End If
	End Sub


	''' <summary>
	''' Methode, die die Aktendateien einliest.
	''' </summary>
	''' <param name="filter">Der Filter, auf den die Foko geprüft werden.</param>
	''' <param name="errorText">Die aufgetretenen Fehler, durch Komma getrennt.</param>
	''' <returns>Liste, die die Elemente der geladenen Forderungskonten enthält.</returns>
	Private Function LoadBulkFilesFirst(cancelToken As CancellationToken35, filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto)

		errorText = String.Empty

		Dim result As New List(Of Forderungskonto)
		Dim errors As New List(Of String)

		Dim fileReader As IAktenlesen

		Dim runtime = galvolin.common.ramain.RARuntime.Instance

		' StrComp with vbTextCompare compares the paths case-insensitively; when data and pool
		' path are equal the reader uses its default constructor, otherwise it is pointed at the
		' pool path.
		If StrComp(runtime.RAPlatz.sDatPath, runtime.RAPlatz.sPoolPath, vbTextCompare) = 0 Then
			fileReader = New clsAktenlesen() With {.Filter = New clsFilter()}
		Else
			fileReader = New clsAktenlesen(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) With {.Filter = New clsFilter()}
		End If

		fileReader.Filter.Assign(filter)
		' The bits of AktenLeseart are added to whatever read mode the FokoFilter assigned.
		fileReader.Filter.lLeseArt = fileReader.Filter.lLeseArt Or _AktenLeseart

		' Added to Found after filterSub, so after each Akte has been processed it sets IsReading
		' to False once cancellation has been requested.
		Dim cancelSub = Sub(sAktenNr As String, ByRef CAkte As clsAkte, ByRef bMatch As Boolean)
							fileReader.IsReading = Not cancelToken.IsCancellationRequested
						End Sub

		'Sub-Routine, die für jede einzelne Akte aufgerufen wird, um den Filter auszuwerten
		Dim filterSub = Sub(sAktenNr As String, ByRef CAkte As clsAkte, ByRef bMatch As Boolean)

							_logger.Debug(String.Format("filterSub, akte: {0}", CAkte))

							' Akten with a Vertrauensstellung whose data the current user may not
							' see are skipped unless the filter asks for such Akten.
							If Not filter.MitVertrauensstellungsAkten AndAlso
							CAkte.Vertrauensstellung.Vorhanden AndAlso Not CAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten Then
								_logger.Debug("filterSub, aktueller Benutzer hat keine Berechtigung die Aktendaten einzusehen")
								Exit Sub
							End If

							Dim zvAkte As ZvAktennummer = Nothing
							' An Akten number that cannot be converted throws out of
							' fileReader.Fill; the Finally below still removes the handlers.
							If Not ZvAktennummer.TryGetFromAktennummer(sAktenNr, zvAkte) Then
								Throw New InvalidOperationException(String.Format("Cannot create ZvAktennummer from {0}", sAktenNr))
							End If

							' The main account is loaded only when its file and header exist;
							' sub-accounts are looked for in any case, since
							' GetUnterkontenInternal probes their files itself.
							If Exists(zvAkte) Then
								LoadFokoInternalForBulkLoading(zvAkte, CAkte, filter, result, errors)
							End If

							If filter.MitUnterkonten Then
								For Each unterkonto As String In GetUnterkontenInternal(zvAkte)
									Dim uAktenNr As New ZvAktennummer(zvAkte.Aktennummer, unterkonto)
									LoadFokoInternalForBulkLoading(uAktenNr, CAkte, filter, result, errors)
								Next
							End If

						End Sub

		Dim progressSub = Sub(iPercent As Integer, iAbsolute As Integer, sText As String)
							  DoProgress(iPercent, iAbsolute, sText)
						  End Sub

		AddHandler fileReader.Found, filterSub
		AddHandler fileReader.Found, cancelSub
		AddHandler fileReader.Progress, progressSub

		Try
			_logger.Debug(String.Format("fileReader.Fill (filter.sSachstand: {0})", fileReader.Filter.sSachstand))
			fileReader.Fill()
			_logger.Debug("Done fileReader.Fill")
			' Errors collected by the handlers are joined with ", " only after Fill returns
			' normally.
			errorText = String.Join(", ", errors.ToArray)
		Finally
			' Handlers are removed on every exit so that the reader keeps no references to these
			' closures.
			RemoveHandler fileReader.Found, filterSub
			RemoveHandler fileReader.Found, cancelSub
			RemoveHandler fileReader.Progress, progressSub
		End Try

		Return result

	End Function


	Private Sub LoadFokoInternalForBulkLoading(
		zvAktennummer As ZvAktennummer,
		akte As clsAkte,
		filter As FokoFilter,
		result As ICollection(Of Forderungskonto),
		errors As ICollection(Of String)
	)
		Dim errorText As String = String.Empty

		Dim foko As Forderungskonto = Nothing
		If LoadInternal(zvAktennummer, akte, foko, errorText) Then
			' The FokoFilter also went to the reader, but only accounts passing Check on the
			' loaded Forderungskonto are returned.
			If filter.Check(foko) Then
				result.Add(foko)
			End If
		Else
			errorText = String.Format("Laden des Forderungskontos {0}, Fehler '{1}'.", zvAktennummer, errorText)
			_logger.Error(errorText)
			RaiseEvent ErrorOccurred(Me, New InfoEventArgs(errorText))
			errors.Add(errorText)
		End If
	End Sub

#End Region

#Region "Alle Forderungskonten laden"

	Private Function LoadAllInternal(cancellationToken As CancellationToken) As IEnumerable(Of FokoIOResult)

		Dim results As New List(Of FokoIOResult)

		_logger.Debug("Bestimme vorhandene Forderungskonten.")
		DoProgress(0, 1, "Bestimme vorhandene Forderungskonten.")
		' ToList materialises the numbers once, so Count and the loop do not enumerate the finder
		' again.
		Dim allZvAktennummern As IEnumerable(Of ZvAktennummer) = ZvAktennummernFinder.GetAllZvAktennummern(Speicherort).ToList()
		_logger.Debug($"Done (found: {allZvAktennummern.Count})")

		Dim maxCount As Integer = allZvAktennummern.Count
		Dim index As Integer = 0

		For Each zvAkte In allZvAktennummern

			' Cancellation, inside or after the loop, discards everything loaded so far and
			' returns an empty sequence.
			If cancellationToken.IsCancellationRequested Then Return Enumerable.Empty(Of FokoIOResult)()

			index += 1
			DoProgress(index, maxCount, $"Lade Forderungskonto {zvAkte.AsAnzeige}.")
			Dim foko As FokoIOResult = LoadExistingFoko(zvAkte)
			If Not foko.Result.Good Then
				RaiseEvent ErrorOccurred(Me, New InfoEventArgs($"Fehler beim Laden des Forderungskontos {zvAkte.AsAnzeige} ({foko.Result.Message})."))
			End If

			' Failed loads are added as well, after ErrorOccurred was raised, so there is one
			' entry per found number.
			results.Add(foko)

		Next

		If cancellationToken.IsCancellationRequested Then Return Enumerable.Empty(Of FokoIOResult)()

		Return results
	End Function

	Private Function LoadExistingFoko(zvAktennummer As ZvAktennummer) As FokoIOResult

		_logger.Debug($"LoadExistingFoko {zvAktennummer.AsAnzeige}")
		Dim foko As New Forderungskonto(ZvSettings, MahnverfahrenSettings)
		Dim errorText = ""

		Try

			If LoadInternalWithoutAkte(zvAktennummer, foko, errorText) Then
				' Success yields Good, or GoodWithWarn when the load left a non-empty error text;
				' failure yields Fatal without Foko, and an exception yields Fatal with its
				' message.
				Dim opResult = New OperationResult(If(String.IsNullOrWhiteSpace(errorText), ResultState.Good, ResultState.GoodWithWarn), errorText)
				_logger.Debug($"Done LoadExistingFoko {zvAktennummer.AsAnzeige} (success)")
				Return New FokoIOResult(zvAktennummer, opResult, foko)
			Else
				Dim opResult = New OperationResult(ResultState.Fatal, errorText)
				_logger.Error($"Error loading Foko {zvAktennummer.AsAnzeige}: {errorText}")
				Return New FokoIOResult(zvAktennummer, opResult, Nothing)
			End If

		Catch ex As Exception
			_logger.Error($"Exception Loading Foko {zvAktennummer.AsAnzeige}", ex)
			Dim opResult = New OperationResult(ResultState.Fatal, ex.Message)
			Return New FokoIOResult(zvAktennummer, opResult, Nothing)
		End Try

	End Function

#End Region

#Region "Schreibmethoden"

	Private Function Write(
		params As WriteParams,
		linesPreparer As PrepareLines,
		ByRef errorText As String
	) As Boolean

		errorText = String.Empty

		_logger.Debug(String.Format("Write({0})..", params.ZvAktennummer.AsAnzeige))

		Dim tries As Integer = DefaultRetrys
		' When the lock is refused 13 times, False is returned with the locker's errorText; the
		' lock was never taken, so UnlockFokoFile is not called on this path.
		While Not _zFileLocker.LockFokoFile(params.ZvAktennummer, errorText)
			If tries = 0 Then Return False
			tries -= 1
			Thread.Sleep(LockSleepTimeMilliSeconds)
		End While

		Dim filePath As String = _zFileLocator.GetZFilePath(params.ZvAktennummer)

		Dim fileOnDisk As Boolean = System.IO.File.Exists(filePath)

		Dim foko2write() As String = {}

		Try
			If fileOnDisk Then
				' Reading happens inside the Try so that a read failure is reported as a write
				' error and the lock is still released.
				foko2write = GetZFileLines(filePath)
			End If

			Dim estimatedSize As Long = 0
			' The preparer gets the current lines (an empty array when there is no file) and
			' returns the complete new content plus its expected byte size.
			foko2write = linesPreparer(params, foko2write, estimatedSize)

			' An empty result means nothing is left in the file, so it is deleted instead of being
			' written empty.
			If foko2write.Length = 0 Then
				If fileOnDisk Then
					System.IO.File.Delete(filePath)
				End If
			Else
				' CreateDirectory does nothing for an existing directory; it is needed for a first
				' save into a new subdirectory.
				Directory.CreateDirectory(Path.GetDirectoryName(filePath))
				' The lines end in CR LF, as the size estimate and the readers expect, on every platform.
				System.IO.File.WriteAllText(filePath, String.Join(vbCrLf, foko2write) & vbCrLf, _defaultEncoding)
				Dim writtenFile As New FileInfo(filePath)
				' Example: lines "ab" and "cde" are estimated at (2+2)+(3+2)=9 bytes, which is
				' what joining with CRLF plus a trailing CRLF writes in one-byte ISO-8859-1; any
				' other length returns False with a write error, and the written file stays in
				' place.
				If writtenFile.Length <> estimatedSize Then
					errorText = GetBasicErrorText(filePath, FileOperation.Write)
					_logger.Error($"Write {params.ZvAktennummer.AsAnzeige}, Error  {errorText}")
					Return False
				End If
			End If

		Catch ex As Exception
			errorText = GetErrorFromException(ex, filePath, FileOperation.Write)
			_logger.Error($"Write {params.ZvAktennummer.AsAnzeige}, Error  {errorText}", ex)
			Return False
		Finally
			' Runs on every path once the lock was taken, including the early Return False above.
			_zFileLocker.UnlockFokoFile(params.ZvAktennummer)
		End Try

		_logger.Debug("Write..done")

		Return True

	End Function


	Private Function PrepareLinesForSaving(params As WriteParams, lines() As String, ByRef estimatedSize As Long) As String()
		' Starting from the deletion result drops this account's old records and leaves
		' estimatedSize counting the kept lines; the new master and booking lines are put in front
		' of them.
		Dim result As String() = PrepareLinesForDeleting(params, lines, estimatedSize)

		Dim stammsatz = _recordConverter.FokoStammdatenToRecord(params.Foko)
		Dim buchungen = FokoBuchungenToRecord(params.Foko)

		Dim listWithResult As List(Of String) = New List(Of String)
		listWithResult.AddRange(stammsatz)
		listWithResult.AddRange(buchungen)
		listWithResult.AddRange(result)

		For Each records In {stammsatz, buchungen}
			For Each line In records
				' Each new line adds its length plus 2 for the CRLF that Write appends.
				estimatedSize += 2
				estimatedSize += line.Length
			Next
		Next

		Return listWithResult.ToArray
	End Function

	Private Function PrepareLinesForDeleting(params As WriteParams, lines() As String, ByRef estimatedSize As Long) As String()

		Dim result As List(Of String) = New List(Of String)

		Dim pos As Integer = 0
		Dim copyStart As Integer = 0
		Dim copyEnd As Integer = 0

		Dim s As String = String.Empty

		' Reset here, so the total in PrepareLinesForSaving starts from the kept lines only.
		estimatedSize = 0
		Do
			copyStart = pos
			' The error text from GetNextRecord goes into s and is not used further; damaged
			' records are only logged inside GetNextRecord.
			Dim record() = GetNextRecord(params.ZvAktennummer, False, pos, lines, s)
			If record.Length = 0 Then
				copyEnd = lines.Length - 1
			Else
				copyEnd = pos - record.Length - 1
			End If

			If copyStart < copyEnd Then
				For n As Integer = copyStart To copyEnd
					result.Add(lines(n))
					estimatedSize += 2
					estimatedSize += lines(n).Length
				Next
			End If
		Loop While copyEnd < lines.Length - 1

		Return result.ToArray

	End Function

	Private Function FokoBuchungenToRecord(foko As Forderungskonto) As String()

		Dim result As New List(Of String)
		For Each buchung As ClsFokoBuchung In foko.Buchungen
			Dim buchungsRecord As String() = _recordConverter.FokoBuchungToRecord(foko, buchung)
			' The converter may return Nothing for a booking, which is then not written.
			If buchungsRecord IsNot Nothing Then
				result.AddRange(buchungsRecord)
			End If
		Next

		Return result.ToArray

	End Function

#End Region

#Region "service routines"

	Private Function GetNextRecord(
		zvAktennummer As ZvAktennummer,
		masterOnly As Boolean,
		ByRef pos As Integer,
		lines() As String,
		ByRef errorText As String
	) As String()

		errorText = String.Empty
		' masterOnly appends "*" to the account's prefix so that only the master header matches;
		' without it both master and booking headers match.
		Dim pattern As String = RecordConverterCore.GetPattern(zvAktennummer) & If(masterOnly, "*", String.Empty)
		Dim record() As String = {}

		Dim line As String
		' The search resumes at pos, never below 0; on success or warning pos moves past the
		' copied lines so the next call continues after this record, while on error the scan goes
		' on with the following line.
		For n As Integer = Math.Max(0, pos) To lines.Length - 1
			line = lines(n)
			If line.StartsWith(pattern) Then
				Dim rSize = GetZvtRecordSize(line)
				' An 11-line master record tolerates up to 2 missing lines, a booking record 1;
				' rSize is passed ByRef and comes back as the number of lines actually present.
				Dim cpResult = CopyRecord(lines, n, record, rSize, If(rSize = 11, 2, 1), errorText)
				If cpResult = FunctionResultType.Error Then
					_logger.Error(
						String.Format("Beim Lesen einer Buchung für das Foko {0} wurde an Position {1} ein Fehler festgestellt: {2}.",
										  zvAktennummer.AsAnzeige,
										  n + 1,
										  errorText))
					_logger.Error("Die Buchung wird ignoriert.")
				ElseIf cpResult = FunctionResultType.Warning Then
					_logger.Error(
						String.Format(
							"Beim Lesen einer Buchung für das Foko {0} wurde an Position {1} ein Problem festgestellt: {2}.",
							zvAktennummer.AsAnzeige, n + 1, errorText))
					pos = n + rSize
					Exit For
				ElseIf cpResult = FunctionResultType.Success Then
					pos = n + rSize
					Exit For
				Else
					' Any other result value throws.
					Throw New NotImplementedException
				End If
			End If
		Next

		Return record

	End Function

	Private Function CopyRecord(
		source() As String,
		sourceIndex As Integer,
		ByRef destination() As String,
		ByRef length As Integer,
		permissibleErrors As Integer,
		ByRef errorText As String
	) As FunctionResultType

		' A header on the last line cannot have a body, so this is an error reporting length 1.
		If sourceIndex = source.Length - 1 Then
			length = 1
			errorText = "Die Buchung ist zerstört."
			Return FunctionResultType.Error
		End If

		Dim realLength As Integer = 1
		' Counts the header plus following lines up to the declared length, stopping early at a
		' line shaped like a record header. Example: a header at index 10 declaring 4 lines with a
		' header at 13 gives realLength 3 and lostLines 1, a warning for a booking.
		For n As Integer = sourceIndex + 1 To Math.Min(sourceIndex + length - 1, source.Length - 1)
			If _buchungsregex.IsMatch(source(n)) Then
				Exit For
			End If
			realLength += 1
		Next

		Dim result = FunctionResultType.Success
		Dim lostLines As Integer = length - realLength
		If lostLines > permissibleErrors Then
			errorText = $"Die Buchung ist zerstört. {lostLines} Zeile{ If(lostLines = 1, String.Empty, "n") } konnten nicht gelesen werden."
			Return FunctionResultType.Error
		ElseIf lostLines > 0 Then
			errorText = "Es konnten nicht alle Buchungszeilen gelesen werden."
			result = FunctionResultType.Warning
		End If

		' The destination keeps the declared length with missing lines set to empty strings, so
		' record.Length shows the declared size while length returns the real count.
		Array.Resize(destination, length)
		Array.Copy(source, sourceIndex, destination, 0, realLength)

		InitEmptyLines(destination)

		length = realLength

		Return result

	End Function

	Private Sub InitEmptyLines(lines() As String)
		For n As Integer = 0 To lines.Length - 1
			If lines(n) Is Nothing Then lines(n) = String.Empty
		Next
	End Sub

	Private Function GetZvtRecordSize(headerLine As String) As Integer

		' A header ending in "3" means 4 lines, the header plus three; one ending in "*" means 11,
		' the master record. Val of a non-digit last character yields 0, so 1 line.
		If Right(headerLine, 1) <> "*" Then
			Return CInt(Val(Right(headerLine, 1))) + 1
		Else
			Return 11
		End If

	End Function

	''' <summary>
	''' Header shape: 1–5 digits, "/", two digits, "z", then a digit or "*" and nothing else;
	''' CopyRecord uses it to find where a shortened record's body ends.
	''' </summary>
	Private Const _buchungspattern As String = "^\d{1,5}/\d\dz[\d\*]$"
	Private ReadOnly _buchungsregex As Regex = New Regex(_buchungspattern)

	Private Sub ClearDataZvt()

		Directory.CreateDirectory(ZvDataPath)

		' Deletes every file in the data path whose name contains "z" and no dot; subdirectories
		' are not touched.
		Dim infos As FileInfo() = New DirectoryInfo(ZvDataPath).GetFiles("*z*")
		For Each info As FileInfo In infos
			If Not info.Name.Contains(".") Then
				info.Delete()
			End If
		Next
	End Sub

	Private Sub ClearDataNeu()

		Directory.CreateDirectory(ZvDataPath)

		Dim numParsed As Integer
		' Removes only subdirectories whose name parses as an Integer, recursively with their
		' content; other entries stay.
		Dim infos As DirectoryInfo() = New DirectoryInfo(ZvDataPath).GetDirectories()
		For Each info As DirectoryInfo In infos
			If Integer.TryParse(info.Name, numParsed) Then
				info.Delete(True)
			End If
		Next
	End Sub

	Private Function GetZFileLines(filePath As String) As String()
		' Split on CRLF keeping empty entries, so a trailing CRLF yields a final empty string and
		' indexes match the file's lines.
		Return System.IO.File.ReadAllText(filePath, _defaultEncoding).Split(New String() {vbNewLine}, StringSplitOptions.None)
	End Function

	Private Sub DoProgress(pos As Integer, max As Integer, info As String)
		RaiseEvent OnProgress(pos, max, info)
	End Sub

	Private Function GetErrorFromException(
		exception As Exception,
		filename As String,
		operation As FileOperation
	) As String
		' Maps IO, access and security exceptions to specific German messages; everything else
		' gets the generic text for the operation.
		If TypeOf exception Is IOException Then
			Return GetErrorFromFileIOException(DirectCast(exception, IOException), filename, operation)
		ElseIf TypeOf exception Is UnauthorizedAccessException OrElse TypeOf exception Is Security.SecurityException Then
			Return GetErrorFromNoAccessException(filename, operation)
		Else
			Return GetBasicErrorText(filename, operation)
		End If

	End Function


	Private Function GetErrorFromNoAccessException(
		filename As String,
		operation As FileOperation
	) As String

		Return String.Format("Der Zugriff auf die Datei {0} wurder verweigert.", filename)

	End Function


	Private Function GetErrorFromFileIOException(
		ioEx As IOException,
		filename As String,
		operation As FileOperation
	) As String

		Dim basicErrorText As String = GetBasicErrorText(filename, operation)

		' The more specific IOException subtypes add a hint in parentheses to the basic text.
		If TypeOf ioEx Is DirectoryNotFoundException Then
			Return String.Format("{0} (Das Zielverzeichnis konnte nicht gefunden werden.)", basicErrorText)
		ElseIf TypeOf ioEx Is DriveNotFoundException Then
			Return String.Format("{0} (Das Laufwerk konnte nicht gefunden werden.)", basicErrorText)
		ElseIf TypeOf ioEx Is System.IO.FileNotFoundException Then
			Return String.Format("{0} (Die Datei konnte nicht gefunden werden.)", basicErrorText)
		Else
			Return basicErrorText
		End If

	End Function

	Private Function GetBasicErrorText(
		filename As String,
		operation As FileOperation
	) As String
		' None and any other value fall to the generic "Bearbeiten" wording.
		Select Case operation
			Case FileOperation.Read
				Return String.Format("Beim Lesen der Datei {0} ist ein Fehler aufgetreten.", filename)
			Case FileOperation.Write
				Return String.Format("Beim Schreiben der Datei {0} ist ein Fehler aufgetreten.", filename)
			Case Else
				Return String.Format("Beim Bearbeiten der Datei {0} ist ein Fehler aufgetreten.", filename)
		End Select
	End Function

#End Region

#Region "Private classes, enums, delegates"

	''' <summary>
	''' Saving uses the Forderungskonto constructor, which sets both properties; deleting uses the
	''' number constructor and leaves Foko Nothing, which PrepareLinesForSaving must never receive.
	''' </summary>
	Private Class WriteParams

		Public ReadOnly Property ZvAktennummer As ZvAktennummer

		Public ReadOnly Property Foko As Forderungskonto

		Public Sub New(fokoToWrite As Forderungskonto)
			_Foko = fokoToWrite
			_ZvAktennummer = fokoToWrite.ZvAktennummer
		End Sub

		Public Sub New(aktennummerToWrite As ZvAktennummer)
			_ZvAktennummer = aktennummerToWrite
		End Sub

	End Class

	Private Enum FileOperation
		None
		Read
		Write
	End Enum


	''' <summary>
	''' Receives the file's current lines, returns the complete new content and sets estimatedSize
	''' to its byte length including CRLFs.
	''' </summary>
	Private Delegate Function PrepareLines(params As WriteParams, lines() As String, ByRef estimatedSize As Long) As String()

#End Region


#Region "Component Clean Up Code"

	' To detect redundant calls
	Private disposedValue As Boolean

	' dispose of everything that implements IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		' The locker is disposed only on the first call, whatever disposing is; later calls do
		' nothing more.
		If Not Me.disposedValue Then
			Me._zFileLocker.Dispose()
		End If

		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region
#End Region

End Class

End Namespace
