' Spreads one key/value index over several XML sub-index files, choosing the file for a key from
' the key's hash code divided by a fixed HashMaximum of 1000. IndexConfiguration stores that
' HashMaximum in an XML file at the index path and rejects a file written with a different value.
' Each bucket file is handled by an IndexFile. It keeps the file's dictionary in memory, logs adds
' and removals, and on update merges that log into the file's current contents before rewriting
' it.
Imports System.Collections.Generic
Imports System.Xml.Serialization
Namespace Data
  <Serializable()>
  Public Class SingleKeyHashedIndex(Of TKey, TValue)
    Inherits MultiSubIndeces(Of TKey, TValue)


#Region "Member Variables"
    ''' <summary>
    ''' Bucket divisor passed to IndexConfiguration, whose Refresh and Update throw if the file
    ''' holds another value.
    ''' </summary>
    Private Const HASHMAXIMUM As Integer = 1000
    Private _idxConfig As IndexConfiguration
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initialisiert eine neue Instanz dieser Klasse, welche die Indexdaten in den generierten SubIndexen ablegt.
    ''' </summary>
    ''' <param name="path">Dateipfad der XML-Datei, die alle SubIndizes beschreibt.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal path As String)
      MyBase.New(path)
      ' If the configuration file does not exist yet, the HashMaximum setter writes it during this
      ' construction.
      _idxConfig = New IndexConfiguration(path, HASHMAXIMUM)
    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Wird nicht unterstützt, da diese Implementierung keine Bestandsdaten kennt.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides Function Remove(ByVal key As TKey, ByVal value As TValue) As Boolean
      ' Removing a single key/value pair is not offered on this index.
      Throw New NotSupportedException
    End Function

#End Region

#Region "Protected Functions"

    ''' <summary>
    ''' Gibt das Hash-Äquivalent des Schlüssels zurück, der als Hintergrund-Datenhaltung verwendet werden soll.
    ''' </summary>
    ''' <param name="key">Schlüssel, zu dem das Äquivalent zurückgegeben werden soll.</param>
    ''' <returns>Äquivalent des Schlüssels (entspricht damit dem Dateinamen in der Filesystem-Datenhaltung.</returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetHashCode(ByVal key As TKey) As String
      ' DivRem returns the quotient and puts the remainder into divRes, which is not used, so the
      ' quotient becomes the bucket string. Example: hash 123456 with HashMaximum 1000 gives
      ' "123", hash 999 gives "0", and hash -2500 gives "-2", since integer division truncates
      ' toward zero.
      Dim divRes As Integer = 0
      Return Math.DivRem(key.GetHashCode, _idxConfig.HashMaximum, divRes).ToString
    End Function

    Protected Overrides Function CreateNewSubIndexFileInstance(ByVal path As String) As SubIndexFile(Of TKey, TValue)
      ' Each bucket path produced by GetFileForKey is served by an IndexFile.
      Return New IndexFile(path)
    End Function


    Protected Overrides Function GetFileForKey(ByVal key As TKey) As String
      Dim strHash As String
      strHash = GetHashCode(key)

      ' The bucket string goes between the configuration path passed through RAStripExtension and
      ' that path's own extension, so with an .xml path and bucket 123 the file name ends in
      ' 123.xml.
      Return String.Format("{0}{1}{2}", galvolin.common.ramain.RARuntime.Instance.RAStripExtension(_idxConfig.Path), strHash, IO.Path.GetExtension(_idxConfig.Path))
    End Function

#End Region
    <Serializable()>
    Public Class IndexConfiguration
#Region "Member Variables"
      <XmlIgnore()>
      Private _lock As New Object
      <XmlIgnore()>
      Private _Path As String
      Private _HashMaximum As Integer = 0
#End Region
#Region "Properties"
      <XmlIgnore()>
      Public Property Path As String
        Get
          Return _Path
        End Get
        Private Set(value As String)
          _Path = value
          ' Assigning Path re-reads the configuration file at once; the constructor sets _Path
          ' directly, so this happens only through the setter.
          Refresh()
        End Set
      End Property


      Public Property HashMaximum As Integer
        Get
          Return _HashMaximum
        End Get
        Set(ByVal value As Integer)
          _HashMaximum = value
          ' Writes only when a path is set and no file exists yet. An existing file is therefore
          ' never overwritten here, and instances built by XML deserialization, which have no
          ' path, never write. Serialization errors are ignored.
          If String.IsNullOrEmpty(Path) = False AndAlso IO.File.Exists(Path) = False Then
            Try
              XMLFileSerialization.SerializeType(Of IndexConfiguration)(Me, Path)
            Catch
            End Try
          End If
        End Set
      End Property
#End Region
#Region "Constructor"
      Public Sub New(ByVal path As String, hashMax As Integer)
        _Path = path
        HashMaximum = hashMax
      End Sub
      ''' <summary>
      ''' Parameterless constructor needed by XmlSerializer.
      ''' </summary>
      Public Sub New()
        'Do  nothing only for serialization
      End Sub
