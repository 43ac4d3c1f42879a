' A SortedDictionary that implements IXmlSerializable by hand, writing each entry as an item
' element with key and value children. Each part is serialized by its own XmlSerializer. WriteXml
' and ReadItem build those serializers with the type name as default namespace, so what one writes
' the other can read back. Entries are written in comparer order and re-added one by one on
' reading.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports galvolin.common.contracts.Exceptions

''' <summary>
''' Sortiertes Dictionary mit XML-Serialisierung, da System.Collections.Generic.Dictionary-Collectionen
''' die XML-Serialisierung nicht unterstützen.
''' </summary>
<XmlRootAttribute("dictionary")>
Public Class SerializableDictionary(Of TKey, TValue)
    Inherits SortedDictionary(Of TKey, TValue)
    Implements IXmlSerializable


#Region "Constructor..."
    ''' <summary>
    ''' XmlSerializer needs a parameterless constructor to create the instance before calling
    ''' ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The comparer sets both sort order and key equality, so it must match the one used when
    ''' writing for duplicate detection on reading to behave the same.
    ''' </summary>
    Public Sub New(comparer As System.Collections.Generic.IComparer(Of TKey))
        MyBase.New(comparer)
    End Sub
#End Region

#Region "IXmlSerializable Members..."
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        Dim wasEmpty As Boolean = reader.IsEmptyElement

        Try
            reader.Read()

            If wasEmpty Then Return

            ' Also stops at NodeType None, which the reader reports at end of input, so a
            ' truncated stream ends the loop instead of spinning.
            While reader.NodeType <> XmlNodeType.EndElement AndAlso reader.NodeType <> XmlNodeType.None
                reader.ReadStartElement("item")

                Dim key As TKey = ReadItem(Of TKey)(reader, "key")
                Dim value As TValue = ReadItem(Of TValue)(reader, "value")
                ' Add throws on a duplicate key, and the Catch below wraps that in RADMSException.
                Add(key, value)

                reader.ReadEndElement()
                reader.MoveToContent()
            End While

            ' The closing tag is consumed only if one is present, which covers the case where the
            ' loop stopped at end of input.
            If reader.NodeType = XmlNodeType.EndElement Then
                reader.ReadEndElement()
            End If

        Catch ex As Exception
            ErrorMessage(ex, True)
            ' Unlike ListDictionary, the original message is kept; the error is reported through
            ' ErrorMessage first.
            Throw New RADMSException(ex.Message, ex)
        End Try
    End Sub

    Private Function ReadItem(Of T)(reader As System.Xml.XmlReader, itemName As String) As T
        ' The default namespace equals the type name, matching the serializers in WriteXml.
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T), GetType(T).Name)
        reader.ReadStartElement(itemName)
        Dim obj As T = DirectCast(serializer.Deserialize(reader), T)
        reader.ReadEndElement()
        Return obj
    End Function


    Public Sub WriteXml(writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        Dim keySerializer As New System.Xml.Serialization.XmlSerializer(GetType(TKey), GetType(TKey).Name)
        Dim valueSerializer As New System.Xml.Serialization.XmlSerializer(GetType(TValue), GetType(TValue).Name)
        For Each key As TKey In Keys
            writer.WriteStartElement("item")

            writer.WriteStartElement("key")
            ' A Nothing key or value leaves its element empty rather than serializing it.
            If key IsNot Nothing Then
                keySerializer.Serialize(writer, key)
            End If
            writer.WriteEndElement()

            writer.WriteStartElement("value")
            Dim value As TValue = Item(key)
            If value IsNot Nothing Then
                valueSerializer.Serialize(writer, value)
            End If
            writer.WriteEndElement()

            writer.WriteEndElement()
        Next
    End Sub


#End Region

End Class
