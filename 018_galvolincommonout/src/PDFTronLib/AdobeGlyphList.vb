Imports pdftron.PDF
Imports pdftron.SDF

Namespace PDFTronLib
''' <summary>
''' Maps Unicode code points to glyph names from a resource list, and builds a Differences-based
''' encoding for a font from them.
''' </summary>
Friend Class AdobeGlyphList
	''' <summary>
	'''The dictionary to store information in the AGL list.
	''' </summary>
	Private Shared _dicAGL As Dictionary(Of Integer, String) = Nothing

	Private Shared _lckObj As New Object()

	''' <summary>
	''' Initialize the AGL list
	''' </summary>
	Shared Sub New()
		loadAGL()
	End Sub

	''' <summary>
	''' Remap the currently used encoding of a simple font to winAnsi encoding or macRoman encoding.
	''' </summary>
	''' <param name="pdfdoc">The pdf document to work on.</param>
	''' <param name="fntOld">The font to be remapped.</param>
	''' <param name="fntNew">The new font with the original encoding being remapped to winAnsi or macRoman encoding.</param>
	Public Shared Sub remapFontEncoding(pdfdoc As PDFDoc, fntOld As Font, fntNew As Font)
		' The shared constructor has already loaded the list, so this call returns at once because
		' the dictionary is already set.
		loadAGL()

		Dim arrobjDiffs As Obj = pdfdoc.CreateIndirectDict()
		Dim arrDiffs As Obj = arrobjDiffs.PutArray("Differences")
		' Only an entry keyed "Encoding" with a name value is copied to the new font. An error on
		' any entry is ignored so the remaining entries are still visited.
		Using it As DictIterator = fntOld.GetSDFObj().Get("Encoding")
			While True
				Try
					If it.Key().IsName() Then
						Dim encoding As String = it.Key().GetName()
						If encoding = "Encoding" AndAlso it.Value().IsName() Then
							encoding = it.Value().GetName()
							fntNew.GetSDFObj().PutName("Encoding", encoding)
						End If
					End If
				Catch ex As Exception
				End Try
				If Not it.HasNext() Then
					Exit While
				End If
				it.Next()
			End While
		End Using

		Using itChar As FontCharCodeIterator = fntOld.GetCharCodeIterator()
			While True
				Dim arrGlyph(10) As Integer
				Dim count As Integer = 0
				' Up to 10 code points are written per character code, and count receives how
				' many. A count of 0 adds nothing.
				fntOld.MapToUnicode(itChar.Current(), arrGlyph, 10, count)
				If count > 0 Then
					For i As Integer = 0 To count - 1
						Dim curGlyph As Integer = arrGlyph(i)
						Dim strGlyphName As String = getGlyphName(curGlyph)
						If Not String.IsNullOrEmpty(strGlyphName) Then
							' Each hit adds a pair: the code point value as the number, followed
							' by its glyph name.
							arrDiffs.PushBackNumber(curGlyph)
							arrDiffs.PushBackName(strGlyphName)
						End If
					Next
				End If
				If Not itChar.HasNext() Then
					Exit While
				End If
				itChar.Next()
			End While
		End Using

		' try on byte code
		For iByte As Integer = 0 To &HFF
			Dim arrGlyph(10) As Integer
			Dim count As Integer = 0
			' Every single-byte code 0–255 is probed too, so codes already seen through the
			' iterator add their pairs a second time.
			fntOld.MapToUnicode(iByte, arrGlyph, 10, count)
			If count > 0 Then
				For i As Integer = 0 To count - 1
					Dim curGlyph As Integer = arrGlyph(i)
					Dim strGlyphName As String = getGlyphName(curGlyph)
					If Not String.IsNullOrEmpty(strGlyphName) Then
						arrDiffs.PushBackNumber(curGlyph)
						arrDiffs.PushBackName(strGlyphName)
					End If
				Next
			End If
		Next

		' This replaces the name Encoding copied above, so the new font always ends with the
		' Differences dictionary.
		fntNew.GetSDFObj().Put("Encoding", arrobjDiffs)
	End Sub
	''' <summary>
	''' Load AGL into dictionary
	''' </summary>
	Private Shared Sub loadAGL()
		If _dicAGL Is Nothing Then
			_dicAGL = New Dictionary(Of Integer, String)()
			Dim agl As String = My.Resources.ResourceManager.GetString("AGL_AdobeGlyphList")
			' Lines split on CRLF only, and blank lines are dropped.
			Dim arrLines As String() = agl.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
			For Each strLine As String In arrLines
				Try
					' Expected line form is name;hex[ hex…]. Every code point on a line maps to
					' the same name. Lines without ';' or with non-hex values are skipped by the
					' catch.
					Dim arrItems As String() = strLine.Split(";"c)
					Dim arrglyph As String() = arrItems(1).Split(" "c)
					For Each strGlyph As String In arrglyph
						Dim ucGlyph As Integer = [Int32].Parse(strGlyph, System.Globalization.NumberStyles.HexNumber)
						' The first name listed for a code point wins.
						If Not _dicAGL.ContainsKey(ucGlyph) Then
							_dicAGL.Add(ucGlyph, arrItems(0))
						End If
					Next
				Catch ex As Exception
				End Try
			Next
		End If
	End Sub

	''' <summary>
	''' Get the glyph name for a given unicode.
	''' </summary>
	''' <param name="ucode">The unicode to be queried.</param>
	''' <returns>The glyph name for the given unicode.</returns>
	Private Shared Function getGlyphName(ucode As Integer) As String
		' Unknown code points yield an empty string, which callers skip.
		Dim strGlyphName As String = [String].Empty
		If _dicAGL.ContainsKey(ucode) Then
			strGlyphName = _dicAGL(ucode)
		End If
		Return strGlyphName
	End Function
End Class
End Namespace
