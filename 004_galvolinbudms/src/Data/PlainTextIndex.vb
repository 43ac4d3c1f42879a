' Stores a single-file dictionary as plain text with one entry per line. Subclasses parse and
' format each line through GetKeyValue and ToString.
Namespace Data
Public MustInherit Class PlainTextIndex(Of TKey, TValue)
    Inherits SingleFileDictionary(Of TKey, TValue)

    Private _Seperator As String = vbTab

    Public Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub

    Public Sub New(ByVal path As String, ByVal comparer As System.Collections.Generic.IComparer(Of TKey))
        MyBase.New(path, comparer)
    End Sub

    ''' <summary>
    ''' Reads until ReadLine returns Nothing, so an empty stream gives an empty dictionary. The
    ''' configured comparer, if any, is passed to the new dictionary.
    ''' </summary>
    Protected Overrides Function Deserialize(fs As IO.Stream) As SerializableDictionary(Of TKey, TValue)
        Using sr As New IO.StreamReader(fs)
            Dim index As SerializableDictionary(Of TKey, TValue)
            If Me._comparer IsNot Nothing Then
                index = New SerializableDictionary(Of TKey, TValue)(Me._comparer)
            Else
                index = New SerializableDictionary(Of TKey, TValue)
            End If
            Do
                Dim line As String = sr.ReadLine
                If line Is Nothing Then Exit Do
                Dim kvp As KeyValuePair(Of TKey, TValue) = GetKeyValue(line)
                index.Add(kvp.Key, kvp.Value)
            Loop
            Return index
        End Using
    End Function

    Protected MustOverride Function GetKeyValue(ByVal stringLine As String) As KeyValuePair(Of TKey, TValue)

    ''' <summary>
    ''' Truncating at the final position removes leftovers of longer earlier content. The writer is
    ''' flushed but not disposed, because disposing it would also close fs.
    ''' </summary>
    Protected Overrides Sub Serialize(fs As IO.Stream)
        Dim sw = New IO.StreamWriter(fs)
        For Each kvp As KeyValuePair(Of TKey, TValue) In Me
            sw.WriteLine(Me.ToString(kvp))
        Next
        sw.Flush()
        fs.SetLength(fs.Position)
    End Sub

    Protected MustOverride Overloads Function ToString(ByVal data As KeyValuePair(Of TKey, TValue)) As String
End Class
End Namespace
