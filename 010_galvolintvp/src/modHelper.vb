' Helpers that read the shared RARuntime settings. They check a file-number control against its
' loaded Akte, parse Key=Value strings into a dictionary, choose a label from parameter 607, and
' decide unlocking from a substring search in a numbered parameter.
Imports galvolin.ra.routines
Imports galvolin.bu.dms.Data
Imports galvolin.common.algor
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms
Imports galvolin.common.ramain
Imports galvolin.stm
Imports galvolin.common.ui
Imports galvolin.stm.ui

Module modHelper

    ''' <summary>
    ''' Überprüft, ob die AktenNummer des übergebenen XP-Controls zur aktuellen Akte passt.
    ''' </summary>
    Public Function IsAktenNummerOKforXP(aktenNrCtrl As XPAktenNr) As Boolean

        ' True only when the control and its Akte exist, RAWindowsVersion is 7 or lower, and both
        ' number strings are equal.
        If aktenNrCtrl IsNot Nothing AndAlso aktenNrCtrl.Akte IsNot Nothing Then

            If RARuntime.Instance.RAWindowsVersion <= 7 AndAlso aktenNrCtrl.Aktennummer = aktenNrCtrl.Akte.sAktennummer Then

                Return True

            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Erstellt aus einem String, dessen Konstruktion der eines INI-Keys ähnelt, ein Dictionary.
    ''' </summary>
    ''' <param name="keyValueString">Zum Beispiel: Key=Value|Key2=Value2</param>
    ''' <param name="seperator">Zum Beispiel "|"</param>
    ''' <returns></returns>
    Public Function GetKeyValuePairsFromConcatenatedString(keyValueString As String, seperator As Char()) _
            As Dictionary(Of String, String)

        Dim keyValueDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)

        ' Format: [Key=Value]
        Dim equalSignPosition As Func(Of String, Integer) =
                Function(text As String) text.IndexOf("=", 0, StringComparison.OrdinalIgnoreCase)

        ' Each segment splits at its first =, so a=b=c gives key a and value b=c. A segment
        ' without = (including an empty segment from a trailing separator) or a repeated key
        ' throws inside the Try, and the function then returns an empty dictionary rather than
        ' partial results.
        If Not String.IsNullOrEmpty(keyValueString) Then

            Try

                Dim select1 As IEnumerable(Of KeyValuePair(Of String, String)) =
                        (From kv As String In keyValueString.Split(seperator)
                         Select New KeyValuePair(Of String, String)(kv.Substring(0, equalSignPosition(kv)),
                                                                     kv.Substring(equalSignPosition(kv) + 1)))

                Dim select2 As IEnumerable(Of KeyValuePair(Of String, String)) = keyValueDictionary.Concat(select1)

                ' ToDictionary forces the lazy query, so parsing errors surface here, inside the
                ' Try.
                keyValueDictionary = select2.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)

            Catch

            End Try

        End If

        Return keyValueDictionary

    End Function

    Public Function GetEAkteOrELODescription() As String
        Dim ret = "E-Akte"
        ' Returns the alternative label when parameter 607 contains that text in any letter case;
        ' otherwise it returns E-Akte.
        If RARuntime.Instance.RADat(607).IndexOf("ELO", StringComparison.OrdinalIgnoreCase) > -1 Then
            ret = "ELO"
        End If

        Return ret
    End Function

    Friend Function IsUnlocked(auftragsNr As String) As Boolean

        ' Checks parameter 283 for the text Version.
        Return IsUnlocked(283, "Version", auftragsNr)

    End Function

    ''' <summary>
    ''' A set parameter unlocks regardless of auftragsNr. Otherwise only 9999 returns False; 0, any
    ''' other value and Nothing all return True.
    ''' </summary>
    Friend Function IsUnlocked(parameterNr As Integer, parameterValue As String, auftragsNr As String) As Boolean

        Dim unlocked = False

        If IsParameterSet(parameterNr, parameterValue) Then

            unlocked = True

        Else

            Select Case auftragsNr

                Case "9999"

                    unlocked = False

                Case "0"

                    unlocked = True

                Case Else

                    unlocked = True

            End Select

        End If

        Return unlocked

    End Function

    Friend Function IsParameterSet(parameterNr As Integer, parameterValue As String) As Boolean

        ' The ordinal search is case-sensitive, so Version is not found in version.
        Return RARuntime.Instance.RADat(parameterNr).IndexOf(parameterValue, StringComparison.Ordinal) > -1

    End Function

End Module
