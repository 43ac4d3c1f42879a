Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions


Namespace Core

    Public Module SystemExtensions

#Region "BetweenExtensions"

        ''' <summary>
        ''' Überprüft, ob der Wert "value" zwischen "lower" und "upper" liegt.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="value">Der zu überprüfende Wert.</param>
        ''' <param name="lower">Die untere Grenze</param>
        ''' <param name="upper">Die obere Grenze</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function Between(Of T As IComparable)(value As T, lower As T, upper As T) As Boolean

            ' Both bounds are inclusive, so 5.Between(1, 5) is True. With lower greater than
            ' upper, no value lies between them.
            Return ((lower.CompareTo(value) <= 0) AndAlso (value.CompareTo(upper) <= 0))

        End Function

#End Region

#Region "DateExtensions"

        <Extension>
        Public Function IsWerktag(datum As Date) As Boolean

            Return DateUtils.IsWerktag(datum)

        End Function


        <Extension>
        Public Function IsEqualDate(this As DateTime, other As DateTime) As Boolean

            ' Compares the calendar fields only. Time of day and Kind are ignored, so two times on
            ' the same day are equal.
            Return (this.Year = other.Year AndAlso this.Month = other.Month AndAlso this.Day = other.Day)

        End Function

#End Region

#Region "NullableComparer"

        ''' <summary>
        ''' Vergleicht zwei Nullable Datetpye auf ihr CompareTo mit folgenden Regeln:
        ''' - Ist "This" nicht gesetzt und "other" nicht gesetzt, so ist das Ergebnis 0
        ''' - Ist "This" gesetzt und "other" nicht gesetzt, so ist das Ergebnis 1 (das größere)
        ''' - Ist "this" nicht gesetzt und "other" ist gesetzt, so ist das Ergebnis -1(das kleinere)   
        ''' </summary>
        ''' <param name="this">Der aktuelle Wert</param>
        ''' <param name="other">Der Wert gegen den der Vergleich erfolgen soll</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function CompareTo(this As Nullable(Of Date), other As Nullable(Of Date)) As Integer

            ' An unset value sorts before any set value, and two unset values are equal.
            If this.HasValue AndAlso other.HasValue Then Return this.Value.CompareTo(other.Value)

            If Not this.HasValue AndAlso other.HasValue Then Return -1
            If this.HasValue AndAlso Not other.HasValue Then Return 1
            If Not this.HasValue AndAlso Not other.HasValue Then Return 0


            Return this.Value.CompareTo(other.Value)

        End Function

#End Region

