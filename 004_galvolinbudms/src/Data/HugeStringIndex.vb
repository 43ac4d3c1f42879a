' Maps integer keys to strings across XML files that each hold a fixed range of keys, and
' generates new keys from a counter kept in a separate XML configuration file at the index path.
' Add(value) advances that counter through IndexConfiguration.UpdateAutoCounter, then lets the
' base class locate the IndexFile for the key's range and either write it at once or leave it
' pending in a transaction. Each IndexFile keeps its dictionary in memory and tracks keys added
' and deleted since its last write. On update it merges those into the file's current content.
Imports galvolin.common.ramain
Imports galvolin.common.contracts.Exceptions

Namespace Data
<Serializable()> _
Public Class HugeStringIndex
    Inherits galvolin.bu.dms.Data.MultiSubIndeces(Of Integer, String)

    ''' <summary>
    ''' Keys per sub-index file (1000). It is stored in the configuration file and checked on every
    ''' read, so changing it makes existing configuration files fail with RADMSException.
    ''' </summary>
    Private Const CHUNKSIZE As Integer = &H3E8

    Public Sub New(ByVal path As String)
        MyBase.New(path)
        Me._idxConfig = New IndexConfiguration(path, CHUNKSIZE)
    End Sub

    Private _idxConfig As IndexConfiguration

    ''' <summary>
    ''' XmlSerializer persists AutoCounter and ChunkSize. Path is excluded and is copied from the
    ''' live instance after each read.
    ''' </summary>
    <Serializable()> _
    Public Class IndexConfiguration
        Public Sub New(ByVal path As String, ByVal chunkSize As Integer)
            Me._Path = path
            Me.ChunkSize = chunkSize
        End Sub

        ''' <summary>
        ''' Parameterless constructor required by XmlSerializer when reading the configuration back.
        ''' </summary>
        Public Sub New()

        End Sub
        <System.Xml.Serialization.XmlIgnore()> _
        Private _lock As New Object

        <System.Xml.Serialization.XmlIgnore()> _
        Private _AutoCounter As Integer = 0
        Public Property AutoCounter() As Integer
            Get
                Return _AutoCounter
            End Get
            Set(ByVal value As Integer)
                ' UpdateAutoCounter and RefreshAutoCounter call this setter while already holding
                ' the same lock. SyncLock is reentrant on one thread, so this does not block.
                SyncLock _lock
                    _AutoCounter = value
                End SyncLock
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()> _
        Private _Path As String
        <System.Xml.Serialization.XmlIgnore()> _
        Public Property Path() As String
            Get
                Return _Path
            End Get
            Private Set(ByVal value As String)
                _Path = value
            End Set
        End Property

        Private _ChunkSize As Integer
        Public Property ChunkSize() As Integer
            Get
                Return _ChunkSize
            End Get
            Set(ByVal value As Integer)
                _ChunkSize = value
            End Set
        End Property
        ''' <summary>
        ''' Opens the file with FileShare.None so other users of the same file cannot read the
        ''' counter between this read and the write-back. With increment True the result is the
        ''' stored value + 1, so 41 gives 42. With False it is the larger of the in-memory and
        ''' stored values. If the stream cannot be opened, the in-memory counter is returned
        ''' unchanged.
        ''' </summary>
        Public Function UpdateAutoCounter(ByVal increment As Boolean) As Integer
            Dim output As Integer = Nothing
            SyncLock Me._lock
                Dim dir As String = IO.Path.GetDirectoryName(Me.Path)
                RARuntime.Instance.RACreatePath(dir)
                Using fs = Streams.CreateFileStream(Me.Path, 1024, IO.FileAccess.ReadWrite, IO.FileShare.None, IO.FileOptions.WriteThrough, Me.Path, "Schreiben der Indexdatei")
                    If fs IsNot Nothing Then
                        Dim xmlS As New System.Xml.Serialization.XmlSerializer(Me.GetType)
                        Using sReader As IO.TextReader = New IO.StreamReader(fs)
                            If fs.Length > 0 Then
                                Dim idx As IndexConfiguration = CType(xmlS.Deserialize(sReader), IndexConfiguration)
                                ' A file written with a different chunk size would map keys to
                                ' different sub-files, so it is rejected instead of being merged.
                                If idx.ChunkSize <> Me.ChunkSize Then
                                    Throw New RADMSException(String.Format("Die Datei ""{0}"" passt nicht zu diesem Index (angeforderte ChunkSize={1} vorgefunden ChunkSize={2}", Me.Path, Me.ChunkSize, idx.ChunkSize))
                                End If
                                idx.Path = Me.Path
                                fs.Seek(0, IO.SeekOrigin.Begin)
                                If increment Then
                                    Me.AutoCounter = idx.AutoCounter + 1
                                Else
                                    Me.AutoCounter = Math.Max(Me._AutoCounter, idx.AutoCounter)
                                End If
                            ElseIf increment Then
                                Me.AutoCounter += 1
                            End If
                            Using sWriter As IO.TextWriter = New IO.StreamWriter(fs)
                                xmlS.Serialize(sWriter, Me)
                                sWriter.Close()
                            End Using
                            sReader.Close()
                        End Using
                        fs.Close()
                    End If
                End Using
                output = Me.AutoCounter
            End SyncLock
            Return output
        End Function
        ''' <summary>
        ''' Read-only counterpart of UpdateAutoCounter: it adopts the stored counter without
        ''' writing. An empty or unopenable file leaves the in-memory counter as it is.
        ''' </summary>
        Public Function RefreshAutoCounter() As Integer
            Dim output As Integer = Nothing
            SyncLock Me._lock
                Dim dir As String = IO.Path.GetDirectoryName(Me.Path)
                RARuntime.Instance.RACreatePath(dir)
                Using fs = Streams.CreateFileStream(Me.Path, 1024, IO.FileAccess.Read, IO.FileShare.ReadWrite, IO.FileOptions.SequentialScan, Me.Path, "Schreiben der Indexdatei")
                    If fs IsNot Nothing Then
                        Dim xmlS As New System.Xml.Serialization.XmlSerializer(Me.GetType)
                        Using sReader As IO.TextReader = New IO.StreamReader(fs)
                            If fs.Length > 0 Then
                                Dim idx As IndexConfiguration = CType(xmlS.Deserialize(sReader), IndexConfiguration)
                                If idx.ChunkSize <> Me.ChunkSize Then
                                    Throw New RADMSException(String.Format("Die Datei ""{0}"" passt nicht zu diesem Index (angeforderte ChunkSize={1} vorgefunden ChunkSize={2}", Me.Path, Me.ChunkSize, idx.ChunkSize))
                                End If
                                idx.Path = Me.Path
                                Me.AutoCounter = idx.AutoCounter
                            End If
                            sReader.Close()
                        End Using
                        fs.Close()
                    End If
                End Using
                output = Me.AutoCounter
            End SyncLock
            Return output
        End Function
    End Class


    ''' <summary>
    ''' Returns the new key. The counter is persisted before the entry is written, so a failure
    ''' afterwards leaves a gap rather than a reused key. Inside a transaction the sub-file is only
    ''' enlisted, and WriteChanges writes it later.
    ''' </summary>
    Public Overloads Function Add(ByVal value As String) As Integer
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                Dim idx As Integer = Me._idxConfig.UpdateAutoCounter(True)
                Dim idf As SubIndexFile(Of Integer, String) = GetIndexFileForKey(idx)
                If idf IsNot Nothing Then
                    idf.Add(idx, value)
                    If Me._TransactionCounter.Equals(0) Then
                        idf.Update()
                    Else
                        If Not idf.IsInTransaction Then
                            idf.BeginTransaction()
                        End If
                    End If
                End If
                Return idx
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException()
        End If
    End Function

    ''' <summary>
    ''' The counter is re-read from disk, so keys generated by other instances sharing the
    ''' configuration file are included.
    ''' </summary>
    Public Function GetMaxKeyValue() As Integer
        Return Me._idxConfig.RefreshAutoCounter()
    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides Function Remove(ByVal key As Integer, ByVal value As String) As Boolean
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' Inserts the integer quotient key / ChunkSize before the configuration path's extension and
    ''' discards the remainder. With ChunkSize 1000, keys 2000 to 2999 all give 2 and share one
    ''' file, while key 999 gives 0.
    ''' </summary>
    Protected Overrides Function GetFileForKey(ByVal key As Integer) As String
        Dim remainder As Integer = 0
        Return String.Format("{0}{1}{2}", RARuntime.Instance.RAStripExtension(_idxConfig.Path), Math.DivRem(key, _idxConfig.ChunkSize, remainder), IO.Path.GetExtension(_idxConfig.Path))
    End Function

    ''' <summary>
    ''' Runs for Add(key, value) with an explicit key and lifts the stored counter to that key, so
    ''' generated keys stay above it. Example: with 41 stored, Add(100, ...) persists 100 and the
    ''' next Add(value) returns 101.
    ''' </summary>
    Protected Overrides Sub OnAdd(ByVal key As Integer, ByVal value As String)
        If key > GetMaxKeyValue() Then
            _idxConfig.AutoCounter = key
            _idxConfig.UpdateAutoCounter(False)
        End If
        MyBase.OnAdd(key, value)
    End Sub

    Protected Overrides Function CreateNewSubIndexFileInstance(ByVal path As String) As SubIndexFile(Of Integer, String)
        Return New IndexFile(path)
    End Function

    ''' <summary>
    ''' Represents one sub-index file. The keys added and deleted since the last write are kept
    ''' apart so they can be merged into whatever the file holds by then.
    ''' </summary>
    Public Class IndexFile
        Inherits SubIndexFile(Of Integer, String)

        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub

        Private _Index As SerializableDictionary(Of Integer, String)
        Private Property Index() As SerializableDictionary(Of Integer, String)
            Get
                Return _Index
            End Get
            Set(ByVal value As SerializableDictionary(Of Integer, String))
                _Index = value
            End Set
        End Property

        Private _listAdded As New List(Of Integer)(10)
        Private _listdeleted As New List(Of Integer)(10)

        Public Overrides Function ContainsKey(ByVal key As Integer) As Boolean
            Return Me.Index.ContainsKey(key)
        End Function

        Protected Overrides Function OnTryGetValue(ByVal key As Integer, ByRef value As String) As Boolean
            Return Me.Index.TryGetValue(key, value)
        End Function

        ''' <summary>
        ''' The first call loads the file or creates an empty one, retrying the creation until it
        ''' succeeds. Later calls reload only while the file's transaction counter is 0, so pending
        ''' changes inside a transaction are kept.
        ''' </summary>
        Protected Overrides Sub OnRefresh()
            If Me.Index IsNot Nothing Then
                Try
                    If _TransactionCounter = 0 Then
                        If IO.File.Exists(_path) Then
                            Me.Index = XMLFileSerialization.DeserializeType(Of SerializableDictionary(Of Integer, String))(_path)
                        End If
                    End If
                Catch ex As Exception
                    Throw
                End Try
            Else
                If IO.File.Exists(_path) Then
                    Me.Index = XMLFileSerialization.DeserializeType(Of SerializableDictionary(Of Integer, String))(_path)
                Else
                    Do
                        Me.Index = New SerializableDictionary(Of Integer, String)
                        Try
                            XMLFileSerialization.SerializeType(Of SerializableDictionary(Of Integer, String))(Me.Index, _path)
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                            Continue Do
                        End Try
                        Exit Do
                    Loop
                End If
            End If
        End Sub
        ''' <summary>
        ''' Merges pending changes into the file's current content instead of overwriting it, so
        ''' entries written by other instances survive. Added keys take their in-memory value and
        ''' replace stored ones, and deleted keys are removed if present.
        ''' </summary>
        Protected Overrides Sub OnUpdate(ByVal fs As IO.Stream)
            If fs IsNot Nothing Then
                Dim newIndex As SerializableDictionary(Of Integer, String) = Nothing
                newIndex = XMLFileSerialization.DeserializeType(Of SerializableDictionary(Of Integer, String))(fs)
                If newIndex Is Nothing Then
                    newIndex = New SerializableDictionary(Of Integer, String)
                End If
                For Each key As Integer In _listAdded
                    If Not newIndex.ContainsKey(key) Then
                        Try
                            newIndex.Add(key, Me.Index(key))
                        Catch ex As Exception
                            Throw
                        End Try
                        Continue For
                    End If
                    newIndex(key) = Me.Index(key)
                Next
                For Each key As Integer In _listdeleted
                    If newIndex.ContainsKey(key) Then
                        newIndex.Remove(key)
                    End If
                Next
                ' Truncating before writing ensures a shorter result leaves no trailing bytes of
                ' the old XML.
                fs.Seek(0, System.IO.SeekOrigin.Begin)
                fs.SetLength(0)
                XMLFileSerialization.SerializeType(Of SerializableDictionary(Of Integer, String))(newIndex, fs)
                Me.Index = newIndex

                ' The lists are cleared only after a successful write, so a failed write keeps the
                ' pending changes for the next update.
                _listdeleted.Clear()
                _listAdded.Clear()
            End If
        End Sub

        Protected Overrides Sub OnAdd(ByVal key As Integer, ByVal value As String)
            If Me.Index.ContainsKey(key) Then
                Me.Index.Remove(key)
            End If
            Me.Index.Add(key, value)
            If Not _listAdded.Contains(key) Then
                _listAdded.Add(key)
            End If
            If _listdeleted.Contains(key) Then
                _listdeleted.Remove(key)
            End If
        End Sub

        ''' <summary>
        ''' Returns False when the key is not in memory. A key added since the last write is only
        ''' dropped from the pending additions; any other key is queued for deletion.
        ''' </summary>
        Protected Overrides Function OnRemove(ByVal key As Integer) As Boolean
            If Me.Index.Remove(key) Then
                If _listAdded.Contains(key) Then
                    _listAdded.Remove(key)
                Else
                    _listdeleted.Add(key)
                End If
                Return True
            End If
            Return False
        End Function
    End Class

End Class
End Namespace