#End Region
#Region "Functions"
      Public Sub Update()
        SyncLock _lock
          Dim Dir = IO.Path.GetDirectoryName(_Path)
          galvolin.common.ramain.RARuntime.Instance.RACreatePath(Dir)
          ' Opened for reading and writing while other openers may only read, so two instances
          ' cannot update the file at the same time.
          Using fs = Streams.CreateFileStream(_Path, 1024, IO.FileAccess.ReadWrite, IO.FileShare.Read, IO.FileOptions.WriteThrough, _Path, "Schreiben der Indexdatei")
            If fs IsNot Nothing Then
              Dim xs As New System.Xml.Serialization.XmlSerializer(Me.GetType)
              Using txr As IO.TextReader = New IO.StreamReader(fs)
                ' An existing file is read first and must carry the same HashMaximum; the stream
                ' is then rewound so that this instance is written from the start.
                If fs.Length > 0 Then
                  Dim cfg As IndexConfiguration = DirectCast(xs.Deserialize(txr), IndexConfiguration)
                  If cfg.HashMaximum <> HashMaximum Then
                    Throw New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Die Datei ""{0}"" passt nicht zu diesem Index (angeforderte HashMaximum={1} vorgefunden HashMaximum={2}", _Path, HashMaximum, cfg.HashMaximum))
                  End If
                  ' Assigning Path through the setter makes the read copy reload the same file in
                  ' its own Refresh.
                  cfg.Path = _Path
                  fs.Seek(0, IO.SeekOrigin.Begin)
                End If
                Using txw As IO.TextWriter = New IO.StreamWriter(fs)
                  xs.Serialize(txw, Me)
                  txw.Close()
                End Using
                txr.Close()
              End Using
              fs.Close()
            End If
          End Using
        End SyncLock
      End Sub

      ''' <summary>
      ''' Reads the configuration values from the file
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub Refresh()
        SyncLock _lock
          Dim Dir = IO.Path.GetDirectoryName(_Path)
          galvolin.common.ramain.RARuntime.Instance.RACreatePath(Dir)
          Using fs = Streams.CreateFileStream(_Path, 1024, IO.FileAccess.Read, IO.FileShare.ReadWrite, IO.FileOptions.SequentialScan, _Path, "Schreiben der Indexdatei")
            If fs IsNot Nothing Then
              Dim xs As New System.Xml.Serialization.XmlSerializer(Me.GetType)
              Using txr As IO.TextReader = New IO.StreamReader(fs)

                ' A new or empty file leaves HashMaximum as it is; otherwise the stored value must
                ' equal the requested one, so the assignment below does not change it.
                If fs.Length > 0 Then
                  Dim cfg As IndexConfiguration = DirectCast(xs.Deserialize(txr), IndexConfiguration)
                  If cfg.HashMaximum <> HashMaximum Then
                    Throw New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Die Datei ""{0}"" passt nicht zu diesem Index (angeforderte HashMaximum={1} vorgefunden HashMaximum={2}", _Path, HashMaximum, cfg.HashMaximum))
                  End If
                  cfg.Path = _Path
                  HashMaximum = cfg.HashMaximum

                End If
                txr.Close()
              End Using
              fs.Close()
            End If
          End Using
        End SyncLock
      End Sub
#End Region

    End Class
    Public Class IndexFile
      Inherits SubIndexFile(Of TKey, TValue)

#Region "Member Variables"
      ''' <summary>
      ''' Contents of this bucket file as last loaded or written, plus local edits.
      ''' </summary>
      Private _Index As SerializableDictionary(Of TKey, TValue)
      ''' <summary>
      ''' Successful adds and removals since the last OnUpdate, replayed there onto the file's
      ''' current contents.
      ''' </summary>
      Private _listAdded As List(Of Pair(Of TKey, TValue))
      Private _listRemoved As List(Of TKey)
#End Region

#Region "Constructor"
      Public Sub New(ByVal path As String)
        MyBase.New(path)
        ' The lists are created after the base constructor, whose Refresh has already filled
        ' _Index; OnRefresh does not use them.
        _listAdded = New List(Of Pair(Of TKey, TValue))(10)
        _listRemoved = New List(Of TKey)(10)
      End Sub
#End Region

#Region "Overriden Public Functions"
      Public Overrides Function ContainsKey(ByVal key As TKey) As Boolean
        Return _Index.ContainsKey(key)
      End Function
#End Region

#Region "Overriden Protected Implementation"

      Protected Overrides Function OnTryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean
        Return _Index.TryGetValue(key, value)
      End Function

      Protected Overrides Sub OnAdd(ByVal key As TKey, ByVal value As TValue)
        Try
          ' Add fails on a duplicate key. The pair is logged only on success, and any failure is
          ' rethrown as RADMSException naming the file.
          _Index.Add(key, value)
          _listAdded.Add(New Pair(Of TKey, TValue)(key, value))
        Catch ex As Exception
          Throw New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Fehler beim Hinzufügen eines Wertes zur Datei ""{0}"".", _path), ex)
        End Try
      End Sub

      Protected Overrides Sub OnRefresh()
        Dim fs As System.IO.Stream = Nothing


        'Abbruch, wenn nicht zu synchronisierende Indexdatei vorhanden ist.
        If IO.File.Exists(_path) Then
          Try
            fs = Streams.CreateReadOnlyFileStream(_path, 4096, IO.FileShare.ReadWrite, IO.FileOptions.SequentialScan, _path, "Index Lesen")
            If fs IsNot Nothing Then
              ' Replaces _Index but keeps the logs, so edits not yet written drop out of _Index
              ' yet are still reapplied by OnUpdate.
              _Index = XMLFileSerialization.DeserializeType(Of SerializableDictionary(Of TKey, TValue))(fs)
            End If
          Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Lesen der XML-Datei.", ex)
          Finally
            If fs IsNot Nothing Then
              fs.Close()
              fs.Dispose()
            End If
          End Try
        End If
        ' A missing file or a Nothing result gives an empty dictionary.
        If _Index Is Nothing Then
          _Index = New SerializableDictionary(Of TKey, TValue)
        End If

      End Sub

      Protected Overrides Function OnRemove(ByVal key As TKey) As Boolean
        Dim ret = _Index.Remove(key)
        ' Only keys that were actually present are logged.
        If ret Then _listRemoved.Add(key)
        Return ret
      End Function

      Protected Overrides Sub OnUpdate(ByVal fs As IO.Stream)
        If fs IsNot Nothing Then
          fs.Seek(0, IO.SeekOrigin.Begin)
          Dim dicIndex As SerializableDictionary(Of TKey, TValue) = Nothing

          ' The file is re-read through the same stream, so entries written by other instances
          ' since the last load are kept; an empty file starts from an empty dictionary.
          If fs.Length > 0 Then
            dicIndex = XMLFileSerialization.DeserializeType(Of SerializableDictionary(Of TKey, TValue))(fs)
          Else
            dicIndex = New SerializableDictionary(Of TKey, TValue)
          End If
          ' Computed before the replay, so the file is rewritten only when this instance has
          ' logged changes.
          Dim isChanged As Boolean = _listAdded.Count + _listRemoved.Count > 0

          ' Adds are replayed before removals. Example: a key added and then removed in this
          ' session is added and removed again and ends up absent. If the file already holds a
          ' logged key, Add throws and the logs are kept.
          For Each v In _listAdded
            dicIndex.Add(v.First, v.Second)
          Next
          For Each removedKey In _listRemoved
            dicIndex.Remove(removedKey)
          Next

          If isChanged = True Then
            fs.Seek(0, IO.SeekOrigin.Begin)
            ' Truncating after the rewind keeps the tail of a longer old file from remaining
            ' behind the new XML.
            fs.SetLength(0)
            XMLFileSerialization.SerializeType(Of SerializableDictionary(Of TKey, TValue))(dicIndex, fs)
          End If
          ' The merged result becomes the in-memory state whether or not a rewrite happened, and
          ' the logs start empty again.
          _Index = dicIndex
          _listRemoved.Clear()
          _listAdded.Clear()
        Else
          ' A missing stream is reported as TimeoutException.
          Throw New TimeoutException
        End If
      End Sub
#End Region


    End Class
  End Class
End Namespace
