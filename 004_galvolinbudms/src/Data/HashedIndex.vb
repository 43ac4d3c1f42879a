' Splits a key-to-many-values index over several XML files, picking the file for each key from its
' hash code. MultiSubIndeces drives the part files; this class supplies the file naming and the
' IndexFile part type. It also keeps an IndexConfiguration whose HashMaximum is stored at the base
' path and checked against existing files. Each IndexFile holds its part in memory and records
' additions and removals, which OnUpdate replays onto the file's current content before writing it
' back. Single-value lookup is disabled; values are read per key as lists.
Imports galvolin.common.contracts.Exceptions
Imports log4net
Imports galvolin.common.ramain.RARuntime
Imports galvolin.common.out
Namespace Data
<Serializable()> Public Class HashedIndex(Of TKey, TValue)
  Inherits galvolin.bu.dms.Data.MultiSubIndeces(Of TKey, TValue)

  ''' <summary>
  ''' Divisor for key hash codes. It decides the file suffixes, and a configuration file written
  ''' with another value is rejected by Refresh and Update.
  ''' </summary>
  Private Const HASHMAXIMUM As Integer = 10000

  Private _idxConfig As HashedIndex(Of TKey, TValue).IndexConfiguration

  Public Sub New(ByVal path As String)
    MyBase.New(path)
    ' Building the configuration writes the base path file through the HashMaximum setter when it
    ' does not exist yet.
    _idxConfig = New IndexConfiguration(path, HASHMAXIMUM)
  End Sub

  Protected Overridable Overloads Function GetHashCode(ByVal key As TKey) As String
    Dim remainder As Integer = 0
    ' Math.DivRem returns the quotient, so the suffix is the hash code divided by HashMaximum with
    ' the remainder dropped. A hash of 123456789 gives "12345", any hash from 0 to 9999 gives "0",
    ' and -25000 gives "-2".
    Return Math.DivRem(key.GetHashCode(), _idxConfig.HashMaximum, remainder).ToString()
  End Function

  Protected Overrides Function CreateNewSubIndexFileInstance(ByVal path As String) As SubIndexFile(Of TKey, TValue)
    Return New IndexFile(path)
  End Function


  Protected Overrides Function GetFileForKey(ByVal key As TKey) As String
    Dim hcode As String = GetHashCode(key)
    ' Builds the base path as returned by RAStripExtension, then the hash suffix, then the base
    ' path's extension, so every part file lies beside the configuration file.
    Return String.Format("{0}{1}{2}", galvolin.common.ramain.RARuntime.Instance.RAStripExtension(_idxConfig.Path), hcode, System.IO.Path.GetExtension(_idxConfig.Path))
  End Function


  ''' <summary>
  ''' Always reports no value; keys map to value lists, which are read through OnGetValues.
  ''' </summary>
  <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
  Public Overrides Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean
    Return False
  End Function


  ''' <summary>
  ''' Only HashMaximum is written to XML; Path and the lock are ignored and supplied by the owner.
  ''' </summary>
  <Serializable()>
  Public Class IndexConfiguration
    <Xml.Serialization.XmlIgnore>
    Private _lock As New Object
    <Xml.Serialization.XmlIgnore>
    Private _Path As String

    Private _HashMaximum As Integer = 0

    ''' <summary>
    ''' _Path is set before HashMaximum so the setter sees it and can write the file. Assigning the
    ''' field directly also skips the Refresh that the Path setter would run.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal hashMax As Integer)
      _Path = path
      HashMaximum = hashMax
    End Sub

    ''' <summary>
    ''' Needed by XmlSerializer. With no path set, the HashMaximum setter writes nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    <Xml.Serialization.XmlIgnore>
    Public Property Path As String
      Get
        Return _Path
      End Get
      Private Set(ByVal value As String)
        _Path = value
        Refresh()
      End Set
    End Property

    Public Property HashMaximum As Integer
      Get
        Return _HashMaximum
      End Get
      Set(ByVal value As Integer)
        _HashMaximum = value
        ' Writes only when the file is missing, so this setter never overwrites an existing
        ' configuration; write errors are ignored.
        If Not String.IsNullOrEmpty(Path) AndAlso Not System.IO.File.Exists(Path) Then
          Try
            XMLFileSerialization.SerializeType(Of IndexConfiguration)(Me, Path)
          Catch ex As Exception
          End Try

        End If
      End Set
    End Property

    Public Sub Update()
      SyncLock _lock
        Dim folder As String = System.IO.Path.GetDirectoryName(Path)
        Call galvolin.common.ramain.RARuntime.Instance.RACreatePath(folder)

        ' The file is opened exclusively with write-through. Existing content must carry the same
        ' HashMaximum, otherwise this throws before anything is written. The stream is then
        ' rewound so serialization starts at byte 0.
        Using _fs As System.IO.FileStream = galvolin.common.Streams.CreateFileStream(Path, 1024, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None, System.IO.FileOptions.WriteThrough, Path, "Schreiben der Indexdatei")
          If _fs IsNot Nothing Then
            Dim _serializer As New System.Xml.Serialization.XmlSerializer(Me.GetType())
            Using _reader As System.IO.TextReader = New System.IO.StreamReader(_fs)
              If _fs.Length > 0 Then
                Dim _idxConfig As IndexConfiguration = _serializer.Deserialize(_reader)
                If _idxConfig.HashMaximum <> HashMaximum Then
                  Throw New RADMSException(
                  String.Format("Die Datei ""{0}"" passt nicht zu diesem Index (angeforderte HashMaximum={1} vorgefunden HashMaximum={2}",
                                Path, HashMaximum, _idxConfig.HashMaximum))
                End If
                _idxConfig.Path = Path
                _fs.Seek(0, System.IO.SeekOrigin.Begin)
              End If
              Using _writer As System.IO.TextWriter = New System.IO.StreamWriter(_fs)
                _serializer.Serialize(_writer, Me)
                _writer.Close()
              End Using
              _reader.Close()
            End Using
            _fs.Close()
          End If
        End Using
      End SyncLock


    End Sub

    Public Sub Refresh()
      SyncLock _lock
        Dim folder As String = System.IO.Path.GetDirectoryName(Path)
        Call galvolin.common.ramain.RARuntime.Instance.RACreatePath(folder)
        Dim _fs As System.IO.Stream = Nothing
        Try
          ' FileShare.ReadWrite leaves other readers and writers unblocked. An empty file passes
          ' without checks. Any failure, including a HashMaximum mismatch, is reported and
          ' rethrown wrapped in RADMSException.
          _fs = galvolin.common.Streams.CreateReadOnlyFileStream(_Path, 4096, System.IO.FileShare.ReadWrite, System.IO.FileOptions.SequentialScan, _Path, "Index Lesen")
          If _fs IsNot Nothing Then
            Dim _serializer As New System.Xml.Serialization.XmlSerializer(Me.GetType())
            Using _reader As System.IO.TextReader = New System.IO.StreamReader(_fs)
              If _fs.Length > 0 Then
                Dim _tmpConfig As IndexConfiguration = _serializer.Deserialize(_reader)
                'Check consistency
                If _tmpConfig.HashMaximum <> HashMaximum Then
                  Throw New RADMSException(
                  String.Format("Die Datei ""{0}"" passt nicht zu diesem Index (angeforderte HashMaximum={1} vorgefunden HashMaximum={2}",
                                Path, HashMaximum, _tmpConfig.HashMaximum))
                End If
                _tmpConfig.Path = Path 'Reassign from XML-Configuration
                HashMaximum = _tmpConfig.HashMaximum
              End If
              _reader.Close()
            End Using
            _fs.Close()
          End If
        Catch ex As Exception
          Call galvolin.bu.Tools.ErrorMessage(ex, True)
          Throw New RADMSException("Fehler beim Lesen der XML-Datei.", ex)
        Finally
          If _fs IsNot Nothing Then
            _fs.Close()
            _fs.Dispose()
          End If
        End Try
      End SyncLock

    End Sub
  End Class

  Public Class IndexFile
    Inherits SubIndexFile(Of TKey, TValue)

    ''' <summary>
    ''' _Index is the in-memory view used by lookups. The two lists hold pairs changed since the
    ''' last OnUpdate, which are replayed onto the file there.
    ''' </summary>
    Private _Index As ListDictionary(Of TKey, TValue)
    Private _listAdded As List(Of Pair(Of TKey, TValue)) = New List(Of Pair(Of TKey, TValue))(10)
    Private _listRemoved As List(Of Pair(Of TKey, TValue)) = New List(Of Pair(Of TKey, TValue))(10)

    Public Sub New(path As String)
      MyBase.New(path)
    End Sub

    ''' <summary>
    ''' Creates the value list on a key's first value. Duplicates are kept, so adding v twice gives
    ''' [v, v].
    ''' </summary>
    Private Shared Sub AddItem(ByVal dic As ListDictionary(Of TKey, TValue), ByVal key As TKey, ByVal value As TValue)
      Dim _Data As List(Of TValue) = Nothing
      If Not dic.TryGetValue(key, _Data) Then
        _Data = New List(Of TValue)(10)
        dic.Add(key, _Data)
      End If
      _Data.Add(value)

    End Sub

    Protected Overrides Function OnRemove(ByVal key As TKey, ByVal value As TValue) As Boolean
      Dim _result As Boolean = RemoveItem(_Index, key, value)
      If _result Then
        ' The removal is recorded under the list's SyncRoot.
        SyncLock DirectCast(_listRemoved, System.Collections.ICollection).SyncRoot
          _listRemoved.Add(New Pair(Of TKey, TValue)(key, value))
        End SyncLock
      End If
      Return _result

    End Function

    ''' <summary>
    ''' Removing a whole key records one pending removal per value it held. OnUpdate then removes
    ''' exactly those pairs from the file, so values stored there under the same key from elsewhere
    ''' stay.
    ''' </summary>
    Protected Overrides Function OnRemove(ByVal key As TKey) As Boolean
      Dim _result As Boolean = False
      Dim _Data As List(Of TValue) = Nothing
      If _Index.TryGetValue(key, _Data) Then
        _result = _Index.Remove(key)
      Else
        _result = False
      End If
      If _result Then
        SyncLock DirectCast(_listRemoved, System.Collections.ICollection).SyncRoot
          For Each _item In _Data
            _listRemoved.Add(New Pair(Of TKey, TValue)(key, _item))
          Next
        End SyncLock
      End If
      Return _result
    End Function

    ''' <summary>
    ''' Removes one occurrence of the value and drops the key once its list is empty, so ContainsKey
    ''' is false for a key with no values left.
    ''' </summary>
    Private Shared Function RemoveItem(ByVal dic As ListDictionary(Of TKey, TValue), ByVal key As TKey, ByVal value As TValue) As Boolean
      Dim _Data As List(Of TValue) = Nothing
      Dim _result As Boolean = False
      If dic.TryGetValue(key, _Data) Then
        _result = _Data.Remove(value)
        If _Data.Count = 0 Then
          dic.Remove(key)
        End If
      End If
      Return _result
    End Function

    Public Overrides Function ContainsKey(ByVal key As TKey) As Boolean
      Return _Index.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, for an unknown key.
    ''' </summary>
    Protected Overrides Function OnGetValues(ByVal key As TKey) As System.Collections.Generic.List(Of TValue)
      Dim _Data As List(Of TValue) = Nothing
      If _Index.TryGetValue(key, _Data) Then
        Return _Data
      Else
        Return Nothing
      End If
    End Function

    Protected Overrides Sub OnRefresh()
      ' When the file is missing, a previously loaded _Index is kept; only a first load without a
      ' file yields an empty dictionary.
      If System.IO.File.Exists(_path) Then
        Dim _fs As System.IO.Stream = Nothing
        Try
          _fs = galvolin.common.Streams.CreateReadOnlyFileStream(_path, 4096, System.IO.FileShare.ReadWrite, System.IO.FileOptions.SequentialScan, _path, "Index Lesen")
          If _fs IsNot Nothing Then
            _Index = XMLFileSerialization.DeserializeType(Of ListDictionary(Of TKey, TValue))(_fs)
          End If
        Catch ex As Exception
          Call galvolin.bu.Tools.ErrorMessage(ex, True)
          Throw New RADMSException("Fehler beim Lesen der XML-Datei.", ex)
        Finally
          If _fs IsNot Nothing Then
            _fs.Close()
            _fs.Dispose()
          End If
        End Try
      End If
      If _Index Is Nothing Then _Index = New ListDictionary(Of TKey, TValue)
    End Sub

    ''' <summary>
    ''' Merges instead of overwriting: the file's current content is read from fs and pending
    ''' additions are applied before removals. The result becomes the new in-memory index, so a pair
    ''' added and then removed before the update ends absent from both.
    ''' </summary>
    Protected Overrides Sub OnUpdate(ByVal fs As System.IO.Stream)

      If fs IsNot Nothing Then
        Dim _tmpDictionary As ListDictionary(Of TKey, TValue) = Nothing
        If fs.Length > 0 Then
          _tmpDictionary = XMLFileSerialization.DeserializeType(Of ListDictionary(Of TKey, TValue))(fs)
        Else
          _tmpDictionary = New ListDictionary(Of TKey, TValue)()
        End If
        ' Counted before replaying, so with nothing pending the file stays untouched but _Index is
        ' still reloaded from it.
        Dim doSaveChanges As Boolean = _listAdded.Count + _listRemoved.Count > 0
        For Each added In _listAdded
          AddItem(_tmpDictionary, added.First, added.Second)
        Next

        For Each removed In _listRemoved
          RemoveItem(_tmpDictionary, removed.First, removed.Second)
        Next

        If doSaveChanges Then
          'Save the file
          fs.Seek(0, IO.SeekOrigin.Begin)
          ' Truncating first keeps a shorter XML from leaving the old file's tail behind.
          fs.SetLength(0)
          Call XMLFileSerialization.SerializeType(Of ListDictionary(Of TKey, TValue))(_tmpDictionary, fs)
        End If
        _Index = _tmpDictionary
        Call _listRemoved.Clear()
        Call _listAdded.Clear()
      End If

    End Sub

    ''' <summary>
    ''' Visible to lookups at once, but written to the file only by the next OnUpdate.
    ''' </summary>
    Protected Overrides Sub OnAdd(ByVal key As TKey, ByVal value As TValue)
      AddItem(_Index, key, value)
      _listAdded.Add(New Pair(Of TKey, TValue)(key, value))
    End Sub

    Protected Overrides Function OnTryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean
      ' Always throws; per-key values are read through OnGetValues.
      Throw New NotSupportedException("Die Funktion TryGetValue wird von dieser Klasse nicht unterstützt.")
    End Function
  End Class
End Class
End Namespace
