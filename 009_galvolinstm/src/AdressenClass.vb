' Allocates and maintains address numbers and related address files, choosing between a SQL store
' and pool-folder files according to the runtime's conversion stage. The constructor prepares the
' pool subfolders and reads the encryption setting. It also defers building the bulk reader and
' the SQL access object until their first use. Sequential numbers live in record 5 of a shared
' random-access file named datum; the read and write methods lock that record and retry up to ten
' times, and they and the file-based free-number search all jump from the 89001–199999 gap to
' 200000. A non-empty msNeuerDatenPath replaces the pool path for the datum file, the
' telephone-manager file and the bulk reader, while temporary numbers and telephone-manager
' deletions use their own counter file and named lock.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Threading
Imports Selvolio.Adressen.Contracts
Imports galvolin.Common.DbQuery
Imports galvolin.Common.ramain
Imports galvolin.Common.xptrace
Imports galvolin.common.xptrace.contracts
Imports galvolin.common.contracts
Imports galvolin.Central.GlobalDefinitions
Imports datenhaltung = rm.vertrauensstellungen.datenhaltung
Imports galvolin.central.globaldefinitions.contracts
Imports galvolin.central.trace.utility

Partial Public Class AdressenClass

	Public Event AdressenError As AdressenErrorEventHandler
	Private Const _ASCII_032 As String = " " 'Leerzeichen
	Private Const _ASCII_077 As String = "M" 'Mandantennummer

#Region "eigene Private Definitionen"

	Private mlUpdateTelmanAnspNr As Int32 'Öffnen der Adresse übermittelte Ansprechpartnernummer 
	Private mbAdresseLöschenAuchMitVerknüpfung As Boolean
	Private mnotarprgflag As Boolean
	Private mbDebugMode As Boolean
	Private chr_array(45) As String
	Private mbAdelUndAkademisch As Boolean
	Private mlPosition As Integer
	Private mbVertretterlisteOhneFenster As Boolean 'Fenster ausblenden beim Einlesen alle Vertreter evtl. mehrerer dieselben Person
	Private mbVertreterListeOhneWeitereVertreter As Boolean 'Verhindert, dass in der Vertreterliste weitere Vertreter erfasst werden
	Private mbNotarAdrSpeichern As Boolean 'Wenn true dann wird die Adresse der Notare gespeichert.

#End Region

