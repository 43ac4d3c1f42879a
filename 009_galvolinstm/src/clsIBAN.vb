' Builds German IBANs from a bank code and an account number, and connects to Ericapi.dll, whose
' initialisation result is kept in StatusEricApi. The constructors create the trace object and run
' InitEric once, unless bOhneEricApi is True. BildeIBAN cleans its inputs, passes the account
' number through Pruefeausnahme and left-pads it to ten digits. It then joins DE, the two-digit
' value from BerechnePruefziffer, the bank code and the account, and returns an empty string when
' PruefeIBAN rejects the result. BerechnePruefziffer reduces the digit string mod 97 in chunks
' through BerechneRestwert, and Kontopruefziffer_99 computes a separate weighted mod-11 check
' digit.
Partial Public Class clsIBAN
	Implements IDisposable

	' ergänzt um ELSTER-IBAN-Prüfung -------------
	Private m_bSilentMode As Boolean
	''' <summary>
	''' Stays unproofed when the object is built with bOhneEricApi True, because InitEric is then
	''' never called.
	''' </summary>
	Private StatusEricApi As InitState = InitState.unproofed
	Private clsDebug As common.xptrace.XPTrace = Nothing

#Region " Ericapi interface "
	''' <summary>
	''' Each Eric function returns an Integer status; InitEric treats 0 as success and maps certain
	''' other codes to InitState values.
	''' </summary>
	Private Declare Function EricPruefeIBAN Lib "Ericapi.dll" (ByVal IBAN As String) As Integer
	Private Declare Function EricPruefeBIC Lib "Ericapi.dll" (ByVal BIC As String) As Integer
	Private Declare Function EricInitialisiere Lib "Ericapi.dll" (ByVal pluginPfad As String, ByVal logPfad As String) As Integer
	Private Declare Function EricBeende Lib "Ericapi.dll" () As Integer


