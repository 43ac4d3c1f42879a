' Rewrites an account number into a replacement account number using fixed per-case rules, with
' each rule in its own private function of the partial class. Most of the functions are exact
' string lookups that return a value with no match as it came in, or zero-padded to ten digits in
' two of them. The others drop or rotate digits, or accept only numbers whose digits and numeric
' ranges pass their checks and otherwise return an empty string. The functions share no state and
' need no order of calls; each result depends only on its argument.
Option Explicit On

Partial Public Class clsIBAN
    Implements IDisposable

#Region "Private Methoden"

#Region "Prüften ausnahme 4900"
    Private Function Pruefeausnahme_004900(ByVal Kontonummer As String) As String

        ' Left-pads with zeros to exactly ten characters; an input longer than ten keeps only its
        ' last ten. For example "936" becomes "0000000936", which then matches a case below.
        Kontonummer = Right(New String("0"c, 10) + Kontonummer, 10)

        ' When the fifth digit is 9, the last six digits move in front of the first four, so
        ' "0000912345" becomes "9123450000". A rotated value starts with 9, matches none of the
        ' cases below, and is returned as rotated.
        If Mid(Kontonummer, 5, 1) = "9" Then
            Kontonummer = Mid(Kontonummer, 5) + Mid(Kontonummer, 1, 4)
        End If

        Select Case Kontonummer

            Case "0000000036"
                Kontonummer = "0002310113"
            Case "0000000936"
                Kontonummer = "0002310113"
            Case "0000000999"
                Kontonummer = "0001310113"
            Case "0000006060"
                Kontonummer = "0000160602"

        End Select

        ' Values that match no case come back in their padded ten-digit form, not as they were
        ' passed in.
        Return Kontonummer

    End Function
#End Region

#Region "Prüften ausnahme 5100"
    Private Function Pruefeausnahme_005100(ByVal Kontonummer As String) As String

        ' Pads the same way as the 4900 rule, so "333" and "0000000333" both match, and values
        ' with no match are returned ten digits long.
        Kontonummer = Right(New String("0"c, 10) + Kontonummer, 10)

        Select Case Kontonummer

            Case "0000000333"
                Kontonummer = "7832500881"
            Case "0000000502"
                Kontonummer = "0001108884"
            Case "0500500500"
                Kontonummer = "0005005000"
            Case "0502502502"
                Kontonummer = "0001108884"
        End Select

        Return Kontonummer

    End Function
#End Region

#Region "Prüften ausnahme 5400"

    Private Function Pruefeausnahme_005400(ByVal Kontonummer As String) As String

        ' There is no padding here. The cases match only the exact text, so "0000000500" is not
        ' treated as "500". Replacement values can differ in length from their inputs.
        Select Case Kontonummer

            Case "500"
                Kontonummer = "500500"
            Case "502"
                Kontonummer = "502502"
            Case "18067"
                Kontonummer = "180670"
            Case "484848"
                Kontonummer = "484849"
            Case "636306"
                Kontonummer = "63606"
            Case "760440"
                Kontonummer = "160440"
            Case "1018413"
                Kontonummer = "10108413"
            Case "2601577"
                Kontonummer = "26015776"
            Case "5005000"
                Kontonummer = "500500"
            Case "10796740"
                Kontonummer = "10796743"
            Case "11796740"
                Kontonummer = "11796743"
            Case "12796740"
                Kontonummer = "12796743"
            Case "13796740"
                Kontonummer = "13796743"
            Case "14796740"
                Kontonummer = "14796743"
            Case "15796740"
                Kontonummer = "15796743"
            Case "16307000"
                Kontonummer = "163107000"
            Case "16610700"
                Kontonummer = "166107000"
            Case "16796740"
                Kontonummer = "16796743"
            Case "17796740"
                Kontonummer = "17796743"
            Case "18796740"
                Kontonummer = "18796743"
            Case "19796740"
                Kontonummer = "19796743"
            Case "20796740"
                Kontonummer = "20796743"
            Case "21796740"
                Kontonummer = "21796743"
            Case "22796740"
                Kontonummer = "22796743"
            Case "23796740"
                Kontonummer = "23796743"
            Case "24796740"
                Kontonummer = "24796743"
            Case "25796740"
                Kontonummer = "25796743"
            Case "26610700"
                Kontonummer = "266107000"
            Case "26796740"
                Kontonummer = "26796743"

            Case "27796740"
                Kontonummer = "27796743"
            Case "28796740"
                Kontonummer = "28796743"
            Case "29796740"
                Kontonummer = "29796743"
            Case "45796740"
                Kontonummer = "45796743"
            Case "50796740"
                Kontonummer = "50796743"
            Case "51796740"
                Kontonummer = "51796743"
            Case "52796740"
                Kontonummer = "52796743"
            Case "53796740"
                Kontonummer = "53796743"
            Case "54796740"
                Kontonummer = "54796743"
            Case "55796740"
                Kontonummer = "55796743"
            Case "56796740"
                Kontonummer = "56796743"
            Case "57796740"
                Kontonummer = "57796743"
            Case "58796740"
                Kontonummer = "58796743"
            Case "59796740"
                Kontonummer = "59796743"
            Case "60796740"
                Kontonummer = "60796743"
            Case "61796740"
                Kontonummer = "61796743"
            Case "62796740"
                Kontonummer = "62796743"
            Case "63796740"
                Kontonummer = "63796743"
            Case "64796740"
                Kontonummer = "64796743"
            Case "65796740"
                Kontonummer = "65796743"
            Case "66796740"
                Kontonummer = "66796743"
            Case "67796740"
                Kontonummer = "67796743"
            Case "68796740"
                Kontonummer = "68796743"
            Case "69796740"
                Kontonummer = "69796743"
            Case "1761070000"
                Kontonummer = "176107000"
            Case "2210531180"
                Kontonummer = "201053180"
        End Select

        Return Kontonummer

    End Function

