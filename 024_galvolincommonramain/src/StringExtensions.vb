Imports System.Text.RegularExpressions

''' <summary>
''' Helpers that call RANoNothing treat Nothing as an empty string, so callers need no null
''' check before them.
''' </summary>
Public Module StringExtensions
	Public Enum SearchCriterion
		''' <summary>Contains()-Methode gibt 'true' zurück, wenn der Suchbegriff ALLE Teilbegriffe enthält</summary>
		All
		''' <summary>Contains()-Methode gibt 'true' zurück, wenn der Suchbegriff MINDESTENS EINEN der Teilbegriffe enthält</summary>
		OneOrMore
		''' <summary>Contains() gives True when the text starts with one of the terms.</summary>
		StartsWith
		''' <summary>Contains() gives True when the text equals one of the terms.</summary>
		EqualsToAnyPattern
		''' <summary>Contains() gives True when the text matches one of the terms, read as patterns with * and ?.</summary>
		WildcardMatch
		''' <summary>Same as All.</summary>
		None = All
		''' <summary>Same as OneOrMore.</summary>
		Any = OneOrMore
	End Enum

	<System.Runtime.CompilerServices.Extension> _
	Friend Function BuildRegistryPath(ByVal sSubKey As String, ByVal sSubRoot As String, ByRef reg As RAclsRegistry) As String
		' A subkey that already holds a backslash counts as a full path and is returned
		' without the root, company or product prefix.
		If (sSubKey.IndexOf("\") > -1) Then Return sSubKey
		If (reg Is Nothing) Then Return sSubKey

		' Empty parts are skipped, so no doubled backslashes appear. Example: root "Software",
		' company "A", product "B", subkey "X" gives "Software\A\B\X".
		Dim builder As New Text.StringBuilder
		If Not String.IsNullOrEmpty(sSubRoot) Then
			builder.Append(sSubRoot)
			builder.Append("\")
		End If

		If Not String.IsNullOrEmpty(reg.Company) Then
			builder.Append(reg.Company)
			builder.Append("\")
		End If

		If Not String.IsNullOrEmpty(reg.ProductName) Then
			builder.Append(reg.ProductName)
			builder.Append("\")
		End If

		If Not String.IsNullOrEmpty(sSubKey) Then
			builder.Append(sSubKey)
		End If
		Return builder.ToString
	End Function

	''' <summary>
	'''   Bildet die Kombination aus zwei Pfadangaben
	''' </summary>
	<System.Runtime.CompilerServices.Extension> _
	Public Function CombinePath(ByVal path1 As String, ByVal path2 As String) As String
		Return IO.Path.Combine(path1, path2)
	End Function

	''' <summary>
	''' Durchsucht einen Suchbegriff nach mehreren Teilbegriffen
	''' </summary>
	''' <param name="text">Bezeichnet den gesamtguten Suchbegriff</param>
	''' <param name="search">Referenziert die Liste der Suchbegriffe,
	'''                      die zu ermitteln sind</param>
	''' <returns>Gibt TRUE zurück, wenn die Suchbegriffe gemäß dem Kriterium innerhalb des
	'''          Gesamtbegriffes gefunden werden. Die Suche erfolgt CASE-SENSITIVE.</returns>
	''' <remarks>
	''' The more things change, the more they stay the same (Alan Jay Lerner)
	''' </remarks>
	<System.Runtime.CompilerServices.Extension> _
	Public Function Contains(ByVal text As String, ByVal search As String(),
													 ByVal criterion As StringExtensions.SearchCriterion) As Boolean

		' String.Contains compares ordinally, so the match is case-sensitive. An empty search
		' term always counts as found.
		Dim itemsfound = From s In New List(Of String)(search) Where text.Contains(s)
		Select s

		Select Case criterion
			Case SearchCriterion.All
				' Duplicate terms are each counted. An empty search array gives True for All
				' and False for OneOrMore.
				Return (itemsfound.Count = search.Length)
			Case SearchCriterion.StartsWith
				Return search.Any(Function(s) text.StartsWith(s, StringComparison.Ordinal))
			Case SearchCriterion.EqualsToAnyPattern, SearchCriterion.WildcardMatch
				Return Contains(text, search, criterion, StringComparison.Ordinal)
			Case Else
				Return (itemsfound.Count > 0)
		End Select
	End Function

	''' <summary>
	''' Durchsucht einen Suchbegriff nach mehreren Teilbegriffen mit der angegebenen Vergleichsart
	''' </summary>
	''' <param name="text">Bezeichnet den gesamtguten Suchbegriff</param>
	''' <param name="search">Referenziert die Liste der Suchbegriffe,
	'''                      die zu ermitteln sind</param>
	''' <returns>Gibt TRUE zurück, wenn die Suchbegriffe gemäß dem Kriterium innerhalb des
	'''          Gesamtbegriffes gefunden werden.</returns>
	<Runtime.CompilerServices.Extension> _
	Public Function Contains(ByVal text As String, ByVal search As String(),
													 ByVal criterion As StringExtensions.SearchCriterion,
													 ByVal comparison As StringComparison) As Boolean

		' Same matching as the overload above, but the comparison decides case and culture
		' handling.
		Dim itemsfound = From s In New List(Of String)(search) Where text.IndexOf(s, comparison) > -1
		Select s

		Select Case criterion
			Case SearchCriterion.All
				Return (itemsfound.Count = search.Length)
			Case SearchCriterion.StartsWith
				Return search.Any(Function(s) text.StartsWith(s, comparison))
			Case SearchCriterion.EqualsToAnyPattern
				Return search.Any(Function(s) String.Equals(text, s, comparison))
			Case SearchCriterion.WildcardMatch
				Dim options = If(comparison = StringComparison.CurrentCultureIgnoreCase OrElse comparison = StringComparison.InvariantCultureIgnoreCase OrElse comparison = StringComparison.OrdinalIgnoreCase,
								 RegexOptions.IgnoreCase, RegexOptions.None)
				Return search.Any(Function(s) Regex.IsMatch(text, "^" & Regex.Escape(s).Replace("\*", ".*").Replace("\?", ".") & "$", options))
			Case Else
				Return (itemsfound.Count > 0)
		End Select
	End Function

	<Runtime.CompilerServices.Extension> _
	Public Function RALeft(ByVal s As String, ByVal Length As Integer) As String
		Dim sT As String = RANoNothing(s)

		' Shorter input is returned whole. Example: "abcdef".RALeft(3) gives "abc" and
		' "ab".RALeft(3) gives "ab".
		If sT.Length >= Length Then
			Return sT.Substring(0, Length)
		Else
			Return sT
		End If
	End Function

   <Runtime.CompilerServices.Extension> _
   Public Function RAMid(ByVal s As String, ByVal Start As Integer, Optional ByVal Length As Integer = -1) As String
     Dim sT As String = RANoNothing(s)

		' Length -1 means "to the end". Example: "abcdef".RAMid(2) takes Length 4 and gives
		' "cdef".
		If Length = -1 Then Length = sT.Length - Start

		If (Length >= 0 AndAlso sT.Length >= Start + Length) Then
			Return sT.Substring(Start, Length)
		ElseIf Length < 0 Then
			Return String.Empty
		Else
			Return RARight(s, Length)
     End If
   End Function

	''' <summary>
	''' Return "" on null value string
	''' </summary>
	<Runtime.CompilerServices.Extension> _
	Public Function RANoNothing(ByVal s As String) As String
		' Returns String.Empty both for Nothing and for an empty string.
		Return If(Not String.IsNullOrEmpty(s), s, String.Empty)
	End Function

	''' <summary> 
	''' Um die Sicherheit der Substring-Funktion zu gewährleisten,
	''' wird diese Erweiterungsmethode bereitgestellt!
	''' </summary> 
	''' <returns> String</returns> 
	<Runtime.CompilerServices.Extension()> _
		Public Function RASubString(ByVal sText As String, ByVal startIndex As Integer) As String
		' Passing the full text length as length makes the three-argument overload clip to the
		' end, so the rest from startIndex is returned.
		Return RASubString(sText, startIndex, IIf(String.IsNullOrEmpty(sText), 0, sText.Length))
	End Function

	<Runtime.CompilerServices.Extension()> _
	Public Function RASubString(ByVal sText As String, ByVal startIndex As Integer, ByVal length As Integer) As String
		Dim l As Integer = length
		If String.IsNullOrEmpty(sText) Then Return String.Empty

		' A negative length takes characters to the left of startIndex. Example: "abcdef", 4,
		' -2 gives "cd"; "abcdef", 1, -3 is clipped at the start and gives "a".
		If length < 0 And startIndex < 0 Then Return String.Empty

		If length < 0 Then
			startIndex += length                       ' length als negative Zahl geht vom StartIndex aus nach links!
			If startIndex < 0 Then l = -1 * (length - startIndex) Else l = -1 * length
		ElseIf startIndex < 0 Then
			l = length + startIndex
		End If

		If startIndex < 0 Then
			startIndex = 0
			If l < 0 Then l = 0
		End If

		' A start past the end gives an empty string, and a window running past the end is cut
		' to the rest of the text.
		If startIndex > sText.Length Then Return String.Empty
		If l + startIndex > sText.Length Then Return sText.Substring(startIndex)
		Return sText.Substring(startIndex, l)
	End Function

	<Runtime.CompilerServices.Extension> _
	Public Function RARight(ByVal s As String, ByVal Length As Integer) As String
		Dim sT As String = RANoNothing(s)

		' Example: "abcdef".RARight(2) gives "ef". Shorter input is returned as passed in, so
		' Nothing stays Nothing here.
		If sT.Length >= Length Then
			Return sT.Substring(sT.Length - Length, Length)
		Else
			Return s
		End If
	End Function

	''' <summary>
	'''   Konvertiert String-Repräsentation einer Zahl in eine Boolean-Representation
	'''   Unterscheidet nicht zwischen Groß- und Kleinschreibung
	''' </summary>
	''' <remarks>
	''' Undo the inappropriate (Woody Allen)
	''' </remarks>
	<Runtime.CompilerServices.Extension()> _
	Public Function RAToBoolean(ByVal value As String, Optional ByVal defaultValue As Boolean = False) As Boolean
		' Digits such as "1" or "0" are not recognised. They, Nothing and empty input all give
		' defaultValue.
		Select Case RANoNothing(value).ToUpper
			Case "YES", "JA", "J", "TRUE", "WAHR"
				Return True
			Case "NO", "NEIN", "N", "FALSE", "FALSCH"
				Return False
			Case Else
				Return defaultValue
		End Select
	End Function

   <Runtime.CompilerServices.Extension()> _
   Public Function RAToByte(ByVal sString As String, Optional ByVal DefaultIfNonNumeric As Byte = 0) As Byte
     Dim bOut As Byte
     ' TryParse uses the current culture. Out-of-range text such as "256" fails and gives the
     ' default.
     If Not (Byte.TryParse(RANoNothing(sString), bOut)) Then
       bOut = DefaultIfNonNumeric
     End If
     Return bOut
   End Function

   <Runtime.CompilerServices.Extension()> _
   Public Function RAToDouble(ByVal sString As String, Optional ByVal DefaultIfNonNumeric As Double = 0) As Double
     Dim bOut As Double
     ' Parsing follows the current culture, so the decimal separator in "1,5" or "1.5" depends on
     ' the user's settings.
     If Not (Double.TryParse(RANoNothing(sString), bOut)) Then
       bOut = DefaultIfNonNumeric
     End If
     Return bOut
   End Function

   <Runtime.CompilerServices.Extension()> _
   Public Function RAToInteger(ByVal sString As String, Optional ByVal DefaultIfNonNumeric As Integer = 0) As Integer
     Dim iOut As Integer
     ' Text with decimals such as "3.0", or text outside the Integer range, fails and gives the
     ' default.
     If Not (Integer.TryParse(RANoNothing(sString), iOut)) Then
       iOut = DefaultIfNonNumeric
     End If
     Return iOut
   End Function

   <Runtime.CompilerServices.Extension()> _
   Public Function RAToShort(ByVal sString As String, Optional ByVal DefaultIfNonNumeric As Short = 0) As Short
     Dim iOut As Short
     ' Values outside -32768 to 32767, for example "40000", give the default.
     If Not (Short.TryParse(RANoNothing(sString), iOut)) Then
       iOut = DefaultIfNonNumeric
     End If
     Return iOut
   End Function

   <Runtime.CompilerServices.Extension()> _
   Public Function RAReplace(ByVal originalString As String, ByVal oldChar As Char, ByVal newValue As String) As String
     Return originalString.Replace(New String(oldChar, 1), newValue)
   End Function

   <Runtime.CompilerServices.Extension()> _
   Public Function RAReplace(ByVal originalString As String, ByVal oldChars As Char(), ByVal newValue As String) As String
     ' Each replacement runs on the previous result. If newValue contains a later character, that
     ' character is replaced again.
     Array.ForEach(oldChars, Sub(c) originalString = originalString.Replace(New String(c, 1), newValue))
     Return originalString
   End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function RAReplace(ByVal originalString As String, ByVal oldValues As String(), ByVal newValue As String) As String
		' Applied in array order on the running result. String.Replace rejects Nothing or
		' empty entries in oldValues.
		Array.ForEach(oldValues, Sub(s) originalString = originalString.Replace(s, newValue))
		Return originalString
	End Function

	<Runtime.CompilerServices.Extension()> _
	Public Function SkipParts(ByVal fullString As String, ByVal seperator As Char, ByVal maxParts As Integer) As String
		If String.IsNullOrEmpty(fullString) Then Return String.Empty
		If String.IsNullOrEmpty(seperator) Then Return fullString     ' ohne Seperator-Character gibt es nichts zu verkürzen!
		If maxParts <= 0 Then Return fullString

		Dim pieces As String() = fullString.Split(New Char() {seperator})
		' Keeps the last maxParts pieces. Example: "a\b\c\d" with "\" and 2 gives "c\d".
		If pieces.Length > maxParts Then
			' treffen also nur die ersten x Stückchen auf dem String zu, dann kann NUR der Reststr im String vorkommen!
			Return String.Join(seperator, pieces.Skip(pieces.Length - maxParts).ToArray())
		Else
			Return fullString
		End If
	End Function

   ''' <summary>
   ''' Teilt einen langen Text in eine bestimmte Anzahl Zeichen auf und liefert
   ''' eine Liste mit allen Teilstücken zurück.
   ''' </summary>
   ''' <param name="length">Anzahl Stellen pro Teil. Kann nicht null oder kleiner sein!</param>
	<Runtime.CompilerServices.Extension()>
	Public Function SplitToEqualPieces(ByVal text As String, ByVal length As Integer, ByVal addRest As Boolean) As List(Of String)
		Dim parts As New List(Of String)

		' A length of 0 returns the whole text as a single piece.
		If length = 0 Then
			parts.Add(text)
			Return parts
		End If

		Dim pattern As String = ".{" & length.ToString() & "}"
		For Each m As Match In Regex.Matches(text, pattern)
			parts.Add(m.Groups(0).Captures(0).ToString)
		Next

		' Example: "abcdefg" with length 3 gives "abc", "def", and with addRest also "g".
		If addRest AndAlso (text.Length Mod length <> 0) Then
			parts.Add(text.Substring(parts.Count * length))
		End If
		Return parts
	End Function

End Module