#End Region   ' Ericapi interface

	''' <summary>
	''' One-time Initialization of Eric.
	''' </summary>
	''' <param name="bOhneEricApi">in case just the IBAN form with or without one-time eric API</param>
	Public Sub New(ByVal bOhneEricApi As Boolean)
		MyBase.New()

		clsDebug = New common.xptrace.XPTrace("STM.clsIBAN", common.contracts.XPtraceAssemblyDebug.XpTsAssemblyAlerts)

		' Passing True skips InitEric, so StatusEricApi stays unproofed for this instance.
		If bOhneEricApi = False Then
			InitEric()
		End If
	End Sub

	''' <summary>
	''' One-time Initialization of Eric.
	''' </summary>
	Public Sub New()
		MyBase.New()

		clsDebug = New common.xptrace.XPTrace("stm.clsIBAN", common.contracts.XPtraceAssemblyDebug.XpTsAssemblyAlerts)
		InitEric()
	End Sub

	Private Sub InitEric()
		Dim retInit As Integer
		Dim bPfadGeaendert As Boolean = False
		Dim sPathZuvor As String = String.Empty
		Dim sPathNew As String

		sPathNew = System.IO.Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sExePath, "Elster")
		sPathZuvor = System.Environment.CurrentDirectory

		Try

			' Current-Path herunter stufen auf C:\Galvolin
			IO.Directory.SetCurrentDirectory(sPathNew)
			' The flag is set only after SetCurrentDirectory succeeds, so the restore below runs
			' only when the directory really was switched, even if a later step throws.
			bPfadGeaendert = True

			Dim sPluginPfad As String = Nothing
			Dim sLogPfad As String = Nothing

			' Both paths are passed as Nothing, and the call runs with the Elster folder as the
			' current directory.
			retInit = EricInitialisiere(pluginPfad:=sPluginPfad, logPfad:=sLogPfad)
			Select Case retInit
				Case 0				' kein Fehler
					StatusEricApi = InitState.initialised
					If clsDebug.RADebugFlag() Then
						clsDebug.Monitor("InitEric", "OK")
					End If
				' Code 610001046 and unknown codes are still recorded as initialised. Only
				' 610001083 or a thrown exception marks the state failed, and 610001082 records
				' isloaded.
				Case 610001046					 ' Es existiert eine Exception im Puffer
					StatusEricApi = InitState.initialised
					If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.XpTsSysMonitor) Then
						clsDebug.Monitor("InitEric", "ERIC_GLOBAL_LOG_EXCEPTION")
					End If
				Case 610001083				 'Fehler bei der Initialisierung
					StatusEricApi = InitState.failed
					If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.XpTsSysMonitor) Then
						clsDebug.Monitor("InitEric", "ERIC_GLOBAL_FEHLER_INITIALISIERUNG")
					End If
				Case 610001082					 'Mehrfache Initialisierung
					StatusEricApi = InitState.isloaded
					If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.XpTsSysMonitor) Then
						clsDebug.Monitor("InitEric", "ERIC_GLOBAL_MEHRFACHE_INITIALISIERUNG")
					End If
				Case Else
					StatusEricApi = InitState.initialised
					If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.XpTsSysMonitor) Then
						clsDebug.Monitor("InitEric", "unknown Exc. " + retInit.ToString())
					End If
			End Select
		Catch ex As Exception
			StatusEricApi = InitState.failed
			If clsDebug.RADebugFlag(common.contracts.XPtraceSysDebug.XpTsSysMonitor) Then
				TraceErrorComplete("InitEric", ex.Message)
			End If
		End Try

		' Change current path back
		If bPfadGeaendert Then
			IO.Directory.SetCurrentDirectory(sPathZuvor)
		End If

	End Sub

	Private Function BerechnePruefziffer(ByVal BLZ As String, ByVal Kontonummer As String) As String
		' Inspiriert von VBBE des Bundesverbandes deutscher Banken / Version 8.00 vom 18.03.2002
		Dim Summe As String
		Dim Teilziffer As String
		Dim Pruefziffer As String

		' With an 8-digit bank code and the 10-digit account from BildeIBAN, the string has 24
		' digits.
		Summe = BLZ & Kontonummer & "131400"

		' Ziffernfolge in 4 Teilziffern aufteilen und die Resultate immer an die nächste Ziffernfolge anhängen:
		Teilziffer = Mid(Summe, 1, 9)
		' Each round replaces the first 9 digits with their remainder mod 97 (at most two digits),
		' so every chunk fits a Long. For 24 digits the length goes 24, then at most 17, 10 and 3,
		' and the fourth round consumes the rest.
		Summe = BerechneRestwert(Teilziffer) & Mid(Summe, 10)

		Teilziffer = Mid(Summe, 1, 9)
		Summe = BerechneRestwert(Teilziffer) & Mid(Summe, 10)

		Teilziffer = Mid(Summe, 1, 9)
		Summe = BerechneRestwert(Teilziffer) & Mid(Summe, 10)

		Teilziffer = Mid(Summe, 1, 9)
		Pruefziffer = CInt(BerechneRestwert(Teilziffer)).ToString

		' The check value is 98 minus the final remainder. For example, remainder 90 gives 8,
		' which the next line pads to "08".
		Pruefziffer = (98 - CInt(Pruefziffer)).ToString
		Pruefziffer = Right("0" + Pruefziffer, 2)
		'== Ende der Algorithmen-Methode =================================================

		BerechnePruefziffer = Pruefziffer
	End Function

	Private Function BerechneRestwert(ByVal Teilziffer As String) As String
		Dim Restwert As String

		' CLng throws on a chunk that is not numeric, for example a bank code containing letters.
		Restwert = CStr(CLng(Teilziffer) Mod 97)

		BerechneRestwert = Restwert
	End Function


	Public Function BildeIBAN(ByVal BLZ As String, ByVal Kontonummer As String, ByRef sBIC As String) As String
		Dim sIBAN As String

		BLZ = Replace(BLZ, " ", "")
		Kontonummer = Replace(Kontonummer, " ", "")
		Kontonummer = Replace(Kontonummer, "-", "")
		Kontonummer = Replace(Kontonummer, "/", "")
		' Only a lowercase o is mapped to zero; any other character that is not a digit passes
		' through unchanged.
		Kontonummer = Replace(Kontonummer, "o", "0")

		' The returned value replaces the account number, and an empty result leads to an empty
		' IBAN.
		Kontonummer = Pruefeausnahme(BLZ, Kontonummer, sBIC)

		If Len(Kontonummer) = 0 Then
			sIBAN = ""
		Else
			If Kontonummer.Length < 10 Then
				' Padding fixes the account part at ten digits; an account number longer than ten
				' digits is kept as it is.
				Kontonummer = Kontonummer.PadLeft(10, "0"c)
			End If

			sIBAN = "DE" & BerechnePruefziffer(BLZ, Kontonummer) & BLZ & Kontonummer
			' An IBAN that PruefeIBAN rejects is returned as empty, so callers see failure only as
			' an empty string.
			If Not PruefeIBAN(sIBAN) Then	' ELSTER-Prüfziffer
				sIBAN = ""
			End If
		End If

		BildeIBAN = sIBAN
	End Function

	Public WriteOnly Property bSilentMode() As Boolean
		Set(ByVal Value As Boolean)
			' The flag is only stored in m_bSilentMode; the property has no getter.
			m_bSilentMode = Value
		End Set
	End Property

	''' <summary>
	''' Digits are weighted from the right as 2,3,4,5,6,7,2,3,4. Digits beyond the ninth from the
	''' right add nothing, because no Case matches them.
	''' </summary>
	Private Function Kontopruefziffer_99(ByVal Kontonummer As String) As String
		Dim Laenge As Integer
		Dim Ergebnis As String
		Dim Gewicht As Integer
		Dim Summe As Integer

		For Laenge = Len(Kontonummer) To 1 Step -1
			Gewicht = Gewicht + 1
			Select Case Gewicht
				Case 1
					' Case 1 assigns rather than adds, which starts the sum at the rightmost
					' digit.
					Summe = CInt(Mid(Kontonummer, Laenge, 1)) * 2
				Case 2
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 3
				Case 3
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 4
				Case 4
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 5
				Case 5
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 6
				Case 6
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 7
				Case 7
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 2
				Case 8
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 3
				Case 9
					Summe = Summe + CInt(Mid(Kontonummer, Laenge, 1)) * 4
			End Select
		Next
		Select Case True
			Case Summe Mod 11 = 0
				Ergebnis = "0"
			Case Else
				' For example, "12" gives 2*2 + 1*3 = 7, and 11-7 = 4, so the result is "4". A
				' remainder of 1 gives 10, of which Right keeps "0".
				Ergebnis = Right(CStr(11 - (Summe Mod 11)), 1)
		End Select
		Kontopruefziffer_99 = Ergebnis
	End Function

End Class