#Region "StringBuilderExtensions"

        ''' <summary>
        ''' Setzt das Zielobjekt im schnellstmöglichen Wege zurück
        ''' </summary>
        ''' <param name="sb"></param>
        ''' <remarks></remarks>
        <Extension()>
        Public Sub Clear(sb As StringBuilder)

            ' An empty builder has nothing to remove.
            If sb.Length = 0 Then Return

            sb.Remove(0, sb.Length)

        End Sub

#End Region

#Region "StringExtensions"

        <Extension>
        Public Function AddSpaces(value As String, definedLength As Integer) As String

            ' Pads with spaces or cuts to exactly definedLength: "ab" with 5 gives "ab   ", and
            ' "abcdef" with 3 gives "abc". Nothing yields definedLength spaces.
            Return (value + Space(definedLength)).Substring(0, definedLength)

        End Function

        <Extension>
        Public Function ReplaceWhiteSpaces(value As String) As String

            Return Utils.ReplaceWhiteSpaces(value)

        End Function

        <Extension>
        Public Function ReplaceAll(value As String, oldValue As String, newValue As String) As String

            ' Nothing and empty both come back as String.Empty, never as Nothing.
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            End If

            Return Utils.ReplaceAll(value, oldValue, newValue)

        End Function

        ''' <summary>
        ''' ByRef: with removeDate True, the caller's variable is rewritten. Only the first
        ''' space-separated token that parses as a date under the current culture is used; if none
        ''' does, the result is Nothing.
        ''' </summary>
        <Extension>
        Public Function GetFirstDateMember(ByRef value As String, Optional removeDate As Boolean = False) As Nullable(Of Date)

            If String.IsNullOrEmpty(value) Then
                Return Nothing
            End If

            Dim parts As String() = value.Split(" "c)
            Dim index As Integer = 0

            For index = 0 To (parts.Length - 1)

                Dim part As String = parts(index)

                Dim candidate As Date = Today

                If DateTime.TryParse(part, candidate) Then

                    If removeDate Then
                        parts(index) = String.Empty
                        ' A "vom" directly before the date is removed together with it. The match
                        ' is case-sensitive.
                        If index > 0 Then
                            If parts(index - 1) = "vom" Then
                                parts(index - 1) = String.Empty
                            End If
                        End If
                        value = ReplaceAll(String.Join(" ", parts), "  ", " ").Trim()
                    End If

                    Return candidate

                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Gibt anstelle der Utils-Funktion "GetSingleFromString"
        ''' ausschließlich die konvertierte Single zurück (ohne
        ''' einen Fehler in der Wert "Success" zu schreiben
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function AsSingle(value As String) As Single

            Return Utils.GetSingleFromString(value)

        End Function

        ''' <summary>
        ''' Gibt anstelle der Utils-Funktion "GetDoubleFromString"
        ''' ausschließlich die konvertierte Double zurück (ohne
        ''' einen Fehler in der Wert "Success" zu schreiben
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function AsDouble(value As String) As Double

            Return Utils.GetDoubleFromString(value)

        End Function

        ''' <summary>
        ''' Gibt anstelle der Utils-Funktion "GetIntegerFromString"
        ''' ausschließlich die konvertierte Integer zurück (ohne
        ''' einen Fehler in der Wert "Success" zu schreiben
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function AsInteger(value As String) As Integer

            Return Utils.GetIntegerFromString(value)

        End Function

        <Extension>
        Public Function AsShort(value As String) As Short

            Return Utils.GetShortFromString(value)

        End Function

        ''' <summary>
        ''' ignoreNull True drops only the digit 0 from the test, so "100" is still True because of
        ''' the 1, and "00" is False. Nothing or white space gives False. Only the ASCII digits are
        ''' checked.
        ''' </summary>
        <Extension>
        Public Function ContainsNumbers(value As String, Optional ignoreNull As Boolean = False) As Boolean

            If Not String.IsNullOrWhiteSpace(value) Then

                Dim containsNumberList As New List(Of String) From {"1", "2", "3", "4", "5", "6", "7", "8", "9"}

                If Not ignoreNull Then
                    containsNumberList.Add("0")
                End If

                For Each number As String In containsNumberList

                    If value.Contains(number) Then Return True

                Next

            End If

            Return False

        End Function

        ''' <summary>
        ''' Verwandelt eine Zeichenkette in eine UTF8 kodierte Zeichenkette.
        ''' </summary>
        ''' <param name="value">Zeichenkette zum encoden als UTF8.</param>
        ''' <returns>UTF8 kodierte Zeichenkette.</returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function AsUtf8(value As String) As String

            ' Encoding.Default is the system ANSI code page on .NET Framework. ASCII text passes
            ' unchanged. Text whose UTF-8 bytes were earlier read as ANSI is restored, while a
            ' lone ANSI "ä" is not valid UTF-8 and becomes U+FFFD.
            Dim bytes As Byte() = Encoding.[Default].GetBytes(value)

            Return Encoding.UTF8.GetString(bytes)

        End Function

        ''' <summary>
        ''' Vergleicht zwei komprimierte Zeichenketten. (Leerzeichen herausgerechnet)
        ''' </summary>
        ''' <param name="value1"></param>
        ''' <param name="value2"></param>
        ''' <param name="cm"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension()>
        Public Function CompareCompressedValues(value1 As String, value2 As String, cm As CompareMethod) As Integer

            ' Nothing and empty rank equal to each other and below any non-empty string.
            If String.IsNullOrEmpty(value1) AndAlso String.IsNullOrEmpty(value2) Then Return 0

            If String.IsNullOrEmpty(value1) Then Return -1

            If String.IsNullOrEmpty(value2) Then Return 1

            Dim v1 As String = value1.ReplaceAll(" ", "")
            Dim v2 As String = value2.ReplaceAll(" ", "")

            ' With CompareMethod.Text, case is ignored. The result is -1, 0 or 1, as from StrComp.
            Return StrComp(v1, v2, cm)

        End Function

        <Extension>
        Public Function GetElipsed(value As String, maxLength As Integer) As String

            ' maxLength must be at least 2.
            If maxLength <= 1 Then Throw New ArgumentOutOfRangeException("Der Wert für ""maxLength"" muss größer sein als 1.")

            If String.IsNullOrEmpty(value) Then Return ""

            ' With maxLength 2 there is no room for "..", so the text is cut without a mark:
            ' "abcdef" gives "ab".
            If maxLength < 3 Then Return value.Substring(0, Math.Min(maxLength, value.Length))

            If value.Length > maxLength Then
                ' The result is exactly maxLength long: "abcdef" with 5 gives "abc..".
                Return value.Substring(0, maxLength - 2) & ".."
            Else
                Return value
            End If

        End Function

        <Extension>
        Public Function SplittByLength(value As String, maxLength As Integer) As String()

            ' Nothing or empty gives one empty entry, not an empty array.
            If String.IsNullOrEmpty(value) Then Return {""}

            Dim parts As String() = value.Split({" "}, StringSplitOptions.RemoveEmptyEntries)
            Dim line As String = ""
            Dim result As New List(Of String)

            For Each part As String In parts


                ' The +1 counts the space put before the word. Because words are appended with a
                ' leading space, the first line starts with a space: maxLength 10 and "aa bb cc"
                ' give " aa bb cc".
                If (line.Length + part.Length + 1) <= maxLength Then ' anfügen

                    line &= String.Format(" {0}", part)

                ElseIf part.Length <= maxLength Then

                    result.Add(line)

                    line = part

                ElseIf part.Length > maxLength Then 'wort zu lang

                    If line.Length > 0 Then

                        result.Add(line)

                    End If

