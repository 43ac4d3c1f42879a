' Helper routines that drive the MS Access document data source directly: bulk-inserting timestamp
' rows into a word table, running one SQL statement in a transaction with timing output, reading a
' table's indexes, and passing a full-text query through to FulltextQueue. Each database routine
' opens its own data source and connects the write connection. Its work runs inside a transaction
' that is rolled back and rethrown on error.
Imports System.Data.Common
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Fulltext

''' <summary>
''' Eine Testklasse, std. nicht mehr compilieren, d.h. unmachen, wenn das Programm wieder 'sauber' ist.
''' </summary>
<System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
Public Class TestClass
	Sub CreateDummyRecordsIn_tblElo_VT_Wort()
		Using ds As DMSDocumentSource_MDB = CType(DMSDocumentSource_MDB.CreateNewDataSource(Data.DataSources.DataSourceModel.MSAccess), DMSDocumentSource_MDB)
			ds.WriteConnectionConnect()
			Using cmd As DbCommand = ds.Connection.CreateCommand
				cmd.CommandType = CommandType.Text
				Dim stpW As New Stopwatch

				' 1000 transactions of 100 inserts each add 100,000 rows; the Ticks value goes
				' into the SQL unquoted, as a numeric literal.
				For i As Integer = 1 To 1000
					ds.BeginTransaction()
					Try
						' The stopwatch is never reset, so it sums the time of every committed
						' batch.
						stpW.Start()
						cmd.Transaction = ds.m_Transaction

						For j As Integer = 1 To 100
							cmd.CommandText = String.Format("INSERT INTO [tblElo_VT_Wort] (Wort) VALUES ({0});", Date.Now.Ticks.ToString)

							cmd.ExecuteNonQuery()
						Next

						ds.Commit()
						stpW.Stop()
					Catch ex As Exception
						ds.Rollback()
						Throw
					End Try
				Next
			End Using
			ds.WriteConnectionDisconnect()
		End Using
	End Sub

	Sub ExecuteSQLCommand(sqlText As String)
		Using ds As DMSDocumentSource_MDB = CType(DMSDocumentSource_MDB.CreateNewDataSource(Data.DataSources.DataSourceModel.MSAccess), DMSDocumentSource_MDB)
			ds.WriteConnectionConnect()
			Using cmd As DbCommand = ds.Connection.CreateCommand
				cmd.CommandType = CommandType.Text
				Dim stpW As New Stopwatch

				cmd.CommandText = sqlText

				ds.BeginTransaction()
				Try
					Console.Write("führe den SQL-Befehl aus '{0}': ", sqlText)
					' Reset, then Start around execute and commit, so the printed seconds cover
					' both.
					stpW.Reset()
					cmd.Transaction = ds.m_Transaction

					stpW.Start()
					cmd.ExecuteNonQuery()
					ds.Commit()
					stpW.Stop()

					Console.WriteLine("OK ... {0}", stpW.Elapsed.TotalSeconds)
				Catch ex As Exception
					ds.Rollback()
					Throw
				End Try

			End Using
			ds.WriteConnectionDisconnect()
		End Using
	End Sub

	Sub GetIndexes(tbl As String)
		Using ds As DMSDocumentSource_MDB = CType(DMSDocumentDataSourceBase.CreateNewDataSource(Data.DataSources.DataSourceModel.MSAccess), DMSDocumentSource_MDB)
			ds.GetTableIndexes(tbl)
		End Using
	End Sub

	''' <summary>
	''' found is ByRef, so the value set by QueryFullTextFromFile reaches the caller.
	''' </summary>
	Function TestQueryFulltext(ds As DMSDocumentDataSourceBase, mainFile As String, altFile As String, ByRef found As QueryFullTextFromFileFound, allowUsingOCR As Boolean) As String
		Return FulltextQueue.QueryFullTextFromFile(ds, mainFile, altFile, found, allowUsingOCR)
	End Function
End Class
