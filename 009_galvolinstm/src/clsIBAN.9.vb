' Checks BICs and IBANs and looks up bank names for the partial class clsIBAN, and it also holds
' check-digit helpers for German account numbers. PruefeBIC and PruefeIBAN depend on the shared
' StatusEricApi state: ERIC is asked only when that state is initialised or isloaded, and
' otherwise any input passes. PruefeIBAN can instead use clsIBANValidation when a runtime setting
' asks for it. Error texts appear as message boxes unless m_bSilentMode is set, and exceptions are
' logged and treated as valid input. Dispose ends ERIC and releases clsDebug.
Imports System.IO
Imports galvolin.common
Imports galvolin.common.dataaccess
Imports galvolin.common.utils
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

Partial Public Class clsIBAN
    Implements IDisposable

    ''' <summary>
    ''' Numbered 0, 1, 2 and 4. The validators treat both initialised and isloaded as usable, but
    ''' Dispose calls EricBeende only for initialised.
    ''' </summary>
    Private Enum InitState
        unproofed
        initialised
        failed
        isloaded = 4
    End Enum

    ''' <summary>
    ''' Returns True when ERIC answers 0, when ERIC is not usable, or when an exception occurs. Any
    ''' other ERIC code leaves the Try without a Return, so the function yields the Boolean default
    ''' False. Only the two codes listed below also produce a message.
    ''' </summary>
    Public Function PruefeBIC(ByVal BIC As String) As Boolean
        Try
            If clsDebug.RADebugFlag() Then clsDebug.Monitor("PruefeBIC", BIC)
            Dim strError As String = String.Empty
            If (StatusEricApi = InitState.initialised) Or (StatusEricApi = InitState.isloaded) Then
                Select Case EricPruefeBIC(BIC)
                    Case 0
                        Return True
                    Case 610001510
                        strError = "Ungültiger BIC: Der formale Aufbau des angegeben BIC ist ungültig."
                    Case 610001511
                        strError = "Ungültiger BIC: Der angegebene Ländercode ist ungültig."
                End Select
            Else
                ' --- ERIC wird nicht geladen, alles OK
                Return True
            End If
            ' The text stays empty for unlisted ERIC codes, so those return False without a
            ' dialog. Silent mode hides the dialog but not the False result.
            If Len(strError) > 0 Then
                If Not m_bSilentMode Then
                    MsgBox(strError, MsgBoxStyle.Critical, "Prüfung BIC")
                End If
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function PruefeIBAN(ByVal IBAN As String) As Boolean
        Try
            Dim strError As String = String.Empty
            ' When setting 283 contains this marker text, only clsIBANValidation decides and ERIC
            ' is never consulted. The function returns at the end of this block.
            If RARuntime.Instance.RADat(283).Contains("TFS31664X") Then
                If clsDebug.RADebugFlag() Then clsDebug.Monitor("PruefeIBAN", "use IBANvalidation class", IBAN)
                Select Case clsIBANValidation.CheckIBAN(IBAN)
                    Case clsIBANValidation.ReturnType.IsValid
                        ' Assigning to PruefeIBAN sets the implicit return variable, which the
                        ' Return below passes out. A ReturnType not listed here leaves it at False
                        ' with no message.
                        PruefeIBAN = True
                    Case clsIBANValidation.ReturnType.UnknownCountryCode
                        strError = "Ungültige IBAN: Der angegebene Ländercode ist ungültig"
                        PruefeIBAN = False
                    Case clsIBANValidation.ReturnType.WrongLength
                        strError = "Ungültige IBAN: Die angegebene IBAN ist zu kurz."
                        PruefeIBAN = False
                    Case clsIBANValidation.ReturnType.WrongStructure
                        strError = "Ungültige IBAN: Die angegebene IBAN entspricht nicht dem für das angegebene Land definierten formalen Aufbau der IBAN."
                        PruefeIBAN = False
                    Case clsIBANValidation.ReturnType.WrongChecksum
                        strError = "Ungültige IBAN: Die Prüfziffernberechnung zur angegebenen IBAN führt zu einer abweichenden Prüfziffer."
                        PruefeIBAN = False
                End Select
                If Len(strError) > 0 Then
                    If clsDebug.RADebugFlag() Then TraceErrorComplete("PruefeIBAN", strError)
                    If Not m_bSilentMode Then
                        MsgBox(strError, MsgBoxStyle.Critical, "Prüfung IBAN")
                    End If
                End If
                Return PruefeIBAN
            End If
            ' ERIC path: code 0 returns True at once. The four listed codes set a message and fall
            ' through to return False.
            If (StatusEricApi = InitState.initialised) Or (StatusEricApi = InitState.isloaded) Then
                If clsDebug.RADebugFlag() Then clsDebug.Monitor("PruefeIBAN", "use Eric", IBAN)
                ' Unlisted non-zero codes set no message, so the function returns False silently.
                Select Case EricPruefeIBAN(IBAN)
                    Case 0
                        Return True
                    Case 610001501
                        strError = "Ungültige IBAN: IBAN muss aus zweistelligem Ländercode gefolgt von zweistelliger Prüfziffer gefolgt von der " & _
                            "Basic Bank Account Number bestehen."
                    Case 610001502
                        strError = "Ungültige IBAN: Der angegebene Ländercode ist ungültig"
                    Case 610001503
                        strError = "Ungültige IBAN: Die angegebene IBAN entspricht nicht dem für das angegebene Land definierten formalen Aufbau der IBAN."
                    Case 610001504
                        strError = "Ungültige IBAN: Die Prüfziffernberechnung zur angegebenen IBAN führt zu einer abweichenden Prüfziffer."
                End Select
            Else
                ' --- ERIC wird nicht geladen, alles OK
                If clsDebug.RADebugFlag(XPtraceSysDebug.ERROR) Then clsDebug.Monitor("PruefeIBAN", "skip Eric", IBAN)
                Return True
            End If
            If Len(strError) > 0 Then
                If clsDebug.RADebugFlag() Then TraceErrorComplete("PruefeIBAN", strError)
                If Not m_bSilentMode Then
                    MsgBox(strError, MsgBoxStyle.Critical, "Prüfung IBAN")
                End If
            End If
        Catch ex As Exception
            ' Any exception, including from the validation class or ERIC, is traced and the IBAN
            ' counts as valid.
            If clsDebug.RADebugFlag(XPtraceSysDebug.ERROR) Then TraceErrorComplete("PruefeIBAN", ex.Message)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Gibt den Banknamen zur IBAN oder BLZ zurück
    ''' </summary>
    Public Function GetBankname(ByVal IBANorBLZ As String) As String
        ' Returns an empty string whenever no name is found, whether the input is blank, the BLZ
        ' is unknown or an exception is thrown.
        Dim strOut As String = String.Empty
        Dim Blz As String = String.Empty
        Try
            ' The IIf only keeps this trace from failing on Nothing. The Replace on the next line
            ' then throws for a null argument, and the Catch branch handles it.
            If clsDebug.RADebugFlag(XPtraceSysDebug.API) Then clsDebug.Monitor("GetBankname", IIf(IBANorBLZ Is Nothing, "NOTHING", IBANorBLZ).ToString())
            Blz = IBANorBLZ.Replace(" ", String.Empty)
            If Not String.IsNullOrEmpty(Blz) Then
                ' Inputs of 12 or more characters are read as an IBAN and the eight characters
                ' after country code and check digits are taken. For example, "DE89 3704 0044 0532
                ' 0130 00" loses its spaces and gives "37040044". Shorter inputs are used as the
                ' BLZ unchanged.
                If Blz.Length >= 12 Then
                    Blz = Blz.Substring(4, 8)
                End If
                Dim dp As String = "Provider="
                ' The Jet 4.0 provider exists only for 32-bit processes, so 64-bit processes need
                ' the ACE provider to open the same .mdb file.
                If Environment.Is64BitProcess Then
                    dp &= "Microsoft.ACE.OLEDB.12.0"
                Else
                    dp &= "Microsoft.Jet.OLEDB.4.0"
                End If
                Dim mdb As New DBManager("BANKEN", dp & ";Data Source=" & Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mdb", "banken.mdb") & ";", "system.data.oledb")
                ' Doubling single quotes keeps the BLZ inside the SQL string literal.
                Dim dtResult As DataTable = mdb.GetDataTable("select sBanknamelang from BLZ where BLZ='" & Blz.Replace("'", "''") & "'", CommandType.Text, Nothing)
                If dtResult.Rows.Count > 0 Then
                    ' With several matching rows, only the first one's long name is used.
                    strOut = dtResult.Select().FirstOrDefault().Item("sBanknamelang").ToString()
                Else
                    If Not m_bSilentMode Then
                        MsgBox("Ungültige BLZ: " & Blz, MsgBoxStyle.Critical, "Banknamen ermitteln")
                    End If
                End If
            Else
                If Not m_bSilentMode Then
                    MsgBox("Ungültige BLZ: " & Blz, MsgBoxStyle.Critical, "Banknamen ermitteln")
                End If
                If clsDebug.RADebugFlag(XPtraceSysDebug.ERROR) Then clsDebug.Monitor("GetBankname", "ungültige BLZ")
            End If
        Catch ex As Exception
            If clsDebug.RADebugFlag(XPtraceSysDebug.ERROR) Then TraceErrorComplete("GetBankname", ex.Message)
            If Not m_bSilentMode Then
                MsgBox("Bankenname konnte nicht ermittelt werden: " & ex.Message, MsgBoxStyle.Critical, "Banknamen ermitteln")
            End If
        End Try
        ' The result is traced for every path, including the empty result after an error.
        If clsDebug.RADebugFlag(XPtraceSysDebug.RESULT) Then clsDebug.Monitor("GetBankname", IIf(strOut Is Nothing, "NOTHING", strOut).ToString())
        Return strOut
    End Function

    'Prüfziffernberechnungen
    ''' <summary>
    ''' Quersumme
    ''' </summary>
    Private Function Quersumme(ByVal Eingang As Integer) As Integer
        '   Diese Funktion berechnet mit einer Rekursiven Anwendung 
        '   aus einer beliebigen Ziffernfolge die enthaltene Quersumme
        If Eingang < 10 Then
            ' Single digits are their own digit sum. Larger values add the last digit to the digit
            ' sum of the rest, so 16 gives 6 + 1 = 7.
            Quersumme = Eingang
        Else
            Quersumme = Eingang Mod 10 + Quersumme(Eingang \ 10)
        End If
    End Function

    ''' <summary>
    ''' Prüfziffernberechnung Variante Null
    ''' </summary>
    Private Function KontoPruefziffer_63(ByVal Kontonummer As String) As String
        'Prüfe Prüfziffer der Kontonummer mit Variante 00 oder 63
        'das ermittelte Ergebnis zum Übertrag in Kontonummer setzen
        Dim n_Checksum As Integer
        ' Positions 1, 3, 5, 7 and 9 are doubled and reduced to their digit sum, positions 2, 4, 6
        ' and 8 are added as they are, and characters beyond position 9 are ignored. For "1234"
        ' the sum is 2 + 2 + 6 + 4 = 14.
        n_Checksum = 0
        For n_Zaehler As Integer = 1 To Len(Kontonummer)
            Select Case n_Zaehler
                Case 1, 3, 5, 7, 9
                    'Ziffern Multiplizieren wenn ungeradzahlig
                    n_Checksum = n_Checksum + (Quersumme(CInt(Mid(Kontonummer, n_Zaehler, 1)) * 2))
                Case 2, 4, 6, 8
                    'Ziffern addieren wenn geradzahlig
                    n_Checksum = n_Checksum + CInt(Mid(Kontonummer, n_Zaehler, 1))
            End Select
        Next
        ' The result is 10 minus the last digit of the sum, so 14 gives "6". CInt throws on a
        ' non-digit character.
        Return (10 - CInt((Right(CStr(n_Checksum), 1)))).ToString
    End Function

    ''' <summary>
    ''' Prüfziffernberechnung Variante 01/13
    ''' </summary>
    Private Function KontoPruefziffer_13(ByVal Kontonummer As String) As String
        'Prüfe Prüfziffer der Kontonummer mit Variante 01 oder 13
        'das ermittelte Ergebnis zum Übertrag in Kontonummer setzen
        Dim n_Checksum As Integer
        n_Checksum = 0
        ' Although the loop runs from the right, weights depend on the position counted from the
        ' left, so order does not change the sum. For "1234": 8 + 3 + 4 + 1 = 16, giving "4".
        For n_Zaehler As Integer = Len(Kontonummer) To 1 Step -1
            Select Case n_Zaehler
                Case 2, 4, 6, 8
                    'Ziffern Multiplizieren wenn geradzahlig
                    n_Checksum = n_Checksum + (Quersumme(CInt(Mid(Kontonummer, n_Zaehler, 1)) * 2))
                Case 1, 3, 5, 7, 9
                    'Ziffern addieren wenn ungeradzahlig
                    n_Checksum = n_Checksum + CInt(Mid(Kontonummer, n_Zaehler, 1))
            End Select
        Next
        Return (10 - CInt((Right(CStr(n_Checksum), 1)))).ToString
    End Function

    ''' <summary>
    ''' Prüfziffernberechnung Variante 07/76
    ''' </summary>
    Private Function KontoPruefziffer_76(ByVal Kontonummer As String) As String
        'Prüfe Prüfziffer der Kontonummer mit Variante 07 oder 76
        'das ermittelte Ergebnis zum Übertrag in Kontonummer setzen
        Dim n_Checksum As Integer
        n_Checksum = 0
        ' Positions 1 to 6 from the left are weighted 7, 6, 5, 4, 3 and 2, and later positions are
        ' ignored. For "123456" the sum is 7 + 12 + 15 + 16 + 15 + 12 = 77.
        For n_Zaehler As Integer = Len(Kontonummer) To 1 Step -1
            Select Case n_Zaehler
                Case 6
                    'Ziffern Multiplizieren mit 2
                    n_Checksum = n_Checksum + (CInt(Mid(Kontonummer, n_Zaehler, 1)) * 2)
                Case 5
                    'Ziffern Multiplizieren mit 3
                    n_Checksum = n_Checksum + (CInt(Mid(Kontonummer, n_Zaehler, 1)) * 3)
                Case 4
                    'Ziffern Multiplizieren mit 4
                    n_Checksum = n_Checksum + (CInt(Mid(Kontonummer, n_Zaehler, 1)) * 4)
                Case 3
                    'Ziffern Multiplizieren mit 5
                    n_Checksum = n_Checksum + (CInt(Mid(Kontonummer, n_Zaehler, 1)) * 5)
                Case 2
                    'Ziffern Multiplizieren mit 6
                    n_Checksum = n_Checksum + (CInt(Mid(Kontonummer, n_Zaehler, 1)) * 6)
                Case 1
                    'Ziffern Multiplizieren mit 7
                    n_Checksum = n_Checksum + (CInt(Mid(Kontonummer, n_Zaehler, 1)) * 7)
            End Select
        Next
        ' The remainder ranges from 0 to 10. The 77 from "123456" gives "0".
        Return (n_Checksum Mod 11).ToString
    End Function

#Region "Deklarationen, gekapselt in eine Klasse"
    ''' <summary>
    ''' Holds an ADODB connection so that it can be closed asynchronously.
    ''' </summary>
    Friend NotInheritable Class ConnectionCloser
        Public Connection As ADODB.Connection
        Friend Async Function CloseAsync() As Task
            Try
                ' The await yields first, so Close runs in a continuation after the caller has
                ' moved on. Any error from Close, including a Nothing connection, is swallowed.
                Await Task.Delay(1)
                Connection.Close()
            Catch ex As Exception

            End Try
        End Function
    End Class
#End Region

#Region "Implements IDisposable"

    ''' <summary>
    ''' Writes long messages to the monitor in pieces: a header, then chunks of 74 characters split
    ''' as 30 + 44, then the rest. For a 100-character message, one 30 + 44 pair is written, then
    ''' the final 26 characters alone.
    ''' </summary>
    Private Sub TraceErrorComplete(ByVal sFunction As String, ByVal sExMessage As String)
        '30
        If sExMessage.Length > 30 Then
            clsDebug.Monitor(sFunction, "Exception:")
            Do Until sExMessage.Length < 74
                clsDebug.Monitor(sExMessage.Substring(0, 30), sExMessage.Substring(30, 44))
                sExMessage = sExMessage.Substring(74)
            Loop
            If sExMessage.Length > 30 Then
                clsDebug.Monitor(sExMessage.Substring(0, 30), sExMessage.Substring(30))
            ElseIf sExMessage.Length > 0 Then
                clsDebug.Monitor(sExMessage)
            End If
        Else
            ' Messages of up to 30 characters go out in a single monitor call.
            clsDebug.Monitor(sFunction, "Exception:", sExMessage)
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        If StatusEricApi = InitState.initialised Then
            If clsDebug.RADebugFlag Then clsDebug.Monitor("Dispose", "call EricBeende")
            EricBeende()
            ' Resetting to unproofed keeps a second Dispose from calling EricBeende again. It also
            ' makes later validations take the branch that accepts everything.
            StatusEricApi = InitState.unproofed
        End If
        If Not clsDebug Is Nothing Then
            clsDebug.Dispose()
            clsDebug = Nothing
        End If
        ' Finalization is suppressed because cleanup has already been done here.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
