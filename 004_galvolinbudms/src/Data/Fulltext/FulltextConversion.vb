' Rebuilds the document full-text index and starts the full-text conversion as one step of a
' versioned conversion. CreateFulltextIndex opens a fresh default document data source on each
' attempt. It forwards that source's protocol events to a protocol bound to the current user, and
' its progress callbacks to the shared Progress event. Database failures are retried for as long
' as the user answers Retry. Convert acts only on the step from state 0 to 1: it writes a marker
' file into the archive directory and launches 32dms.exe with the full-text conversion parameter.
Imports galvolin.common.contracts
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.bu.dms.Data.Fulltext.FulltextEngine


Namespace Data.Fulltext


	Public Class FulltextConversion
		Implements galvolin.common.contracts.IConvert
		''' <summary>
		''' Shared, so every subscriber receives progress from any reindex run in the process;
		''' ProgressHandler is the callback handed to ReindexFulltext that relays into it.
		''' </summary>
		Friend Shared Event Progress As ProgressEventHandler

		Private Shared Sub ProgressHandler(Sender As Object, e As ProgressEventArgs)
			RaiseEvent Progress(Sender, e)
		End Sub

		Friend Shared Function CreateFulltextIndex() As Boolean
			Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPTrace_Aufruf + XPtraceSysDebug.XPTrace_Methoden_Aufruf, "ExportFromSQLToExternFullText", "ExportFulltext")
			Dim rv = False

			Dim oExportProtokol As SELVOLIO.Central.EWF.Protocol.EWFProtocol

			Dim ra As galvolin.common.ramain.IRABenutzer = New galvolin.common.ramain.RABenutzerListe().CurrentRAUser
			oExportProtokol = New SELVOLIO.Central.EWF.Protocol.EWFProtocol(ra.Benutzernummer, ra.BenutzerKuerzel, "Volltextsuche")

			' Built once so the same delegate instance can be added to and removed from each
			' attempt's data source.
			Dim writeProtocolHandler = Sub(sender As Object, e As ProtocolEventArgs) oExportProtokol.Write(e.Action, e.Source, e.Destination, e.InfoText, e.State)

			' Leaves only through Exit Do, on success or on a Cancel answer, because the Until
			' condition is never true; a Retry answer starts another pass with a new data source.
			Do
				Try

					Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
						' Protocol entries are written only for data sources that implement
						' IProtocolEvents; other sources reindex without a protocol.
						Dim pEvents = TryCast(ds, IProtocolEvents)
						If pEvents IsNot Nothing Then
							AddHandler pEvents.WriteProtocol, writeProtocolHandler
						End If

						ds.ReindexFulltext(AddressOf ProgressHandler)

						If pEvents IsNot Nothing Then
							RemoveHandler pEvents.WriteProtocol, writeProtocolHandler
						End If
					End Using

					rv = True

					Exit Do

				Catch ex As FulltextNotActiveException
					' Rethrown untouched, so a disabled full-text engine is never retried or
					' offered in the retry dialog.
					Throw
				Catch ex As OleDb.OleDbException
					Tools.ErrorMessage(ex, True)
					' A Retry answer falls through to the next pass; Cancel ends the loop with the
					' result still False.
					If OleDBError(ex) = DialogResult.Cancel Then Exit Do
				Catch ex As SqlClient.SqlException
					Tools.ErrorMessage(ex, True)
					If OleDBError(ex) = DialogResult.Cancel Then Exit Do
				Catch ex As Exception
					' Any other exception is shown and rethrown, so the caller sees it instead of
					' a False result.
					Tools.EA_DeBug("Export", "ExportFulltext", "Trace wurde wieder aktiviert")
					Tools.ErrorMessage(ex, True)
					Throw
				Finally
					' Runs once per pass, so a retried run traces the method end several times.
					Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPTrace_Ende_Methode, "Export", "ExportFulltext")
				End Try
			Loop Until 1 = 0

			Return rv
		End Function


		Private Shared Sub FulltextEngine_CancelLongOperation(sender As Object, e As System.ComponentModel.CancelEventArgs)
			' Sets Cancel from ExternCalls.ShouldStopCurrentOperation, so a long engine operation
			' can be stopped from outside.
			e.Cancel = ExternCalls.ShouldStopCurrentOperation(1000)
		End Sub
		''' <summary>
		''' Used by both the OleDb and the SqlClient handlers; returns Retry or Cancel from a dialog
		''' that shows the exception message.
		''' </summary>
		Private Shared Function OleDBError(ex As Exception) As DialogResult
			Return MessageBox.Show($"Beim Zugriff auf die E-Akten-Datenbank trat folgender Fehler auf:{Environment.NewLine}{Environment.NewLine}{ex.Message}{Environment.NewLine}{Environment.NewLine}Soll der Vorgang wiederholt werden?", "Problem beim Zugriff auf Datenbank", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation)
		End Function

		Public Function Convert(iKonvertierungsstandSoll As Integer, iKonvertierungsstandIst As Integer) As Integer Implements galvolin.common.contracts.IConvert.Convert
			Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPTrace_Aufruf + XPtraceSysDebug.XPTrace_Methoden_Aufruf, "Convert", $"iKonvertierungsstandSoll={iKonvertierungsstandSoll}, iKonvertierungsstandIst={iKonvertierungsstandIst}")
			' Only the transition from Ist 0 to Soll 1 triggers work; any other pair, for example
			' Soll 2 with Ist 0, returns Ist unchanged, signalling that no step was made.
			If iKonvertierungsstandSoll = 1 AndAlso iKonvertierungsstandIst = 0 Then
				'Export-Logik aufrufen
				'Mit flag auf der Platte für dms.exe-Aufruf
				Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
					Extensions.Trace(Tools.clsDebug, "Convert", "Deleting old fulttext data if available")
					Dim sFile = IO.Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir, "ftidxstart")
					' Deleting before writing replaces any marker left from an earlier run, so the
					' file ends up containing only the text SQL.
					IO.File.Delete(sFile)
					IO.File.WriteAllText(sFile, "SQL")
					Extensions.Trace(Tools.clsDebug, "Convert", "Starting conversion process")
					galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(galvolin.common.ramain.StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe"), "/p:dmsfulltextconvert")

					Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPTrace_Ergebnis + XPtraceSysDebug.XPTrace_Systemgrenze, "Convert", $"Result={iKonvertierungsstandSoll}")
					' The target state is reported as soon as the process is launched; the return
					' checks no result of the started process.
					Return iKonvertierungsstandSoll
				End Using
			Else
				Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPTrace_Ergebnis + XPtraceSysDebug.XPTrace_Systemgrenze, "Convert", $"Result={iKonvertierungsstandIst}")
				Return iKonvertierungsstandIst
			End If
		End Function


	End Class

End Namespace