#Region "Deklarationen von RAAdressen30.dll und RAAdressenMND.dll"

	'Seit 09.07.2009
	Private mbAdressDLL_KeineDatenPools As Boolean 'Es wird in keinen Datenpools nach (Ansprechpartner)-Datensätze gesucht, flag aktiv bei einer Migration der stm10DB Datei-Adressdaten --> akt. nur Konvertierung

	Private mbAnsprechpartnerBeruecksichtigen As Boolean

	Private mlNamensListenFileNr As Integer
	Private msNamenslistenPath As String
    Private msAlterdateiname As String = String.Empty
	Private mbNamenslistenSchnellschreiben As Boolean
	Private mbSchnellesSchreiben As Boolean
	Private mrufnameflag As Boolean
	Private msAdresszeile1Merker As String
	Private msUpDateTelManMobilneu As String
	Private msUpDateTelManMobilalt As String
	Private msNotarPath As String
	Private mbAkaAdelUndNachnameVor As Boolean

	Private mbVermerkezusaetzeOhneSteuerzeichen As Boolean
	Private mbFehlerBeimEntschluesselnMelden As Boolean
	Private mlNotarnummer As Integer
	Private mbNotaradresseLesen As Boolean
	Private mbVertretterlisteOhneWeitereVertretter As Boolean = False
	Private mAdressDLL_NeuerDatenPath As String = String.Empty
	''' <summary>
	''' When non-empty, takes the place of RAPLATZ.sPoolPath as the folder for the datum counter
	''' file and the benutzer\32telman.dat file, and is passed to whichever bulk reader
	''' CreateAdressenMassenLeser builds.
	''' </summary>
	Private msNeuerDatenPath As String = String.Empty
	Private mlPostfachOderStraße As Integer
	''' <summary>
	''' When true, CreateAdressenMassenLeser builds the file-system reader even after the SQL
	''' conversion stage is reached.
	''' </summary>
	Private mbLesenSQLAdressenAbschalten As Boolean 'In der global.ini kann das MS SQL Lesen abgeschaltet werden (statt als Server könnte eine dll auf C: liegen oder unter DEBUG gearbeitet werden)
	Private mbKeineAustausch As Boolean ' zum Abschalten der Austauschtabelle in Vertrauensstellungen.DLL
	Private mbAdresseVerschluesselnAbschalten As Boolean 'In der global.ini kann das Verschlüsseln abgeschaltet werden
	Private m_AdressDLL_PathFürLeseAdrAll As String
    Private mclsMaskData As New galvolin.ui.RAclsMaskData

#End Region

#Region "Private Definitionen"
	Private Const MCSHEXID As String = "&H"
	Private Const CB_ERR As Int32 = -1

#End Region


#Region "Eigene Properties"

	Private mlArt As Int32 'Art der Sperre und Adressierung
	Private mbVertretterlisteNurGrößer1Vertreter As Boolean 'Nur für die Adressverwaltung bei aktiven Vertreterliste

	Private mbKonvertierung As Boolean = False
	Private mFehlermeldungenAnzeigen As Boolean = True

#End Region

#Region "Deklaration der externen Eigenschaften"
#End Region

#Region "Deklaration der Datenbankobjekte"

	Private _OrtsnetzKennzahlEntfernen As Boolean = False
	Private _OrtsnetzKennzahlen As List(Of String)

#End Region

	''' <summary>
	''' Built on first access to Value by CreateAdressenMassenLeser, so the reader type and data
	''' path reflect msNeuerDatenPath and mbLesenSQLAdressenAbschalten as they stand at that moment,
	''' not as they stood in the constructor.
	''' </summary>
	Private _adressenMassenLeser As Lazy(Of IAdressenMassenLeser)
	Private _RMTrace As XPTrace = Nothing

	''' <summary>
	''' Sets up shared prerequisites: pool path, the adr\bank and adr\ansp folders, the global
	''' encryption flag and reset read-all flags, then registers the lazy readers without creating
	''' them.
	''' </summary>
	Public Sub New()
		MyBase.New()

		' The pool path must be loaded from the user ini before any folder below is built from it.
		If RAPLATZ.sPoolPath Is Nothing Then RARuntime.Instance.RAReadPlatz_Benutzerini()

		Dim sPath As String = String.Empty
		sPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) + "adr\bank"
		' RADirExist returns 0 for a missing folder, and only then is the folder created, so an
		' existing folder is left untouched.
		If RARuntime.Instance.RADirExist(sPath) = 0 Then
			RARuntime.Instance.RACreatePath(sPath)
		End If
		sPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) + "adr\ansp"
		If RARuntime.Instance.RADirExist(sPath) = 0 Then
			RARuntime.Instance.RACreatePath(sPath)
		End If

		' Encryption is switched on only when the DatenVerschluesselung entry in section Daten of
		' benutzer\global.ini under the data path reads "ja" in any letter case; any other value
		' leaves it off.
		gbAdressenVerschluesseln = RARuntime.Instance.RAGetProfile("DatenVerschluesselung", "Daten", vbNullString, RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath) & "benutzer\" & "global.ini").ToLower() = "ja"

		' The globals are set directly rather than through AlleAnsprechpartnerLesen, so no
		' contact-person recordset is opened or closed here.
		gbAlleAnsprechpartnerLesen = False
		gbAlleBankenLesen = False

		_adressenMassenLeser = New Lazy(Of IAdressenMassenLeser)(AddressOf CreateAdressenMassenLeser)

		' The lambda reads AdressDLL_NeuerDatenPath only when the SQL object is first requested,
		' so a data path set after construction still reaches it.
		mMSSQLAdressen = New Lazy(Of MSSQLAdressen)(Function() New MSSQLAdressen(AdressDLL_NeuerDatenPath))
		_RMTrace = New XPTrace("stm.AdressenClass", XPtraceAssemblyDebug.Stammdaten)

    End Sub

	''' <summary>
	''' Builds the bulk reader: SQL when the conversion stage is reached and SQL reading is not
	''' switched off, otherwise file-system, each variant receiving msNeuerDatenPath only when it is
	''' non-empty.
	''' </summary>
	Private Function CreateAdressenMassenLeser() As IAdressenMassenLeser
		If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Advoware8All) And Not mbLesenSQLAdressenAbschalten Then
			If Not String.IsNullOrEmpty(Me.msNeuerDatenPath) Then
				' The SQL reader gets a delegate rather than the current value, so each call it
				' makes sees the present setting of GetrennteAusgabedesNamens.
				Return New AdressenMassenLeserSql(Function() Me.GetrennteAusgabedesNamens, Me.msNeuerDatenPath)
			Else
				Return New AdressenMassenLeserSql(Function() Me.GetrennteAusgabedesNamens)
			End If
		Else
			If Not String.IsNullOrEmpty(Me.msNeuerDatenPath) Then
				Return New AdressenMassenLeserFileSystem(Me.msNeuerDatenPath)
			Else
				Return New AdressenMassenLeserFileSystem()
			End If
		End If
	End Function

