' Keeps a whole key/value index in memory, loaded from one XML file, and exposes it as an
' IDictionary. _dic holds the working contents, and _dicChanged records for each key whether it
' was added, updated or deleted since loading, together with its value. Add, Remove and
' TryGetValue go through the SubIndexFile lock wrappers into OnAdd, OnRemove and OnTryGetValue.
' OnRefresh reloads the file and re-bases the pending changes on it. OnUpdate applies those
' changes to _dic and serializes _dic into the stream that the base class opens.
Imports System.Collections.Generic

Namespace Data
  ''' <summary>
  ''' Repräsentiert eine Datenhaltung im Speicher, die über eine einzige Datei gespeichert wird.
  ''' </summary>
  ''' <typeparam name="TKey">Typ des Indexbegriffes</typeparam>
  ''' <typeparam name="TValue">Typ, der in diesem Index gespeichert wird.</typeparam>
  ''' <remarks></remarks>
  Partial Public Class SingleFileDictionary(Of TKey, TValue)
    Inherits SubIndexFile(Of TKey, TValue)
    Implements IDictionary(Of TKey, TValue)

#Region "Member Variables"
    ''' <summary>
    ''' Working copy as read from the file, plus local edits; CopyTo, Count, Keys, Values, the
    ''' enumerators and the Item getter all report from here.
    ''' </summary>
    Private _dic As SerializableDictionary(Of TKey, TValue)
    ''' <summary>
    ''' Pending change per key, with First as the change type and Second as the value; ContainsKey
    ''' checks this before _dic, so a DeleteData entry hides a key.
    ''' </summary>
    Private _dicChanged As Dictionary(Of TKey, Pair(Of DataSources.DataChangeType, TValue))
    Private _Seperator As String = vbTab
    Public ReadOnly _comparer As IComparer(Of TKey)
    ''' <summary>
    ''' Stays False while the base constructor runs its own Refresh, because _comparer is not
    ''' assigned yet at that point; the derived constructor then enables it and loads.
    ''' </summary>
    Private _refreshEnabled As Boolean
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initialisiert eine neue Instanz dieser Klasse.
    ''' </summary>
    ''' <param name="path">zugrunde liegender Dateipfad für diesen Index</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal path As String)
      Me.New(path, Nothing)
    End Sub

    ''' <summary>
    ''' Initialisiert eine neue Instanz dieser Klasse.
    ''' </summary>
    ''' <param name="path">zugrunde liegender Dateipfad für diesen Index</param>
    ''' <param name="comparer">zu verwendener IComparer zum Sortieren.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal path As String, ByVal comparer As System.Collections.Generic.IComparer(Of TKey))
      MyBase.New(path)
      _comparer = comparer
      _refreshEnabled = True
      ' This is the real load; if the file does not exist or no stream was opened, _dicChanged is
      ' still Nothing afterwards, hence the check below.
      Refresh()
      If _dicChanged Is Nothing Then
        _dicChanged = New Dictionary(Of TKey, Pair(Of DataSources.DataChangeType, TValue))
      End If
    End Sub

#End Region

#Region "Protected Functions"
    Public Overrides Function ContainsKey(ByVal key As TKey) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).ContainsKey
      Dim idxPair As Pair(Of galvolin.bu.dms.Data.DataSources.DataChangeType, TValue) = Nothing
      Dim bolReturn As Boolean = False
      ' A pending change decides the answer by itself; _dic is consulted only for keys without
      ' one.
      If _dicChanged.TryGetValue(key, idxPair) Then
        If Not idxPair.First = Data.DataSources.DataChangeType.DeleteData Then
          bolReturn = True
        End If
      Else
        bolReturn = _dic.ContainsKey(key)
      End If
      Return bolReturn
    End Function

    Protected Overrides Sub OnAdd(ByVal key As TKey, ByVal value As TValue)
      Dim idxPair As Pair(Of galvolin.bu.dms.Data.DataSources.DataChangeType, TValue) = Nothing
      ' A pending entry other than DeleteData means the key is already present as new or updated,
      ' so adding it again fails.
      If _dicChanged.TryGetValue(key, idxPair) Then
        If Not idxPair.First = galvolin.bu.dms.Data.DataSources.DataChangeType.DeleteData Then
          Throw New Exceptions.KeyAlreadyExistsException
        End If
        ' Re-adding a deleted key reuses the pending entry, which becomes UpdateData if _dic still
        ' holds the key and NewData otherwise; _dic itself is not written in this branch.
        idxPair.Second = value
        If _dic.ContainsKey(key) Then
          idxPair.First = DataSources.DataChangeType.UpdateData
        Else
          idxPair.First = DataSources.DataChangeType.NewData
        End If

      Else
        If _dic.ContainsKey(key) Then
          Throw New Exceptions.KeyAlreadyExistsException
        End If
        ' A fresh key is recorded as NewData and also put into _dic so that reads see it at once.
        _dicChanged.Add(key, New Pair(Of DataSources.DataChangeType, TValue)(DataSources.DataChangeType.NewData, value))
        _dic.Add(key, value)
      End If
    End Sub

    Protected Overrides Function OnRemove(ByVal key As TKey) As Boolean
      Dim bolReturn As Boolean = False
      Dim idxChangePair As Pair(Of galvolin.bu.dms.Data.DataSources.DataChangeType, TValue) = Nothing
      ' Only keys held in _dic can be removed; for any other key the result is False and
      ' _dicChanged is untouched.
      If _dic.ContainsKey(key) Then
        If _dicChanged.TryGetValue(key, idxChangePair) Then
          Select Case idxChangePair.First
            Case galvolin.bu.dms.Data.DataSources.DataChangeType.DeleteData
              'Nothing to do...
            Case galvolin.bu.dms.Data.DataSources.DataChangeType.UpdateData
              idxChangePair.First = DataSources.DataChangeType.DeleteData 'change unsaved changes
            Case galvolin.bu.dms.Data.DataSources.DataChangeType.NewData
              ' A key with a pending NewData entry raises an exception instead of being removed.
              Throw New Exception("Implementierungsfehler in PlainTextIndex.OnRemove")
          End Select
        Else
          ' First removal of a key loaded from the file keeps its current value under a DeleteData
          ' mark, so OnUpdate and OnRefresh can still act on it.
          _dicChanged.Add(key, New Pair(Of DataSources.DataChangeType, TValue)(DataSources.DataChangeType.DeleteData, _dic(key)))
        End If
        bolReturn = _dic.Remove(key)
      End If
      Return bolReturn
    End Function

    Protected Overrides Function OnTryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean
      ' Reads _dic only, not _dicChanged; the base TryGetValue wraps this call in a reader lock.
      Return _dic.TryGetValue(key, value)
    End Function

#End Region

#Region "XML Serialization / Deserialization"

    Protected Overridable Sub Serialize(ByVal fs As IO.Stream)
      ' Writes all of _dic as XML, not only the changed entries.
      XMLFileSerialization.SerializeType(_dic, fs)
    End Sub

    Protected Overridable Function Deserialize(ByVal fs As IO.Stream) As SerializableDictionary(Of TKey, TValue)
      Dim dic As SerializableDictionary(Of TKey, TValue)
      Dim dicSorted As SerializableDictionary(Of TKey, TValue)
      dic = XMLFileSerialization.DeserializeType(Of SerializableDictionary(Of TKey, TValue))(fs)
      ' With a comparer, the loaded entries are copied into a dictionary built with _comparer and
      ' the temporary one is cleared; without one, the deserialized instance is returned as it is.
      If _comparer IsNot Nothing Then
        dicSorted = New SerializableDictionary(Of TKey, TValue)(_comparer)
        For Each kvp As KeyValuePair(Of TKey, TValue) In dic
          dicSorted.Add(kvp.Key, kvp.Value)
        Next
        dic.Clear()
      Else
        dicSorted = dic
      End If
      Return dicSorted
    End Function

#End Region

#Region "Overrides Functions"
    ''' <summary>
    ''' The base Refresh calls this under the writer lock; it does nothing while _refreshEnabled is
    ''' False.
    ''' </summary>
    Protected Overrides Sub OnRefresh()
      Dim fs As IO.Stream = Nothing

      If _refreshEnabled Then
        If IO.File.Exists(_path) Then
          Try
            ' Opened read-only while other readers and writers stay allowed, so a concurrent
            ' writer does not block the reload.
            fs = Streams.CreateReadOnlyFileStream(_path, 4096, IO.FileShare.ReadWrite, IO.FileOptions.SequentialScan, _path, "Index Lesen")
            If fs IsNot Nothing Then
              _dic = Deserialize(fs)

              ' A Nothing result is replaced by an empty dictionary so that later calls never meet
              ' Nothing.
              If _dic Is Nothing Then
                If _comparer IsNot Nothing Then
                  _dic = New SerializableDictionary(Of TKey, TValue)(_comparer)
                Else
                  _dic = New SerializableDictionary(Of TKey, TValue)
                End If
              End If


              If _dicChanged Is Nothing Then
                _dicChanged = New Dictionary(Of TKey, Pair(Of DataSources.DataChangeType, TValue))
              Else
                ' Keys to drop are collected first and removed after the loop, because _dicChanged
                ' cannot be modified while it is being enumerated.
                Dim lstRemoved As New LinkedList(Of TKey)
                For Each kvp As KeyValuePair(Of TKey, Pair(Of DataSources.DataChangeType, TValue)) In _dicChanged
                  ' Re-bases pending changes on the fresh file. Example: pending {A: DeleteData,
                  ' B: UpdateData, C: NewData} against a file holding only C gives these results:
                  ' A is already gone and is dropped, B becomes NewData because the file lacks it,
                  ' and C becomes UpdateData because the file has it.
                  If _dic.ContainsKey(kvp.Key) = False Then

                    Select Case kvp.Value.First
                      Case DataSources.DataChangeType.DeleteData
                        lstRemoved.AddFirst(kvp.Key)
                      Case DataSources.DataChangeType.UpdateData
                        kvp.Value.First = DataSources.DataChangeType.NewData
                    End Select

                  Else
                    Select Case kvp.Value.First
                      Case DataSources.DataChangeType.NewData
                        kvp.Value.First = DataSources.DataChangeType.UpdateData
                      Case DataSources.DataChangeType.DeleteData
                        ' A local deletion of a key that the file still contains is applied to the
                        ' reloaded _dic, so the key stays hidden.
                        _dic.Remove(kvp.Key)
                      Case DataSources.DataChangeType.UpdateData
                        'Nothing to Do: Plain Text Index has no update encode
                    End Select
                  End If
                Next
                For Each removedKey As TKey In lstRemoved
                  _dicChanged.Remove(removedKey)
                Next


              End If

            End If
          Catch ex As Exception
            ' Read errors are reported through Tools.ErrorMessage and rethrown wrapped in
            ' RADMSException; the Finally block closes the stream either way.
            Tools.ErrorMessage(ex, True)
            Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Lesen der XML-Datei.", ex)
          Finally
            If fs IsNot Nothing Then
              fs.Close()
              fs.Dispose()
            End If
          End Try
        End If

        ' When the file does not exist, an existing _dic is kept; only a missing one is replaced
        ' by an empty dictionary.
        If _dic Is Nothing Then
          If _comparer IsNot Nothing Then
            _dic = New SerializableDictionary(Of TKey, TValue)(_comparer)
          Else
            _dic = New SerializableDictionary(Of TKey, TValue)
          End If
        End If
      End If
    End Sub

    '''' <summary>
    '''' Speichert die aktuell bekannten Änderungen an diesem Index auf die Festplatte mit Hilfe eines Dateischlosses. 
    '''' </summary>
    Protected Overrides Sub OnUpdate(ByVal fs As IO.Stream)
      ' Replays each pending change onto _dic before writing. DeleteData removes the key, NewData
      ' adds it only if absent, and UpdateData replaces it by Remove followed by Add. _dicChanged
      ' itself is left unchanged.
      For Each kvp As System.Collections.Generic.KeyValuePair(Of TKey, Pair(Of galvolin.bu.dms.Data.DataSources.DataChangeType, TValue)) In _dicChanged
        Select Case kvp.Value.First
          Case galvolin.bu.dms.Data.DataSources.DataChangeType.DeleteData
            _dic.Remove(kvp.Key)
          Case galvolin.bu.dms.Data.DataSources.DataChangeType.NewData
            If _dic.ContainsKey(kvp.Key) = False Then
              _dic.Add(kvp.Key, kvp.Value.Second)
            End If
          Case galvolin.bu.dms.Data.DataSources.DataChangeType.UpdateData
            _dic.Remove(kvp.Key)
            _dic.Add(kvp.Key, kvp.Value.Second)
        End Select
      Next

      ' The stream comes from the base class, either from Update or from the FileTransaction in
      ' WriteChanges, both under the writer lock.
      Serialize(fs)

    End Sub