#End Region

#Region "Pruefen Ausnahme 4200"
    Private Function Pruefeausnahme_004200(ByVal Kontonummer As String) As String

        ' The result is the empty string unless a rule below accepts the number. Any length other
        ' than 8, after the strip below, always returns empty.
        Pruefeausnahme_004200 = ""

        ' A ten-digit number with two leading zeros is cut to its last eight digits, and that
        ' eight-digit form is what gets returned.
        If Len(Kontonummer) = 10 And Mid(Kontonummer, 1, 2) = "00" Then
            Kontonummer = Mid(Kontonummer, 3)
        End If

        If Len(Kontonummer) = 8 Then
            ' Acceptance through a zero fourth digit or through the two ranges below can still be
            ' withdrawn by the final check.
            If Mid(Kontonummer, 4, 1) = "0" Then
                Pruefeausnahme_004200 = Kontonummer
            End If

            Dim intkontonummer As Long

            ' Val reads only the leading numeric part, so text that is not all digits gives a
            ' smaller value or zero.
            intkontonummer = CInt(Val(Kontonummer))

            If intkontonummer >= 50462000 And intkontonummer <= 50463999 Then
                Pruefeausnahme_004200 = Kontonummer
            End If
            If intkontonummer >= 50469000 And intkontonummer <= 50469999 Then
                Pruefeausnahme_004200 = Kontonummer
            End If

            intkontonummer = CInt(Val(Mid(Kontonummer, 4)))

            ' If digits four to eight form a value below 1000, any earlier acceptance is cleared.
            ' For example "12300500" gives 500 and returns empty, while "12301000" gives 1000 and
            ' is returned. Numbers in the two ranges above give 62000 or more here, so they stay
            ' accepted.
            If intkontonummer >= 0 And intkontonummer <= 999 Then
                Pruefeausnahme_004200 = ""
            End If
        End If

    End Function

    Private Function Pruefeausnahme_004201(ByVal KontoNummer As String) As String
        ' Uses the same acceptance rules as Pruefeausnahme_004200, plus an extra ten-digit range.
        ' Null or empty input returns empty.
        Pruefeausnahme_004201 = String.Empty
        If Not String.IsNullOrEmpty(KontoNummer) Then
            Dim intKontoNummer As Integer = 0
            Dim intKontoNummerLength As Integer = KontoNummer.Length

            If intKontoNummerLength = 10 Then
                ' Reads the last seven digits, and a parse failure counts as zero, which lies
                ' outside the range. For example "0004450000" gives 4450000 and is returned whole
                ' at ten digits. Its length stays 10, so the eight-digit checks are skipped.
                If Not Integer.TryParse(KontoNummer.Substring(3), intKontoNummer) Then intKontoNummer = 0
                If (intKontoNummer > 4400000 AndAlso intKontoNummer <= 4499999) Then
                    Pruefeausnahme_004201 = KontoNummer
                ElseIf KontoNummer.StartsWith("00") Then
                    KontoNummer = KontoNummer.Substring(2)
                    ' Keeps the length variable in step with the shortened string so that the
                    ' eight-digit checks below run.
                    intKontoNummerLength = 8
                End If
            End If

            If intKontoNummerLength = 8 Then
                If Not Integer.TryParse(KontoNummer, intKontoNummer) Then intKontoNummer = 0
                ' This is true only when the fourth character is 0.
                If KontoNummer.IndexOf("0", 3, 1) = 3 Then
                    ' Keeps the last five digits. "12301000" gives 1000 and is accepted, while
                    ' "12300500" gives 500 and returns empty. Non-numeric text that was parsed as
                    ' zero also fails here.
                    intKontoNummer = intKontoNummer Mod 100000
                    If intKontoNummer > 999 Then Pruefeausnahme_004201 = KontoNummer
                Else
                    ' When the fourth digit is not zero, only these two ranges are accepted and
                    ' everything else returns empty.
                    If (intKontoNummer >= 50462000 AndAlso intKontoNummer <= 50463999) _
                            OrElse (intKontoNummer >= 50469000 AndAlso intKontoNummer <= 50469999) Then
                        Pruefeausnahme_004201 = KontoNummer
                    End If
                End If
            End If
        End If
    End Function
