' Stores balance records and their participants in SQL Server tables through Entity Framework, and
' removes old ones. SaldenExporterDb checks that the pool's database exists and runs its setup
' scripts, writes balances and then their creditors and debtors in one transaction, and deletes
' rows older than a day count. Its methods report failure through a False result and the ByRef
' error text rather than by throwing. FokoEnumeratorDb returns Nothing from GetFokos for any
' filter.
Imports System.Data.Entity
Imports System.Data.Entity.Validation
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Transactions
Imports log4net
Imports Selvolio.Data
Imports Selvolio.Data.Entity.Legacy
Imports selvolio.zv.Core
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Model

Namespace Foko.IO.Db

	Friend Class SaldenExporterDb
		Implements ISaldenExport

		Private ReadOnly _logger As ILog = LibFactory.GetLogger()

		Public Function InitSalden(ByRef errorText As String) As Boolean Implements ISaldenExport.InitSalden

			Dim raRuntime = galvolin.common.ramain.RARuntime.Instance
			Dim helper = New MsSqlHelper(raRuntime.RAPlatz.SQLAuthentifizierungsMode = galvolin.common.contracts.RASQLAuthentifizierung.SERVER)
			Dim poolDir = Utils.GetPoolDir()
			Dim databaseName = Database.GetDataBaseName(poolDir)

			' The existence check comes before the scripts run, so an unreachable database gives
			' its own message instead of a script error.
			If Not helper.ExistsDatabase(databaseName) Then
				errorText = "Die Datenbank ist nicht erreichbar."
				Return False
			End If

			' The catch clauses go from specific to general: an SQL error, a missing script file
			' named in the message, then any other exception.
			Try
				Database.CheckAndRunZvSaldenScripts(poolDir)
			Catch ex As SqlClient.SqlException
				errorText = "Beim Anlegen der Tabelle ist ein Fehler aufgetreten."
				LibFactory.GetLogger.Error(ex.Message, ex)
				Return False
			Catch ex As FileNotFoundException
				errorText = $"Für das Anlegen der Tabelle wird das SQL-Script {ex.FileName} benötigt."
				LibFactory.GetLogger.Error(ex.Message, ex)
				Return False
			Catch ex As Exception
				errorText = "Bei der Initialisierung der Tabellen ist ein Fehler aufgetreten."
				LibFactory.GetLogger.Error(ex.Message, ex)
				Return False
			End Try

			Return True
		End Function


		Public Function SaveSalden(salden As IEnumerable(Of Forderungskonto), ByRef errorText As String) As Boolean Implements ISaldenExport.SaveSalden
			Try
				Dim itemCount As Integer
				' Keeps each source account paired with its row so the second pass can read the ID
				' generated on save. A duplicate account in salden makes Add throw, and the
				' general handler then returns False.
				Dim map As New Dictionary(Of Forderungskonto, ZvSalden)

				' Both SaveChanges calls commit only if Complete is reached. The scope allows up
				' to 12 hours.
				Using tx As New TransactionScope(TransactionScopeOption.Required, New TimeSpan(12, 0, 0))
					Using ctx As New SelvoLioContext(Selvolio.Data.Entity.Legacy.LibFactory.GetSelvolioConnectionString(Nothing, False))
						ctx.Configuration.AutoDetectChangesEnabled = False

						For Each Saldo In salden
							Dim cdbSaldo As New ZvSalden
							AssignMethods.Assign(cdbSaldo, Saldo)

							ctx.BulkInsert(cdbSaldo, itemCount, 1000)

							itemCount += 1
							map.Add(Saldo, cdbSaldo)
						Next

						' This save must come before the second pass, because participant rows
						' need the generated ZvSalden IDs.
						ctx.SaveChanges()

						' reset item count (for performance optimization we will not insert the beteiligten within the inserts above)
						itemCount = 0

						' salden is enumerated a second time, so it must yield the same objects
						' again or the map lookup fails.
						For Each Saldo In salden
							Dim ZvSaldo As ZvSalden = map(Saldo)

							' Removes the saved balance from the context's change tracking before
							' its participants are queued.
							ctx.Entry(ZvSaldo).State = EntityState.Detached

							' Creditors are queued first, then debtors, and each is linked to the
							' balance through SaldenID.
							For Each Beteiligter In Saldo.Stammdaten.Gläubiger.Concat(Saldo.Stammdaten.Schuldner)
								Dim cdbObj As New ZvSaldenbeteiligte
								AssignMethods.Assign(cdbObj, Beteiligter)
								cdbObj.SaldenID = ZvSaldo.ID

								ctx.BulkInsert(cdbObj, itemCount, 1000)

								itemCount += 1
							Next

						Next
						ctx.SaveChanges()
					End Using

					tx.Complete()
				End Using

				Return True
			Catch ex As DbEntityValidationException
				Dim str As New StringBuilder
				str.Append("Mind. ein Datensatz kann nicht in die Datenbank gespeichert werden.")
				For Each validationResult As DbEntityValidationResult In ex.EntityValidationErrors
					str.Append(vbNewLine)
					Dim saldoEntity = TryCast(validationResult.Entry.Entity, ZvSalden)
					If saldoEntity IsNot Nothing Then
						Dim aktennummer = New ZvAktennummer(saldoEntity.LaufendeAktennummer, saldoEntity.Jahrgang, If(saldoEntity.Unterakte, 0), saldoEntity.Unterkonto)
						str.Append($"{aktennummer.AsAnzeige}")
					End If
					Dim firstError As Boolean = True
					For Each validationError As DbValidationError In validationResult.ValidationErrors
						If Not firstError Then
							str.Append(", ")
						End If
						str.Append($" {validationError.ErrorMessage}")
						firstError = False
					Next
				Next
				errorText = str.ToString()
				_logger.Error(errorText)
				_logger.Error(ex.Message, ex)
			Catch ex As Exception
				errorText = "Es ist ein Fehler beim Schreiben der Statistik aufgetreten."
				_logger.Error(ex.Message, ex)
			End Try

			' Reached only after one of the handlers above has set errorText.
			Return False
		End Function


		Public Function DeleteSalden(daysBefore As Integer, ByRef errorText As String) As Boolean Implements ISaldenExport.DeleteSalden

			' With daysBefore = 30, rows whose Berechnungsdatum falls strictly before today minus
			' 30 days are removed.
			Dim dt = Date.Today.AddDays(-daysBefore)

			Try
				Using ctx As New SelvoLioContext(Selvolio.Data.Entity.Legacy.LibFactory.GetSelvolioConnectionString(Nothing, False)),
						tx As DbContextTransaction = ctx.Database.BeginTransaction()
					' Participants are deleted first because they refer to balance IDs. Both
					' deletes run in one transaction, and the date is passed as a parameter.
					ctx.Database.ExecuteSqlCommand("DELETE FROM ZvSaldenbeteiligte WHERE EXISTS(SELECT * FROM ZvSalden s WHERE s.ID = SaldenId AND s.Berechnungsdatum < {0})", dt)
					ctx.Database.ExecuteSqlCommand("DELETE FROM ZvSalden WHERE Berechnungsdatum < {0}", dt)
					tx.Commit()
				End Using
				Return True
			Catch ex As Exception
				errorText = "Es ist ein Fehler beim Schreiben der Statistik aufgetreten."
				_logger.Error(ex.Message, ex)
			End Try

			Return False
		End Function
	End Class

	Friend Class FokoEnumeratorDb
		Inherits FokoEnumerator

		Public Sub New(filter As FokoFilter)
			MyBase.New(filter)
		End Sub

		Protected Overrides Function GetFokos(filter As FokoFilter) As String()
			Return Nothing
		End Function
	End Class
End Namespace
