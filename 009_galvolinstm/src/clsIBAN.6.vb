' Applies numbered exception rules to a bank account number and its bank code before later
' processing, with one private function per rule. Each function takes the account by value and
' returns the account to use. Many also overwrite BLZ and BIC through ByRef parameters, so the
' caller goes on with the replaced values. An empty return marks an account the rule rejects or
' leaves unmatched, as in 003501, 002101, 003600 and 005200. Only Pruefeausnahme_003501 queries
' the database, through the passed DBManager, using AlsZahl to normalise numeric query values.
Option Strict Off
Option Explicit On


Partial Public Class clsIBAN : Implements IDisposable

    'http://www.bundesbank.de/Redaktion/DE/Downloads/Tasks/Kunden_Dienstleister/bankleitzahlendatei.pdf?__blob=publicationFile

    Private Function Pruefeausnahme_003501(ByVal Kontonummer As String, ByRef BLZ As String, dbManager As DBManager, ByRef BIC As String) As String
        ' K holds the result: empty for the excluded range or a failed check digit, otherwise the
        ' padded ten-digit account.
        Dim K As String

        Dim Blz_ausnahme As DataTable
        ' The short number 9696 is swapped for a full account before any test, so it then takes
        ' the check-digit path like any other number.
        If Kontonummer = "9696" Then
            Kontonummer = "1490196966"

        End If

        ' Both sides are strings, so this is text order, not numeric: any account whose text sorts
        ' between the bounds, such as 85 or 8123456789, yields an empty result without padding.
        If Kontonummer >= "800000000" And Kontonummer <= "899999999" Then
            K = ""
        Else
            ' Left-pads with zeros to ten characters, e.g. 123456 becomes 0000123456; a longer
            ' input keeps only its last ten characters.
            Kontonummer = Microsoft.VisualBasic.Right(New String("0", 10) + Kontonummer, 10)

            Dim Richtig As Boolean
            ' The value Kontopruefziffer_99 returns for the first nine digits must equal the tenth
            ' digit; on a mismatch Richtig stays False and the result is empty.
            If Kontopruefziffer_99(Mid(Kontonummer, 1, 9)) = Mid(Kontonummer, 10, 1) Then Richtig = True
            If Not Richtig Or Not Microsoft.VisualBasic.Len(Kontonummer) = 10 Then
                K = ""
            Else

                ' Looks up exhypo by the account's first three digits as a number (012 becomes 12)
                ' together with the incoming bank code. AlsZahl throws if BLZ is not numeric.
                Blz_ausnahme = dbManager.GetDataTable("select Feld5 from exhypo" &
                                " where feld1=" & AlsZahl(Mid(Kontonummer, 1, 3)) &
                                " and feld2=" & AlsZahl(BLZ), CommandType.Text, Nothing)

                ' Without a row matching both fields, the lookup falls back to the three-digit
                ' prefix alone. If that also finds nothing, BLZ keeps its incoming value.
                If Blz_ausnahme.Rows.Count = 0 Then

                    Blz_ausnahme = dbManager.GetDataTable("select Feld5 from exhypo" &
                                " where feld1=" & AlsZahl(Mid(Kontonummer, 1, 3)), CommandType.Text, Nothing)

                    If Blz_ausnahme.Rows.Count > 0 Then
                        Dim Row1 As DataRow
                        Row1 = Blz_ausnahme.Select.FirstOrDefault
                        BLZ = Row1("feld5").ToString
                    End If

                Else
                    Dim Row1 As DataRow
                    Row1 = Blz_ausnahme.Select.FirstOrDefault
                    BLZ = Row1("feld5").ToString
                End If

                ' The BIC is read for the possibly replaced bank code. Quotes are doubled because
                ' the code is spliced into the SQL text. With no row, BIC keeps whatever the
                ' caller passed in.
                Blz_ausnahme = dbManager.GetDataTable("select sBIC from BLZ where imBankleitzahlenverzeichnis=0" &
                                " and BLZ='" & Replace(BLZ, "'", "''") & "'", CommandType.Text, Nothing)

                If Blz_ausnahme.Rows.Count > 0 Then
                    Dim Row1 As DataRow
                    Row1 = Blz_ausnahme.Select.FirstOrDefault
                    BIC = Row1("sBIC").ToString
                End If


                ' The padded ten-digit form is returned even when no exhypo row changed the bank
                ' code.
                K = Kontonummer
            End If

        End If

        Return K


    End Function

    ''' <summary>
    ''' Parses the text as a Long in invariant culture, allowing surrounding spaces, and writes it
    ''' back without leading zeros, so " 007 " gives "7". Empty, signed or non-numeric text throws
    ''' FormatException, and values beyond Long range throw OverflowException; both propagate to the
    ''' caller.
    ''' </summary>
    Private Shared Function AlsZahl(ByVal Wert As String) As String
        Return Long.Parse(Wert, System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowTrailingWhite,
                          System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Replaces four exact account texts; any other input, including a zero-padded form of a listed
    ''' number, is returned unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_000600(ByVal Kontonummer As String) As String

        Pruefeausnahme_000600 = Kontonummer

        Select Case Kontonummer
            Case "1111111"
                Pruefeausnahme_000600 = "20228888"
            Case "7777777"
                Pruefeausnahme_000600 = "903286003"
            Case "34343434"
                Pruefeausnahme_000600 = "1000506517"
            Case "70000"
                Pruefeausnahme_000600 = "18180018"
        End Select

    End Function


    ''' <summary>
    ''' Exact-text lookup where several keys share a target; for example, 30000, 300000 and 3000000
    ''' all give 9992959. Unlisted numbers pass through unchanged, and leading zeros prevent a hit.
    ''' </summary>
    Private Function Pruefeausnahme_000700(ByVal Kontonummer As String) As String

        Pruefeausnahme_000700 = Kontonummer

        Select Case Kontonummer
            Case "111"
                Pruefeausnahme_000700 = "1115"
            Case "221"
                Pruefeausnahme_000700 = "23002157"
            Case "1888"
                Pruefeausnahme_000700 = "18882068"
            Case "2006"
                Pruefeausnahme_000700 = "1900668508"
            Case "2626"
                Pruefeausnahme_000700 = "1900730100"
            Case "3004"
                Pruefeausnahme_000700 = "1900637016"
            Case "3636"
                Pruefeausnahme_000700 = "23002447"
            Case "4000"
                Pruefeausnahme_000700 = "4028"
            Case "4444"
                Pruefeausnahme_000700 = "17368"
            Case "5050"
                Pruefeausnahme_000700 = "73999"
            Case "8888"
                Pruefeausnahme_000700 = "1901335750"
            Case "30000"
                Pruefeausnahme_000700 = "9992959"
            Case "43430"
                Pruefeausnahme_000700 = "1901693331"
            Case "46664"
                Pruefeausnahme_000700 = "1900399856"
            Case "55555"
                Pruefeausnahme_000700 = "34407379"
            Case "102030"
                Pruefeausnahme_000700 = "1900480466"
            Case "151515"
                Pruefeausnahme_000700 = "57762957"
            Case "222222"
                Pruefeausnahme_000700 = "2222222"
            Case "300000"
                Pruefeausnahme_000700 = "9992959"
            Case "333333"
                Pruefeausnahme_000700 = "33217"
            Case "414141"
                Pruefeausnahme_000700 = "92817"
            Case "606060"
                Pruefeausnahme_000700 = "91025"
            Case "909090"
                Pruefeausnahme_000700 = "90944"
            Case "2602024"
                Pruefeausnahme_000700 = "5602024"
            Case "3000000"
                Pruefeausnahme_000700 = "9992959"
            Case "7777777"
                Pruefeausnahme_000700 = "2222222"
            Case "8090100"
                Pruefeausnahme_000700 = "38901"
            Case "14141414"
                Pruefeausnahme_000700 = "43597665"
            Case "15000023"
                Pruefeausnahme_000700 = "15002223"
            Case "15151515"
                Pruefeausnahme_000700 = "57762957"
            Case "22222222"
                Pruefeausnahme_000700 = "2222222"
            Case "200820082"
                Pruefeausnahme_000700 = "1901783868"
            Case "222220022"
                Pruefeausnahme_000700 = "2222222"


        End Select


    End Function


    ''' <summary>
    ''' Always overwrites the caller's bank code and BIC with fixed values and returns the account
    ''' as given.
    ''' </summary>
    Private Function Pruefeausnahme_000800(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "50020200"
        Pruefeausnahme_000800 = Kontonummer
        BIC = "BHFBDEFF500"

    End Function


    ''' <summary>
    ''' Only accounts starting with 1116 get those four characters replaced by 3047, keeping the
    ''' rest, so 1116123456 becomes 3047123456. Bank code and BIC are set either way.
    ''' </summary>
    Private Function Pruefeausnahme_000900(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        If Microsoft.VisualBasic.Left(Kontonummer, 4) = "1116" Then
            Pruefeausnahme_000900 = "3047" & Mid(Kontonummer, 5)
        Else
            Pruefeausnahme_000900 = Kontonummer
        End If
        BLZ = "68351557"
        BIC = "SOLADES1SFH"

    End Function

    ''' <summary>
    ''' The two substitutions apply only when the incoming bank code already equals 50050201. BLZ is
    ''' then set to that value in every case, and BIC is not touched.
    ''' </summary>
    Private Function Pruefeausnahme_001001(ByRef BLZ As String, ByVal Kontonummer As String) As String

        Pruefeausnahme_001001 = Kontonummer

        If BLZ = "50050201" Then
            Select Case Kontonummer
                Case "2000"
                    Pruefeausnahme_001001 = "222000"
                Case "800000"
                    Pruefeausnahme_001001 = "180802"

            End Select
        End If
        BLZ = "50050201"

    End Function


    ''' <summary>
    ''' Two exact-text substitutions; every other number returns unchanged, and neither bank code
    ''' nor BIC is involved.
    ''' </summary>
    Private Function Pruefeausnahme_001100(ByVal Kontonummer As String) As String

        Pruefeausnahme_001100 = Kontonummer

        Select Case Kontonummer
            Case "1000"
                Pruefeausnahme_001100 = "8010001"
            Case "47800"
                Pruefeausnahme_001100 = "47803"


        End Select

    End Function

    ''' <summary>
    ''' Same fixed override pattern as Pruefeausnahme_000800, with its own bank code and BIC.
    ''' </summary>
    Private Function Pruefeausnahme_001201(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "50050000"
        Pruefeausnahme_001201 = Kontonummer
        BIC = "HELADEFFXXX"


    End Function

    Private Function Pruefeausnahme_001301(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "30050000"
        Pruefeausnahme_001301 = Kontonummer
        BIC = "WELADEDDXXX"

    End Function

    Private Function Pruefeausnahme_001400(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "30060601"
        Pruefeausnahme_001400 = Kontonummer
        BIC = "DAAEDEDDXXX"


    End Function
    Private Function Pruefeausnahme_001900(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "50120383"
        Pruefeausnahme_001900 = Kontonummer
        BIC = "DELBDE33XXX"


    End Function
    ''' <summary>
    ''' Sets the bank code, then accepts only accounts of length 6, 7, 9 or 10. Any other length,
    ''' such as 8 or empty, returns empty, while BLZ stays overwritten even for rejected accounts.
    ''' </summary>
    Private Function Pruefeausnahme_002101(ByRef BLZ As String, ByVal Kontonummer As String) As String

        BLZ = "36020030"
        Select Case Len(Kontonummer)
            Case 6, 7, 9, 10
                Pruefeausnahme_002101 = Kontonummer
            Case Else
                Pruefeausnahme_002101 = ""
        End Select

    End Function

    ''' <summary>
    ''' Only the bank code is replaced, and the caller's BIC is left as it was.
    ''' </summary>
    Private Function Pruefeausnahme_002500(ByRef BLZ As String, ByVal Kontonummer As String) As String

        BLZ = "60050101"
        Pruefeausnahme_002500 = Kontonummer

    End Function


    Private Function Pruefeausnahme_002800(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "25050180"
        Pruefeausnahme_002800 = Kontonummer
        BIC = "SPKHDE2HXXX"

    End Function


    ''' <summary>
    ''' Starts empty and evaluates every rule in order, each hit overwriting the result, so the last
    ''' matching rule wins and no match returns empty. In VB, And binds tighter than Or, so each
    ''' condition reads as (padded form) Or (bare form). Digit ranges are single-character string
    ''' comparisons.
    ''' </summary>
    Private Function Pruefeausnahme_003600(ByRef BLZ As String, ByVal Kontonummer As String) As String

        BLZ = "21050000"

        Pruefeausnahme_003600 = String.Empty

        If Mid(Kontonummer, 1, 4) = "0000" And Mid(Kontonummer, 5, 1) > "0" And Mid(Kontonummer, 5, 1) < "9" Or
           Len(Kontonummer) = 6 And Mid(Kontonummer, 1, 1) > "0" And Mid(Kontonummer, 1, 1) < "9" Then
            ' Six significant digits with leading digit 1–8 are shifted by appending 000, and only
            ' the last ten characters are kept. 0000123456 becomes 0123456000, but bare 123456
            ' becomes the nine-character 123456000, since Right returns the whole string when it
            ' is shorter.
            Pruefeausnahme_003600 = Microsoft.VisualBasic.Right(Kontonummer & "000", 10)
        End If

        ' Eight significant digits starting 3–5, either padded with two zeros or bare at length 8,
        ' are kept as given.
        If Mid(Kontonummer, 1, 2) = "00" And Mid(Kontonummer, 3, 1) > "2" And Mid(Kontonummer, 3, 1) < "6" Or
        Len(Kontonummer) = 8 And Mid(Kontonummer, 1, 1) > "2" And Mid(Kontonummer, 1, 1) < "6" Then
            Pruefeausnahme_003600 = Kontonummer
        End If

        ' Nine significant digits starting 1–8, with one leading zero or bare at length 9, are
        ' kept as given.
        If Mid(Kontonummer, 1, 1) = "0" And Mid(Kontonummer, 2, 1) > "0" And Mid(Kontonummer, 2, 1) < "9" Or
        Len(Kontonummer) = 9 And Mid(Kontonummer, 1, 1) > "0" And Mid(Kontonummer, 1, 1) < "9" Then
            Pruefeausnahme_003600 = Kontonummer
        End If

        ' Ten-character numbers are kept when they start with 1, 3–6, 70, 85 or 9. Other
        ' ten-character inputs keep any earlier result, or stay empty.
        If Len(Kontonummer) = 10 Then
            If Mid(Kontonummer, 1, 1) = "1" Or Mid(Kontonummer, 1, 1) > "2" And Mid(Kontonummer, 1, 1) < "7" Then
                Pruefeausnahme_003600 = Kontonummer
            End If

            If Mid(Kontonummer, 1, 2) = "70" Then
                Pruefeausnahme_003600 = Kontonummer
            End If

            If Mid(Kontonummer, 1, 2) = "85" Then
                Pruefeausnahme_003600 = Kontonummer
            End If

            If Mid(Kontonummer, 1, 1) = "9" Then
                Pruefeausnahme_003600 = Kontonummer
            End If

        End If

    End Function


    Private Function Pruefeausnahme_003700(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "30010700"
        Pruefeausnahme_003700 = Kontonummer
        BIC = "BOTKDEDXXXX"

    End Function

    Private Function Pruefeausnahme_003800(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "28590075"
        Pruefeausnahme_003800 = Kontonummer
        BIC = "GENODEF1LER"

    End Function


    ''' <summary>
    ''' Bank code override only; account and BIC are unchanged.
    ''' </summary>
    Private Function Pruefeausnahme_003900(ByRef BLZ As String, ByVal Kontonummer As String) As String

        BLZ = "28020050"
        Pruefeausnahme_003900 = Kontonummer

    End Function


    Private Function Pruefeausnahme_004001(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "68052328"
        Pruefeausnahme_004001 = Kontonummer
        BIC = "SOLADES1STF"

    End Function


    Private Function Pruefeausnahme_004301(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "66650085"
        Pruefeausnahme_004301 = Kontonummer
        BIC = "PZHSDE66XXX"

    End Function

    Private Function Pruefeausnahme_004600(ByRef BLZ As String, ByVal Kontonummer As String) As String

        BLZ = "31010833"
        Pruefeausnahme_004600 = Kontonummer

    End Function


    Private Function Pruefeausnahme_005000(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "28550000"
        Pruefeausnahme_005000 = Kontonummer
        BIC = "BRLADE21LER"

    End Function


    Private Function Pruefeausnahme_005500(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        BLZ = "25410200"
        Pruefeausnahme_005500 = Kontonummer
        BIC = "BHWBDE2HXXX"

    End Function

    ''' <summary>
    ''' Maps exact pairs of incoming bank code and account to a new account. If no pair matches, the
    ''' function returns empty and leaves BLZ and BIC untouched. For example, BLZ 67220020 with
    ''' account 5308810004 returns 0002662604.
    ''' </summary>
    Private Function Pruefeausnahme_005200(ByRef BLZ As String, ByVal Kontonummer As String, ByRef BIC As String) As String

        Pruefeausnahme_005200 = String.Empty

        If BLZ = "67220020" And Kontonummer = "5308810004" Then
            Pruefeausnahme_005200 = "0002662604"
        End If

        If BLZ = "67220020" And Kontonummer = "5308810000" Then
            Pruefeausnahme_005200 = "0002659600"
        End If

        If BLZ = "67020020" And Kontonummer = "5203145700" Then
            Pruefeausnahme_005200 = "7496510994"
        End If

        If BLZ = "69421020" And Kontonummer = "6208908100" Then
            Pruefeausnahme_005200 = "7481501341"
        End If

        If BLZ = "66620020" And Kontonummer = "4840404000" Then
            Pruefeausnahme_005200 = "7498502663"
        End If

        If BLZ = "64120030" And Kontonummer = "1201200100" Then
            Pruefeausnahme_005200 = "7477501214"
        End If

        If BLZ = "64020030" And Kontonummer = "1408050100" Then
            Pruefeausnahme_005200 = "7469534505"
        End If

        If BLZ = "63020130" And Kontonummer = "1112156300" Then
            Pruefeausnahme_005200 = "0004475655"
        End If

        If BLZ = "62030050" And Kontonummer = "7002703200" Then
            Pruefeausnahme_005200 = "7406501175"
        End If

        If BLZ = "69220020" And Kontonummer = "6402145400" Then
            Pruefeausnahme_005200 = "7485500252"
        End If

        ' A non-empty result signals a matched pair, so the fixed bank code and BIC are applied
        ' only then.
        If Len(Pruefeausnahme_005200) > 0 Then
            BLZ = "60050101"
            BIC = "SOLADEST600"
        End If

    End Function

End Class