#End Region

#Region "Pruefen Ausnahme 2900"
    Private Function Pruefeausnahme_002900(ByVal Kontonummer As String) As String

        ' Drops the fourth character of a ten-digit number when it is 0, so "1230456789" becomes
        ' "123456789". Every other input passes through unchanged.
        If Len(Kontonummer) = 10 And Mid(Kontonummer, 4, 1) = "0" Then
            Pruefeausnahme_002900 = Mid(Kontonummer, 1, 3) + Mid(Kontonummer, 5)
        Else
            Pruefeausnahme_002900 = Kontonummer
        End If

    End Function
#End Region

#End Region

    ''' <summary>
    ''' Exact-text lookup in which short inputs such as "94" map to longer numbers. Any other value,
    ''' including a zero-padded form of a listed entry, is returned unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_001501(ByVal Kontonummer As String) As String

        Select Case Kontonummer
            Case "94"
                Return "3008888018"
            Case "556"
                Return "0000101010"
            Case "888"
                Return "0031870011"
            Case "4040"
                Return "4003600101"
            Case "5826"
                Return "1015826017"
            Case "25000"
                Return "0025000110"
            Case "393393"
                Return "0033013019"
            Case "444555"
                Return "0032230016"
            Case "603060"
                Return "6002919018"
            Case "2120041"
                Return "0002130041"
            Case "80868086"
                Return "4007375013"
            Case "400569017"
                Return "4000569017"
            Case Else
                Return Kontonummer
        End Select

    End Function

    ''' <summary>
    ''' Single-entry lookup in which only the exact text "300000" is replaced.
    ''' </summary>
    Private Function Pruefeausnahme_001600(ByVal Kontonummer As String) As String

        Select Case Kontonummer
            Case "300000"
                Return "18128012"
            Case Else
                Return Kontonummer
        End Select

    End Function

    ''' <summary>
    ''' The two entries "100" and "909090" map to the same result, and values with no match pass
    ''' through unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_001700(ByVal Kontonummer As String) As String
        Select Case Kontonummer

            Case "100"
                Return "2009090013"
            Case "111"
                Return "2111111017"
            Case "240"
                Return "2100240010"
            Case "4004"
                Return "2204004016"
            Case "4444"
                Return "2044444014"
            Case "6060"
                Return "2016060014"
            Case "102030"
                Return "1102030016"
            Case "333333"
                Return "2033333016"
            Case "909090"
                Return "2009090013"
            Case "50005000"
                Return "5000500013"

            Case Else
                Return Kontonummer
        End Select

    End Function

    ''' <summary>
    ''' This table is separate from the 1501 one, so "556" maps to a different value here. The
    ''' results are nine or ten characters long.
    ''' </summary>
    Private Function Pruefeausnahme_001800(ByVal Kontonummer As String) As String
        Select Case Kontonummer
            Case "556"
                Return "120440110"
            Case "5435435430"
                Return "543543543"
            Case "2157"
                Return "121787016"
            Case "9800"
                Return "120800019"
            Case "202050"
                Return "1221864014"
            Case Else
                Return Kontonummer
        End Select
    End Function

End Class
