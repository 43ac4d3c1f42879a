' Allocates the next print-file number, formatted as "d" plus number plus a two-digit year suffix,
' from a per-year counter file, and in mobile mode also keeps a mirror counter in a per-user cache
' folder and copies it into a de-sync export folder. ReadNextDDNrBody is the entry point: it opens
' the year's .dat counter under an exclusive lock with retries, seeds a missing counter through
' Dadd when needed, skips numbers whose print files already exist, and writes the new value back.
' In mobile mode, GetMobilTempDAT and GetExportPath work out where the mirror lives, building the
' folder chain with CreateFolderIfNecessary and marking it with an empty export.log.
' CopyForMobilSync then copies the updated mirror into the de-sync tree. Dadd and
' RADatDollarDatPath read and update 20-byte parameter records.
Imports System.IO
Imports galvolin.common
Imports ra.business.cloudbox.Logic.Provider

Module mod_xAllgemein
	Public gDDNummer_DocType As Druckdateien.DruckdateiNummer.eDDNummerType = Druckdateien.DruckdateiNummer.eDDNummerType.eDT_alle

	Public sTmpDDNummer As String = String.Empty

	''' <summary>
	''' Shared trace object used by ReadNextDDNrBody and Dadd; their Monitor calls run only when
	''' RADebugFlag reports the matching level as enabled.
	''' </summary>
	Public clsDebug As xptrace.XPTrace = New xptrace.XPTrace("WDM", contracts.XPtraceAssemblyDebug.WDM)

	''' <summary>
	''' ermittelt ob die Anwendung in der RMM läuft
	''' </summary>
	''' <returns>True=rmm, false</returns>
	''' <remarks></remarks>
	Public Function IsRMMobilBox() As Boolean
        ' The runtime's mobile-box flag decides first; only when it is False does the method look
        ' for the lower-case text "rmm" in RADat(283), a case-sensitive substring test.
        Dim bRMM = ramain.RARuntime.Instance.RAPlatz.IsMobileBox
        If bRMM = False Then bRMM = ramain.RARuntime.Instance.RADat(283).Contains("rmm")
		Return bRMM
	End Function

	''' <summary>
	''' kopiert die gerade eben erzeugte Datei ins de-sync-Verzeichnis
	''' </summary>
	''' <param name="sPfad"></param>
	''' <remarks></remarks>
	Private Sub CopyForMobilSync(ByVal sPfad As String)
		Try
			Dim sText As String = Path.GetDirectoryName(sPfad)
			Dim sMobilPath As String

			' The search ignores case, so it also matches the "\Schriftverkehr" segment that
			' GetExportPath builds, and it takes the last occurrence; a path without that segment
			' is not copied at all.
			Dim lPos As Integer = sPfad.LastIndexOf("\schriftverkehr\", StringComparison.OrdinalIgnoreCase)
			If lPos > -1 Then lPos += 15
			' Example: for ...\schriftverkehr\x\y\f.dat, lPos now sits on the segment's trailing
			' backslash and sText becomes "x\y", the folders between the segment and the file.
			If lPos > -1 Then
				'Zeil-Format: trennstück1\trennstück2
				sText = sText.Substring(lPos + 1)

				'Pfade zum schreiben herausfinden
				sMobilPath = GetPathForMobilBoxExport(sText)

				If String.IsNullOrEmpty(sMobilPath) Then
					' GetPathForMobilBoxExport returns Nothing when any folder in the chain could
					' not be created; the failure is only shown to the user.
					MsgBox("CopyForMobilSync:" & vbCr & "Verzeichnis konnte nicht angelegt werden!")
				Else
					' In the example above the file goes to <dat
					' path>\de-sync\imp\schriftverkehr\x\y\f.dat, keeping its name; an existing
					' copy is overwritten.
					sText = sMobilPath & "\" & Path.GetFileName(sPfad)
					File.Copy(sPfad, sText, True)
				End If
			End If
		Catch ex As Exception
			MsgBox("CopyForMobilSync - Fehler beim Kopieren:" & vbCr & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' ermittelt anhand des übergebenen Subfolder-Names den voll-qualifizierten Mobil-Export-Pfad
	''' </summary>
	''' <param name="sSubfolder"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetPathForMobilBoxExport(ByVal sSubfolder As String) As String
		Dim sRetValue As String = Nothing
		' Error text from CreateFolderIfNecessary lands here and is ignored; only the Boolean
		' results steer the chain.
		Dim sDummyParam As String = Nothing
		Dim bResult As Boolean

		' Builds de-sync\imp\schriftverkehr under the dat path one level at a time; each step runs
		' only if the previous one succeeded, so the first failure stops the chain and the method
		' returns Nothing.
		Dim sExportPfad As String = ramain.RARuntime.Instance.RAAddBackSlash(ramain.RARuntime.Instance.RAPlatz.sDatPath) & "de-sync"

		bResult = CreateFolderIfNecessary(sExportPfad, sDummyParam)
		If bResult Then
			sExportPfad = sExportPfad & "\imp"
			bResult = CreateFolderIfNecessary(sExportPfad, sDummyParam)
		End If

		If bResult Then
			sExportPfad = sExportPfad & "\schriftverkehr"
			bResult = CreateFolderIfNecessary(sExportPfad, sDummyParam)
		End If

		If bResult And Not String.IsNullOrEmpty(sSubfolder) Then
			' Each backslash-separated piece becomes one more level, e.g. "x\y" creates
			' ...\schriftverkehr\x and then ...\schriftverkehr\x\y.
			Dim asSplit() As String = Split(sSubfolder, "\"c)
			For i As Integer = 0 To UBound(asSplit)
				If bResult Then
					sExportPfad = sExportPfad & "\" & asSplit(i)
					bResult = CreateFolderIfNecessary(sExportPfad, sDummyParam)
				End If
			Next
		End If

		If bResult Then sRetValue = sExportPfad

		Return sRetValue
	End Function

	''' <summary>
	''' ermittelt den Namen des Mandantenunterverzeichnisses (z.B. \veco\leip)
	''' der in der RMMobil ggf verwendet wurde
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetPoolFolderName() As String
		Dim sRet As String = String.Empty

		' Any exception yields the empty string, which GetExportPath treats as no pool level.
		Try
			' Only lengths are compared: the result is what follows the first as many characters
			' as the dat path has. Example: dat path D:\dat (7 characters with the backslash) and
			' pool path D:\dat\a\b give "\a\b"; a pool path not longer than the dat path gives "".
			Dim lDatPathLength As Int32 = ramain.RARuntime.Instance.RAAddBackSlash(ramain.RARuntime.Instance.RAPlatz.sDatPath).Length

			If ramain.RARuntime.Instance.RAPlatz.sPoolPath.Length > lDatPathLength Then
				sRet = ramain.RARuntime.Instance.RAPlatz.sPoolPath.Substring(lDatPathLength)

				If sRet.Length > 0 Then
					sRet = "\" & sRet
				End If
			End If
		Catch

		End Try

		Return sRet
	End Function

	''' <summary>
	''' ermittelt den Mobile-Exportpfad im ComputerCache
	''' </summary>
	''' <param name="bCreate">wenn True, wird das Verzeichnis angelegt, falls es noch nicht existiert, ansonsten wird überprüft, ob der nächst höhere Pfad existiert</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetExportPath(ByVal bCreate As Boolean) As String
		Dim sRetValue As String = String.Empty
		Dim sFilename As String
		Dim sBasePath, sExportPath As String
		Dim sSubfolder As String
		Dim sPoolSubfolder As String
		Dim sFehler As String = Nothing
		' Both start with a backslash because they are appended directly to paths that have no
		' trailing separator.
		Dim sSehHier As String = "\Schriftverkehr"
		Dim sExportProtokoll As String = "\export.log"
		Dim bResult As Boolean

		Try
			' The base is the per-user LocalApplicationData folder plus a fixed application
			' folder; every layout below hangs off it.
			sBasePath = ramain.RARuntime.Instance.RAAddBackSlash(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData))
			sBasePath = sBasePath & "SELVOLIO"
			sExportPath = sBasePath

			' A non-empty box folder name selects the layout base\<box>\Schriftverkehr[\<pool>];
			' otherwise the flat layout base\Schriftverkehr is used.
			sSubfolder = GetMobilePathFolderName()
			If Not String.IsNullOrEmpty(sSubfolder) Then
				sPoolSubfolder = GetPoolFolderName()
				sSubfolder = "\" & sSubfolder
				If bCreate Then
					sFilename = sExportPath & sSubfolder & sSehHier & sPoolSubfolder & sExportProtokoll
					' The export.log marker decides whether anything is built: when it exists the
					' path is only assembled, when it is missing each level is created in order
					' and the first failure stops the chain.
					If ramain.RARuntime.Instance.RAFileExist(sFilename) = 0 Then
						bResult = CreateFolderIfNecessary(sExportPath, sFehler)
						If bResult Then
							sExportPath = sExportPath & sSubfolder
							bResult = CreateFolderIfNecessary(sExportPath, sFehler)
						End If

						If bResult Then
							sExportPath = sExportPath & sSehHier
							bResult = CreateFolderIfNecessary(sExportPath, sFehler)
						End If

						' The pool level is optional; with an empty pool name the chain ends at
						' Schriftverkehr.
						If bResult And sPoolSubfolder.Length > 0 Then
							sExportPath = sExportPath & sPoolSubfolder
							bResult = CreateFolderIfNecessary(sExportPath, sFehler)
						End If

						If bResult Then
							' Writing the empty marker sends later calls with the same settings
							' through the branch that only assembles the path.
							CreateLogFile(sExportPath, sExportProtokoll)

							'falls noch im Hierachieverzeichnis Schriftverkehr eine Protokolldatei existiert: kopieren
							'und wieder löschen
							If sPoolSubfolder.Length = 0 Then
								sFilename = sBasePath & sSehHier & sExportProtokoll
								If ramain.RARuntime.Instance.RAFileExist(sFilename) Then
									CopyFolder(sBasePath & sSehHier, sExportPath)
								End If
							End If
						Else
							' An empty return tells callers such as GetMobilTempDAT that no usable
							' path exists.
							sExportPath = String.Empty
						End If
					Else
						sExportPath = sExportPath & sSubfolder & sSehHier & sPoolSubfolder
					End If
				Else
					' Without bCreate nothing is created: the pool level is used only when its
					' marker exists, otherwise the path stops at Schriftverkehr, which may not
					' exist on disk.
					sFilename = sExportPath & sSubfolder & sSehHier & sPoolSubfolder & sExportProtokoll
					If ramain.RARuntime.Instance.RAFileExist(sFilename) Then
						sExportPath = sExportPath & sSubfolder & sSehHier & sPoolSubfolder
					Else
						sExportPath = sExportPath & sSubfolder & sSehHier
					End If
				End If
			Else
				If bCreate Then
					sFilename = sExportPath & sSehHier & sExportProtokoll
					If ramain.RARuntime.Instance.RAFileExist(sFilename) = 0 Then
						bResult = CreateFolderIfNecessary(sExportPath, sFehler)
						If bResult Then
							sExportPath = sExportPath & sSehHier
							bResult = CreateFolderIfNecessary(sExportPath, sFehler)
						End If

						If bResult Then
							CreateLogFile(sExportPath, sExportProtokoll)
						Else
							sExportPath = String.Empty
						End If
					Else
						sExportPath = sExportPath & sSehHier
					End If
				Else
					sExportPath = sExportPath & sSehHier
				End If
			End If

			sRetValue = sExportPath
		Catch ex As Exception
			' Errors from this Try and from CreateFolderIfNecessary both end up in sFehler and are
			' shown once; after an exception the return stays empty.
			sFehler = ex.Message
		End Try

		If Not String.IsNullOrEmpty(sFehler) Then
			MsgBox(sFehler, , "GetExportPath")
		End If

		Return sRetValue
	End Function

	''' <summary>
	''' zum anlegen eines leeren Logfiles zum testen der Verzeichnis-Struktur im ComputerCache
	''' </summary>
	''' <param name="sPath">Verzeichnis</param>
	''' <param name="sLogFile">zu erstellendes Log-File</param>
	''' <remarks></remarks>
	Private Sub CreateLogFile(ByVal sPath As String, ByVal sLogFile As String)
		Dim stream As FileStream = Nothing
		Dim sFilename As String = sPath & sLogFile

		Try
			' FileMode.Create truncates an existing file, so the marker is always empty; open
			' failures are swallowed and GetExportPath still returns the path.
			stream = File.Open(sFilename, FileMode.Create)
		Catch
		End Try

		If Not (stream Is Nothing) Then
			stream.Close()
			stream.Dispose()
		End If
	End Sub

	''' <summary>
	''' anlegen eines Ordners, falls er noch nicht existiert
	''' </summary>
	''' <param name="sPath"></param>
	''' <param name="sFehler"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CreateFolderIfNecessary(ByVal sPath As String, ByRef sFehler As String) As Boolean
		Dim lResult As Int32

		Try
			' Non-zero from RADirExist means the folder exists; otherwise RACreatePath is called
			' and a return of 0 counts as success, e.g. a missing folder created successfully
			' gives lResult 1 and True.
			lResult = ramain.RARuntime.Instance.RADirExist(sPath)
			If lResult = 0 Then
				If ramain.RARuntime.Instance.RACreatePath(sPath) = 0 Then lResult = 1
			End If
		Catch ex As Exception
			' sFehler is written only on exception and never cleared, so a message from an earlier
			' call in a chain survives later successful calls.
			sFehler = ex.Message
		End Try

		Return (lResult <> 0)
	End Function

	''' <summary>
	''' Ordner allesamt kopieren INKLUSIVE Unterstruktur und Dateien.
	''' </summary>
	''' <param name="sSource">Quellverzeichnis</param>
	''' <param name="sDest">Zielverzeichnis</param>
	''' <returns>True, wenn alles korrekt kopiert wurde</returns>
	''' <remarks>rekursiv</remarks>
	Private Function CopyFolder(ByVal sSource As String, ByVal sDest As String) As Boolean
		Dim bOkay As Boolean = True
		Dim pos As Integer
		Dim Dateien As String()

		Try
			' Zuerst führen alle Dateien mitnehmen
			' (Das heißt: Kopieren Sie sie - MOVE NEIN DANKE!)

			Dateien = IO.Directory.GetFiles(sSource)

			' definieren Sie den Zieldateinamen und kopieren
			Dim NachDatei As String

			' Each file is copied with overwrite through BetterFileCopy; a non-zero error number
			' marks the whole copy as failed, but the loop still goes on to the remaining files.
			For i As Integer = 0 To UBound(Dateien)
				' Dateiname ohne Pfad und dann daraus eine voll qualifizierten Namen machen
				NachDatei = IO.Path.Combine(sDest, IO.Path.GetFileName(Dateien(i)))
				pos = BetterFileCopy(Dateien(i), NachDatei)

				If pos <> 0 Then
					bOkay = False
				End If
			Next

			' Nun die Unterstruktur errichten.
			Dim alleOrdner() As String = IO.Directory.GetDirectories(sSource)

			' Only direct subfolders are handled: each is recreated under sDest by its last path
			' segment and its files are copied; folders nested deeper are not visited.
			For i As Integer = 0 To UBound(alleOrdner)
				' Sammelt alle Ordner (aber ohne Pfad)
				Dateien = IO.Directory.GetFiles(alleOrdner(i))

				pos = alleOrdner(i).LastIndexOf("\")
				If pos > -1 Then
					alleOrdner(i) = alleOrdner(i).Substring(pos + 1)
				End If

				NachDatei = IO.Path.Combine(sDest, alleOrdner(i))

				' RACreatePath returning 0 counts as success, the same reading as in
				' CreateFolderIfNecessary.
				If ramain.RARuntime.Instance.RACreatePath(NachDatei) = 0 Then
					' nun die Dateien des Ordners kopieren
					For a As Integer = 0 To UBound(Dateien)
						pos = BetterFileCopy(Dateien(a), IO.Path.Combine(NachDatei, IO.Path.GetFileName(Dateien(a))))
						If pos <> 0 Then
							bOkay = False
						End If
					Next
				Else
					bOkay = False
				End If
			Next
		Catch ex As Exception
			bOkay = False
		End Try

		' One summary message covers every failure, including exceptions while listing the source.
		If bOkay = False Then
			MsgBox("Mindestens eine Datei oder ein Ordner wurde nicht korrekt angelegt/kopiert.", , "WDM - CopyFolder")
		End If

		Return bOkay
	End Function

	''' <summary>
	''' kopiert eine einzelne Datei
	''' </summary>
	''' <param name="vsSource">Quelldatei</param>
	''' <param name="vsDest">Zieldatei</param>
	''' <returns>Fehlernummer, 0 bei Erfolg</returns>
	''' <remarks></remarks>
	Private Function BetterFileCopy(ByVal vsSource As String, ByVal vsDest As String) As Integer
		Dim nErr As Integer = 0

		Try
			' An empty source is skipped and counts as success (0); otherwise an exception from
			' the overwrite copy is turned into its VB error number through Err.Number.
			If Len(vsSource) > 0 Then
				File.Copy(vsSource, vsDest, True)
				' File.Copy KOPIERT NUR DIE SPEZIFIZIERTE DATEI.
				' VERZEICHNIS BZW ORDNERMAPPING MUSS GESONDERT BEHANDELT WERDEN.
			End If
		Catch ex As Exception
			nErr = Err.Number
		End Try
		Return nErr
	End Function

	''' <summary>
	''' ermittelt den Namen des Verzeichnisses unterhalb des Mobile-Pfades, abhängig davon, ob mobil oder RMM
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetMobilePathFolderName() As String
		Dim sRet As String = String.Empty

		Try
            sRet = CloudBoxNameProvider.getCurrentBoxFolderName()
            ' Only a box folder name containing "!" is accepted; any other name is discarded,
            ' which leads GetExportPath to the flat layout.
            If Not String.IsNullOrEmpty(sRet) AndAlso Not sRet.Contains("!") Then
				sRet = String.Empty
			End If

            ' With no accepted name but "rmm" in RADat(283), the same test IsRMMobilBox uses, a
            ' fixed folder name is substituted, so that case always gets the box layout.
            If String.IsNullOrEmpty(sRet) AndAlso ramain.RARuntime.Instance.RADat(283).Contains("rmm") Then
                sRet = "M-Box 211-68!12345 E.Beispiel"
            End If
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, "WDM - GetMobilePathFolderName")
		End Try

		Return sRet
	End Function

	''' <summary>
	''' ermittelt für Mobile-DAT-Dateien die Speicherposition der anzulegenden DAT
	''' stimmend zu den Einstellungen z.B. in RMM
	''' </summary>
	''' <param name="sFilename">Pfad/x.dat</param>
	''' <param name="bCreate">Verzeichnis wird angelegt, sofern True</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetMobilTempDAT(ByVal sFilename As String, ByVal bCreate As Boolean) As String
		Dim sRetValue As String = Nothing
		Dim sBasePath As String
		Dim sFilenamePart As String
		Dim lPos As Integer
		Dim sIsoJahr As String
		Dim sFehler As String = Nothing

		Dim sSubfolder As String

		Try
			' bCreate is passed through, so the export structure is built only when the caller
			' asks for it.
			sBasePath = GetExportPath(bCreate)

			If Not String.IsNullOrEmpty(sBasePath) Then
				' The counter's file name and its parent folder's name carry over: C:\a\b\15.dat
				' gives "\15.dat" and "\b", and the result is <export path>\b\15.dat. Input with
				' fewer than two backslashes yields Nothing.
				lPos = sFilename.LastIndexOf("\")
				If lPos > -1 Then
					sFilenamePart = sFilename.Substring(lPos)
					sFilename = sFilename.Substring(0, lPos)

					lPos = sFilename.LastIndexOf("\")
					If lPos > -1 Then
						sIsoJahr = sFilename.Substring(lPos)
						sSubfolder = sBasePath & sIsoJahr

						' Unlike the levels in GetExportPath, this folder is created even when
						' bCreate is False.
						If CreateFolderIfNecessary(sSubfolder, sFehler) Then
							sRetValue = sSubfolder & sFilenamePart
						End If
					End If
				End If
			End If
		Catch ex As Exception
			sFehler = ex.Message
		End Try

		If Not String.IsNullOrEmpty(sFehler) Then
			MsgBox(sFehler, , "GetMobilTempDAT")
		End If

		Return sRetValue
	End Function

	''' <summary>
	''' Returns the next print-file name for the counter folder sPath, or an empty string when
	''' refused; sYear and sDDnr are ByRef outputs. With sYear empty a new number is reserved and
	''' stored; with sYear given the stored counter is only read and returned without increment.
	''' </summary>
	Public Function ReadNextDDNrBody(sPath As String, ByRef sYear As String, ByRef sDDnr As String, ByVal bMobilModus As Boolean) As String
		Dim bOk As Boolean
		Dim sFilename As String
		Dim sResult As String = String.Empty
		Dim nFileNr As Short
		Dim nFileNr1 As Short
		Dim sRR1 As String
		Dim Jh As String = String.Empty

		Dim num As Integer

		Dim nr6 As String
		Dim nrgz As Integer
		Dim bYearOhne As Boolean
		Dim antwort As MsgBoxResult

		Dim iNextNumber As Int32 = 0

		If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Alles) Then clsDebug.Monitor("ReadNextDDNrBody")

		' A caller-supplied year sets bYearOhne, which switches every branch below to read-only
		' lookup.
		If sYear = "" Then
			sYear = Format(Today(), "yyyy")
		Else
			bYearOhne = True
		End If

		' Val keeps only leading digits, so non-numeric input becomes 0 and is refused like any
		' year before 2008.
		If Val(sYear) < 2008 Then
			If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody", "ReadNextDDNrBody <2008")
			ReadNextDDNrBody = sResult
			Exit Function
		End If

		If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody", "ReadNextDDNrBody >=2008")

		' Only the last two digits are kept: a year ending in 15 names the counter <sPath>\15.dat,
		' and sYear goes back to the caller as "-15", the suffix of every generated name.
		sYear = Mid(sYear, 3)
		' FreeFile supplies the legacy file number used by FileOpen, FileGet and FilePut below.
		nFileNr = Convert.ToInt16(FreeFile())

		sFilename = sPath & "\" & sYear & ".dat"

		sYear = "-" & sYear

		If ramain.RARuntime.Instance.RAFileExist(sFilename) = 0 Then
			If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody", "File " & sFilename & " existiert nicht")

			If bMobilModus = False Then
				' The ?? pattern checks whether any two-character .dat counter exists in sPath;
				' only when none does is the first number seeded from the parameter store.
				If Dir(sPath & "\??.dat") = "" Then
					If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody", "keine DAT-Datei")

					' The RADat(108) value becomes dsq, which selects Dadd's branches; 101 is
					' handled the same as 100.
					nrgz = Convert.ToInt16(Val(ramain.RARuntime.Instance.RADat(108)))
					If nrgz = 101 Then
						nrgz = 100
					End If

					' sRR1 starts as the increment 1. When nrgz is not 200, 300, 400 or 500, Dadd
					' adds it to parameter 47, stores the sum and returns it in sRR1, and the seed
					' is one more: a stored 41 comes back as " 42" and iNextNumber becomes 43.
					sRR1 = "1"
					Dadd(47, sRR1, nrgz, CStr(ramain.RARuntime.Instance.RABenutzer.lNummer))
					If clsDebug.RADebugFlag() Then clsDebug.Monitor("ReadNextDDNrBody", "neu=" & sRR1)

					iNextNumber = Convert.ToInt32((Val(Trim(sRR1))) + 1)

				End If

				num = 1
			Else
				' In mobile mode num = -1 skips the main counter entirely, leaving Jh empty (value
				' 0) for the comparison with the mirror.
				num = -1
			End If
		Else
			num = 1
		End If

		' On Error Resume Next makes FileOpen failures show up in Err.Number instead of throwing,
		' which drives the retry Select below.
		On Error Resume Next
		If num <> -1 Then
			Do While num <> 0
				If clsDebug.RADebugFlag() Then clsDebug.Monitor("ReadNextDDNrBody", "check:", sFilename)

				'Um ein Verklemmen von Dateien im Netzwerk zu vermeiden,
				'muss die Logik geändert werden. Wenn das file nicht geöffnet werden kann,
				'weil es gesperrt ist sollte nach kurzer Wartezeit erneut versucht werden den Zugriff zu erhalten.
				FileOpen(nFileNr, sFilename, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
				' Binary mode creates a missing counter file, which is how a new year starts. The
				' LockReadWrite share keeps other processes out until FileClose. Error 70 waits 20
				' ms and other errors wait 10 ms; after 20 further attempts the user chooses
				' another round (num back to 1) or gives up with an empty result.
				Select Case Err.Number
					Case 0
						num = 0
					Case 70
						' Datei ist gesperrt
						Err.Clear()
						ramain.RARuntime.Instance.RABSleep(20) 'ms
						num = num + 1
						If num > 20 Then 'nach 20 Versuchen abbrechen und FehlerMSG
							antwort = MsgBox(sFilename & " gesperrt! Wiederholen?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")
							If antwort = MsgBoxResult.Ok Then
								num = 1
							Else
								On Error GoTo 0
								If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody Err1")
								ReadNextDDNrBody = sResult
								Exit Function
							End If
						End If
					Case Else
						ramain.RARuntime.Instance.RABSleep(10) 'ms
						num = num + 1
						If num > 20 Then 'nach 20 Versuchen abbrechen und FehlerMSG
							antwort = MsgBox(sFilename & vbCrLf & "Fehler: " & Err.Number & "  " & Err.Description & "Wiederholen?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")
							If antwort = MsgBoxResult.Ok Then
								num = 1
							Else
								If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody Err2")
								On Error GoTo 0
								ReadNextDDNrBody = sResult
								Exit Function
							End If
						End If
				End Select
			Loop
			On Error GoTo 0

			' From here on any runtime error jumps to LA, which closes open files and reports.
			On Error GoTo LA
			Jh = Space(6)
			' The counter is the first six bytes; a new or blank file reads as spaces, so Val is
			' below 1 and the seed is used instead (0 when none was computed).
			FileGet(nFileNr, Jh, 1)

			If Val(Jh) < 1 Then
				Jh = Format(iNextNumber, "000000")
			End If

			If bMobilModus = False Then
				If bYearOhne = False Then
					Do
						' Numbers whose print files d<n><suffix>.* already exist in sPath are
						' skipped: counter 000041 with d42-15.pdf present moves on to 43, and a
						' free 43 makes the counter 000043.
						Jh = Format(Val(Jh) + 1, "000000")
						If ramain.RARuntime.Instance.RAFileExist(sPath & "\d" & Val(Jh) & sYear & ".*") = 0 Then bOk = True
					Loop While bOk = False

					' Past 999999 the file is closed without writing and an empty result is
					' returned, so a seven-digit value is never stored.
					If Val(Jh) > 999999 Then
						FileClose(nFileNr)
						nFileNr = 0
						MsgBox("Achtung! Keine Druckdateien frei! (" & Val(Jh) & ")", MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")

						If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody", "Keine Druckdateien frei!")

						ReadNextDDNrBody = sResult
						Exit Function
					Else
						' The new value overwrites the same six bytes before FileClose releases
						' the lock; nFileNr is reset so LA does not close it a second time.
						FilePut(nFileNr, Jh, 1)
						FileClose(nFileNr)
						nFileNr = 0
					End If
				Else
					' Read-only lookup: the stored number is returned as is, and sDDnr gets the
					' bare number without the year suffix.
					FileClose(nFileNr)
					nFileNr = 0

					sDDnr = Val(Jh)
					sFilename = "d" & Val(Jh) & sYear

					sResult = sFilename
					If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody 1", sFilename)

					ReadNextDDNrBody = sResult
					Exit Function
				End If
			Else
				' In mobile mode the main counter is only read here; the new number is written to
				' the mirror counter instead.
				FileClose(nFileNr)
				nFileNr = 0
			End If
		End If

		If bMobilModus = True Then
			' The mirror lives under the per-user export path; GetMobilTempDAT keeps the counter's
			' file name and parent folder name and creates the structure if needed.
			Dim sFilenameDes As String = GetMobilTempDAT(sFilename, True)
			nFileNr1 = Convert.ToInt16(FreeFile())

			' Same lock-and-retry scheme as for the main counter.
			num = 1
			Do While num <> 0
				If clsDebug.RADebugFlag() Then clsDebug.Monitor("ReadNextDDNrBody", "Check:", sFilenameDes)

				'Um ein Verklemmen von Dateien im Netzwerk zu vermeiden,
				'muss die Logik geändert werden. Wenn das file nicht geöffnet werden kann,
				'weil es gesperrt ist sollte nach kurzer Wartezeit erneut versucht werden den Zugriff zu erhalten.
				FileOpen(nFileNr1, sFilenameDes, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
				Select Case Err.Number
					Case 0
						num = 0
					Case 70
						' Datei ist gesperrt
						Err.Clear()
						ramain.RARuntime.Instance.RABSleep(20) 'ms
						num = num + 1
						If num > 20 Then 'nach 20 Versuchen abbrechen und FehlerMSG
							antwort = MsgBox(sFilenameDes & " gesperrt! Wiederholen?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")
							If antwort = MsgBoxResult.Ok Then
								num = 1
							Else
								On Error GoTo 0
								If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody Err1")
								ReadNextDDNrBody = sResult
								Exit Function
							End If
						End If
					Case Else
						ramain.RARuntime.Instance.RABSleep(10) 'ms
						num = num + 1
						If num > 20 Then 'nach 20 Versuchen abbrechen und FehlerMSG
							antwort = MsgBox(sFilenameDes & vbCrLf & "Fehler: " & Err.Number & "  " & Err.Description & "Wiederholen?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")
							If antwort = MsgBoxResult.Ok Then
								num = 1
							Else
								If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody Err2")
								On Error GoTo 0
								ReadNextDDNrBody = sResult
								Exit Function
							End If
						End If
				End Select
			Loop
			On Error GoTo 0

			On Error GoTo LA
			nr6 = Space(6)
			FileGet(nFileNr1, nr6, 1)

			If Val(nr6) < 1 Then
				nr6 = Format(iNextNumber, "000000")
			End If

			' The larger of the main and mirror counters wins, so a number taken on either side is
			' not handed out again, e.g. main 000041 and mirror 000050 lead to 000051 if that is
			' free.
			If Val(nr6) > Val(Jh) Then       ' neuer enthält größere Nummer, deshalb übernehmen
				Jh = nr6
			End If

			If bYearOhne = False Then
				Do
					Jh = Format(Val(Jh) + 1, "000000")
					' bOk is assigned directly here, so the loop stops at the first free number.
					bOk = ramain.RARuntime.Instance.RAFileExist(sPath & "\d" & Val(Jh) & sYear & ".*") = 0
				Loop While bOk = False

				If Val(Jh) > 999999 Then
					FileClose(nFileNr1)
					MsgBox("Achtung! Keine Druckdateien frei! (" & Val(Jh) & ")", MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")

					If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody", "Keine Druckdateien frei!")

					ReadNextDDNrBody = sResult
					Exit Function
				Else
					' The mirror is written and closed before CopyForMobilSync copies it into the
					' de-sync tree.
					FilePut(nFileNr1, Jh, 1)
					FileClose(nFileNr1)
					nFileNr1 = 0
					CopyForMobilSync(sFilenameDes)
				End If
			Else
				FileClose(nFileNr1)
				nFileNr1 = 0

				sDDnr = Val(Jh)
				sFilename = "d" & Val(Jh) & sYear

				sResult = sFilename

				If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody 1", sFilename)
				ReadNextDDNrBody = sResult
				Exit Function
			End If

		End If
		nFileNr = 0

		' Warns without refusing when fewer than 5000 numbers remain, e.g. Jh 996000 reports 3999
		' free.
		If Val(Jh) > (999999 - 5000) Then
			MsgBox("Achtung! Weniger als 5000 Druckdateien frei! (" & 999999 - Val(Jh) & " frei)", MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")
		End If

		' Unlike the read-only branches, sDDnr here carries the year suffix: Jh "000042" with
		' suffix "-15" gives sDDnr "42-15" and the name "d42-15".
		sDDnr = Val(Jh) & sYear

		sFilename = "d" & Val(Jh) & sYear

		sResult = sFilename
		If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("ReadNextDDNrBody 2", sFilename)

		ReadNextDDNrBody = sResult
		Exit Function

LA:
		' Error exit: closes whichever counter file still has a non-zero number and leaves without
		' assigning the result, so the caller receives Nothing rather than an empty string.
		If nFileNr <> 0 Then FileClose(nFileNr)
		If nFileNr1 <> 0 Then FileClose(nFileNr1)
		MsgBox(sFilename & vbCrLf & "Fehler: " & Err.Number & "  " & Err.Description, MsgBoxStyle.Critical, "Nächste Druckdateinr. ermitteln")
		Exit Function
	End Function

	''' <summary>
	''' Sorgt dafür, dass erfasster String immer die Länge 20 hat.
	''' </summary>
	''' <param name="sInput"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function FixedLength20(ByVal sInput As String) As String
		Dim iStrLength As Integer
		Dim sRetVal As String

		' Nothing and empty both give 20 spaces; longer input is cut and shorter input padded on
		' the right, e.g. "abc" becomes "abc" plus 17 spaces.
		If String.IsNullOrEmpty(sInput) = True Then
			sRetVal = Space(20)
		Else

			iStrLength = sInput.Length

			If iStrLength > 20 Then
				sRetVal = sInput.Substring(0, 20)
			ElseIf iStrLength < 20 Then
				sRetVal = sInput + Space(20 - iStrLength)
			Else
				sRetVal = sInput
			End If
		End If

		Return sRetVal
	End Function

	''' <summary>
	''' trägt eine Zahl in eine Datei ein
	''' </summary>
	''' <param name="rn">Parameternummer</param>
	''' <param name="d">Wert</param>
	''' <param name="dsq">Dateideskriptor</param>
	''' <param name="sben">Benutzernummer</param>
	''' <remarks></remarks>
	Public Sub Dadd(ByRef rn As Integer, ByRef d As String, ByRef dsq As Integer, ByRef sben As String)
		Dim sWert As String
		Dim sFilename As String = "datum"
		Dim sRR As String = d

		If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Alles) Then clsDebug.Monitor("Dadd")

		Try
			' Parameter 0 does nothing, and d is returned unchanged.
			If rn = 0 Then Exit Try
			' For dsq 100, 200 and 500 the file name gets the user number sben as prefix, giving
			' <pool>\<sben>datum; other values use <pool>\datum.
			Select Case dsq
				Case 100, 200, 500 'drel-Dateien
					sFilename = sben & sFilename 'Mehrmandantenfähigkeit
			End Select

			sFilename = ramain.RARuntime.Instance.RAAddBackSlash(ramain.RARuntime.Instance.RAPlatz.sPoolPath) & sFilename

			If clsDebug.RADebugFlag() Then clsDebug.Monitor("Dadd", "dn = " & sFilename)

			' dsq 200 and 300 skip reading and write d as supplied; all other values first read
			' the stored value into d, converted to ANSI except for parameter 9.
			Select Case dsq
				Case 200, 300 'schreiben an oem-Zeichensatz
				Case Else
					If clsDebug.RADebugFlag() Then clsDebug.Monitor("Dadd", "Lese Param " & rn.ToString())

					sWert = FixedLength20(RADatDollarDatPath(sFilename, rn))

					d = sWert.Trim()

					If rn <> 9 Then
						d = ramain.RARuntime.Instance.RAToAnsi(d)
					End If

					If clsDebug.RADebugFlag() Then clsDebug.Monitor("Dadd", "Wert: " & d)
			End Select

			' Writes go through RAWriteDatDollar as OEM text padded to 20 characters. dsq 400 and
			' 500 only read. Other values add the original d, saved in sRR, to the stored value
			' and write the sum, which d also returns: stored 41 plus "1" gives " 42", because Str
			' puts a leading space before positive numbers.
			Select Case dsq
				Case 200, 300 'schreiben an oem-Zeichensatz
					sWert = ramain.RARuntime.Instance.RAToOem(FixedLength20(d))

					If clsDebug.RADebugFlag() Then clsDebug.Monitor("Dadd", "Schreibe Param " & rn.ToString(), " Wert " & sWert)

					ramain.RARuntime.Instance.RAWriteDatDollar(CInt(rn), sWert)
				Case 400, 500 'laufende nummer
				Case Else
					Dim iSum As Int32 = Convert.ToInt32(Val(d) + Val(sRR))
					d = Str(iSum)

					sWert = ramain.RARuntime.Instance.RAToOem(FixedLength20(d))

					If clsDebug.RADebugFlag() Then clsDebug.Monitor("Dadd", "Schreibe Param " & rn.ToString(), " Wert " & sWert)

					ramain.RARuntime.Instance.RAWriteDatDollar(CInt(rn), sWert)

			End Select
		Catch ex As Exception
			' On any exception d is cleared, so callers see an empty value; the error is only
			' traced.
			d = ""

			If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Fehler) = True Then clsDebug.Monitor("Dadd", "Fehler", ex.Message)
		End Try

		If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.Info) Then clsDebug.Monitor("Dadd")
	End Sub

	''' <summary>
	''' liest einen Parameter aus einer Datei
	''' </summary>
	''' <param name="sFile">Dateiname</param>
	''' <param name="lParameterNummer">Parameternummer</param>
	''' <returns>Wert</returns>
	''' <remarks></remarks>
	Private Function RADatDollarDatPath(ByVal sFile As String, ByVal lParameterNummer As Int32) As String
		Dim sRet As String = String.Empty

		Try
			Using fs As New FileStream(sFile, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
				Using r As BinaryReader = New BinaryReader(fs)
					Dim content(20) As Byte
					' Parameters are fixed 20-byte records numbered from 1, so parameter 47 starts
					' at byte (47-1)*20 = 920.
					r.BaseStream.Position = (lParameterNummer - 1) * 20
					' A file shorter than 20 bytes gives an empty string; a position past the end
					' reads fewer bytes or none.
					If fs.Length >= 20 Then
						If r.BaseStream.CanRead Then
							content = r.ReadBytes(20)
						End If
						' Bytes are decoded with code page 850 and trimmed; any exception,
						' including one while opening the file, also yields an empty string.
						sRet = System.Text.Encoding.GetEncoding(850).GetString(content).Trim()
					End If
				End Using
			End Using
		Catch
			sRet = String.Empty
		End Try

		Return sRet
	End Function

	''' <summary>
	''' Calls to this and to ReadDatSatz have no effect: both bodies are empty and both are marked
	''' Obsolete.
	''' </summary>
	<Obsolete()> _
	Public Sub WriteDatSatz(ByVal kanal As Integer, ByVal recnr As Integer, ByRef datsatz As String, ByVal Locked As Integer)
	End Sub

	<Obsolete()> _
	Public Sub ReadDatSatz(ByVal kanal As Integer, ByVal recnr As Integer, ByRef datsatz As String, ByRef Locked As Integer)
	End Sub

End Module
