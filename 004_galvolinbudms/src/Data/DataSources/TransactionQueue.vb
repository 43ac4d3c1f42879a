' Collects ITransaction participants in order and drives them as one transaction, with a counter
' for nesting. Only the outermost BeginTransaction starts every member, and WriteChanges writes
' all members once the counter drops back to zero. Commit then commits and clears the members when
' no transaction is open, while Rollback resets the counter, rolls back the members still in a
' transaction and clears the queue. Members added while a transaction is open are started right
' away, so every member is in the same state.
Imports System.Threading.Interlocked
Imports galvolin.common.contracts.Exceptions

Namespace Data.DataSources
    ''' <summary>
    ''' Transaktionsfähige, einfache Queue
    ''' </summary>
    Friend Class TransactionQueue
        Inherits LinkedList(Of ITransaction)
        Implements ITransaction

        ''' <summary>
        ''' Nesting depth, changed only through Interlocked calls. Greater than zero means a
        ''' transaction is open.
        ''' </summary>
        Friend _TransactionCounter As Long = 0
        ''' <summary>
        ''' Members already written. The Finally block appends them back to the queue so Commit or
        ''' Rollback can still reach them.
        ''' </summary>
        Protected Friend _TransactionsWritten As New LinkedList(Of ITransaction)

        Public Overridable Sub Add(transaction As ITransaction)
            If IsInTransaction() AndAlso Not transaction.IsInTransaction() Then
                transaction.BeginTransaction()
            End If
            Me.AddLast(transaction)
        End Sub


        Public Overridable Sub BeginTransaction() Implements ITransaction.BeginTransaction
            ' Only the step from 0 to 1 starts the members. Deeper nesting just raises the
            ' counter.
            If Increment(_TransactionCounter).Equals(1L) Then
                For Each transaction In Me
                    transaction.BeginTransaction()
                Next
            End If
        End Sub

        Public Overridable Sub WriteChanges() Implements ITransaction.WriteChanges
            Try
                Try
                    ' The write happens only when the outermost level ends. Each member is moved
                    ' to the written list as soon as it succeeds, so if one fails, the unwritten
                    ' members stay at the front and the written ones follow after them.
                    If Decrement(_TransactionCounter) = 0 Then
                        Dim Trans As ITransaction
                        While Me.First IsNot Nothing
                            Trans = Me.First.Value
                            Trans.WriteChanges()
                            _TransactionsWritten.AddLast(Trans)
                            Me.RemoveFirst()
                        End While
                    End If
                Finally
                    For Each t In _TransactionsWritten
                        Me.AddLast(t)
                    Next
                End Try
            Catch ex As Exception
                ' Any failure is reported and then rethrown wrapped in RADMSException.
                Tools.ErrorMessage(ex, True)
                Throw New RADMSException(ex.Message, ex)
            End Try

        End Sub

        Public Overridable Sub Rollback() Implements ITransaction.Rollback
            Try
                ' The counter drops to zero regardless of nesting depth, so one Rollback ends
                ' every open level.
                Exchange(_TransactionCounter, 0)
                For Each transaction In Me
                    If transaction.IsInTransaction() Then
                        transaction.Rollback()
                    End If
                Next
                Me.Clear()

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw New RADMSException(ex.Message, ex)
            End Try
        End Sub

        Public Overridable Sub Commit() Implements ITransaction.Commit
            ' Does nothing while a transaction is still open, so Commit must follow the final
            ' WriteChanges.
            If Read(_TransactionCounter).Equals(0L) Then
                For Each transaction In Me
                    transaction.Commit()
                Next
                Me.Clear()
            End If
        End Sub

        Public Function IsInTransaction() As Boolean Implements ITransaction.IsInTransaction
            Return Read(_TransactionCounter) > 0
        End Function
    End Class
End Namespace