' A word longer than maxLength is cut into pieces of maxLength - 1 characters plus "-". For
' example, maxLength 5 and "abcdefghij" give "abcd-", "efgh-" and "ij". A rest of exactly
' maxLength stays whole.
Wortumbruch:

                    line = part.Substring(0, maxLength - 1) & "-"
                    part = part.Substring(maxLength - 1)

                    result.Add(line)

                    line = ""

                    If maxLength < part.Length Then GoTo Wortumbruch

                    result.Add(part)

                    ' The rest of a split word is always an entry of its own, so the next word
                    ' starts a new line.
                    line = "" 'fall Eintrag am Schluss

                Else

                    result.Add(line)

                    line = ""

                End If

            Next

            If Not String.IsNullOrEmpty(line) Then result.Add(line)

            Return result.ToArray

        End Function

        ''' <summary>
        ''' Splits at LF and removes every CR, so CRLF and LF text give the same lines, while
        ''' CR-only text stays one line. Nothing or empty gives an empty list whatever the flag.
        ''' </summary>
        <Extension>
        Public Function SplitMultiline(value As String, ignoreNullOrWhiteSpace As Boolean) As IList(Of String)

            Dim result As IList(Of String) = New List(Of String)

            If String.IsNullOrEmpty(value) Then Return result

            Dim lines As String() = Split(value, vbLf)

            For index As Integer = lines.GetLowerBound(0) To lines.GetUpperBound(0)
                Dim line As String = lines(index).ReplaceAll(vbCr, String.Empty)
                ' With ignoreNullOrWhiteSpace False, empty lines are kept, including a last empty
                ' one after a trailing line break.
                If (Not String.IsNullOrWhiteSpace(line)) OrElse (Not ignoreNullOrWhiteSpace) Then
                    result.Add(line)
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Gibt die Position aller vorhandenen Trennzeichen wieder.
        ''' </summary>
        ''' <param name="value">Der Wert, der analysiert werden soll.</param>
        ''' <param name="delimiter">Das zu findende Trennzeichen.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function GetPositions(value As String, delimiter As String) As IList(Of Integer)

            Dim result As IList(Of Integer) = New List(Of Integer)

            Dim position As Integer = -1

            Do

                ' The search restarts one character after each hit, so overlapping occurrences
                ' count: "aaa" with "aa" gives 0 and 1. IndexOf with a string argument compares
                ' under the current culture.
                position = value.IndexOf(delimiter, position + 1)

                If position > -1 Then
                    result.Add(position)
                End If

            Loop Until position < 0

            Return result

        End Function

#End Region

#Region "Compare"

        ''' <summary>
        ''' Spezielle Prüfung auf Gleichheit
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="obj"></param>
        ''' <param name="diff"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension>
        Public Function IsEqual(value As Double, obj As Double, diff As Double) As Boolean

            ' The difference must be strictly less than diff, so 1 and 2 with diff 1 are not
            ' equal.
            Return Math.Abs(value - obj) < diff

        End Function