#Region "Voranstellen des Anreden des Familiennames bei geplantem Wechsel des Adressienung"

	''' <summary>
	''' Liefert oder setzt, ob alle Daten des Ansprechpartner-Recordset gelesen sind.
	''' </summary>
	''' <returns>Boolean - Wahrheitswert: Ansprechpartnerdaten einlesen oder nicht</returns>
	Public Property AlleAnsprechpartnerLesen() As Boolean
		Get
			Return gbAlleAnsprechpartnerLesen
		End Get
		Set(ByVal nValue As Boolean)
			' Once the SQL conversion stage is reached, the in-memory recordset is never used; the
			' value is forced to False, so the Else branch below also closes any recordset left
			' open.
			If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Advoware8All) Then
				nValue = False
			End If
			gbAlleAnsprechpartnerLesen = nValue

			' Enabling creates a fresh recordset prepared by AnsprechpartnerBeschreibung and
			' clears every entry of gbAnSpDateiGelesen to False, so all contact-person files count
			' as not yet read.
			If nValue = True Then
				grstAnsprechpartner = New ADODB.Recordset
				AnsprechpartnerBeschreibung(grstAnsprechpartner)
				grstAnsprechpartner.Open()
				Array.Clear(gbAnSpDateiGelesen, 0, gbAnSpDateiGelesen.Length)
			Else
				If Not grstAnsprechpartner Is Nothing Then
					' State is a bit mask, so the open bit is tested on its own; ADO raises an
					' error when Close is called on a recordset that is not open.
					If (grstAnsprechpartner.State And CInt(ADODB.ObjectStateEnum.adStateOpen)) = CInt(ADODB.ObjectStateEnum.adStateOpen) Then
						grstAnsprechpartner.Close()
					End If
					grstAnsprechpartner = Nothing
				End If
			End If

		End Set
	End Property

#End Region