#End Region

#Region "IDictionary<TKey,TValue> Implementation"
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overloads Sub Add(ByVal item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)) Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Add
      Add(item.Key, item.Value)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Clear
      ' Clearing is not offered; entries can be removed only one at a time.
      Throw New NotSupportedException
    End Sub

    Public Sub CopyTo(ByVal array() As System.Collections.Generic.KeyValuePair(Of TKey, TValue), ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).CopyTo
      _dic.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Count
      Get
        Return _dic.Count
      End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).IsReadOnly
      Get
        Return False
      End Get
    End Property

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function Contains(ByVal item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)) As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Contains
      ' The key check honours pending deletions, while the value is compared through the Item
      ' getter, which reads _dic; Object.Equals also accepts Nothing values.
      Return ContainsKey(item.Key) AndAlso Object.Equals(Me.Item(item.Key), item.Value)
    End Function

    Public Overloads Function Remove(ByVal item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)) As Boolean Implements System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).Remove
      ' Removes only when both key and value match; otherwise returns False without touching the
      ' pending changes.
      If Contains(item) Then
        Return Remove(item.Key)
      Else
        Return False
      End If
    End Function

    Public Overrides Sub Add(ByVal key As TKey, ByVal value As TValue) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Add
      ' The base Add takes the writer lock and calls OnAdd, or throws TimeoutException if the lock
      ' is not obtained.
      MyBase.Add(key, value)
    End Sub

    Public Overrides Function Remove(ByVal key As TKey) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Remove
      Return MyBase.Remove(key)
    End Function

    ''' <summary>
    ''' The getter reads _dic directly, and the setter writes both _dic and _dicChanged; neither
    ''' takes the base class lock.
    ''' </summary>
    Public Property Item(ByVal key As TKey) As TValue Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Item
      Get
        Return _dic(key)
      End Get
      Set(ByVal value As TValue)
        Dim nidc As Data.DataSources.DataChangeType = Data.DataSources.DataChangeType.NewData
        Dim idxPair As Pair(Of galvolin.bu.dms.Data.DataSources.DataChangeType, TValue) = Nothing
        ' The change type depends on whether _dic held the key before this assignment: present
        ' gives UpdateData, absent gives NewData.
        If _dic.ContainsKey(key) Then
          nidc = Data.DataSources.DataChangeType.UpdateData
        End If
        _dic(key) = value

        ' An existing pending entry keeps its type, except that DeleteData turns into UpdateData;
        ' its value is replaced in every case. Example: a key removed earlier and then set again
        ' ends up as UpdateData with the new value.
        If _dicChanged.TryGetValue(key, idxPair) Then
          If idxPair.First = Data.DataSources.DataChangeType.DeleteData _
          Then
            idxPair.First = Data.DataSources.DataChangeType.UpdateData
          End If
          idxPair.Second = value
        Else
          _dicChanged.Add(key, New Pair(Of DataSources.DataChangeType, TValue)(nidc, value))
        End If
      End Set
    End Property

    Public ReadOnly Property Keys() As System.Collections.Generic.ICollection(Of TKey) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Keys
      Get
        Return _dic.Keys
      End Get
    End Property

    Public Overrides Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).TryGetValue
      ' The base TryGetValue takes a reader lock and calls OnTryGetValue.
      Return MyBase.TryGetValue(key, value)
    End Function

    Public ReadOnly Property Values() As System.Collections.Generic.ICollection(Of TValue) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Values
      Get
        Return _dic.Values
      End Get
    End Property

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)) Implements System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)).GetEnumerator
      Return _dic.GetEnumerator
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return _dic.GetEnumerator()
    End Function
#End Region



  End Class
End Namespace