#End Region

#Region "Guards"

        ''' <summary>
        ''' Guard to lower cost of throw statement.
        ''' </summary>
        ''' <param name="toTest"></param>
        ''' <param name="name"></param>
        <DebuggerStepThrough()>
        <Extension()>
        Public Sub ThrowIfNullWorWhiteSpace(ByVal toTest As String, ByVal name As String)

            ' White space alone is rejected, as well as Nothing and empty.
            If IsNullOrWhiteSpace(toTest) Then
                Throw New ArgumentException(String.Format("Argument {0} must not be empty.", name))
            End If
        End Sub

        ''' <summary>
        ''' Guard to lower cost of throw statement.
        ''' </summary>
        ''' <param name="toTest"></param>
        ''' <param name="name"></param>
        ''' <typeparam name="T"></typeparam>
        <DebuggerStepThrough()>
        <Extension()>
        Public Sub ThrowIfNull(Of T As Class)(toTest As T, name As String)

            If toTest Is Nothing Then
                ' A Nothing name is passed on as an empty parameter name.
                Throw New ArgumentNullException(If(name, ""))
            End If
        End Sub

        ''' <summary>
        ''' Prüft, ob <paramref name="toTest"/> Nothing, leer oder
        ''' nur aus Leerraum besteht.
        ''' </summary>
        ''' <param name="toTest">
        ''' String to test.
        ''' </param>
        ''' <returns>True if the string is Nothing, empty or white space.</returns>
        <DebuggerStepThrough()>
        <Extension()>
        Public Function IsNullOrWhiteSpace(ByVal toTest As String) As Boolean
            Return String.IsNullOrWhiteSpace(toTest)
        End Function


        ''' <summary>
        ''' Entfernt die Unescape-Sequenz für ein geschütztes Leerzeichen
        ''' </summary>
        ''' <param name="toReplace"></param>
        ''' <returns></returns>
        <DebuggerStepThrough()>
        <Extension()>
        Public Function RemoveNonBreakingWhiteSpace(ByVal toReplace As String) As String

            ' Only this character is replaced, each occurrence by one ordinary space. Nothing is
            ' returned as Nothing.
            Dim unescapeValue As String = Chr(160).ToString

            If Not toReplace Is Nothing Then
                Return toReplace.Replace(unescapeValue, " ")
            Else
                Return toReplace
            End If

        End Function

#End Region