#Region "Freigaben beim löschen von Adressen"

	''' <summary>
	''' Sucht innerhalb der Adressdatei nach dem übergebenen Text oder dem davor stehenden Text 
	''' und liefert die Adressnummer am Anfang der gefundenen Zeile.
	''' </summary>
	''' <param name="sAdrDatei">Inhalt der Adressdatei</param>
	''' <param name="lPosition">Startposition für die Suche</param>
	''' <param name="sSuchText">Suchtext für die Position</param>
	''' <returns>Nummer der Adresse in sAdr-String</returns>
	Public Function AdressDLL_AdrNrSuchen(ByVal sAdrDatei As String, ByVal lPosition As Int32, ByVal sSuchText As String) As String
		Dim sAdrNr As String = String.Empty
		Dim sErrText As String = String.Empty
		Try
			Dim lSuchLaenge As Int32
			Dim lSuchPosition As Int32
			Dim lAnfangPosition As Int32
			Dim lEndPosition As Int32
			Dim lAscii As Int32
			Dim lAnzZiffern As Int32
			' A start position of 0 or less skips the whole search and returns the empty sAdrNr.
			If lPosition > 0 Then
				' es wird immer im String weiter vorne gesucht

				lSuchLaenge = Len(sSuchText)
				lSuchPosition = lPosition + lSuchLaenge
				' The given position is used directly only when gsAsciiAttribut sits right after
				' the search text there; otherwise the search runs backward for the search text
				' followed by that attribute, and no match returns vbNullString.
				If lSuchLaenge = 0 Or Not (InStr(lSuchPosition, sAdrDatei, gsAsciiAttribut) = lSuchPosition) Then
					' lSuchPosition der Beginn des Codes liegt nicht direkt an lPosition an dann nach vorne
					lSuchPosition = InStrRev(sAdrDatei, sSuchText & gsAsciiAttribut, lPosition)
					If lSuchPosition > 0 Then
						' Code in vorherigem txt gefunden
						lSuchPosition = lSuchPosition + lSuchLaenge
					Else
						'nicht gefunden dann initialisieren und zurück
						AdressDLL_AdrNrSuchen = vbNullString
						Exit Function
					End If
				End If
				' The line break is prepended so a match on the first line still finds a start; a
				' hit at position p in the padded text is the first character of that line in
				' sAdrDatei, so Mid then takes everything from line start up to the attribute.
				lAnfangPosition = InStrRev(vbNewLine & sAdrDatei, vbNewLine, lSuchPosition)
				' Adressnummer gefunden
				sAdrNr = Mid(sAdrDatei, lAnfangPosition, lSuchPosition - lAnfangPosition)
				' The digit check below runs only before the SQL conversion stage; afterwards the
				' substring is returned as found.
				If Not galvolin.Common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Advoware8All) Then
					lAnzZiffern = 0
					Dim bFehlerfall As Boolean = False
					' Walks backward from the end of the substring. A non-digit keeps only the
					' digits after it, so "ab12" yields "12". A seventh digit with more characters
					' before it keeps the last seven, so "123456789" yields "3456789". Both cases
					' flag the entry as faulty, while exactly seven digits filling the whole
					' string pass unflagged.
					For lEndPosition = Len(sAdrNr) To 1 Step -1
						lAscii = Asc(Mid(sAdrNr, lEndPosition, 1))
						If lAscii < 48 Or lAscii > 57 Then
							sAdrNr = Mid(sAdrNr, lEndPosition + 1)
							lAnfangPosition = lAnfangPosition + lEndPosition
							bFehlerfall = True
							Exit For
						Else
							lAnzZiffern = lAnzZiffern + 1
							If lAnzZiffern = 7 And lEndPosition > 1 Then
								sAdrNr = Mid(sAdrNr, lEndPosition)
								lAnfangPosition = lAnfangPosition + lEndPosition - 1
								bFehlerfall = True
								Exit For
							End If
						End If
					Next lEndPosition
					' The repair message appears only when the RADat field ADATLetzteConv contains
					' no "N"; the file named is the two-digit, zero-padded search text under adr\
					' with suffix "a".
					If bFehlerfall And InStr(RARuntime.Instance.RADat(RAPdsFelder.ADATLetzteConv), "N") = 0 Then
						MsgBox("Die Datei " & _
							   System.IO.Path.Combine(RAPLATZ.sPoolPath,
													  "adr\" & Right("0" & sSuchText, 2)) _
							   & "a enthält eine fehlerhafte Adresse. " & _
							   "Vermutlich handelt es sich um die Adresse " & sAdrNr & "." & vbCr & vbCr & _
							   "Zur Reparatur der Datei wenden Sie sich bitte an den SELVOLIO Support.",
							   vbInformation + vbSystemModal, "Funktion: AdressDLL_AdrNrSuchen")
						sErrText = String.Empty
					End If
					' Leading zeros are stripped, so "0042" yields "42"; a number made only of
					' zeros ends up as an empty string.
					Do While InStr(sAdrNr, "0") = 1
						sAdrNr = Mid(sAdrNr, 2)
						lAnfangPosition = lAnfangPosition + 1
					Loop
				End If
				lPosition = lAnfangPosition
			End If
			AdressDLL_AdrNrSuchen = sAdrNr
		Catch exp As Exception
			' Any exception is reported with the VB error description and Erl line, and the caller
			' receives vbNullString.
			MsgBox("Fehler: " & vbCr & Err.Description & vbCr & "Zeile: " & Erl(), vbCritical + vbQuestion + vbSystemModal, "Funktion: AdressDLL_AdrNrSuchen")
			AdressDLL_AdrNrSuchen = vbNullString
		End Try

	End Function

	''' <summary>
	'''  wird nicht mehr benötigt
	''' </summary>
	''' <returns></returns>
	Public Function AdressDLL_AnSpAnredenbearbeiten() As Boolean


	End Function

	''' <summary>
	''' At the SQL stage, the SQL access object finds the number. Otherwise the number counts up
	''' from Val(sLaufendeNr) until ExistiertAdresse reports none, and that number is written back
	''' through the ByRef argument. An exception in the file branch returns the default False.
	''' </summary>
	Public Function AdressDLL_FreieAdreßNrSuchen(ByRef sLaufendeNr As String) As Boolean
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Advoware8All) Then
            Try
                Return Me.MSSQLAddressAccess.FreieAdreßNrSuchenMSSQL(sLaufendeNr)
            Catch exp As Exception
                MsgBox(exp.Message.ToString & vbNewLine & exp.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "AdressDLL_FreieAdreßNrSuchen SQL")
                Return False
            End Try
        Else
            Dim lAdrNr As Int32
            Dim bAdrVorhanden As Boolean

            Try
                lAdrNr = Val(sLaufendeNr)

                bAdrVorhanden = True
                Do While bAdrVorhanden
                    bAdrVorhanden = ExistiertAdresse(lAdrNr)
                    If bAdrVorhanden = False Then
                        sLaufendeNr = lAdrNr
                        Exit Do
                    End If
                    lAdrNr = lAdrNr + 1
                    ' Numbers 89001 to 199999 are never handed out: after 89000 exists, the next
                    ' candidate becomes 200000.
                    If (lAdrNr > 89000) And (lAdrNr < 200000) Then lAdrNr = 200000
                Loop
                Return Not bAdrVorhanden
            Catch exp As Exception
                MsgBox(exp.Message.ToString & vbNewLine & exp.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "AdressDLL_FreieAdreßNrSuchen")
            End Try
        End If
    End Function


    ''' <summary>
    ''' One 20-character fixed string matches the record length of 20 given to FileOpen, so FileGet
    ''' and FilePut read or write exactly one record.
    ''' </summary>
    Private Structure datum
        <VBFixedString(20), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=20)> Public sParameter As String

    End Structure

    ''' <summary>
    ''' Returns the next sequential address number and stores it in record 5 of the datum file. A
    ''' missing file makes all ten passes do nothing, and the result is empty. An exception waits
    ''' 500 ms and retries, and the tenth failure reports, releases and returns empty.
    ''' </summary>
    Public Function AdressDLL_LeseLaufendeAdrnr() As String
        Dim FileNr As Integer
		Dim LockDateiOK As Boolean
		Dim DateiLockOK As Boolean
        Dim sLaufendeNr As String = String.Empty
        Dim sFilePfad As String = String.Empty
        Dim vDatum As datum
        Dim Zaehler As Int32

        For Zaehler = 1 To 10
            Try
                sLaufendeNr = String.Empty
                LockDateiOK = False
                DateiLockOK = False

                If Len(msNeuerDatenPath) > 0 Then sFilePfad = msNeuerDatenPath Else sFilePfad = RAPLATZ.sPoolPath
                sFilePfad = System.IO.Path.Combine(sFilePfad, "datum")
                If RARuntime.Instance.RAFileExist(sFilePfad) Then
                    FileNr = FreeFile()
                    FileOpen(FileNr, sFilePfad, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, 20)
                    LockDateiOK = True

                    ' Only record 5 is locked, so concurrent callers queue on the counter while
                    ' other records of the file remain usable.
                    Lock(FileNr, 5)
                    DateiLockOK = True
                    Dim lTemp_Laufende_Nr As String
                    Dim lLaufendeNr As Int32

                    vDatum.sParameter = ""
                    FileGet(FileNr, vDatum, 5)
                    ' Val reads the leading number of the space-padded record; a blank record
                    ' gives 0, so the first number issued is 1.
                    lLaufendeNr = Val(vDatum.sParameter) + 1
                    ' Example: a stored 89000 becomes 89001, which is lifted to 200000 and both
                    ' stored and returned.
                    If (lLaufendeNr > 89000) And (lLaufendeNr < 200000) Then lLaufendeNr = 200000

                    lTemp_Laufende_Nr = lLaufendeNr

                    ' A result of 10000000 or more is returned but not written, so the file keeps
                    ' its previous value.
                    If lLaufendeNr < 10000000 Then
                        vDatum.sParameter = LSet(lTemp_Laufende_Nr, 20)
                        FilePut(FileNr, vDatum, 5)
                    End If

                    ' Unlock must receive the same record range as Lock; it is released before
                    ' FileClose.
                    Unlock(FileNr, 5, 5)
					DateiLockOK = False

					FileClose(FileNr)
					LockDateiOK = False

                    Return lTemp_Laufende_Nr

                End If

            Catch exp As Exception
                ' The two flags record whether the file was opened and whether the record was
                ' locked, so only what was actually acquired is undone after the last failed pass.
                If Zaehler = 10 Then
                    MsgBox(exp.Message.ToString & vbNewLine & exp.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "AdressDLL_LeseLaufendeAdrnr")
                    If LockDateiOK Then
                        If DateiLockOK Then
                            Unlock(FileNr, 5, 5)
                            DateiLockOK = False
                        End If
                        FileClose(FileNr)
                        LockDateiOK = False
                    End If
                    Return String.Empty
                Else
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        Next Zaehler

        Return String.Empty
    End Function

	''' <summary>
	''' Issues temporary numbers from zadr\Nummer.dat: a missing file starts at 1, and each call
	''' returns the stored value plus one with the suffix "Z".
	''' </summary>
	Public Function AdressDLL_LiefereTemporäreAdrNummer(ByRef sTempräreAdrNummer As String) As Boolean
		Try
			' The trailing backslash lets "Nummer.dat" be appended by plain concatenation below.
			Dim sPath As String = System.IO.Path.Combine(RAPLATZ.sPoolPath, "zadr\")
			Dim sTempNr As String = String.Empty
			If RARuntime.Instance.RADirExist(sPath) = 0 Then
				RARuntime.Instance.RACreatePath(sPath)
			End If
			sPath = sPath & "Nummer.dat"
			If RARuntime.Instance.RAFileExist(sPath) = 0 Then
				sTempNr = "1"
			Else
				sTempNr = (Val(FileIO.FileSystem.ReadAllText(sPath, System.Text.Encoding.Default)) + 1).ToString
			End If
			sTempräreAdrNummer = sTempNr & "Z"
			' Example: a stored 9998 returns "9999Z" and writes 0, so the next call returns "1Z"
			' again.
			If Val(sTempNr) >= 9999 Then
                sTempNr = 0.ToString
            End If
            FileIO.FileSystem.WriteAllText(sPath, sTempNr, False, System.Text.Encoding.Default)
			Return True
		Catch exp As Exception
			MsgBox("Fehler: " & Err.Number & vbNewLine & _
				   ErrorToString(), MsgBoxStyle.Information, "Funktion: AdressDLL_LiefereTemporäreAdrNummer")
			Return False
		End Try
	End Function

	''' <summary>
	''' löscht die Adresse aus Telefonmanager(TelMan) in der 32telman.dat
	''' </summary>
	''' <param name="lAdrNr">die zu löschende AdrNr</param>
	''' <returns>true, falls die Adresse gelöscht wurde</returns>
	Public Function AdressDLL_LöscheAdrAusTelman(ByVal lAdrNr As Int32) As Boolean

		' With no positive Counter entry in 32TELENO.INI, nothing is touched and False is
		' returned.
		If Val(RARuntime.Instance.RAGetProfile("Telefonmanager", "Counter", vbNullString, "32TELENO.INI")) <= 0 Then
			Return False
		End If

		Dim sTempText As String, sDatDatei As String
		Dim sDateiName As String

		If Len(msNeuerDatenPath) > 0 Then sTempText = msNeuerDatenPath Else sTempText = RAPLATZ.sPoolPath

		sDatDatei = RARuntime.Instance.RAAddBackSlash(sTempText) & "benutzer\" & "32telman.dat"
		' The bare file name, 32telman, serves as the key for SperrenClass, so every caller
		' deleting from this file competes for the same lock.
		sDateiName = RARuntime.Instance.RAStripExtension(RARuntime.Instance.RAStripPath(sDatDatei))

		Dim Sperren As New SperrenClass
		Dim sAkte As String = sDateiName
		Dim lZaehler As Long = 0
		Dim sDateiText As String = String.Empty
		' Tries to take the lock every 100 ms; after more than ten failed tries the current lock
		' holder's information is shown, and Retry starts a fresh round of ten.
		Do
			If Sperren.Sperren(sAkte) Then
				'Datei erfolgreich gesperrt, handle das öffnen, ändern und speichern der textdatei
				Dim lTempPos1, lTempPos2, iZaehler As Long
				Dim sAdrNr As String

				iZaehler = 0
				' An IOException is retried nine times, 100 ms apart, before the user may retry or
				' cancel; cancel and any other exception release the lock and return False.
				Do
					Try
						sDateiText = System.IO.File.ReadAllText(sDatDatei, System.Text.Encoding.Default)
						If sDateiText IsNot Nothing Then
							Exit Do
						End If
					Catch ioExp As System.IO.IOException
						iZaehler += 1
						If iZaehler < 10 Then
							Thread.Sleep(100)
						Else
							If MsgBox("Die Datei " & sDatDatei & " wird gerade von einem anderen Benutzer bearbeitet.", vbRetryCancel + vbSystemModal, "RAAdressen.AdressenClass.AdressDLL_LöscheAdrAusTelman") = vbRetry Then
								iZaehler = 0
							Else
								Sperren.Entsperren(sAkte)
								Return False
							End If
						End If
					Catch exp As Exception
						MsgBox("Fehler " & exp.Message & " beim Öffnen der Datei " & sDatDatei & ".", vbCritical + vbQuestion + vbSystemModal, "RAAdressen.AdressenClass.AdressDLL_LöscheAdrAusTelman")
						Sperren.Entsperren(sAkte)
						Return False
					End Try
				Loop While iZaehler < 10

				' Builds an 8-character line key, the number left-aligned and ";" in column 8, so
				' 123 becomes "123    ;".
				sAdrNr = Space(8)
				Mid(sAdrNr, 1) = lAdrNr
				Mid(sAdrNr, 8, 1) = ";"

				Do
					' The line break is prepended so the key matches only at line starts,
					' including the first line; 123 therefore never matches a line for 1123. The
					' hit position equals the line's start in sDateiText.
					lTempPos1 = InStr(vbNewLine & sDateiText, vbNewLine & sAdrNr)
					If lTempPos1 > 0 Then
						' The cut runs through the line's CRLF (+2), or to the end of the text
						' when the last line has no break; the loop repeats until no line for the
						' number remains, so duplicates are all removed.
						lTempPos2 = InStr(CInt(lTempPos1 + Len(sAdrNr)), sDateiText, vbNewLine)
						If lTempPos2 > 0 Then
							lTempPos2 = lTempPos2 + 2
						Else
							lTempPos2 = Len(sDateiText) + 1
						End If
						sDateiText = Mid(sDateiText, 1, lTempPos1 - 1) & Mid(sDateiText, lTempPos2)
					End If
				Loop While lTempPos1 > 0

				iZaehler = 0
				Do
					Try

						' Writing is retried up to ten times at 100 ms intervals; the final
						' failure reports, releases the lock and returns False.
						System.IO.File.WriteAllText(sDatDatei, sDateiText, System.Text.Encoding.Default)
						Exit Do

					Catch exp As Exception
						If iZaehler < 10 Then
							RARuntime.Instance.RABSleep(100)
							iZaehler += 1
						Else
							MsgBox(exp.Message, vbOKOnly + vbCritical + vbQuestion + vbSystemModal, "RAAdressen.AdressenClass.AdressDLL_LöscheAdrAusTelman")
							Sperren.Entsperren(sAkte)
							Return False
						End If
					End Try
				Loop

				' The lock is released on success as well as on each failure path above, so the
				' next caller can take it.
				Sperren.Entsperren(sAkte)
				Return True

			ElseIf lZaehler > 10 Then
				If MsgBox(Sperren.SperrInfoLesen(sAkte), vbRetryCancel + vbSystemModal, "RAAdressen.AdressenClass.AdressDLL_LöscheAdrAusTelman") = vbRetry Then
					lZaehler = 0
					Continue Do
				Else
					Return False
				End If
			End If

			RARuntime.Instance.RABSleep(100)
			lZaehler = lZaehler + 1
		Loop

	End Function

    ''' <summary>
    ''' Raises the stored counter in record 5 of the datum file to sNummer when that is larger; it
    ''' never lowers it. Example: stored 150 with sNummer "120" stays 150, while "200" is stored.
    ''' Only a change is written, and retries follow the same pattern as
    ''' AdressDLL_LeseLaufendeAdrnr.
    ''' </summary>
    Public Sub AdressDLL_SchreibeLaufendeAdrnr(ByVal sNummer As String)

        Dim FileNr As Int32
        Dim LockDateiOK As Boolean
        Dim DateiLockOK As Boolean
        Dim sFilePfad As String
        Dim vDatum As datum
        Dim Zaehler As Int32

        Dim lLaufendeNr As Int32
        Dim lTemp_Laufende_Nr As String
        Dim lNummer As Int32
        Dim bFileChg As Boolean

        For Zaehler = 1 To 10
            Try
                LockDateiOK = False
                DateiLockOK = False

                If Len(msNeuerDatenPath) > 0 Then sFilePfad = msNeuerDatenPath Else sFilePfad = RAPLATZ.sPoolPath
                sFilePfad = System.IO.Path.Combine(sFilePfad, "datum")
                If RARuntime.Instance.RAFileExist(sFilePfad) Then
                    FileNr = FreeFile()
                    FileOpen(FileNr, sFilePfad, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, 20)
                    LockDateiOK = True

                    Lock(FileNr, 5)
                    DateiLockOK = True

                    vDatum.sParameter = ""
                    FileGet(FileNr, vDatum, 5)
                    lLaufendeNr = Val(vDatum.sParameter)

                    lNummer = Val(sNummer)

                    If lNummer > lLaufendeNr Then
                        lLaufendeNr = lNummer
                        bFileChg = True
                    End If

                    ' A value in the 89001–199999 gap, whether stored or just raised, is lifted to
                    ' 200000 so that numbers issued afterwards stay above the gap.
                    If (lLaufendeNr > 89000) And (lLaufendeNr < 200000) Then
                        lLaufendeNr = 200000
                        bFileChg = True
                    End If

                    lTemp_Laufende_Nr = lLaufendeNr

                    If lLaufendeNr < 10000000 And bFileChg Then
                        vDatum.sParameter = LSet(lTemp_Laufende_Nr, 20)
                        FilePut(FileNr, vDatum, 5)
                    End If

                    Unlock(FileNr, 5, 5)
                    DateiLockOK = False

                    FileClose(FileNr)
                    LockDateiOK = False

                    Exit Sub

                Else
                    'Nichts machen, da Funktion void (kein Rückgabewert)
                End If

            Catch exp As Exception
                If Zaehler = 10 Then
                    MsgBox(exp.Message.ToString & vbNewLine & exp.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "AdressDLL_SchreibeLaufendeAdrnr")
                    If LockDateiOK Then
                        If DateiLockOK Then
                            Unlock(FileNr, 5, 5)
                            DateiLockOK = False
                        End If
                        FileClose(FileNr)
                        LockDateiOK = False
                    End If
                Else
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        Next Zaehler

    End Sub

#End Region

#Region "Adressen anzeigen"

    Public Function AdressDLL_SucheNachnamen(ByVal SName As String, ByRef dicDaten As Collection) As Boolean

    End Function

#End Region

End Class
