' Writes and reads an object of type T as XML on a caller-supplied stream via XmlSerializer.
' Deserialization returns the default of T for a null or unreadable stream.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml

Friend Class XMLFileSerialization
    Public Shared Sub SerializeType(Of T)(data As T, stream As IO.Stream)
        Dim x As New XmlSerializer(GetType(T))
        Dim tw As TextWriter

        tw = New StreamWriter(stream)


        x.Serialize(tw, data)

    End Sub

    Public Shared Function DeserializeType(Of T)(stream As IO.Stream) As T
        Dim retVal As T
        If stream IsNot Nothing AndAlso stream.CanRead Then

            Dim x As New XmlSerializer(GetType(T))
            Dim xtr As XmlTextReader

            xtr = New XmlTextReader(stream)
            ' DTD content makes reading fail instead of being processed.
            xtr.DtdProcessing = DtdProcessing.Prohibit

            retVal = x.Deserialize(xtr)
        End If

        Return retVal
    End Function

End Class