#Region "Lautumschrift"

        ''' <summary>
        ''' Filled on first access through LautumschriftsMap.
        ''' </summary>
        Private _LautumschriftsMap As Dictionary(Of String, String)

        Private ReadOnly Property LautumschriftsMap As Dictionary(Of String, String)
            Get

                If _LautumschriftsMap Is Nothing Then
                    CreateLautumschriftsMap()
                End If

                Return _LautumschriftsMap

            End Get
        End Property

        Private Sub CreateLautumschriftsMap()

            _LautumschriftsMap = New Dictionary(Of String, String)

            ' Keys are single characters, because Lautumschrift looks up one character at a time.
            ' The default comparer is case-sensitive, so upper and lower case need their own
            ' entries. Add throws on a repeated key.
            With _LautumschriftsMap
                ' Sonderzeichen wie ins Amerikanische übertragen. Als Euro-Zeichen VISTA-Fax
                .Add("€", "EUR")

                .Add("Ç", "C")
                .Add("ü", "ue")
                .Add("é", "e")
                .Add("â", "a")
                .Add("ä", "ae")
                .Add("à", "a")
                .Add("å", "a")
                .Add("ç", "c")
                .Add("ê", "e")
                .Add("ë", "e")
                .Add("è", "e")
                .Add("ï", "i")
                .Add("î", "i")
                .Add("ì", "i")
                .Add("Ä", "Ae")
                .Add("Å", "A")
                .Add("É", "E")
                .Add("æ", "ae")
                .Add("Æ", "Ae")
                .Add("ô", "o")
                .Add("ö", "oe")
                .Add("ò", "o")
                .Add("û", "u")
                .Add("ù", "u")
                .Add("ÿ", "y")
                .Add("Ö", "Oe")
                .Add("Ü", "Ue")
                .Add("ø", "oe")
                .Add("Ø", "Oe")
                .Add("á", "a")
                .Add("í", "i")
                .Add("ó", "o")
                .Add("ú", "u")
                .Add("ñ", "n")
                .Add("Ñ", "N")
                .Add("ª", "a")
                .Add("º", "o")
                .Add("¡", "i")
                .Add("Á", "A")
                .Add("Â", "A")
                .Add("À", "A")
                .Add("ã", "a")
                .Add("Ã", "A")
                .Add("Ê", "E")
                .Add("Ë", "E")
                .Add("È", "E")
                .Add("Í", "I")
                .Add("Î", "I")
                .Add("Ï", "I")
                .Add("Ì", "I")
                .Add("Ó", "O")
                .Add("ß", "ss")
                .Add("Ô", "O")
                .Add("Ò", "O")
                .Add("õ", "o")
                .Add("Õ", "O")
                .Add("Ú", "U")
                .Add("Û", "U")
                .Add("Ù", "U")
                .Add("ý", "y")
                .Add("Ý", "Y")
            End With

        End Sub

        ''' <summary>
        ''' Encodes strings with special characters into lautumschrift /slang.
        ''' </summary>
        <Extension()>
        Public Function Lautumschrift(ByVal value As String) As String


            ' value must not be Nothing, since its Length is read directly. "Größe 5 €" gives
            ' "Groesse 5 EUR", and characters without an entry are copied unchanged.
            Dim lautString As String = String.Empty
            Dim lUmschriftList As Dictionary(Of String, String) = LautumschriftsMap

            For i As Integer = 0 To value.Length - 1

                ' Works one UTF-16 unit at a time, so a letter written as a base letter plus a
                ' combining mark is not found in the map.
                Dim sign As String = value.Substring(i, 1)

                If lUmschriftList.ContainsKey(sign) Then
                    lautString += lUmschriftList(sign)
                Else
                    lautString += sign
                End If

            Next

            Return lautString

        End Function

#End Region

#Region "Dates"

        Private ReadOnly Property FourDigitYearRegex As Regex
            Get
                Return _fourDigitYearRegex.Value
            End Get
        End Property

        ''' <summary>
        ''' Matches dd.dd.dddd only where it does not touch letters, digits or underscores, so a
        ''' one-digit day or month is not matched. Each match is rewritten with a two-digit year.
        ''' </summary>
        Private ReadOnly _fourDigitRegexYearPattern As String = "(?<!\w)(\d\d)\.(\d\d)\.(\d\d\d\d)(?!\w)"
        ''' <summary>
        ''' The lambda reads the pattern only when Value is first requested. Lazy builds the Regex
        ''' once and is thread-safe by default.
        ''' </summary>
        Private ReadOnly _fourDigitYearRegex As New Lazy(Of Regex)(Function() New Regex(_fourDigitRegexYearPattern))


        <Extension>
        Public Function ReplaceDatesWithFourDigitYear(input As String) As String

            ' Calling this on Nothing is allowed; Nothing and white-space input are returned as
            ' they came.
            If Not input.IsNullOrWhiteSpace Then
                Return FourDigitYearRegex.Replace(input, AddressOf DateMatchReplace)
            End If

            Return input

        End Function

        Private Function DateMatchReplace(dateMatchCandidate As Match) As String

            Dim [date] As DateTime

            ' Parsed under the current culture. A match that is not a valid date, such as day 31
            ' in February, is left as it was.
            If DateTime.TryParse(dateMatchCandidate.Value, [date]) Then
                Return [date].ToString("dd.MM.yy")
            End If

            Return dateMatchCandidate.Value

        End Function

#End Region

    End Module

End Namespace
