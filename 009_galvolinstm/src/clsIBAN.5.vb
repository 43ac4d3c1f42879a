' Bank-specific account number exception rules for the IBAN conversion in clsIBAN. Each
' Pruefeausnahme_ routine takes an account number and bank code and validates it with the class's
' check-digit helpers KontoPruefziffer_63 or Kontopruefziffer_99. It may normalize the number by
' zero-padding or by dropping leading zeros, and returns the accepted number, or an empty string
' to reject it. The 0031xx–0035xx routines can also look up a replacement bank code in the exhypo
' table, keyed by the first three account digits. They then look up the BIC for that code in the
' BLZ table and hand both back through the ByRef BLZ and BIC parameters. Every routine except
' Pruefeausnahme_002002 and Pruefeausnahme_003501 has two overloads with matching logic, one
' querying an ADODB.Connection and one querying a DBManager.
Imports ADODB
Imports Selvolio.Toolkit
Imports Selvolio.Toolkit.DatabaseTools
Imports Selvolio.Toolkit.CSV

Partial Public Class clsIBAN
    Implements IDisposable

    ''' <summary>
    ''' Chooses the check on the fourth character of the bank code. When it is "7", the first seven
    ''' digits are checked against the eighth. Otherwise the first nine are checked against the
    ''' tenth. Where leading zeros allow it, the result may be a variant shifted left by two places
    ''' with "00" appended.
    ''' </summary>
    Private Function Pruefeausnahme_002002(ByVal Kontonummer As String, ByVal BLZ As String) As String
        'aufruf, wenn in anderen laendern 00 vorkommt
        If (Mid(BLZ, 4, 1) = "7") Then
            ' Numbers shorter than five characters are rejected outright with an empty result.
            If Len(Kontonummer) < 5 Then
                Pruefeausnahme_002002 = ""
            Else
                ' Prefixing "000" adds at most three zeros, so only inputs of seven or more
                ' characters come out ten long, for example "1234567" becomes "0001234567".
                Kontonummer = Right("000" & Kontonummer, 10)
                ' A fixed account and bank code pair is mapped straight to a fixed replacement
                ' number, without any check digit test.
                If Kontonummer = "0000009999" And BLZ = "50070010" Then
                    Pruefeausnahme_002002 = "0092777202"
                ElseIf Right(KontoPruefziffer_63(Mid(Kontonummer, 1, 7)), 1) <> Mid(Kontonummer, 8, 1) Then
                    'Nur Führende 00?
                    If Mid(Kontonummer, 1, 2) = "00" Then
                        ' Drops the two leading zeros and appends "00", so "0012345678" becomes
                        ' "1234567800". The shifted number is then checked again in its first
                        ' seven digits against its eighth.
                        Kontonummer = Right(New String("0"c, 10) & Mid(Kontonummer & "00", 3), 10)
                        If Right(KontoPruefziffer_63(Mid(Kontonummer, 1, 7)), 1) = Mid(Kontonummer, 8, 1) Then
                            Pruefeausnahme_002002 = Kontonummer
                        Else
                            Pruefeausnahme_002002 = ""
                        End If
                    Else
                        Pruefeausnahme_002002 = ""
                    End If
                ElseIf Mid(Kontonummer, 1, 3) = "000" Then
                    'führende 000?
                    If Right(KontoPruefziffer_63(Mid(Kontonummer & "00", 3, 7)), 1) = Mid(Kontonummer & "00", 10, 1) Then
                        Pruefeausnahme_002002 = Mid(Kontonummer & "00", 3)
                    Else
                        ' The shifted form was tried because of the three leading zeros, but it
                        ' failed its check, so the padded number passes unchanged.
                        Pruefeausnahme_002002 = Kontonummer
                    End If
                Else
                    Pruefeausnahme_002002 = Kontonummer
                End If
            End If
        Else
            Kontonummer = Right("000" & Kontonummer, 10)
            ' Appending "00" does not change the first nine characters of a ten-character number.
            ' The check therefore covers digits one to nine against digit ten.
            If Right(KontoPruefziffer_63(Mid(Kontonummer & "00", 1, 9)), 1) = Mid(Kontonummer, 10, 1) Then
                Pruefeausnahme_002002 = Kontonummer
                ' After the padded number has passed, three leading zeros trigger a second try on
                ' the shifted form. If that form passes too, it is returned instead.
                If Mid(Kontonummer, 1, 3) = "000" Then
                    '   führende 00
                    If Right(KontoPruefziffer_63(Mid(Kontonummer & "00", 3, 7)), 1) = Mid(Kontonummer & "00", 10, 1) Then
                        Pruefeausnahme_002002 = Mid(Kontonummer & "00", 3)
                    End If
                End If
            Else
                ' A failed nine-digit check rejects the number, and the shifted form is never
                ' tried.
                Pruefeausnahme_002002 = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Accepts a ten-character number if it lies in the string range "0396000000" to "0499999999",
    ''' or if its tenth digit matches Kontopruefziffer_99 over the first nine. If so, it replaces
    ''' BLZ with the exhypo entry for the first three digits, then fills BIC from the BLZ table.
    ''' </summary>
    Private Function Pruefeausnahme_003101(ByVal Kontonummer As String, ByRef BLZ As String, ByVal adodb1 As ADODB.Connection, ByRef BIC As String) As String
        'Börsenverein / Versiegelung Basis 00 pruefung nach modul 10
        Dim adorecordset1 As ADODB.Recordset
        Dim f As ADODB.Fields
        Dim Pruefbar As Boolean
        If Kontonummer >= "0396000000" And Kontonummer <= "0499999999" Then
            Pruefbar = True
        ElseIf Kontopruefziffer_99(Mid(Kontonummer, 1, 9)) = Mid(Kontonummer, 10, 1) Then
            Pruefbar = True
        End If
        ' Length is tested after the check-digit call, so the ten-digit rule is enforced here
        ' rather than before Mid runs on a shorter string.
        If (Pruefbar = False) Or (Len(Kontonummer) <> 10) Then
            Pruefeausnahme_003101 = ""
        Else
            ' Read-only, forward-only, client-side recordset. It is reused for both queries, with
            ' a Close between them.
            adorecordset1 = New Recordset()
            adorecordset1.ActiveConnection = adodb1
            adorecordset1.LockType = LockTypeEnum.adLockReadOnly
            adorecordset1.CursorLocation = CursorLocationEnum.adUseClientBatch
            adorecordset1.CursorType = CursorTypeEnum.adOpenForwardOnly
            ' Val turns the three-digit prefix into a number, so "039" queries feld1=39.
            Call adorecordset1.Open("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)))
            f = adorecordset1.Fields
            If adorecordset1.EOF Then
                ' Without an exhypo row the account is cleared and the function returns "". The
                ' BIC query below still runs, with the unchanged BLZ.
                Kontonummer = ""
            Else
                BLZ = f.Item("feld5").Value.ToString
            End If
            adorecordset1.Close()
            ' Doubling single quotes keeps BLZ inside the SQL string literal. The query uses the
            ' BLZ just replaced above, so the exhypo lookup must come first.
            adorecordset1.Open("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'")
            If Not adorecordset1.EOF Then
                BIC = f.Item("sBIC").Value.ToString
            End If
            f = Nothing
            adorecordset1.Close()
            Pruefeausnahme_003101 = Kontonummer
        End If
    End Function

    ''' <summary>
    ''' Same rule as the ADODB overload, run through DBManager.GetDataTable. It clears the account
    ''' when exhypo has no row, and still fills BIC from the BLZ table.
    ''' </summary>
    Private Function Pruefeausnahme_003101(ByVal Kontonummer As String, ByRef BLZ As String, ByVal dbManager As DBManager, ByRef BIC As String) As String
        'Börsenverein / Versiegelung Basis 00 pruefung nach modul 10
        Dim Pruefbar As Boolean
        If Kontonummer >= "0396000000" And Kontonummer <= "0499999999" Then
            Pruefbar = True
        ElseIf Kontopruefziffer_99(Mid(Kontonummer, 1, 9)) = Mid(Kontonummer, 10, 1) Then
            Pruefbar = True
        End If
        If (Pruefbar = False) Or (Len(Kontonummer) <> 10) Then
            Pruefeausnahme_003101 = ""
        Else
            Dim Data As DataTable = dbManager.GetDataTable("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)), CommandType.Text, Nothing)
            Dim DR As DataRow

            If (Data.Rows.Count > 0) Then
                ' Only the first returned row is used when several exhypo rows share the prefix.
                DR = Data.Select().FirstOrDefault()
                BLZ = DR.Item("feld5").ToString
            Else
                Kontonummer = ""
            End If

            ' BLZ at this point is either the exhypo value or the caller's original code.
            Data = dbManager.GetDataTable("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)

            If (Data.Rows.Count > 0) Then
                DR = Data.Select().FirstOrDefault()
                BIC = DR.Item("sBIC").ToString
            End If

            Pruefeausnahme_003101 = Kontonummer
        End If
    End Function

    ''' <summary>
    ''' Accepts numbers in either of two string ranges, or those whose last digit matches
    ''' Kontopruefziffer_99 over the rest. Only ten-character numbers trigger the exhypo and BIC
    ''' lookups, and every accepted number is returned left-padded to ten digits.
    ''' </summary>
    Private Function Pruefeausnahme_003200(ByVal Kontonummer As String, ByRef BLZ As String, ByVal adodb1 As ADODB.Connection, ByRef BIC As String) As String
        'Börsenverein / Versiegelung Basis 00 pruefung nach modul 10 oder 11
        'neue Variante 29.01.2007
        Dim Pruefbar As Boolean
        Dim adorecordset2 As ADODB.Recordset
        Dim f As ADODB.Fields
        Dim Stellen As Integer
        Stellen = Len(Kontonummer)
        ' These are string comparisons, so length matters. "8500000000" also falls inside, because
        ' at the second character 5 sorts before 9.
        If Kontonummer >= "800000000" And Kontonummer <= "899999999" Then
            Pruefbar = True
        ElseIf Kontonummer >= "0396000000" And Kontonummer <= "0499999999" Then
            Pruefbar = True
        ElseIf Kontopruefziffer_99(Mid(Kontonummer, 1, Stellen - 1)) = Mid(Kontonummer, Len(Kontonummer), 1) Then
            ' The check digit is taken over all but the last character, whatever the length.
            Pruefbar = True
        End If
        If Pruefbar = False Then
            Pruefeausnahme_003200 = ""
        Else
            ' Unlike Pruefeausnahme_003101, a missing exhypo row leaves BLZ as it was and does not
            ' clear the account.
            If Stellen = 10 Then
                adorecordset2 = New Recordset()
                adorecordset2.ActiveConnection = adodb1
                adorecordset2.LockType = LockTypeEnum.adLockReadOnly
                adorecordset2.CursorLocation = CursorLocationEnum.adUseClientBatch
                adorecordset2.CursorType = CursorTypeEnum.adOpenForwardOnly
                adorecordset2.Open("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)))
                f = adorecordset2.Fields
                If Not adorecordset2.EOF Then
                    BLZ = f.Item("feld5").Value.ToString
                End If
                adorecordset2.Close()
                adorecordset2.Open("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'")
                If Not adorecordset2.EOF Then
                    BIC = f.Item("sBIC").Value.ToString
                End If
                f = Nothing
                adorecordset2.Close()
                adorecordset2 = Nothing
            End If
            ' Ten leading zeros followed by Right(…,10) pad any shorter number, for example
            ' "812345678" becomes "0812345678".
            Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)
            Pruefeausnahme_003200 = Kontonummer
        End If
    End Function

    ''' <summary>
    ''' DBManager counterpart of the ADODB overload above, with the same acceptance ranges,
    ''' ten-character lookup condition and zero-padding.
    ''' </summary>
    Private Function Pruefeausnahme_003200(ByVal Kontonummer As String, ByRef BLZ As String, ByVal dbManager As DBManager, ByRef BIC As String) As String
        'Börsenverein / Versiegelung Basis 00 pruefung nach modul 10 oder 11
        'neue Variante 29.01.2007
        Dim Pruefbar As Boolean
        Dim Stellen As Integer
        Stellen = Len(Kontonummer)
        If Kontonummer >= "800000000" And Kontonummer <= "899999999" Then
            Pruefbar = True
        ElseIf Kontonummer >= "0396000000" And Kontonummer <= "0499999999" Then
            Pruefbar = True
        ElseIf Kontopruefziffer_99(Mid(Kontonummer, 1, Stellen - 1)) = Mid(Kontonummer, Len(Kontonummer), 1) Then
            Pruefbar = True
        End If
        If Pruefbar = False Then
            Pruefeausnahme_003200 = ""
        Else
            ' For shorter numbers BLZ and BIC keep the caller's values.
            If Stellen = 10 Then
                Dim Data As DataTable = dbManager.GetDataTable("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)), CommandType.Text, Nothing)
                If (Data.Rows.Count > 0) Then
                    Dim DR As DataRow = Data.Select().FirstOrDefault()
                    BLZ = DR.Item("feld5").ToString
                End If
                Data = dbManager.GetDataTable("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)
                If (Data.Rows.Count > 0) Then
                    Dim DR As DataRow = Data.Select().FirstOrDefault()
                    BIC = DR.Item("sBIC").ToString
                End If
            End If
            ' Padding runs after the lookups, so the exhypo key came from the unpadded
            ' ten-character number.
            Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)
            Pruefeausnahme_003200 = Kontonummer
        End If
    End Function

    ''' <summary>
    ''' Returns the accepted account number in BLZAlt, or "" when rejected. Five fixed accounts map
    ''' straight to replacement numbers. Other numbers are accepted by numeric range or check digit,
    ''' and ten-character ones may get a new BLZ and BIC from exhypo and the BLZ table.
    ''' </summary>
    Private Function Pruefeausnahme_003301(ByVal Kontonummer As String, ByRef BLZ As String, ByVal adodb1 As ADODB.Connection, ByRef BIC As String) As String
        'Post / Versiegelung dabei sind alte deutsche Bankleitzahlen enthalten
        'soll die ktonr behandelt werden ?
        'es sollen alte Nr. von Versiegelten geprüft werden !
        Dim BLZAlt As String
        Dim adorecordset1 As ADODB.Recordset

        BLZAlt = String.Empty

        Dim dblKontonummer As Double
        dblKontonummer = 0
        ' A non-numeric input becomes 0, which matches no special case and no range. It then
        ' depends on the check digit alone.
        If Double.TryParse(Kontonummer, dblKontonummer) = False Then
            dblKontonummer = 0
        End If

        ' The match is numeric, so "94" and "0000000094" both become "2711931". These mapped
        ' numbers skip every check and lookup below.
        Select Case dblKontonummer

            Case 94
                BLZAlt = "2711931"
            Case 22222
                BLZAlt = "5803435253"
            Case 55555
                BLZAlt = "5801800000"
            Case 1111111
                BLZAlt = "39908140"
            Case 7777777
                BLZAlt = "5800522694"

        End Select


        ' In the range test below, And binds tighter than OrElse, so each pair of bounds forms one
        ' closed interval.
        If BLZAlt.Length = 0 Then
            Dim prueffrei As Boolean = False

            'Nummern die nicht geprüft werden
            If dblKontonummer >= 1 And dblKontonummer <= 1999999 _
                    OrElse dblKontonummer >= 9000000 And dblKontonummer <= 25999999 _
                    OrElse dblKontonummer >= 396000000 And dblKontonummer <= 499999999 _
                    OrElse dblKontonummer >= 700000000 And dblKontonummer <= 799999999 _
                    OrElse dblKontonummer >= 910000000 And dblKontonummer <= 989999999 Then
                ' A number inside one of these intervals is accepted without a check-digit test.
                prueffrei = True
            ElseIf Kontopruefziffer_99(Kontonummer.Substring(0, Kontonummer.Length - 1)) = Kontonummer.Substring(Kontonummer.Length - 1, 1) Then
                prueffrei = True
            End If

            If (prueffrei = True) Then
                ' An accepted number is returned as given, without zero-padding.
                BLZAlt = Kontonummer
                If (Kontonummer.Length = 10) Then
                    Dim KontoFiliale As String = Kontonummer.Substring(0, 3)
                    Dim BLZEnthalten As String = String.Empty
                    adorecordset1 = New Recordset()
                    adorecordset1.ActiveConnection = adodb1
                    adorecordset1.LockType = LockTypeEnum.adLockReadOnly
                    adorecordset1.CursorLocation = CursorLocationEnum.adUseClientBatch
                    adorecordset1.CursorType = CursorTypeEnum.adOpenForwardOnly
                    ' The first query looks for an exhypo row matching both the three-digit branch
                    ' prefix and the numeric bank code.
                    adorecordset1.Open("SELECT Feld5 FROM Exhypo WHERE Feld1 = " & Val(KontoFiliale) & " AND Feld2 = " & Val(BLZ))
                    If adorecordset1.EOF Then
                        adorecordset1.Close()
                        ' If no row matches both, the branch prefix alone is tried.
                        adorecordset1.Open("SELECT Feld5 FROM Exhypo WHERE Feld1 = " & Val(KontoFiliale))
                        If Not adorecordset1.EOF Then
                            BLZEnthalten = adorecordset1.Fields("Feld5").Value.ToString
                        End If
                    Else
                        BLZEnthalten = adorecordset1.Fields("Feld5").Value.ToString
                    End If
                    adorecordset1.Close()
                    Dim BLZHinzugefügt As Boolean = False

                    ' BLZ is only replaced when exhypo gives a non-empty code that differs from
                    ' the current one.
                    If BLZEnthalten.Length > 0 Then
                        If (BLZEnthalten <> BLZ) Then
                            BLZ = BLZEnthalten
                            BLZHinzugefügt = True
                        End If
                    End If

                    ' The BIC is looked up only when BLZ actually changed, so an unchanged code
                    ' leaves the caller's BIC as it was.
                    If BLZHinzugefügt = True Then
                        adorecordset1.Open("SELECT sBIC FROM BLZ WHERE imBankleitzahlenverzeichnis = 0 AND BLZ = '" & Replace(BLZ, "'", "''") & "'")
                        If Not adorecordset1.EOF Then
                            BIC = adorecordset1.Fields("sBIC").Value.ToString
                        End If
                        adorecordset1.Close()
                    End If

                    adorecordset1 = Nothing

                End If


            End If
        End If
        ' An empty result means the number was neither a special case nor accepted.
        Return BLZAlt
    End Function

    ''' <summary>
    ''' DBManager counterpart of the ADODB overload above, with the same special cases, ranges and
    ''' conditional BLZ and BIC replacement.
    ''' </summary>
    Private Function Pruefeausnahme_003301(ByVal Kontonummer As String, ByRef BLZ As String, ByVal dbManager As DBManager, ByRef BIC As String) As String
        'Post / Versiegelung dabei sind alte deutsche Bankleitzahlen enthalten
        'soll die ktonr behandelt werden ?
        'es sollen alte Nr. von Versiegelten geprüft werden !
        Dim BLZAlt As String

        BLZAlt = String.Empty

        Dim dblKontonummer As Double
        dblKontonummer = 0
        If Double.TryParse(Kontonummer, dblKontonummer) = False Then
            dblKontonummer = 0
        End If

        Select Case dblKontonummer

            Case 94
                BLZAlt = "2711931"
            Case 22222
                BLZAlt = "5803435253"
            Case 55555
                BLZAlt = "5801800000"
            Case 1111111
                BLZAlt = "39908140"
            Case 7777777
                BLZAlt = "5800522694"

        End Select


        If BLZAlt.Length = 0 Then
            Dim prueffrei As Boolean = False

            'Nummern die nicht geprüft werden
            If dblKontonummer >= 1 And dblKontonummer <= 1999999 _
                    OrElse dblKontonummer >= 9000000 And dblKontonummer <= 25999999 _
                    OrElse dblKontonummer >= 396000000 And dblKontonummer <= 499999999 _
                    OrElse dblKontonummer >= 700000000 And dblKontonummer <= 799999999 _
                    OrElse dblKontonummer >= 910000000 And dblKontonummer <= 989999999 Then
                prueffrei = True
            ElseIf Kontopruefziffer_99(Kontonummer.Substring(0, Kontonummer.Length - 1)) = Kontonummer.Substring(Kontonummer.Length - 1, 1) Then
                prueffrei = True
            End If

            If (prueffrei = True) Then
                BLZAlt = Kontonummer
                If (Kontonummer.Length = 10) Then
                    Dim KontoFiliale As String = Kontonummer.Substring(0, 3)
                    Dim BLZEnthalten As String = String.Empty
                    ' Exact match on branch prefix and bank code first. The fallback below drops
                    ' the bank code condition.
                    Dim Data As DataTable = dbManager.GetDataTable("SELECT Feld5 FROM Exhypo WHERE Feld1 = " & Val(KontoFiliale) & " AND Feld2 = " & Val(BLZ), CommandType.Text, Nothing)

                    Dim DR As DataRow
                    If (Data.Rows.Count = 0) Then
                        Data = dbManager.GetDataTable("SELECT Feld5 FROM Exhypo WHERE Feld1 = " & Val(KontoFiliale), CommandType.Text, Nothing)
                        If (Data.Rows.Count > 0) Then
                            DR = Data.Select().FirstOrDefault()
                            BLZEnthalten = DR.Item("Feld5").ToString
                        End If
                    Else
                        DR = Data.Select().FirstOrDefault()
                        BLZEnthalten = DR.Item("Feld5").ToString
                    End If

                    Dim BLZHinzugefügt As Boolean = False

                    If BLZEnthalten.Length > 0 Then
                        If (BLZEnthalten <> BLZ) Then
                            BLZ = BLZEnthalten
                            BLZHinzugefügt = True
                        End If
                    End If

                    ' As in the ADODB overload, the BIC table is only queried when BLZ was
                    ' replaced.
                    If BLZHinzugefügt = True Then
                        Data = dbManager.GetDataTable("SELECT sBIC FROM BLZ WHERE imBankleitzahlenverzeichnis = 0 AND BLZ = '" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)
                        If (Data.Rows.Count > 0) Then
                            DR = Data.Select().FirstOrDefault()
                            BIC = DR.Item("sBIC").ToString
                        End If
                    End If
                End If
            End If
        End If

        ' Returns either the mapped replacement, the accepted input unpadded, or "".
        Return BLZAlt
    End Function

    ''' <summary>
    ''' Two fixed accounts are replaced first. Numbers in the 8xx string range are rejected. The
    ''' rest need a matching Kontopruefziffer_99 digit, then get BLZ from exhypo (exact match first,
    ''' branch prefix only as fallback) and BIC from the BLZ table, and are returned zero-padded to
    ''' ten digits.
    ''' </summary>
    Private Function Pruefeausnahme_003400(Kontonummer As String, ByRef BLZ As String, adodb1 As Connection, ByRef BIC As String) As String
        'Moneta / Versiegelung
        '°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
        Dim adorecordset1 As Recordset
        Dim f As Fields
        Dim Prueffrei As Boolean

        'Besonderheit
        If Kontonummer = "502" Then
            ' The replacement is itself subject to the check digit and lookups that follow.
            Kontonummer = "4340118001"
        End If
        If Kontonummer = "500500500" Then
            Kontonummer = "4340111112"
        End If

        ' These are string comparisons. A nine-digit number starting with 8 is rejected, and so is
        ' a ten-digit one starting with 80 to 89.
        If Kontonummer >= "800000000" And Kontonummer <= "899999999" Then
            Pruefeausnahme_003400 = ""
        Else
            ' The check runs over all characters but the last, before any padding.
            If Kontopruefziffer_99(Mid(Kontonummer, 1, Len(Kontonummer) - 1)) = Mid(Kontonummer, Len(Kontonummer), 1) Then
                Prueffrei = True
            End If
            If Prueffrei = False Then
                Pruefeausnahme_003400 = ""
            Else
                adorecordset1 = New Recordset()
                adorecordset1.ActiveConnection = adodb1
                adorecordset1.LockType = LockTypeEnum.adLockReadOnly
                adorecordset1.CursorLocation = CursorLocationEnum.adUseClientBatch
                adorecordset1.CursorType = CursorTypeEnum.adOpenForwardOnly
                With adorecordset1
                    ' The branch prefix comes from the unpadded number, so a nine-digit
                    ' "123456789" queries feld1=123.
                    .Open("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)) & " and feld2=" & Val(BLZ))
                    f = .Fields
                    If .EOF Then
                        .Close()
                        .Open("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)))
                        If Not .EOF Then BLZ = f.Item("feld5").Value.ToString
                    Else
                        BLZ = f.Item("feld5").Value.ToString
                    End If
                    .Close()
                    ' The BIC is looked up for the current BLZ, whether or not exhypo changed it.
                    .Open("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'")
                    If Not .EOF Then BIC = f.Item("sBIC").Value.ToString
                End With
                f = Nothing
                adorecordset1.Close()
                ' Padding happens only after the lookups. For example "123456789" is returned as
                ' "0123456789".
                Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)
                Pruefeausnahme_003400 = Kontonummer
            End If
        End If
    End Function

    ''' <summary>
    ''' DBManager counterpart of the ADODB overload above, with the same special cases, rejection
    ''' range, check digit, lookups and padding.
    ''' </summary>
    Private Function Pruefeausnahme_003400(Kontonummer As String, ByRef BLZ As String, dbManager As DBManager, ByRef BIC As String) As String
        'Moneta / Versiegelung
        '°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
        Dim Prueffrei As Boolean

        'Besonderheit
        If Kontonummer = "502" Then
            Kontonummer = "4340118001"
        End If
        If Kontonummer = "500500500" Then
            Kontonummer = "4340111112"
        End If

        If Kontonummer >= "800000000" And Kontonummer <= "899999999" Then
            Pruefeausnahme_003400 = ""
        Else
            If Kontopruefziffer_99(Mid(Kontonummer, 1, Len(Kontonummer) - 1)) = Mid(Kontonummer, Len(Kontonummer), 1) Then
                Prueffrei = True
            End If
            If Prueffrei = False Then
                Pruefeausnahme_003400 = ""
            Else
                ' The exact match on branch prefix and bank code comes first. Without a row, the
                ' prefix alone is queried.
                Dim Data As DataTable = dbManager.GetDataTable("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)) & " and feld2=" & Val(BLZ), CommandType.Text, Nothing)
                Dim DR As DataRow

                If (Data.Rows.Count = 0) Then
                    Data = dbManager.GetDataTable("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)), CommandType.Text, Nothing)

                    If (Data.Rows.Count > 0) Then
                        DR = Data.Select().FirstOrDefault()
                        BLZ = DR.Item("feld5").ToString
                    End If
                Else
                    DR = Data.Select().FirstOrDefault()
                    BLZ = DR.Item("feld5").ToString
                End If

                Data = dbManager.GetDataTable("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)
                If (Data.Rows.Count > 0) Then
                    DR = Data.Select().FirstOrDefault()
                    BIC = DR.Item("sBIC").ToString
                End If

                ' As in the ADODB overload, the exhypo key came from the number before this
                ' padding.
                Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)
                Pruefeausnahme_003400 = Kontonummer
            End If
        End If
    End Function

    ''' <summary>
    ''' One fixed account is replaced first. Numbers in the 8xx string range are rejected. The rest
    ''' are padded to ten digits and need a matching Kontopruefziffer_99 digit, then get BLZ from
    ''' exhypo and BIC from the BLZ table. There is only this ADODB version.
    ''' </summary>
    Private Function Pruefeausnahme_003501(Kontonummer As String, ByRef BLZ As String, adodb1 As Connection, ByRef BIC As String) As String
        'Citibank / Versiegelung
        '°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
        Dim adorecordset1 As Recordset
        Dim f As Fields
        Dim Prueffrei As Boolean

        'Besonderheit
        If Kontonummer = "9696" Then
            ' The replacement goes through the same padding, check and lookups as any other
            ' number.
            Kontonummer = "1490196966"
        End If

        If Kontonummer >= "800000000" And Kontonummer <= "899999999" Then
            Pruefeausnahme_003501 = ""
        Else
            ' Padding happens before the check here, unlike Pruefeausnahme_003400, so digit ten is
            ' always the check digit. For example "123456789" becomes "0123456789".
            Kontonummer = Right(New String("0"c, 10) & Kontonummer, 10)
            If Kontopruefziffer_99(Mid(Kontonummer, 1, 9)) = Mid(Kontonummer, 10, 1) Then Prueffrei = True
            If Prueffrei = False Or Len(Kontonummer) <> 10 Then
                Pruefeausnahme_003501 = ""
            Else
                adorecordset1 = New Recordset()
                adorecordset1.ActiveConnection = adodb1
                adorecordset1.LockType = LockTypeEnum.adLockReadOnly
                adorecordset1.CursorLocation = CursorLocationEnum.adUseClientBatch
                adorecordset1.CursorType = CursorTypeEnum.adOpenForwardOnly
                With adorecordset1
                    ' The branch prefix comes from the padded number, so "123456789" queries
                    ' feld1=12 rather than 123.
                    .Open("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)) & " and feld2=" & Val(BLZ))
                    f = .Fields
                    If .EOF Then
                        .Close()
                        .Open("select Feld5 from exhypo where feld1=" & Val(Mid(Kontonummer, 1, 3)))
                        If Not .EOF Then BLZ = f.Item("feld5").Value.ToString
                    Else
                        BLZ = f.Item("feld5").Value.ToString
                    End If

                    .Close()
                    .Open("select sBIC from BLZ where imBankleitzahlenverzeichnis=0 and BLZ='" & Replace(BLZ, "'", "''") & "'")
                    If Not .EOF Then BIC = f.Item("sBIC").Value.ToString
                End With
                f = Nothing
                adorecordset1.Close()
                ' The padded ten-digit number is returned.
                Pruefeausnahme_003501 = Kontonummer
            End If
        End If
    End Function

End Class
