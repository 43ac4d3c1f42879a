' Extends File so that copies, moves and deletes are queued in a TransactionQueue while a
' transaction is open and run directly otherwise. Callers open a transaction with
' BeginTransaction, issue file operations, and then either Commit, which writes the queued work,
' or Rollback, which also empties the queue. All other IFile members act immediately.
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.FileSystem
	''' <summary>
	''' klasse for Hilfsmethode zum verschieben einer Akte(hierarchie) in eine andere Akte(hierarchie)
	''' </summary>
	''' <remarks></remarks>
    Friend Class TransactionBasedFileOP
        Inherits File
        Implements ITransaction

        Protected _transaction As New TransactionQueue

        Public Overrides Sub Copy(sourceFileName As String, destFileName As String, overwrite As Boolean)
            ' Copies into a temp path bypass the queue even inside a transaction, so temp files
            ' exist at once. The overwrite flag is used only on the direct path.
            If _transaction.IsInTransaction AndAlso Not galvolin.bu.dms.Main.IsTempPath(destFileName) Then
                _transaction.Add(New FileCopyTransaction With {
                    .SourceFile = sourceFileName,
                    .TargetFile = destFileName
                })
            Else
                MyBase.Copy(sourceFileName, destFileName, overwrite)
            End If
        End Sub

        Public Overrides Sub Move(sourcePath As String, destPath As String)
            ' Unlike Copy, moves are queued whenever a transaction is open, whatever the target.
            If _transaction.IsInTransaction Then
                _transaction.Add(New FileMoveTransaction With {
                    .SourceFile = sourcePath,
                    .TargetFile = destPath
                })
            Else
                MyBase.Move(sourcePath, destPath)
            End If
        End Sub

        Public Overrides Sub Delete(path As String)
            If _transaction.IsInTransaction Then
                _transaction.Add(New FileDeleteTransaction With {
                    .FileToDelete = path
                })
            Else
                MyBase.Delete(path)
            End If
        End Sub

        Public Overridable Sub BeginTransaction() Implements ITransaction.BeginTransaction
            _transaction.BeginTransaction()
        End Sub

        ''' <summary>
        ''' Empty; changes are written only by Commit through the queue.
        ''' </summary>
        Public Overridable Sub WriteChanges() Implements ITransaction.WriteChanges
        End Sub

        Public Overridable Sub Commit() Implements ITransaction.Commit
            ' Does nothing outside a transaction. Otherwise the queued operations are written
            ' before the queue's Commit is called.
            If _transaction.IsInTransaction Then
                _transaction.WriteChanges()
                _transaction.Commit()
            End If
        End Sub

        Public Overridable Sub Rollback() Implements ITransaction.Rollback
            If _transaction.IsInTransaction Then
                ' After rolling back, the queue is cleared so none of the discarded operations can
                ' run in a later transaction.
                _transaction.Rollback()
                _transaction.Clear()
            End If
        End Sub

        ''' <summary> returns wether a transaction is active or not </summary>
        Public Overridable Function IsInTransaction() As Boolean Implements ITransaction.IsInTransaction
            Return _transaction.IsInTransaction()
        End Function

    End Class

End Namespace
