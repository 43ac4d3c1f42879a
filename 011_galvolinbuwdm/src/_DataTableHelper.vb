' Loads a select's result into a DataTable inside a new transaction on an already open connection.
' It can write the table's changes back through commands generated by a command builder. The
' caller commits or rolls back through Transaction before Dispose. The connection itself is never
' closed here.
Imports System.Data.Common
Imports System.Data
Partial Public Class WDMClass

    Private Class _DataTableHelper
        Implements IDisposable
        Private _transaction As DbTransaction
        Private _dataAdapter As DbDataAdapter
        Private _commandBuilder As DbCommandBuilder
        Private _dataTable As DataTable
        Public Sub New(ByVal _DataProvider As IWDMSQLDataProvider, ByVal con As DbConnection, ByVal selectCommandText As String)
            ' The transaction starts before the select so that the fill runs inside it.
            _transaction = con.BeginTransaction
            Dim cmdSelect As DbCommand = con.CreateCommand()
            cmdSelect.CommandType = CommandType.Text
            cmdSelect.CommandText = selectCommandText
            cmdSelect.Transaction = _transaction
            _dataAdapter = _DataProvider.DBProviderFactory.CreateDataAdapter()
            _dataAdapter.SelectCommand = cmdSelect
            ' The command builder derives INSERT, UPDATE and DELETE from the select when Update
            ' needs them, which requires the select to return a key column.
            _commandBuilder = _DataProvider.DBProviderFactory.CreateCommandBuilder()
            _commandBuilder.DataAdapter = _dataAdapter

            _dataTable = New DataTable
            _dataAdapter.Fill(_dataTable)
        End Sub
        Public ReadOnly Property DataTable As DataTable
            Get
                Return _dataTable
            End Get
        End Property
        Public ReadOnly Property Transaction As DbTransaction
            Get
                Return _transaction
            End Get
        End Property

        ''' <summary>
        ''' Sends added, changed and deleted rows; nothing is committed here.
        ''' </summary>
        Public Sub UpdateDataTable()
            _dataAdapter.Update(_dataTable)
        End Sub

        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Each member is disposed in its own Try so one failure does not stop the rest;
            ' disposing a transaction that was not committed rolls it back.
            If Not Me.disposedValue Then
                If disposing Then
                    If _dataTable IsNot Nothing Then
                        Try
                            _dataTable.Dispose()
                        Catch
                        End Try
                    End If
                    If _commandBuilder IsNot Nothing Then
                        Try
                            _commandBuilder.Dispose()
                        Catch

                        End Try
                    End If
                    If _dataAdapter IsNot Nothing Then
                        Try
                            If _dataAdapter.SelectCommand IsNot Nothing Then
                                _dataAdapter.SelectCommand.Dispose()
                            End If
                            _dataAdapter.Dispose()
                        Catch
                        End Try
                    End If
                    If _transaction IsNot Nothing Then
                        Try
                            _transaction.Dispose()
                        Catch
                        End Try
                    End If

                End If

            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)

        End Sub

    End Class

End Class
