' Serves as the base for indexes whose entries are spread over several files, each wrapped in a
' SubIndexFile that the subclass's GetFileForKey selects. GetIndexFileForKey caches these wrappers
' in _IndexFiles, and every public operation runs under one ReaderWriterLock with a timeout. Reads
' consult the cached content first and refresh from disk once on a miss. Writes update the
' sub-file immediately when no transaction is open. Otherwise the sub-file is enlisted and written
' when the outermost WriteChanges brings the transaction counter back to zero.
Imports System.Threading

Namespace Data
Public MustInherit Class MultiSubIndeces(Of TKey, TValue)
    Implements galvolin.bu.dms.Data.DataSources.ITransaction

    ''' <summary>
    ''' Nesting depth of open transactions. Any value above 0 defers writes to WriteChanges.
    ''' </summary>
    Protected _TransactionCounter As Integer = 0
    Protected _path As String
    Protected _ReaderWriterLock As New Threading.ReaderWriterLock
    ''' <summary>
    ''' The setting is in seconds and is converted to milliseconds here, so 30 gives 30000 ms.
    ''' </summary>
    Protected _timeout As Integer = Main.Settings.iCommandTimeout * 1000

    Public Sub New(ByVal path As String)
        _path = path
    End Sub

    Public Sub Add(ByVal key As TKey, ByVal value As TValue)
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                OnAdd(key, value)
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException
        End If
    End Sub

    Public Overridable Function Remove(ByVal key As TKey) As Boolean
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                Return OnRemove(key)
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException
        End If
    End Function

    ''' <summary>
    ''' A miss in the cached content may only mean the file changed on disk since it was loaded, so
    ''' the sub-file is refreshed once and asked again. If there is no sub-file, the result is
    ''' False.
    ''' </summary>
    Public Function ContainsKey(ByVal key As TKey) As Boolean
        _ReaderWriterLock.AcquireReaderLock(_timeout)
        If _ReaderWriterLock.IsReaderLockHeld Then
            Try
                Dim idx As SubIndexFile(Of TKey, TValue) = GetIndexFileForKey(key)
                If idx IsNot Nothing Then
                    If idx.ContainsKey(key) Then
                        Return True
                    Else
                        idx.Refresh()
                        Return idx.ContainsKey(key)
                    End If
                End If
                Return False
            Finally
                _ReaderWriterLock.ReleaseReaderLock()
            End Try
        Else
            Throw New TimeoutException
        End If
    End Function

    ''' <summary>
    ''' Follows the same refresh-once-on-miss pattern as ContainsKey. The value is left untouched
    ''' when no sub-file exists.
    ''' </summary>
    Public Overridable Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean
        _ReaderWriterLock.AcquireReaderLock(_timeout)
        Dim result As Boolean = False
        If _ReaderWriterLock.IsReaderLockHeld Then
            Try
                Dim idx As SubIndexFile(Of TKey, TValue) = GetIndexFileForKey(key)
                If idx IsNot Nothing Then
                    If idx IsNot Nothing Then
                        result = idx.TryGetValue(key, value)
                        If Not result Then
                            idx.Refresh()
                            result = idx.TryGetValue(key, value)
                        End If
                    End If
                End If
            Finally
                _ReaderWriterLock.ReleaseReaderLock()
            End Try
        Else
            Throw New TimeoutException
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is still absent after the refresh, or when no sub-file exists.
    ''' </summary>
    Public Function GetValues(ByVal key As TKey) As List(Of TValue)
        _ReaderWriterLock.AcquireReaderLock(_timeout)
        Dim result As List(Of TValue) = Nothing
        If _ReaderWriterLock.IsReaderLockHeld Then
            Try
                Dim idx As SubIndexFile(Of TKey, TValue) = GetIndexFileForKey(key)
                If idx IsNot Nothing Then
                    result = idx.GetValues(key)
                    If result Is Nothing Then
                        idx.Refresh()
                        result = idx.GetValues(key)
                    End If
                End If
            Finally
                _ReaderWriterLock.ReleaseReaderLock()
            End Try
        Else
            Throw New TimeoutException()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Result entries line up with keys by position and may be Nothing. The per-key calls take the
    ''' reader lock again while it is already held, and ReaderWriterLock allows this nesting on the
    ''' same thread.
    ''' </summary>
    Public Function GetValues(ByVal keys As TKey()) As List(Of TValue)()
        Dim result As New List(Of List(Of TValue))

        _ReaderWriterLock.AcquireReaderLock(_timeout)
        If _ReaderWriterLock.IsReaderLockHeld Then
            Try
                For Each key As TKey In keys
                    result.Add(GetValues(key))
                Next
                Return result.ToArray
            Finally
                _ReaderWriterLock.ReleaseReaderLock()
            End Try
        Else
            Throw New TimeoutException()
        End If

    End Function

    ''' <summary>
    ''' The counter is not changed under the lock, so Interlocked keeps concurrent increments from
    ''' being lost.
    ''' </summary>
    Public Sub BeginTransaction() Implements galvolin.bu.dms.Data.DataSources.ITransaction.BeginTransaction
        Interlocked.Increment(_TransactionCounter)
    End Sub

    ''' <summary>
    ''' Each call closes one nesting level, and only the call that reaches 0 writes every enlisted
    ''' sub-file. Example: after BeginTransaction twice, the first WriteChanges leaves 1 and writes
    ''' nothing; the second WriteChanges writes.
    ''' </summary>
    Public Sub WriteChanges() Implements galvolin.bu.dms.Data.DataSources.ITransaction.WriteChanges
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                Dim newValue As Integer = Interlocked.Decrement(_TransactionCounter)
                If newValue = 0 Then
                    For Each kvp As KeyValuePair(Of String, SubIndexFile(Of TKey, TValue)) In _IndexFiles
                        If kvp.Value.IsInTransaction Then
                            kvp.Value.WriteChanges()
                        End If
                    Next
                End If
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException()
        End If
    End Sub

    ''' <summary>
    ''' Discards all nesting levels at once and rolls back each enlisted sub-file. It then empties
    ''' the cache, so later access creates fresh sub-file instances.
    ''' </summary>
    Public Sub Rollback() Implements galvolin.bu.dms.Data.DataSources.ITransaction.Rollback
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                Interlocked.Exchange(_TransactionCounter, 0)
                For Each kvp As KeyValuePair(Of String, SubIndexFile(Of TKey, TValue)) In _IndexFiles
                    If kvp.Value.IsInTransaction Then
                        kvp.Value.Rollback()
                    End If
                Next
                _IndexFiles.Clear()
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException()
        End If
    End Sub

    ''' <summary>
    ''' Commits every cached sub-file, whether enlisted or not, and leaves the transaction counter
    ''' unchanged.
    ''' </summary>
    Public Sub Commit() Implements galvolin.bu.dms.Data.DataSources.ITransaction.Commit
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                For Each kvp As KeyValuePair(Of String, SubIndexFile(Of TKey, TValue)) In _IndexFiles
                    kvp.Value.Commit()
                Next
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException()
        End If
    End Sub

    Public Function IsInTransaction() As Boolean Implements galvolin.bu.dms.Data.DataSources.ITransaction.IsInTransaction
        _ReaderWriterLock.AcquireReaderLock(_timeout)
        If _ReaderWriterLock.IsReaderLockHeld Then
            Try
                Return _TransactionCounter > 0
            Finally
                _ReaderWriterLock.ReleaseReaderLock()
            End Try
        Else
            Throw New TimeoutException()
        End If
    End Function

    ''' <summary>
    ''' Shared write path: it applies the change to the sub-file, then writes it now if no
    ''' transaction is open. Otherwise it enlists the sub-file once so that WriteChanges or Rollback
    ''' can reach it.
    ''' </summary>
    Protected Overridable Sub OnAdd(ByVal key As TKey, ByVal value As TValue)
        Dim idx As SubIndexFile(Of TKey, TValue) = GetIndexFileForKey(key)
        If idx IsNot Nothing Then
            idx.Add(key, value)
            If Me._TransactionCounter.Equals(0) Then
                idx.Update()
            Else
                If Not idx.IsInTransaction Then
                    idx.BeginTransaction()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same deferral rule as OnAdd. It returns the sub-file's result, or False when there
    ''' is no sub-file.
    ''' </summary>
    Protected Overridable Function OnRemove(ByVal key As TKey) As Boolean
        Dim idx As SubIndexFile(Of TKey, TValue) = GetIndexFileForKey(key)
        If idx IsNot Nothing Then
            Dim result As Boolean = idx.Remove(key)
            If Me._TransactionCounter.Equals(0) Then
                idx.Update()
            Else
                If Not idx.IsInTransaction Then
                    idx.BeginTransaction()
                End If
            End If
            Return result
        End If
        Return False
    End Function


    ''' <summary>
    ''' Works like OnRemove(key) but passes the value on to the sub-file's Remove(key, value).
    ''' </summary>
    Protected Overridable Function OnRemove(ByVal key As TKey, ByVal value As TValue) As Boolean
        Dim idx As SubIndexFile(Of TKey, TValue) = GetIndexFileForKey(key)
        If idx IsNot Nothing Then
            Dim result As Boolean = idx.Remove(key, value)
            If Me._TransactionCounter.Equals(0) Then
                idx.Update()
            Else
                If Not idx.IsInTransaction Then
                    idx.BeginTransaction()
                End If
            End If
            Return result
        End If
        Return False
    End Function
    Public Overridable Function Remove(ByVal key As TKey, ByVal value As TValue) As Boolean
        _ReaderWriterLock.AcquireWriterLock(_timeout)
        If _ReaderWriterLock.IsWriterLockHeld Then
            Try
                Return OnRemove(key, value)
            Finally
                _ReaderWriterLock.ReleaseWriterLock()
            End Try
        Else
            Throw New TimeoutException
        End If
    End Function

    ''' <summary>
    ''' Returns the cached wrapper for the key's file, or creates one. Outside a transaction, once
    ''' the cache holds six or more entries, the first enumerated entry is dropped before adding.
    ''' Inside a transaction nothing is dropped, because enlisted sub-files must stay reachable for
    ''' WriteChanges and Rollback.
    ''' </summary>
    Protected Overridable Function GetIndexFileForKey(ByVal key As TKey) As SubIndexFile(Of TKey, TValue)
        Dim file As String = GetFileForKey(key)
        Dim idx As SubIndexFile(Of TKey, TValue) = Nothing
        If Not _IndexFiles.TryGetValue(file, idx) Then
            idx = CreateNewSubIndexFileInstance(file)
            If Me._TransactionCounter.Equals(0) AndAlso
               _IndexFiles.Count > 5 Then
                _IndexFiles.Remove(_IndexFiles.First.Key)
            End If
            _IndexFiles.Add(file, idx)
        End If
        Return idx
    End Function

    Protected MustOverride Function GetFileForKey(ByVal key As TKey) As String

    Protected _IndexFiles As New Dictionary(Of String, SubIndexFile(Of TKey, TValue))

    Protected MustOverride Function CreateNewSubIndexFileInstance(ByVal path As String) As SubIndexFile(Of TKey, TValue)

End Class
End Namespace
