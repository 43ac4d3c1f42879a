Imports System.Xml
Imports galvolin.common.ramain

''' <summary>
''' Sammelmodul für XML-Daten, bzw. Verarbeitung von extra_info
''' </summary>
Friend Module modWdmXmlHelper
	''' <summary>
	''' This header is added when parsing and removed again by GetXMLStringFromXmlDocument.
	''' </summary>
	Public Const XMLISO As String = "<?xml version=""1.0"" encoding=""iso-8859-1""?>"

	Public Function GetExtraInfoBoolean(ByVal doc As XmlDocument, ByVal VarName As String, Optional ByVal bDefault As Boolean = False) As Boolean
		Dim sTmp As String = GetExtraInfoString(doc, VarName, "")
		If sTmp.IsNotEmpty Then
			' Any non-zero integer means True. The default is also the fallback for text that
			' is not a number.
			Return sTmp.RAToInteger(If(bDefault, 1, 0)) <> 0
		Else
			Return bDefault
		End If
	End Function

	''' <summary>
	''' The stored layout is ddMMyyyyHHmmss, read as day 0-1, month 2-3, year 4-7, hour 8-9,
	''' minute 10-11, second 12-13. Text shorter than 14 characters, or an invalid day or month,
	''' throws and yields Date.MinValue, not dtDefault.
	''' </summary>
	Public Function GetExtraInfoDate(ByVal doc As XmlDocument, ByVal VarName As String, Optional ByVal dtDefault As DateTime = Nothing) As DateTime
		Dim sTmp As String = GetExtraInfoString(doc, VarName, "")
		Try
			If sTmp.IsNotEmpty Then
				Dim iYYYY As Integer = sTmp.Substring(4, 4).RAToInteger(-1)
				Dim iMM As Integer = sTmp.Substring(2, 2).RAToInteger(-1)
				Dim iDD As Integer = sTmp.Substring(0, 2).RAToInteger(-1)
				Dim iHH As Integer = sTmp.Substring(8, 2).RAToInteger(-1)
				Dim iMI As Integer = sTmp.Substring(10, 2).RAToInteger(-1)
				Dim iSS As Integer = sTmp.Substring(12, 2).RAToInteger(-1)
				If iYYYY > 0 AndAlso iMM > 0 AndAlso iDD > 0 AndAlso iHH > -1 AndAlso iMI > -1 AndAlso iSS > -1 Then
					Return New Date(iYYYY, iMM, iDD, iHH, iMI, iSS)
				Else
					Return dtDefault
				End If
			Else
				Return dtDefault
			End If
		Catch ex As Exception
			Return Date.MinValue
		End Try
	End Function

	Public Function GetExtraInfoInteger(ByVal doc As XmlDocument, ByVal VarName As String, Optional ByVal iDefault As Integer = 0) As Integer
		Dim sTmp As String = GetExtraInfoString(doc, VarName, "")
		If sTmp.IsNotEmpty Then
			Return sTmp.RAToInteger(iDefault)
		Else
			Return iDefault
		End If
	End Function

	''' <summary>
	''' Liest den Inhalt aus extra_info aus:
	''' 1. Für alle Variablen gibt es pro Variable zwischen 0 und n Werten, die als String zurück gegeben werden
	''' 2. In extra_info stehen nur Daten. Die Daten können XML-Kodiert sein. Dann müssen sie dekodiert werden.
	''' 
	''' Wenn alles ordnungsgemäß ist, dann gibt es nur maximal 1 Wert pro Variable.
	''' Daher kann der erste Wert als Default benutzt werden.
	''' </summary>
	''' <param name="doc"></param>
	''' <param name="VarName"></param>
	''' <param name="sDefault">Default-Wert, aus OptionalArgs kann leerer String, oder 'Nothing' benutzt werden</param>
	Public Function GetExtraInfoString(ByVal doc As XmlDocument, ByVal VarName As String, Optional ByVal sDefault As String = "") As String
		' When a variable occurs several times, only the first value is returned.
		Dim sa As String() = GetExtraInfo(doc, VarName)
		If sa IsNot Nothing Then
			If sa.Length > 0 Then
				Return sa(0)
			Else
				Return sDefault
			End If
		Else
			Return sDefault
		End If
	End Function


	''' <summary>
	''' Liest Informationen aus extra_info
	''' </summary>
	''' <param name="doc"></param>
	''' <param name="VarName">Die Variable, die gelesen werden soll. 
	''' Wird ihm eine leerer String übergeben, so wird liefert das Array ein String mit 1 leeren Eintrag</param>
	Public Function GetExtraInfo(ByVal doc As XmlDocument, Optional ByVal VarName As String = "") As String()
		Dim sa As String() = New String() {}
		Dim iIndex As Integer
		Dim xl As XmlNodeList
		Dim x As XmlNode

		' An empty name yields one empty entry, so GetExtraInfoString returns "" rather than
		' sDefault.
		If VarName.IsEmpty Then
			ReDim sa(0)
			sa(0) = String.Empty
		Else
			Dim iSize As Integer
			iIndex = 0
			' Names are lower-cased on both read and write, so lookups are case-insensitive
			' for elements written through SetExtraInfo.
			VarName = VarName.ToLower
			xl = doc.SelectNodes("//xml/" & VarName)
			If xl IsNot Nothing Then
				iSize = xl.Count
				If iSize > 0 Then
					ReDim sa(iSize - 1)
					For Each x In xl
						' This reverses the ToXML encoding applied in SetExtraInfo.
						sa(iIndex) = x.InnerText.XMLtoString
						iIndex += 1
					Next
				End If
			End If
		End If
		Return sa
	End Function

	Public Sub SetExtraInfo(ByVal doc As XmlDocument, ByVal VarName As String, ByRef dtNewValue As System.Nullable(Of DateTime), Optional ByVal bAppendValues As Boolean = True)
		Dim sa As String() = New String(0) {}
		' Uses the same 14-digit layout that GetExtraInfoDate reads. Nothing becomes "", which
		' writes no element.
		sa(0) = If(dtNewValue.HasValue, dtNewValue.Value.ToString("ddMMyyyyHHmmss"), "")
		SetExtraInfo(doc, VarName, sa, bAppendValues)
	End Sub
	''' <summary>
	''' Setzt Informationen im extra_info
	''' </summary>
	''' <param name="doc"></param>
	''' <param name="VarName">Die Variable, die gesetzt werden soll. 
	''' wird leerer String übergeben (VarName.IsEmpty = True), dann wird nichts unternommen</param>
	''' <param name="bNewValue">Der Werte als Boolean, dieser wird in 1 oder "" (leerer String)</param>
	Public Sub SetExtraInfo(ByVal doc As XmlDocument, ByVal VarName As String, ByRef bNewValue As Boolean, Optional ByVal bAppendValues As Boolean = True)
		Dim sa As String() = New String(0) {}
		' False becomes "", which writes no element, so reading it back returns the caller's
		' default.
		sa(0) = If(bNewValue, "1", "")
		SetExtraInfo(doc, VarName, sa, bAppendValues)
	End Sub


	Public Sub SetExtraInfo(ByVal doc As XmlDocument, ByVal VarName As String, ByRef iNewValue As Integer, Optional ByVal bAppendValues As Boolean = True)
		Dim sa As String() = New String(0) {}
		' Zero is not stored, so reading it back returns iDefault.
		sa(0) = If(iNewValue <> 0, CStr(iNewValue), "")
		SetExtraInfo(doc, VarName, sa, bAppendValues)
	End Sub

	Public Sub SetExtraInfo(ByVal doc As XmlDocument, ByVal VarName As String, ByRef sNewValue As String, Optional ByVal bAppendValues As Boolean = True)
		Dim sa As String() = New String(0) {}
		sa(0) = sNewValue
		SetExtraInfo(doc, VarName, sa, bAppendValues)

	End Sub

	''' <summary>
	''' By default new nodes are added beside existing ones, and readers see only the first.
	''' Pass bAppendValues = False to replace a value.
	''' </summary>
	Public Sub SetExtraInfo(ByVal doc As XmlDocument, ByVal VarName As String, ByRef sNewValue As String(), Optional ByVal bAppendValues As Boolean = True)
		If VarName.IsNotEmpty Then
			Dim iInd As Integer
			Dim xl As XmlNodeList = Nothing
			Dim x As XmlNode = Nothing
			Dim sEncoded As String = String.Empty

			iInd = 0
			xl = Nothing
			x = Nothing
			sEncoded = String.Empty
			VarName = VarName.ToLower
			xl = doc.SelectNodes("//xml/" & VarName)
			If xl IsNot Nothing Then
				If bAppendValues = False Then
					For Each x In xl
						' RemoveChild on DocumentElement works only for nodes that are direct
						' children of the root element.
						doc.DocumentElement.RemoveChild(x)
					Next
				End If
			End If
			For iInd = sNewValue.GetLowerBound(0) To sNewValue.GetUpperBound(0)
				' Empty entries are skipped, so they clear a value instead of storing an empty
				' element.
				If sNewValue(iInd).IsNotEmpty Then
					Dim tmp As XmlElement = doc.CreateElement(VarName)

					doc.DocumentElement.AppendChild(tmp)

					sEncoded = sNewValue(iInd).ToXML
					tmp.InnerText = sEncoded
				End If
			Next
		End If

	End Sub

	Public Function GetXMLStringFromXmlDocument(ByVal doc As XmlDocument) As String
		' The result is the inner fragment without header, line breaks or xml wrapper, the
		' form GetXmlDocumentForExtraInfo expects.
		Dim sReturn As String = doc.OuterXml.Replace(XMLISO, "").Replace(vbLf, "").Replace(vbCr, "")
		Dim i As Integer = sReturn.IndexOf("<xml>")
		If i >= 0 Then
			sReturn = sReturn.Substring(i)
		End If

		Return sReturn.Replace("</xml>", "").Replace("<xml>", "")
	End Function

	Public Function GetXmlDocumentForExtraInfo(ByVal sXMLString As String) As XmlDocument
		Dim doc As New XmlDocument
		' Wrapper tags in the input are removed so the fragment is not wrapped twice.
		sXMLString = sXMLString.Replace("</xml>", "").Replace("<xml>", "")

		Try
			doc.LoadXml(String.Format("{0}<xml>{1}</xml>", XMLISO, sXMLString))
		Catch localXmlException As XmlException
			' One retry is made after CleanUpTags. If that also fails, the first parse error
			' is reported and the returned document has no root element.
			sXMLString = Tools.CleanUpTags(sXMLString)
			Try
				doc.LoadXml(String.Format("{0}<xml>{1}</xml>", XMLISO, sXMLString))
			Catch localException As Exception
				Call Tools.ErrorMessage(localXmlException, True)
			End Try
		End Try
		Return doc
	End Function

End Module
