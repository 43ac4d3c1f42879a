' Looks up a bank code in the banks table and returns the account number that IBAN formation
' should use, applying the bank's special rule when the record names one. It uses either the newer
' data-access path or an Access database opened through ADODB. When the record names a successor
' bank code, it switches to that code, reads the BIC and dispatches on the record's IBAN rule
' indicator to a rule-specific routine. An unknown code yields an empty string, with a message box
' unless silent mode is on. The connection is closed on a background task once the method leaves.
Imports ADODB
Imports galvolin.common.ramain

Partial Public Class clsIBAN
    Implements System.IDisposable

    ''' <summary>
    ''' BLZ and sBIC are ByRef, so the caller sees a successor bank code substituted for BLZ and the
    ''' BIC read from the table; the return value is the account number (possibly rewritten by a
    ''' rule) or "" when the code is not found.
    ''' </summary>
    Private Function Pruefeausnahme(ByRef BLZ As String, Kontonummer As String, ByRef sBIC As String) As String
        Dim ADODBConnection As ADODB.Connection
        Dim ADORecordSETLocal As ADODB.Recordset
        Dim ADORecordSET As ADODB.Recordset


        ' With the new data-access handler the whole lookup is delegated and no ADODB connection
        ' is opened here.
        If G.IsNewDataAccessHandler Then
            Return PruefeausnahmeADONET(BLZ, Kontonummer, sBIC)
        End If

        ADODBConnection = New ADODB.Connection
        ' The Jet 4.0 provider is 32-bit only, so 64-bit processes use the ACE provider; both open
        ' the same banken.mdb under the installation's data path.
        If Environment.Is64BitProcess Then
            ADODBConnection.Open("Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & RARuntime.Instance.RAPlatz.sDatPath & "\mdb\banken.mdb;")
        Else
            ADODBConnection.Open("PROVIDER=Microsoft.Jet.OLEDB.4.0; Data Source=" & RARuntime.Instance.RAPlatz.sDatPath & "\mdb\banken.mdb;")
        End If

        ' Everything after the connection is open runs inside Try, so every Return, including the
        ' Exit Function in rule 002500, passes through the Finally that closes it.
        Try

            ADORecordSETLocal = New ADODB.Recordset

            ' Both variables refer to one recordset object, which is closed and reopened for the
            ' successor lookup below.
            ADORecordSET = ADORecordSETLocal
            With ADORecordSET
                .ActiveConnection = ADODBConnection
                ' Read-only, client-side and forward-only are enough because only the first
                ' matching row is read.
                .LockType = LockTypeEnum.adLockReadOnly
                .CursorLocation = CursorLocationEnum.adUseClient
                .CursorType = CursorTypeEnum.adOpenForwardOnly
                ' Apostrophes in BLZ are doubled so the value cannot end the SQL string literal;
                ' only rows with imBankleitzahlenverzeichnis=0 are considered.
                .Open("select IBAN,sBIC, sNachfolgeBLZ, Prüfziffer from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'")
            End With

            ' No row means the bank code is unknown: the user is told unless m_bSilentMode is set,
            ' and "" is returned.
            If ADORecordSET.EOF Then
                If (m_bSilentMode = False) Then
                    MsgBox("Ungültige BLZ: " + BLZ, MsgBoxStyle.Critical, "Bilden IBAN")
                End If
                Return ""
            End If

            With ADORecordSET.Fields


                ' A successor is followed only when sNachfolgeBLZ is not "00000000" and the rule
                ' is not 003101, 003200 or 000900; those three rules keep the original code.
                ' Example: a row with successor "12345678" and rule "000100" makes BLZ "12345678"
                ' and queries that row instead.
                If (.Item("sNachfolgeBLZ").Value.ToString() <> "00000000" _
                        And .Item("IBAN").Value.ToString() <> "003101" _
                        And .Item("IBAN").Value.ToString() <> "003200" _
                        And .Item("IBAN").Value.ToString() <> "000900") Then
                    ' Because BLZ is ByRef, the caller's value is already replaced even if the
                    ' successor lookup below finds nothing.
                    BLZ = .Item("sNachfolgeBLZ").Value.ToString()
                    ADORecordSETLocal.Close()
                    ADORecordSETLocal.Open("select IBAN,sBIC, sNachfolgeBLZ, Prüfziffer from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'")
                End If

                ' Catches a successor code that has no row of its own; the message then shows the
                ' successor code. When no successor was followed, this repeats the earlier check,
                ' which has already passed.
                If ADORecordSETLocal.EOF Then
                    If (m_bSilentMode = False) Then
                        MsgBox("Ungültige BLZ: " + BLZ, MsgBoxStyle.Critical, "Bilden IBAN")
                    End If
                    Return ""
                End If

                ' The BIC is set before dispatch so rule routines that receive sBIC start from the
                ' table's value.
                sBIC = .Item("sBIC").Value.ToString()


                'Institut ist noch vorhanden

                'Bankindikator
                Select Case .Item("IBAN").Value.ToString()
                    ' Each indicator calls its own routine, and the argument sets differ per rule,
                    ' so a new rule must be wired with the parameters its routine expects.
                    Case "000100"
                        Return Pruefeausnahme_000100(BLZ)
                    Case "000200"
                        Return Pruefeausnahme_000200(Kontonummer)
                    Case "000300"
                        Return Pruefeausnahme_000300(Kontonummer)
                    Case "000400"
                        Return Pruefeausnahme_000400(Kontonummer)
                    ' Indicators 000502 and 000503 share one routine, which additionally receives
                    ' the row's Prüfziffer column.
                    Case "000502", "000503"
                        Return Pruefeausnahme_000502(Kontonummer, .Item("prüfziffer").Value.ToString(), BLZ, sBIC)
                    Case "000600"
                        Return Pruefeausnahme_000600(Kontonummer)
                    Case "000700"
                        Return Pruefeausnahme_000700(Kontonummer)
                    Case "000800"
                        Return Pruefeausnahme_000800(BLZ, Kontonummer, sBIC)
                    Case "000900"
                        Return Pruefeausnahme_000900(BLZ, Kontonummer, sBIC)
                    Case "001001"
                        Return Pruefeausnahme_001001(BLZ, Kontonummer)
                    Case "001100"
                        Return Pruefeausnahme_001100(Kontonummer)
                    Case "001201"
                        Return Pruefeausnahme_001201(BLZ, Kontonummer, sBIC)
                    Case "001301"
                        Return Pruefeausnahme_001301(BLZ, Kontonummer, sBIC)
                    Case "001400"
                        Return Pruefeausnahme_001400(BLZ, Kontonummer, sBIC)
                    Case "001501"
                        Return Pruefeausnahme_001501(Kontonummer)
                    Case "001600"
                        Return Pruefeausnahme_001600(Kontonummer)
                    Case "001700"
                        Return Pruefeausnahme_001700(Kontonummer)
                    Case "001800"
                        Return Pruefeausnahme_001800(Kontonummer)
                    Case "001900"
                        Return Pruefeausnahme_001900(BLZ, Kontonummer, sBIC)
                    Case "002002"
                        Return Pruefeausnahme_002002(Kontonummer, BLZ)
                    Case "002101"
                        Return Pruefeausnahme_002101(BLZ, Kontonummer)
                    Case "002200"
                        Return Pruefeausnahme_002200(Kontonummer)
                    Case "002300"
                        Return Pruefeausnahme_002300(Kontonummer)
                    Case "002400"
                        Return Pruefeausnahme_002400(Kontonummer)
                    Case "002500"
                        ' The routine's result is assigned to the function name, and sBIC is then
                        ' forced to a fixed value after the routine has run; Exit Function returns
                        ' the assigned result.
                        Pruefeausnahme = Pruefeausnahme_002500(BLZ, Kontonummer)
                        sBIC = "SOLADEST600"
                        Exit Function
                    ' Rules 002600, 002700, 003000, 004501 and 000000 return the account number
                    ' unchanged.
                    Case "002600"
                        Return Kontonummer
                    Case "002700"
                        Return Kontonummer
                    Case "002800"
                        Return Pruefeausnahme_002800(BLZ, Kontonummer, sBIC)
                    Case "002900"
                        Return Pruefeausnahme_002900(Kontonummer)
                    Case "003000"
                        Return Kontonummer
                    Case "003101"
                        ' These routines receive the open connection; it is still open during the
                        ' call because Return evaluates the call before the Finally runs.
                        Return Pruefeausnahme_003101(Kontonummer, BLZ, ADODBConnection, sBIC)
                    Case "003200"
                        Return Pruefeausnahme_003200(Kontonummer, BLZ, ADODBConnection, sBIC)
                    Case "003301"
                        Return Pruefeausnahme_003301(Kontonummer, BLZ, ADODBConnection, sBIC)
                    Case "003400"
                        Return Pruefeausnahme_003400(Kontonummer, BLZ, ADODBConnection, sBIC)
                    Case "003501"
                        Return Pruefeausnahme_003501(Kontonummer, BLZ, ADODBConnection, sBIC)
                    Case "003600"
                        Return Pruefeausnahme_003600(BLZ, Kontonummer)
                    Case "003700"
                        Return Pruefeausnahme_003700(BLZ, Kontonummer, sBIC)
                    Case "003800"
                        Return Pruefeausnahme_003800(BLZ, Kontonummer, sBIC)
                    Case "003900"
                        Return Pruefeausnahme_003900(BLZ, Kontonummer)
                    Case "004001"
                        Return Pruefeausnahme_004001(BLZ, Kontonummer, sBIC)
                    Case "004100"
                        Return Pruefeausnahme_004100(BLZ, Kontonummer, sBIC)
                    Case "004200"
                        Return Pruefeausnahme_004200(Kontonummer)
                    Case "004201"
                        Return Pruefeausnahme_004201(Kontonummer)
                    Case "004301"
                        Return Pruefeausnahme_004301(BLZ, Kontonummer, sBIC)
                    Case "004400"
                        Return Pruefeausnahme_004400(Kontonummer)
                    Case "004501"
                        Return Kontonummer
                    Case "004600"
                        Return Pruefeausnahme_004600(BLZ, Kontonummer)
                    Case "004700"
                        Return Pruefeausnahme_004700(Kontonummer)
                    Case "004800"
                        Return Pruefeausnahme_004800(BLZ, Kontonummer, sBIC)
                    Case "004900"
                        Return Pruefeausnahme_004900(Kontonummer)
                    Case "005000"
                        Return Pruefeausnahme_005000(BLZ, Kontonummer, sBIC)
                    Case "005100"
                        Return Pruefeausnahme_005100(Kontonummer)
                    Case "005200"
                        Return Pruefeausnahme_005200(BLZ, Kontonummer, sBIC)
                    Case "005300"
                        Return Pruefeausnahme_005300(BLZ, Kontonummer, sBIC)
                    Case "005400"
                        Return Pruefeausnahme_005400(Kontonummer)
                    Case "005500"
                        Return Pruefeausnahme_005500(BLZ, Kontonummer, sBIC)
                    Case "005600"
                        Return Pruefeausnahme_005600(BLZ, Kontonummer)
                    Case "005602"
                        Return Pruefeausnahme_005602(BLZ, Kontonummer)
                    Case "005603"
                        Return Pruefeausnahme_005603(BLZ, Kontonummer)
                    Case "005700"
                        Return Pruefeausnahme_005700(BLZ, Kontonummer)
                    Case "000000"
                        Return Kontonummer
                    ' Any indicator not listed falls back to the unchanged account number.
                    Case Else
                        Return Kontonummer
                End Select

            End With
        Finally

            ' The close runs on a thread-pool task, so the method returns without waiting for it;
            ' the lambda captures the local connection variable. A State of 0 (adStateClosed)
            ' means there is nothing to close.
            System.Threading.Tasks.Task.Run(Async Sub()
                                                If (Not ADODBConnection Is Nothing) Then
                                                    If Not ADODBConnection.State = 0 Then
                                                        ADODBConnection.Close()
                                                    End If

                                                End If
                                                ' Clears the captured variable after the close; by
                                                ' then only this lambda still refers to it.
                                                ADODBConnection = Nothing

                                            End Sub)

        End Try

End Function
End Class
