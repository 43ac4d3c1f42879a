Imports System.Threading
Namespace Data
  ''' <summary>
  ''' Base for an index kept in one file at _path. Every public entry point takes _ReaderWriterLock
  ''' for up to _timeout milliseconds and throws TimeoutException when the lock is not held
  ''' afterwards, so the On* overrides always run with the lock held.
  ''' </summary>
  Public MustInherit Class SubIndexFile(Of TKey, TValue)
    Implements galvolin.bu.dms.Data.DataSources.ITransaction

#Region "Member Variables"
    Protected _path As String
    Private _fileTransaction As FileTransaction
    Private _ReaderWriterLock As New ReaderWriterLock
    ''' <summary>
    ''' The setting is multiplied by 1000 because ReaderWriterLock takes milliseconds, so a setting
    ''' of 30 gives 30000. It is read once per instance, at construction.
    ''' </summary>
    Protected _timeout As Integer = Main.Settings.iCommandTimeout * 1000
    ''' <summary>
    ''' Nesting depth of BeginTransaction calls. WriteChanges writes only when it brings this back
    ''' to zero.
    ''' </summary>
    Protected _TransactionCounter As Integer = 0
#End Region


#Region "Constructors"

    Public Sub New(ByVal path As String)
      _path = path
      ' This runs OnRefresh before any derived constructor body, so overrides see their own fields
      ' still at default values.
      Refresh()
    End Sub
#End Region

#Region "Abstract Functions"
    Protected MustOverride Sub OnAdd(ByVal key As TKey, ByVal value As TValue)

    Protected MustOverride Function OnRemove(ByVal key As TKey) As Boolean

    Public MustOverride Function ContainsKey(ByVal key As TKey) As Boolean

    Protected MustOverride Sub OnRefresh()

    Protected MustOverride Sub OnUpdate(ByVal fs As IO.Stream)
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Versucht, einen angeforderten Wert zum übergebenen Indexbegriff zu finden und zurückzugeben.
    ''' </summary>
    ''' <param name="key">Indexbegriff, zu dem der Wert gesucht wird.</param>
    ''' <param name="value">Parameter für die Rückgabe des Wertes. Muß als ByRef übergeben werden.</param>
    ''' <returns>true, wenn der Index und der Wert gefunden wurden; ansonsten false.</returns>
    ''' <remarks></remarks>
    Protected Overridable Function OnTryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean
      Return False
    End Function

    ''' <summary>
    ''' Entfernt einen Indexbegriffs/Wert-Paar aus dem Index.
    ''' </summary>
    ''' <param name="key">Indexbegriff.</param>
    ''' <param name="value">Wert, der zum Indexbegriff gehört und aus dem Index entfernt werden soll.</param>
    ''' <returns>true, wenn der Begriff existierte und aus dem Index entfernt wurde; ansonsten false.</returns>
    ''' <remarks></remarks>
    Protected Overridable Function OnRemove(ByVal key As TKey, ByVal value As TValue) As Boolean
      Return False
    End Function
    ''' <summary>
    ''' Reached from GetValues with the reader lock already held. TryGetValue takes that lock again,
    ''' which ReaderWriterLock allows on the same thread. A missing key yields Nothing, not an empty
    ''' list.
    ''' </summary>
    Protected Overridable Function OnGetValues(ByVal key As TKey) As List(Of TValue)
      Dim result As List(Of TValue)
      Dim _value As TValue = Nothing

      If TryGetValue(key, _value) Then
        result = New List(Of TValue)(New TValue() {_value})
      Else
        result = Nothing
      End If

      Return result
    End Function

    Public Overridable Sub Add(ByVal key As TKey, ByVal value As TValue)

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
      Dim result As Boolean = False
      _ReaderWriterLock.AcquireWriterLock(_timeout)

      If _ReaderWriterLock.IsWriterLockHeld Then
        Try
          result = OnRemove(key)
        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If
      Return result

    End Function

    ''' <summary>
    ''' Entfernt einen Indexbegriffs/Wert-Paar aus dem Index.
    ''' </summary>
    ''' <param name="key">Indexbegriff.</param>
    ''' <param name="value">Wert, der zum Indexbegriff gehört und aus dem Index entfernt werden soll.</param>
    ''' <returns>true, wenn der Begriff existierte und aus dem Index entfernt wurde; ansonsten false.</returns>
    ''' <remarks></remarks>
    Public Overridable Function Remove(ByVal key As TKey, ByVal value As TValue) As Boolean
      Dim result As Boolean = False
      _ReaderWriterLock.AcquireWriterLock(_timeout)

      If _ReaderWriterLock.IsWriterLockHeld Then
        Try
          result = OnRemove(key, value)
        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If
      Return result

    End Function

    ''' <summary>
    ''' Versucht, einen angeforderten Wert zum übergebenen Indexbegriff zu finden und zurückzugeben.
    ''' </summary>
    ''' <param name="key">Indexbegriff, zu dem der Wert gesucht wird.</param>
    ''' <param name="value">Parameter für die Rückgabe des Wertes. Muß als ByRef übergeben werden.</param>
    ''' <returns>true, wenn der Index und der Wert gefunden wurden; ansonsten false.</returns>
    ''' <remarks></remarks>
    Public Overridable Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean

      Dim bolResult As Boolean = False
      _ReaderWriterLock.AcquireReaderLock(_timeout)

      If _ReaderWriterLock.IsReaderLockHeld Then
        Try
          bolResult = OnTryGetValue(key, value)
        Finally
          _ReaderWriterLock.ReleaseReaderLock()
        End Try
      Else
        Throw New TimeoutException
      End If
      Return bolResult
    End Function

    ''' <summary>
    ''' Gibt alle Werte zum übergebenen Schlüsselbegriff zurück. 
    ''' </summary>
    ''' <param name="key">Indexbegriff</param>
    ''' <returns>Liste (generisch List(Of TValue)) aller Werte, die zum angegebenen Schlüsselbegriff vorhanden sind,
    ''' oder Nothing, wenn der angeforderte Begriff nicht gefunden wurde.</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetValues(ByVal key As TKey) As List(Of TValue)
      Dim result As List(Of TValue)

      _ReaderWriterLock.AcquireReaderLock(_timeout)

      If _ReaderWriterLock.IsReaderLockHeld Then
        Try
          result = OnGetValues(key)
        Finally
          _ReaderWriterLock.ReleaseReaderLock()
        End Try
      Else
        Throw New TimeoutException
      End If
      Return result

    End Function

    ''' <summary>
    ''' Gleicht diesen Index mit den physikalischen Daten auf der Festplatte mit Hilfe eines Dateischlosses ab.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Refresh()

      _ReaderWriterLock.AcquireWriterLock(_timeout)

      If _ReaderWriterLock.IsWriterLockHeld Then
        Try
          OnRefresh()
        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If

    End Sub

    ''' <summary>
    ''' Speichert die aktuell bekannten Änderungen an diesem Index auf die Festplatte mit Hilfe eines Dateischlosses. 
    ''' </summary>
    Public Sub Update()
      _ReaderWriterLock.AcquireWriterLock(_timeout)

      If _ReaderWriterLock.IsWriterLockHeld Then
        Try
          ' Writes the current state straight to the file, without a FileTransaction and
          ' regardless of the transaction counter. FileShare.Read lets readers open the file
          ' meanwhile.
          Using fs = Streams.CreateFileStream(_path, 4096, IO.FileAccess.ReadWrite, IO.FileShare.Read, IO.FileOptions.WriteThrough, _path, "Indexspeicherung")
            OnUpdate(fs)
          End Using
        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If

    End Sub

    ''' <summary>
    ''' Beginnt die Transaktion auf diesem Index.
    ''' </summary>
    Public Overridable Sub BeginTransaction() Implements galvolin.bu.dms.Data.DataSources.ITransaction.BeginTransaction
      ' Takes no lock. Only WriteChanges, under the writer lock, decrements.
      Interlocked.Increment(_TransactionCounter)
    End Sub

    ''' <summary>
    ''' Begeht die Transaktion.
    ''' </summary>
    Public Overridable Sub Commit() Implements galvolin.bu.dms.Data.DataSources.ITransaction.Commit
      _ReaderWriterLock.AcquireWriterLock(_timeout)
      If _ReaderWriterLock.IsWriterLockHeld Then

        Try
          ' Nothing to do when no WriteChanges has reached depth zero since the last Commit or
          ' Rollback. Clearing the field makes a second Commit a no-op.
          If _fileTransaction IsNot Nothing Then
            _fileTransaction.Commit()
            _fileTransaction = Nothing
          End If

        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If
    End Sub

    ''' <summary>
    ''' Sichert die Änderungen dieses Indexes.
    ''' </summary>
    Public Overridable Sub WriteChanges() Implements galvolin.bu.dms.Data.DataSources.ITransaction.WriteChanges
      _ReaderWriterLock.AcquireWriterLock(_timeout)

      If _ReaderWriterLock.IsWriterLockHeld Then
        Try
          ' Example: after two BeginTransaction calls, the first WriteChanges takes 2 to 1 and
          ' writes nothing, and the second takes 1 to 0 and writes. Without a matching
          ' BeginTransaction the counter drops below zero and nothing is written.
          If Interlocked.Decrement(_TransactionCounter) = 0 Then
            ' The new transaction stays in _fileTransaction until Commit or Rollback. OnUpdate
            ' writes into its stream, not directly into the file at _path.
            _fileTransaction = New FileTransaction(_path)
            _fileTransaction.BeginTransaction()

            OnUpdate(_fileTransaction.ReadWriteStream)

            _fileTransaction.WriteChanges()
          End If
        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If
    End Sub
    ''' <summary>
    ''' Gibt zurück, ob dieser Index sich in einer Transaktion befindet.
    ''' </summary>
    ''' <returns></returns>  
    Public Function IsInTransaction() As Boolean Implements galvolin.bu.dms.Data.DataSources.ITransaction.IsInTransaction
      Dim bolResult As Boolean
      _ReaderWriterLock.AcquireReaderLock(_timeout)
      If _ReaderWriterLock.IsReaderLockHeld Then
        Try
          ' True while BeginTransaction calls outnumber WriteChanges calls.
          bolResult = _TransactionCounter > 0
        Finally
          _ReaderWriterLock.ReleaseReaderLock()
        End Try
      Else
        Throw New TimeoutException
      End If
      Return bolResult

    End Function

    ''' <summary>
    ''' Rollt die Transaktion auf diesem Index zurück.
    ''' </summary>
    Public Overridable Sub Rollback() Implements galvolin.bu.dms.Data.DataSources.ITransaction.Rollback
      _ReaderWriterLock.AcquireWriterLock(_timeout)
      If _ReaderWriterLock.IsWriterLockHeld Then
        Try
          If _fileTransaction IsNot Nothing Then
            _fileTransaction.Rollback()
          End If
          ' The counter is left as is, so depth from unmatched BeginTransaction calls survives a
          ' rollback.
          _fileTransaction = Nothing
        Finally
          _ReaderWriterLock.ReleaseWriterLock()
        End Try
      Else
        Throw New TimeoutException
      End If
    End Sub
#End Region

  End Class
End Namespace
