' Maps each key to a list of values and serializes it as flat XML, with one item element per
' key/value pair holding a key element and a value element. WriteXml flattens every list into
' consecutive items. ReadXml groups items that share a key back into one list, in document order.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports galvolin.common.contracts.Exceptions


''' <summary>
''' Spezielle Form von Dictionary,
''' speichert einen Key nicht nur mit einem Wert zusammen ab,
''' sondern gleich mit einer Liste von Werten.
''' </summary>
Public Class ListDictionary(Of TKey, TValue)
    Inherits Dictionary(Of TKey, List(Of TValue))
    Implements IXmlSerializable


    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        ' IsEmptyElement must be captured before Read, because Read moves past the wrapper
        ' element; a self-closing wrapper yields no entries.
        Dim wasEmpty As Boolean = reader.IsEmptyElement

        Try
            reader.Read()
            If wasEmpty Then Return

            While reader.NodeType <> XmlNodeType.EndElement

                reader.ReadStartElement("item")

                ' The key element must come before the value element; ReadElementContentAs
                ' converts each element's text to the type argument.
                Dim key As TKey = DirectCast(reader.ReadElementContentAs(GetType(TKey), Nothing), TKey)
                Dim valueList As List(Of TValue) = Nothing
                ' A repeated key appends to the existing list. Example: items (a,1), (a,2), (b,3)
                ' give a:[1,2] and b:[3].
                If (Me.TryGetValue(key, valueList) = False) Then
                    valueList = New List(Of TValue)(1)
                    Me.Add(key, valueList)
                End If

                Dim valueObj As TValue = DirectCast(reader.ReadElementContentAs(GetType(TValue), Nothing), TValue)
                valueList.Add(valueObj)

                reader.ReadEndElement()
                reader.MoveToContent()
            End While

            ' Read End Element
            reader.ReadEndElement()

        Catch ex As Exception
            ErrorMessage(ex, True)
            ' Errors are reported through ErrorMessage and then wrapped in RADMSException, so
            ' callers see a single exception type.
            Throw New RADMSException("Fehler beim Lesen der XML-Datei.", ex)
        End Try

    End Sub

    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        Try
            For Each key As TKey In Keys
                Dim valueList As List(Of TValue) = Item(key)
                ' A Nothing list is skipped, and an empty list writes no items, so such a key is
                ' absent after a round trip.
                If (valueList IsNot Nothing) Then
                    For Each value As TValue In valueList
                        writer.WriteStartElement("item")

                        writer.WriteStartElement("key")
                        writer.WriteValue(key)
                        writer.WriteEndElement()

                        writer.WriteStartElement("value")
                        writer.WriteValue(value)
                        writer.WriteEndElement()

                        writer.WriteEndElement()
                    Next
                End If

            Next

        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw New RADMSException("Fehler beim Lesen der XML-Datei.", ex)
        End Try

    End Sub
End Class
