' Writes objects to XML and reads them back with XmlSerializer, working either on a file path or
' on an open stream. The path overloads open the file through Streams helpers and hand it to the
' stream overloads. Reading returns the default of T when the file is missing or the stream is
' empty or unreadable.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Friend Class XMLFileSerialization

    Public Shared Sub SerializeType(Of T)(ByVal data As T, ByVal path As String)
        ' Opens the file for writing with no sharing and write-through, so other handles cannot
        ' touch it while the XML is written.
        Using stream As FileStream = Streams.CreateFileStream(path, 2048, System.IO.FileAccess.Write, System.IO.FileShare.None, System.IO.FileOptions.WriteThrough Or FileOptions.None, path, "Schreiben in Datei")
            SerializeType(Of T)(data, stream)
        End Using

    End Sub

    Public Shared Sub SerializeType(Of T)(ByVal data As T, ByVal stream As System.IO.Stream)
        ' The serializer is built from the runtime type of data, not from T, so members of a
        ' derived class are written as well.
        Dim serializer As XmlSerializer = New XmlSerializer(data.GetType)
        Dim writer As TextWriter = New StreamWriter(stream)
        Dim xmlwriter As XmlTextWriter = New XmlTextWriter(writer)
        serializer.Serialize(xmlwriter, data)
        ' Cuts the stream off at its current position so that no bytes beyond it remain from
        ' earlier, longer content.
        stream.SetLength(stream.Position)
    End Sub

    Public Shared Function DeserializeType(Of T)(ByVal path As String) As T
        ' A missing file yields the default of T, which is Nothing for reference types, instead of
        ' an exception.
        If Not File.Exists(path) Then Return Nothing
        Using stream As FileStream = Streams.CreateReadOnlyFileStream(path, 4096, System.IO.FileShare.Read Or System.IO.FileShare.Delete, System.IO.FileOptions.SequentialScan, path, "Lesen aus Datei")
            Return DeserializeType(Of T)(stream)
        End Using
    End Function

    Public Shared Function DeserializeType(Of T)(ByVal stream As System.IO.Stream) As T
        ' Only readable, non-empty streams are parsed. The bytes are copied into a MemoryStream,
        ' and the serializer is built from T.
        If stream IsNot Nothing AndAlso stream.CanRead AndAlso stream.Length > 0 Then
            Dim start As Long = stream.Position
            Dim data() As Byte = Array.CreateInstance(GetType(Byte), stream.Length)
            stream.Read(data, 0, stream.Length)
            Using ms As New MemoryStream(data)
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(T))
                Using reader As XmlTextReader = New XmlTextReader(ms)
                    ' With no resolver, external DTDs and entities are not fetched while the XML
                    ' is read.
                    reader.XmlResolver = Nothing
                    Dim o As T = CType(serializer.Deserialize(reader), T)
                    reader.Close()
                    Return o
                End Using
            End Using
        End If
        Return Nothing
    End Function
End Class
