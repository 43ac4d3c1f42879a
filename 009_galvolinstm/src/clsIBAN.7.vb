' Private routines that take a bank code (BLZ) and an account number and return the account number
' to use with them, for a handful of fixed exception cases. Each Pruefeausnahme_ function takes
' the account number by value and returns the possibly replaced account. The variants with ByRef
' BLZ and BIC parameters also overwrite the caller's variables, so one call can yield a new bank
' code, BIC and account together. All lookups are exact string comparisons, so an account written
' with leading zeros or spaces matches no table entry and passes through unchanged. The functions
' keep no state and do not call one another.
Option Strict Off
Option Explicit On

Imports talrevik.Business.Stammdaten
Imports ADODB

Partial Public Class clsIBAN
	Implements IDisposable

#Region "Konstruktor"

#End Region

#Region "Implements IDisposable"

#End Region


#Region "private"

#Region "Bundesbank Prüfziffernmethode"


    ''' <summary>
    ''' Rewrites a fixed list of accounts at five source bank codes to a new account, always at bank
    ''' code 60050101 with BIC SOLADEST600. It returns the mapped account and updates the caller's
    ''' BLZ and BIC through the ByRef parameters. Any other combination returns the input account
    ''' and leaves BLZ and BIC as they were.
    ''' </summary>
    Private Function Pruefeausnahme_005300(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String
        Dim Ausgabe As String
        ' Starting from the input means an account that matches none of the entries below comes
        ' back unchanged.
        Ausgabe = Kontonummer
        ' Inside one bank-code block, each test compares the account for equality, so at most one
        ' inner branch can fire for a given account.
        If BLZ = "55050000" Then
            ' The comparison is on the raw string: "35000" matches, but "0000035000" does not.
            If Kontonummer = "35000" Then
                Ausgabe = "7401555913"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "119345106" Then
                Ausgabe = "7401555906"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "908" Then
                Ausgabe = "7401507480"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "901" Then
                Ausgabe = "7401507497"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "910" Then
                Ausgabe = "7401507466"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            ' Several source accounts share one target. For example, 35000, 35100 and 3500 under
            ' 55050000 all become 7401555913.
            If Kontonummer = "35100" Then
                Ausgabe = "7401555913"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "902" Then
                Ausgabe = "7401507473"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "44000" Then
                Ausgabe = "7401555872"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "110132511" Then
                Ausgabe = "7401550530"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "110024270" Then
                Ausgabe = "7401501266"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "3500" Then
                Ausgabe = "7401555913"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "110050002" Then
                Ausgabe = "7401502234"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "55020100" Then
                Ausgabe = "7401555872"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "110149226" Then
                Ausgabe = "7401512248"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
        End If
        ' BLZ is ByRef and may already have been set to 60050101 by the block above, so each later
        ' block tests the updated value. No block tests 60050101, so an account that has been
        ' rewritten once is never rewritten again by a later block.
        If BLZ = "60020030" Then
            If Kontonummer = "1047444300" Then
                Ausgabe = "7871538395"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1040748400" Then
                ' Targets keep their leading zeros because they are strings. The result here is
                ' the ten-character "0001366705", not a shorter number.
                Ausgabe = "0001366705"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1000617900" Then
                Ausgabe = "0002009906"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1003340500" Then
                Ausgabe = "0002001155"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1002999900" Then
                Ausgabe = "0002588991"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1004184600" Then
                Ausgabe = "7871513509"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1000919900" Then
                Ausgabe = "7871531505"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1054290000" Then
                Ausgabe = "7871521216"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
        End If

        ' Same pattern as the blocks above: match on the exact account string, then replace
        ' account, BLZ and BIC with the fixed target values.
        If BLZ = "60050000" Then
            If Kontonummer = "1523" Then
                Ausgabe = "0001364934"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "2811" Then
                Ausgabe = "0001367450"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "2502" Then
                Ausgabe = "0001366705"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "250412" Then
                Ausgabe = "7402051588"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "3009" Then
                Ausgabe = "0001367924"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "4596" Then
                Ausgabe = "0001372809"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "3080" Then
                Ausgabe = "0002009906"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "1029204" Then
                Ausgabe = "0002782254"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "3002" Then
                Ausgabe = "0001367924"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "123456" Then
                Ausgabe = "0001362826"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "2535" Then
                Ausgabe = "0001119897"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "5500" Then
                Ausgabe = "0001375703"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
        End If
        ' The source accounts under this bank code are all ten digits long, so a shorter form of
        ' the same number would not match.
        If BLZ = "66020020" Then
            If Kontonummer = "4002401000" Then
                Ausgabe = "7495500967"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "4000604100" Then
                Ausgabe = "0002810030"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "4002015800" Then
                Ausgabe = "7495530102"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "4003746700" Then
                Ausgabe = "7495501485"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
        End If
        If BLZ = "66050000" Then
            If Kontonummer = "86567" Then '  BLZ 60050101 Konto wird auf Kontonummer 0001364934 umgestellt
                Ausgabe = "0001364934"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "86345" Then
                Ausgabe = "7402046641"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "85304" Then
                Ausgabe = "7402045439"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "85990" Then
                Ausgabe = "7402051588"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
        End If
        ' This is the last block tested. After it, the account returned is either a mapped target
        ' or the unchanged input.
        If BLZ = "86050000" Then
            If Kontonummer = "1016" Then
                Ausgabe = "7461500128"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "3535" Then
                Ausgabe = "7461505611"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "2020" Then
                Ausgabe = "7461500018"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
            If Kontonummer = "4394" Then
                Ausgabe = "7461505714"
                BLZ = "60050101"
                BIC = "SOLADEST600"
            End If
        End If
        ' When no entry matched, the caller's BLZ and BIC still hold their original values.
        Return Ausgabe
    End Function

    ''' <summary>
    ''' Has no condition: every call replaces the caller's BLZ and BIC with fixed values and returns
    ''' the account unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_004800(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String
        BLZ = "36010200"
        Dim Ausgabe As String
        Ausgabe = Kontonummer
        BIC = "VONEDE33XXX"
        Return Ausgabe
    End Function
    ''' <summary>
    ''' Has no condition: every call sets the fixed BLZ and BIC and returns the fixed account
    ''' "11404". The result is the same for every input account.
    ''' </summary>
    Private Function Pruefeausnahme_004100(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String
        Dim Ausgabe As String
        BLZ = "50060400"
        Ausgabe = "11404"
        BIC = "GENODEFFXXX"
        Return Ausgabe
    End Function
    ''' <summary>
    ''' Maps listed short account numbers to a ten-digit account and a new bank code. Unlike the
    ''' variants above, it has no BIC parameter, so only BLZ is written back to the caller. For
    ''' example, "36" gives "1010240003" and sets BLZ to 38010111.
    ''' </summary>
    Private Function Pruefeausnahme_005600(ByRef BLZ As String, ByVal Kontonummer As String) As String
        Dim Ausgabe As String
        ' An unlisted account keeps its value here and then goes through the length check below.
        Ausgabe = Kontonummer
        Select Case Kontonummer
            Case "36"
                Ausgabe = "1010240003"
                BLZ = "38010111"
            Case "50"
                Ausgabe = "1328506100"
                BLZ = "48010111"
            Case "99"
                Ausgabe = "1826063000"
                BLZ = "43010111"
            Case "110"
                Ausgabe = "1015597802"
                BLZ = "25010111"
            Case "240"
                Ausgabe = "1010240000"
                BLZ = "38010111"
            Case "333"
                Ausgabe = "1011296100"
                BLZ = "38010111"
            Case "555"
                Ausgabe = "1600220800"
                BLZ = "10010111"
            Case "556"
                Ausgabe = "1000556100"
                BLZ = "39010111"
            Case "606"
                Ausgabe = "1967153801"
                BLZ = "25010111"
            Case "700"
                Ausgabe = "1070088000"
                BLZ = "26510111"
            Case "777"
                Ausgabe = "1006015200"
                BLZ = "25010111"
            Case "999"
                Ausgabe = "1010240001"
                BLZ = "38010111"
            Case "1234"
                Ausgabe = "1369152400"
                BLZ = "25010111"
            Case "1313"
                Ausgabe = "1017500000"
                BLZ = "57010111"
            Case "1888"
                Ausgabe = "1241113000"
                BLZ = "37010111"
            Case "1953"
                Ausgabe = "1026500901"
                BLZ = "25010111"
            Case "1998"
                Ausgabe = "1547620500"
                BLZ = "67010111"
            Case "2007"
                Ausgabe = "1026500907"
                BLZ = "25010111"
            Case "4004"
                Ausgabe = "1635100100"
                BLZ = "37010111"
            Case "4444"
                Ausgabe = "1304610900"
                BLZ = "67010111"
            Case "5000"
                Ausgabe = "1395676000"
                BLZ = "25010111"
            Case "5510"
                Ausgabe = "1611754300"
                BLZ = "29010111"
            Case "6060"
                Ausgabe = "1000400200"
                BLZ = "50010111"
            Case "6800"
                Ausgabe = "1296401301"
                BLZ = "67010111"
            Case "55555"
                Ausgabe = "1027758200"
                BLZ = "38010111"
            Case "60000"
                Ausgabe = "1005007001"
                BLZ = "50010111"
            Case "66666"
                Ausgabe = "1299807801"
                BLZ = "20010111"
            Case "102030"
                Ausgabe = "1837501600"
                BLZ = "37010111"
            Case "121212"
                Ausgabe = "1249461502"
                BLZ = "70010111"
            Case "130500"
                Ausgabe = "1413482100"
                BLZ = "30010111"
            Case "202020"
                Ausgabe = "1213431002"
                BLZ = "37010111"
            Case "414141"
                Ausgabe = "1010555101"
                BLZ = "38010111"
            Case "666666"
                Ausgabe = "1798758900"
                BLZ = "20010111"
            Case "5000000"
                Ausgabe = "1403124100"
                BLZ = "37010111"
            Case "500500500"
                Ausgabe = "1045720000"
                BLZ = "60010111"
        End Select
        ' Every mapped target above is exactly ten characters, so this check only affects accounts
        ' that matched no case.
        If Len(Ausgabe) < 10 Then
            ' CLng needs BLZ to hold a numeric string. A value it cannot convert raises a
            ' conversion error instead of returning. The BLZ tested here may be the one set by the
            ' Select above or the caller's original one.
            Select Case CLng(BLZ)
                ' The six Case groups all do the same thing, so it does not matter which group a
                ' bank code is listed in. Example: account "12345" with BLZ "25010111" is five
                ' characters long and in the list, so the function returns "".
                Case 10010111, 13010111, 26510111, 27010111, 36210111, 37010111, 48010111, 50010111, 59010111, 60010111, 70010111, 72010111
                    ' The caller gets an empty string, not the account, and must handle that. Its
                    ' BLZ is left as it was, or as set by the table above.
                    Ausgabe = ""
                Case 16010111, 20010111, 28010111, 29010111, 38010111, 39010111, 50510111, 51010111, 63010111, 65310111, 75010111, 76010111
                    Ausgabe = ""
                Case 21010111, 21210111, 29210111, 30010111, 40010111, 41010111, 51310111, 51410111, 66010111, 66610111, 79010111, 79510111
                    Ausgabe = ""
                Case 23010111, 25010111, 31010111, 33010111, 42010111, 42610112, 52010111, 54210111, 67010111, 67210111, 81010111, 82010111
                    Ausgabe = ""
                Case 25410111, 25910111, 35010111, 35211012, 43010111, 44010111, 55010111, 57010111, 68010111, 68310111, 86010111
                    Ausgabe = ""
                Case 26010111, 36010111, 46010111, 58510111, 69010111
                    Ausgabe = ""
            End Select
        End If
        ' Returns one of three things: a mapped ten-digit account, the unchanged input for ten or
        ' more characters or for an unlisted bank code, or "" from the length check.
        Return Ausgabe
    End Function
    ''' <summary>
    ''' Replaces the single account "1111111" with "2222200000". Every other input, including an
    ''' empty one, is returned unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_002200(ByVal Kontonummer As String) As String
        Dim Ausgabe As String
        Select Case Kontonummer
            Case "1111111"
                Ausgabe = "2222200000"
            Case Else
                Ausgabe = Kontonummer
        End Select
        Return Ausgabe
    End Function

    ''' <summary>
    ''' Replaces the single account "700" with "1000700800". Any other string is returned unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_002300(ByVal Kontonummer As String) As String
        Dim Ausgabe As String
        Select Case Kontonummer
            Case "700"
                Ausgabe = "1000700800"
            Case Else
                Ausgabe = Kontonummer
        End Select
        Return Ausgabe
    End Function

    ''' <summary>
    ''' Replaces four short accounts by adding digits in front: for example, "94" becomes "1694" and
    ''' "248" becomes "17248". Other accounts pass through unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_002400(ByVal Kontonummer As String) As String
        Dim Ausgabe As String
        Select Case Kontonummer
            Case "94"
                Ausgabe = "1694"
            Case "248"
                Ausgabe = "17248"
            Case "345"
                Ausgabe = "17345"
            Case "400"
                Ausgabe = "14400"
            Case Else
                Ausgabe = Kontonummer
        End Select
        Return Ausgabe
    End Function
    ''' <summary>
    ''' Replaces the single account "202" with "2282022". Any other value is returned as given.
    ''' </summary>
    Private Function Pruefeausnahme_004400(ByVal Kontonummer As String) As String
        Dim Ausgabe As String
        Select Case Kontonummer
            Case "202"
                Ausgabe = "2282022"
            Case Else
                Ausgabe = Kontonummer
        End Select
        Return Ausgabe
    End Function
    ''' <summary>
    ''' Pads an account of exactly eight characters to ten by appending "00", so "12345678" becomes
    ''' "1234567800". Any other length, longer or shorter, is returned unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_004700(ByVal Kontonummer As String) As String
        Dim Ausgabe As String
        If Len(Kontonummer) = 8 Then
            ' Kontonummer is ByVal, so this change only affects the local copy. The caller's
            ' variable keeps the eight-character value, and the padded form reaches the caller
            ' only through the return value.
            Kontonummer = Kontonummer & "00"
        End If
        Ausgabe = Kontonummer
        Return Ausgabe
    End Function
#End Region
#End Region

#Region "public"
#End Region
End Class
