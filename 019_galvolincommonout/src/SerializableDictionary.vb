' Extends SortedDictionary with IXmlSerializable, so a dictionary can be written inside
' XmlSerializer output. Each entry is stored as item/key/value elements, in key order. Keys and
' values are converted by XmlSerializer instances whose default namespace is the type name, and
' ReadItem and WriteXml use the same namespace so the data round-trips. Read errors are logged and
' rethrown as RADMSException.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports galvolin.common.contracts.Exceptions

<XmlRoot("dictionary")>
Public Class SerializableDictionary(Of TKey, TValue)
	Inherits SortedDictionary(Of TKey, TValue)
	Implements IXmlSerializable

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(comparer As IComparer(Of TKey))
		MyBase.New(comparer)
	End Sub

	Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
		Return Nothing
	End Function

	''' <summary>
	''' An empty &lt;dictionary/&gt; is consumed by the first Read and leaves the dictionary
	''' unchanged. Otherwise items are read until the closing element. A duplicate key makes Add
	''' throw, which is turned into RADMSException.
	''' </summary>
	Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
		Dim wasEmpty As Boolean = reader.IsEmptyElement
		Try
			reader.Read()
			If wasEmpty Then
				Exit Sub
			End If
			While reader.NodeType <> XmlNodeType.EndElement AndAlso reader.NodeType <> XmlNodeType.None
				reader.ReadStartElement("item")

				Dim key = ReadItem(Of TKey)(reader, "key")
				Dim value = ReadItem(Of TValue)(reader, "value")
				MyBase.Add(key, value)

				reader.ReadEndElement()
				reader.MoveToContent()
			End While
			If reader.NodeType = XmlNodeType.EndElement Then
				reader.ReadEndElement()
			End If
		Catch ex As Exception
			Trace.ErrorMessage(ex, True)
			Throw New RADMSException(ex.Message, ex)
		End Try
	End Sub

	''' <summary>
	''' The serializer's default namespace must match the one used in WriteXml. Otherwise
	''' Deserialize would not recognise the element written there.
	''' </summary>
	Private Function ReadItem(Of T)(reader As XmlReader, itemName As String) As T
		Dim serializer As New XmlSerializer(GetType(T), GetType(T).Name)
		reader.ReadStartElement(itemName)
		Dim member = DirectCast(serializer.Deserialize(reader), T)
		reader.ReadEndElement()
		Return member
	End Function

	''' <summary>
	''' Only the item elements are written, because XmlSerializer writes the enclosing element
	''' itself. A Nothing value produces an empty &lt;value/&gt; element.
	''' </summary>
	Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
		Dim keySerializer = New XmlSerializer(GetType(TKey), GetType(TKey).Name)
		Dim valueSerializer = New XmlSerializer(GetType(TValue), GetType(TValue).Name)

		For Each key As TKey In Keys
			writer.WriteStartElement("item")
			writer.WriteStartElement("key")
			If key IsNot Nothing Then
				keySerializer.Serialize(writer, key)
			End If
			writer.WriteEndElement()
			writer.WriteStartElement("value")
			Dim value As TValue = MyBase.Item(key)
			If value IsNot Nothing Then
				valueSerializer.Serialize(writer, value)
			End If
			writer.WriteEndElement()
			writer.WriteEndElement()
		Next key
	End Sub
End Class
