' Stores the dispositions and notes attached to DMS documents, each as a row in tblElo_Verfuegt
' plus, where one is written, a text or RTF file in the "verf" folder under the archive path. The
' save methods take a file name from getNotizFilename, write the file first and then insert or
' update the row through the tblElo_Verfuegt_* helpers. The delete methods remove the row, then
' the file, then call the base class. The row fields follow sign conventions that the select
' queries rely on: a negative Art marks a completed entry, Art of 1000 or more marks a note, a
' negative DokumentID marks a deleted entry, and a Dateiname of "?" marks an inbox (Postkorb)
' entry. Document queries by creation date and the pool/source filter helper sit here too.
Imports System.Linq
Imports RAData = galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports dmsSql = galvolin.bu.dms.Data.DataSources.SQL

Namespace Data.DataSources
	Partial Class DMSDocumentSource_SQL
		Inherits DMSDocumentDataSourceBase

		#Region "Teil 3 : Dokument-Verfügungen in der Datenbank"

		#Region "implementation of virtual methods from DMSDocumentDatasourceBase"

		''' <summary>
		''' vereinfachte Schnittstelle nur zum Speichern einer einzelnen Verfügung; ruft dann ggf. SaveNotiz bei Textarbeitung auf.
		''' </summary>
		''' <remarks></remarks>
		Friend Overrides Function SimpleSaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, ByVal doc As DMSDocument) As Integer
			' Returns 0 and leaves RecordID unchanged when the entry is neither an inbox entry nor
			' has any text; nothing is written in that case.
			Trace(oTrace, XPtraceSysDebug.DMSDocSource, "SimpleSaveVerfuegung", verfuegung.RecordID.ToString() & " " & verfuegung.Text)
			Dim retValue As Integer
			Dim RetVal As Integer = 0
			Try

				With verfuegung

					If .Type = DMSDocumentVefuegungFields.EnumType.Postkorb OrElse Not String.IsNullOrEmpty(.Text) Then
						Dim TheVerfFileDirLocal As String = TheVerfFileDir
						Dim VerfFn As String = String.Empty
						Dim writeToFile As Boolean = False

						' An inbox entry that has text is reclassified from that text, so it may
						' leave the inbox path and get a real file below.
						If .Type = DMSDocumentVefuegungFields.EnumType.Postkorb Then
							If Not String.IsNullOrWhiteSpace(.Text) Then
								.Type = getVerfTypeFromText(.Text)
							End If
						End If
						' An entry that stays in the inbox gets the placeholder file name "?" and
						' no file; getNotizFilename treats a stored "?" as "no name yet", and the
						' select filter matches it with Like '?%'.
						If .Type = DMSDocumentVefuegungFields.EnumType.Postkorb Then
							VerfFn = "?"
						Else
							VerfFn = getNotizFilename(verfuegung, True)
							' The file is rewritten when the text changed, when the completed flag
							' changed, or when the named file does not exist yet, so a lost file
							' is recreated on the next save.
							writeToFile = .TextChanged OrElse ._Erledigt.DataChanged OrElse (Not String.IsNullOrEmpty(VerfFn) AndAlso Not IO.File.Exists(IO.Path.Combine(TheVerfFileDirLocal, VerfFn)))
						End If

						Dim verfText As String = .Text

						If writeToFile Then
							Dim benutzer = RARuntime.Instance.RABenutzer.lNummer
							Dim lokalBenutzer As String = String.Format("B{0}", benutzer)


							Dim zeitpunkt As DateTime = DateTime.Now

							' When an entry is newly marked completed, a footer is appended once;
							' for user number 12 it reads "+++ erledigt durch B12 am <dd.MM.yyyy
							' HH:mm> +++". The Contains check stops a second footer from being
							' added on later saves.
							If ._Erledigt.DataChanged AndAlso .Erledigt Then
								Dim sErl As String = "+++ erledigt durch {1} am {0} +++"
								If Not .Text.Contains("+++ erledigt durch") Then verfText = .Text & vbCrLf & String.Format(sErl, zeitpunkt.ToString("dd.MM.yyyy HH:mm"), lokalBenutzer)
							End If

							' The file holds the full text, including the footer; only the copy
							' kept in the database row is shortened below.
							Tools.WritePlainAnsiText(IO.Path.Combine(TheVerfFileDirLocal, VerfFn), verfText)
						End If

						' The row's Text column gets at most the first 90 characters; the file
						' keeps the rest.
						If verfText.Length > 90 Then verfText = verfText.RALeft(90)
						Using writeconnection = New WriteConnection(Me)
							' The recipient user id goes into the Art column. For a completed
							' entry it is negated, for example 12 becomes -12. A completed entry
							' with no recipient (0) gets -499 instead, because -0 could not be
							' told apart from an open entry. The select filters read Art<0 as
							' completed.
							Dim UserID As Short = .ToUserID
							If .Erledigt Then
								If UserID = 0 Then
									UserID = -499
								Else
									UserID = -Math.Abs(UserID)
								End If
							End If
							Dim DokID As Integer
							' A deleted entry is saved with its document id negated, for example
							' 120 becomes -120; the selects drop such rows unless
							' includeDeletedVerf is set.
							If .IsDeleted Then
								DokID = -.DMSDocumentRecordID
							Else
								DokID = .DMSDocumentRecordID
							End If
							' A RecordID of zero or less means the row does not exist yet: insert
							' returns the new identity, while update returns the affected-row
							' count.
							If .RecordID <= 0 Then
								RetVal = tblElo_Verfuegt_Insert(UserID, VerfFn, verfText, .Date, DokID, .FromUserID)
							Else
								RetVal = tblElo_Verfuegt_Update(.RecordID, UserID, VerfFn, verfText, .Date, DokID, .FromUserID)
								' The update result is a row count, so any non-zero count is
								' turned into the existing RecordID; if no row was updated, RetVal
								' stays 0 and RecordID is set to 0 below.
								If RetVal Then RetVal = .RecordID
							End If
						End Using

						.RecordID = RetVal
					End If

				End With
				retValue = RetVal
			Catch ex As Exception
				' The error is shown, then wrapped, so callers get an RADMSException with the
				' original as inner exception; the Finally trace still logs RetVal.
				Tools.ErrorMessage(ex, True)
				Throw New RADMSException("Fehler beim Speichern einer Verfügung", ex)
			Finally
				Trace(oTrace, XPtraceSysDebug.DMSDocSource_legacy, "SimpleSaveVerfuegung", RetVal.ToString())
			End Try
			Return retValue
		End Function

#Region "SaveNotiz"

		''' <summary>
		''' eine Notiz zu einem Dokument abspeichern. 
		''' Die Rückgabe ist die RecordID des tblElo_Verfuegt Eintrags.
		''' </summary>
		''' <param name="notiz"></param>
		''' <returns></returns>
		Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
			' The return value is the new row id after an insert and the affected-row count after
			' an update; it is 0 when nothing was saved.
			Trace(oTrace, XPtraceSysDebug.DMSDocSource, "SaveNotiz", notiz.RecordID.ToString() & " " & notiz.Text)
			Dim retValue As Integer
			Dim RetVal As Integer = 0
			Dim TheVerfFileDirLocal As String = TheVerfFileDir
			Try
				With notiz
					' Nothing is written unless there is RTF content and the text changed;
					' otherwise the method returns 0.
					If Not String.IsNullOrEmpty(.RTFText) And .TextChanged Then

                        Dim filename As String = getNotizFilename(notiz, True)
                        ' Exit Try skips all writes when no file name could be built, but the
                        ' Finally trace still runs.
                        If String.IsNullOrEmpty(filename) Then
                            retValue = 0
                            Exit Try
                        End If
                        Dim sAbsender As String = String.Empty
                        If Main.Settings.arBenutzer().ContainsKey(.FromUserID) Then sAbsender = Main.Settings.arBenutzer()(.FromUserID).Name

                        Dim datum As DateTime = .Date
                        Dim text As String = .Text.RANoNothing
						Dim encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
						' The RTF content is written as ISO-8859-1 to the notes folder before the
						' row is touched, so a database failure can leave the file without a
						' matching row.
						IO.File.WriteAllText(IO.Path.Combine(TheVerfFileDirLocal, filename), notiz.RTFText, encoding)

						' eQuest 20657 / 2016.03.29 / allenfalls Text ändern
						Dim iPos1 As Integer = text.LastIndexOf(">>>")
						' Only the last "<<<" that comes before the last ">>>" counts. The
						' Substring then cuts from the full text, not from orgText. Example:
						' "abc<<<" + CRLF + "xyz>>>" puts "<<<" at 3, Substring(8) skips the
						' marker and the CRLF, and the result is "xyz>>>".
						Dim orgText As String = text
						If iPos1 >= 0 Then orgText = text.Substring(0, iPos1)
						iPos1 = orgText.LastIndexOf("<<<")
						If iPos1 >= 0 Then
							text = text.Substring(iPos1 + 5)
							text = text.Replace(vbCrLf, "")
						End If
                        ' As with dispositions, the row stores only the first 90 characters.
                        If text.Length > 90 Then text = text.RALeft(90)

                        If .RecordID <= 0 Then
                            Using writeconnection = New WriteConnection(Me)
                                ' Notes store 1000 + sender id in Art, for example sender 7 gives
                                ' 1007. This keeps them apart from dispositions: the select uses
                                ' Art>=1000 for notes and Art<1000 for dispositions.
                                RetVal = tblElo_Verfuegt_Insert(CShort(1000 + .FromUserID), filename, text, datum, .DMSDocumentRecordID, .FromUserID)
                            End Using
							.RecordID = RetVal
                        Else
                            Using writeconnection = New WriteConnection(Me)
                                ' On update, RecordID is kept and RetVal receives the row count,
                                ' not the id.
                                RetVal = tblElo_Verfuegt_Update(.RecordID, CShort(1000 + .FromUserID), filename, text, datum, .DMSDocumentRecordID, .FromUserID)
                            End Using
                        End If
                    End If
                End With
				retValue = RetVal
			Catch ex As Exception
				Tools.ErrorMessage(ex, True)
				Throw ex
			Finally
				Trace(oTrace, XPtraceSysDebug.DMSDocSource_legacy, "SaveNotiz", RetVal.ToString())
			End Try
			Return retValue
		End Function

#End Region 'SaveNotiz

		''' <summary>
		''' eine Notiz zu einem Dokument löschen
		''' </summary>
		''' <param name="notiz"></param>
		''' <param name="doc"></param>
		Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, ByVal doc As DMSDocument)
			Trace(oTrace, XPtraceSysDebug.DMSDocSource, "DeleteNotiz", notiz.RecordID.ToString() & " " & notiz.Text)
			' Only a RecordID of exactly 0 counts as "never saved"; any other value reaches the
			' delete.
			If notiz.RecordID = 0 Then Exit Sub
			Try

				With notiz
					Dim TheVerfFileDirLocal As String = TheVerfFileDir
					' bMakeNew is False, so only a name already stored in
					' DataSourceDependentProperties is used; no new name is generated for
					' deletion.
					Dim filename As String = getNotizFilename(notiz, False)

					Using writeconnection = New WriteConnection(Me)
						' The row is deleted before the file, so a failure while deleting the file
						' leaves no row pointing at it.
						tblElo_Verfuegt_Delete(.RecordID)
					End Using
					If filename.Length > 0 Then Tools.KillFileSilentlyEvenOnProcessEnd(TheVerfFileDirLocal.CombinePath(filename))
					' The base class runs last, only after the database row and the file are gone.
					MyBase.DeleteNotiz(notiz, doc)
				End With


			Catch ex As Exception
				Tools.ErrorMessage(ex, True)
				Throw ex
			Finally
				Trace(oTrace, XPtraceSysDebug.DMSDocSource_legacy, "DeleteNotiz")
			End Try
		End Sub

		''' <summary>
		''' löschen einer Verfügung / Freilassen der Stelle ("nicht löschen", wenn eine Verfügung verschoben wird)
		''' </summary>
		''' <param name="verfuegung"></param>
		''' <param name="doc"></param>
		Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, ByVal doc As DMSDocument)
			Trace(oTrace, XPtraceSysDebug.DMSDocSource, "DeleteVerfuegung", verfuegung.RecordID.ToString() & " " & verfuegung.Text)
			' Same order as DeleteNotiz: resolve the stored file name, delete the row, delete the
			' file if a name exists, then run the base logic.
			If verfuegung.RecordID = 0 Then Exit Sub
			Try

				With verfuegung
					Dim TheVerfFileDirLocal As String = TheVerfFileDir
					Dim filename As String = getNotizFilename(verfuegung, False)
					Using writeconnection = New WriteConnection(Me)
						tblElo_Verfuegt_Delete(.RecordID)
					End Using
					If filename.Length > 0 Then Tools.KillFileSilentlyEvenOnProcessEnd(TheVerfFileDirLocal.CombinePath(filename))
					MyBase.DeleteVerfuegung(verfuegung, doc)
				End With


			Catch ex As Exception
				Tools.ErrorMessage(ex, True)
				Throw ex
			Finally
				Trace(oTrace, XPtraceSysDebug.DMSDocSource_legacy, "DeleteVerfuegung")
			End Try
		End Sub

		''' <summary>
		''' The path is rebuilt on every read as
		''' &lt;DMSArchivPath&gt;\&lt;DataArchivRelativeSubDir&gt;\verf, and the folder is created
		''' if it is missing, so callers can write into it straight away.
		''' </summary>
		Friend ReadOnly Property TheVerfFileDir As String
			Get
				Dim pDirectory As String = IO.Path.Combine(IO.Path.Combine(DMSArchivPath, DataArchivRelativeSubDir), "verf")
				If Not IO.Directory.Exists(pDirectory) Then RARuntime.Instance.RACreatePath(pDirectory)
				Return pDirectory
			End Get
		End Property

		''' <summary>
		''' für Textverarbeitung; bei Rückkehr aus Textverarbeitung wird Notiz Dateiname übergeben (ist bei SQL so in tblElo_Verfuegt abgelegt)
		''' </summary>
		''' <param name="notiz">bereits gesetzte Values für die Notiz</param>
		''' <param name="bMakeNew">true: es soll ein "neuer" Dateiname gebildet werden, dessen Datei noch nicht existiert</param>
		''' <returns>Dateiname der gewünschten Verfügung oder Notiz</returns>
		''' <remarks></remarks>
		Protected Function getNotizFilename(notiz As DMSDocumentNotizFields, bMakeNew As Boolean) As String
			' Reading TheVerfFileDir here also makes sure the folder exists before the file checks
			' below.
			Dim pDirectory As String = TheVerfFileDir
			Dim retValue As String = Nothing

			' dieses feld ist evtl. schon initialisiert, z.B. wenn die Notiz einen Rich-Text-Inhalt hat(auch für verfügungen)
			If notiz.DataSourceDependentProperties IsNot Nothing Then notiz.DataSourceDependentProperties.TryGetValue("Dateiname", retValue)

			' With bMakeNew False, the stored name (or Nothing) is returned as is.
			If bMakeNew Then

				' A stored name that is empty or holds the inbox placeholder "?" is replaced. A
				' saved record gets a name made from the document and record ids, for example
				' document 120 and record 45 give "120.#45".
				If String.IsNullOrEmpty(retValue) OrElse retValue.Contains("?") Then
					If notiz.RecordID > 0 Then
						retValue = $"{notiz.DMSDocumentRecordID}.#{notiz.RecordID}"
					Else
						' An unsaved record probes "120.0", "120.1" and so on up to "120.9999" and
						' takes the first name not present in the folder; if all are taken, the
						' previous value (empty or "?") is returned.
						Dim imax As Integer = 9999
						Dim prfx As String = notiz.DMSDocumentRecordID.ToString()
						For i As Integer = 0 To imax
							Dim fileName As String = $"{prfx}.{i}"
							Dim filePath As String = IO.Path.Combine(pDirectory, fileName)
							If Not IO.File.Exists(filePath) Then
								' den namen nehmen
								retValue = fileName
								Exit For
							End If
						Next
					End If
				End If
			End If
			Return retValue
		End Function


		''' <summary>
		''' neues Element einer Verfügung oder Notiz erstellen
		''' </summary>
		''' <param name="Art">Eine fortlaufende Nummer für jedes Dok und jede verfügung, Notiz, hols sich aus tblElo_verfuegt im sql-Fall neu...</param>
		''' <param name="Dateiname">der komplette Dateiname zur Verfügung oder Notiz</param>
		''' <param name="text">kurzer Text zum Eintrag</param>
		''' <param name="erstellt">Datum + Zeit zum Eintrag</param>
		''' <param name="documentID">dokument-Id, zu dem es gehört</param>
		''' <param name="user">Benutzer, der den Eintrag erstellt hat</param>
		''' <returns> die new Item-ID (Column 'verf.NR')</returns>
		Protected Function tblElo_Verfuegt_Insert(ByVal Art As Short, _
													   ByVal Dateiname As String, _
													   ByVal text As String, _
													   ByVal erstellt As Date, _
													   ByVal documentID As Int32, _
													   ByVal user As Int32 _
													  ) As Integer
			' Erstellt is passed as the string produced by DateToSqlDBStringDate, not as a
			' DateTime parameter. The new row's Nr comes back from PerformInsertion.
			Using writeconnection = New WriteConnection(Me)
				Using cmd = CreateInsertCommand("tblElo_Verfuegt", _
												New CommandBuilder.CommandParameter("Art", Art), _
												New CommandBuilder.CommandParameter("Dateiname", Dateiname), _
												New CommandBuilder.CommandParameter("Text", text), _
												New CommandBuilder.CommandParameter("Erstellt", DateToSqlDBStringDate(erstellt)), _
												New CommandBuilder.CommandParameter("DokumentID", documentID), _
												New CommandBuilder.CommandParameter("vonBenutzer", user) _
												)
					Return PerformInsertion(cmd)
				End Using
			End Using
		End Function

		''' <summary>
		''' neues Element einer Verfügung oder Notiz erstellen
		''' </summary>
		''' <param name="IdNr">ID-Schlüssel für diese Tabelle (Column 'verf.NR')</param>
		''' <param name="Art">Eine fortlaufende Nummer für jedes Dok und jede verfügung, Notiz, hols sich aus tblElo_verfuegt im sql-Fall neu...</param>
		''' <param name="Dateiname">der komplette Dateiname zur Verfügung oder Notiz</param>
		''' <param name="text">kurzer Text zum Eintrag</param>
		''' <param name="erstellt">Datum + Zeit zum Eintrag</param>
		''' <param name="documentID">dokument-Id, zu dem es gehört</param>
		''' <param name="user">Benutzer, der den Eintrag erstellt hat</param>
		''' <returns>die neue Item-ID (Column 'verf.NR')</returns>
		Protected Function tblElo_Verfuegt_Insert_By_RecordId(ByVal IdNr As Int32, _
																  ByVal Art As Short, _
																  ByVal Dateiname As String, _
																  ByVal text As String, _
																  ByVal erstellt As Date, _
																  ByVal documentID As Int32, _
																  ByVal user As Int32 _
																 ) As Integer

			Using writeconnection = New WriteConnection(Me)

				' An IdNr of 0 falls back to a normal insert where the database assigns Nr.
				If IdNr = 0 Then
					Using cmd = CreateInsertCommand("tblElo_Verfuegt", _
													New CommandBuilder.CommandParameter("Art", Art), _
													New CommandBuilder.CommandParameter("Dateiname", Dateiname), _
													New CommandBuilder.CommandParameter("Text", text), _
													New CommandBuilder.CommandParameter("Erstellt", DateToSqlDBStringDate(erstellt)), _
													New CommandBuilder.CommandParameter("DokumentID", documentID), _
													New CommandBuilder.CommandParameter("vonBenutzer", user) _
													)
						Return PerformInsertion(cmd)
					End Using
				End If

				Using cmd = CreateInsertCommand("tblElo_Verfuegt", _
												New CommandBuilder.CommandParameter("Nr", IdNr), _
												New CommandBuilder.CommandParameter("Art", Art), _
												New CommandBuilder.CommandParameter("Dateiname", Dateiname), _
												New CommandBuilder.CommandParameter("Text", text), _
												New CommandBuilder.CommandParameter("Erstellt", DateToSqlDBStringDate(erstellt)), _
												New CommandBuilder.CommandParameter("DokumentID", documentID), _
												New CommandBuilder.CommandParameter("vonBenutzer", user) _
												)
					Try
						' Writing an explicit Nr into the identity column needs identity insert
						' switched on; it is switched off again in Finally.
						SetIdentityInsert("tblElo_Verfuegt", True)
						Return PerformInsertion(cmd)
					Finally
						Try
							' Errors while switching identity insert off are only reported, so
							' they do not replace the insert's result or exception.
							SetIdentityInsert("tblElo_Verfuegt", False)
						Catch ex As Exception
							Tools.ErrorMessage(ex)
						End Try
					End Try
				End Using
			End Using
		End Function

		Protected Overridable Function PerformInsertion(cmd As System.Data.Common.DbCommand) As Integer
			' The identity query is appended to the same command text, so ExecuteScalar returns
			' the id produced by this insert; the ";" separates the two statements.
			If Not cmd.CommandText.EndsWith(";") Then cmd.CommandText += ";"
			cmd.CommandText += SelectIdentityCommandString()
			Return CType(cmd.ExecuteScalar(), Integer)
		End Function

		''' <summary>
		''' Aktualisieren einer Verfügung
		''' </summary>
		''' <param name="Art">Eine fortlaufende Nummer für jedes Dok und jede verfügung, Notiz, hols sich aus tblElo_verfuegt im sql-Fall neu...</param>
		''' <param name="Dateiname">der komplette Dateiname zur Verfügung oder Notiz</param>
		''' <param name="text">kurzer Text zum Eintrag</param>
		''' <param name="erstellt">Datum + Zeit zum Eintrag</param>
		''' <param name="documentID"></param>
		''' <param name="user">Der Benutzer, der die Verfügung eingegeben hat</param>
		''' <returns>True wenn es erfolgreich war.</returns>
		Protected Overridable Function tblElo_Verfuegt_Update(ByVal recordID As Integer, _
																  ByVal Art As Short, _
																  ByVal Dateiname As String, _
																  ByVal text As String, _
																  ByVal erstellt As Date, _
																  ByVal documentID As Int32, _
																  ByVal user As Int32 _
																 ) As Integer
			'documentID spielt bei update keine Rolle
			Using writeconnection = New WriteConnection(Me)
				' The row is found by Nr. DokumentID is not in the SET list, so a changed deleted
				' state is not written by this method. The row count returned here is what callers
				' test or return.
				Using cmd = CreateUpdateCommand("tblElo_Verfuegt", _
												New CommandBuilder.CommandParameter() {
													New CommandBuilder.CommandParameter("Art", Art),
													New CommandBuilder.CommandParameter("Dateiname", Dateiname),
													New CommandBuilder.CommandParameter("Text", text),
													New CommandBuilder.CommandParameter("Erstellt", DateToSqlDBStringDate(erstellt)),
													New CommandBuilder.CommandParameter("vonBenutzer", user)
												},
												New CommandBuilder.CommandParameter("Nr", recordID)
												)
					Return cmd.ExecuteNonQuery()
				End Using
			End Using
		End Function

		''' <summary>
		''' All documents vefuegungen for the given documentIDs
		''' </summary>
		''' <param name="documentIDs">enumerable of documents ids</param>
		''' <param name="vTypes">null : no filterung by type</param>
		''' <remarks>funktioniert nicht, wenn mehr als ca. 800 DocumentIDs angegeben werden!</remarks>
		''' <returns></returns>
		Private Function tblElo_Verfuegt_Select(documentIDs As IEnumerable(Of Int32), includeDeletedVerf As Boolean, vTypes As DMSDocumentVefuegungFields.EnumType(), isCompleted As Boolean?, notiz As Boolean) As DataTable
			Tracer.funcIn()
			Dim RetVal As DataTable
			Using scrcn As dmsSql.IConnectionCreator = CreatConnectionCreator()
				Using cmd As System.Data.Common.DbCommand = scrcn.CreateCommand()
					With cmd
						' The join to tblElo_AktenArchiv keeps only entries whose document row
						' exists.
						Dim viewsource As New Text.StringBuilder("Select tblElo_Verfuegt.NR, tblElo_Verfuegt.Art, tblElo_Verfuegt.Dateiname, tblElo_Verfuegt.Text, tblElo_Verfuegt.Erstellt, tblElo_Verfuegt.DokumentID, tblElo_Verfuegt.vonBenutzer ")
						viewsource.Append("FROM [tblElo_Verfuegt] ")
						viewsource.Append("INNER JOIN tblElo_AktenArchiv On tblElo_AktenArchiv.Nr=tblElo_Verfuegt.DokumentID ")

						viewsource.Append("WHERE tblElo_Verfuegt.DokumentID In ({0})")
						' For dispositions, an open entry (Art>=0) is returned only when its
						' document has a negative Status; completed entries (Art<0) are returned
						' whatever the status is.
						If Not notiz Then viewsource.Append(" AND (((tblElo_AktenArchiv.Status<0) AND (tblElo_Verfuegt.Art>=0)) OR (tblElo_Verfuegt.Art<0))")


						' The ids are joined into the IN list as plain text, for example ids 3 and
						' 8 give "In (3,8)".
						.CommandText = String.Format(viewsource.ToString(), String.Join(",", documentIDs.Select(Function(item) Convert.ToString(item)).ToArray()))
						If Not includeDeletedVerf Then .CommandText += " And (DokumentID>=0)"
						If Not notiz AndAlso vTypes IsNot Nothing Then
							' The type filters below are added only when vTypes contains every
							' entry of _VerfTypes.
							If Not _VerfTypes.Except(vTypes.Distinct()).Any() Then
								' Selecting only the inbox type matches rows whose Dateiname
								' starts with "?" or whose Art is -499 (completed without
								' recipient); the other branch adds the reverse condition.
								If vTypes.Length = 1 AndAlso vTypes(0) = DMSDocumentVefuegungFields.EnumType.Postkorb Then
									.CommandText += String.Format(" And (([Dateiname] Like '?'+ '%') OR (Art={0}))", -499)
								ElseIf Not vTypes.Any(Function(item As DMSDocumentVefuegungFields.EnumType) (item = DMSDocumentVefuegungFields.EnumType.Postkorb)) Then
									.CommandText += String.Format(" And (([Dateiname] Not Like '?'+ '%') OR (Art<>{0}))", -499)
								End If
								.CommandText += " And (Art<1000)"
							End If
						Else
							' The notes query keeps only Art>=1000, the range SaveNotiz writes.
							If notiz Then .CommandText += " And (Art>=1000)"
						End If
						' Completion follows the sign of Art: True keeps negative values, False
						' keeps zero and up, and Nothing adds no filter.
						If isCompleted.HasValue Then
							If isCompleted.Value Then
								.CommandText += " And (Art<0)"
							Else
								.CommandText += " And (Art>=0)"
							End If
						End If
						.CommandText += ";"
						.CommandType = CommandType.Text
					End With 'cmd

					RetVal = New DataTable
					Using da As System.Data.Common.DbDataAdapter = DBProviderFactory.CreateDataAdapter()
						da.SelectCommand = cmd
						Try
							da.Fill(RetVal)
						Catch ex As OleDb.OleDbException
							' Only the first error in the collection is checked. If its native
							' code matches the listed value, the method returns the table as
							' filled so far, which may be empty; any other code rethrows the
							' original exception.
							For Each oleDbErr As OleDb.OleDbError In ex.Errors
								Select Case oleDbErr.NativeError
									Case -2147217885
										Exit Try
									Case Else
										Throw
								End Select
							Next
						End Try
					End Using 'da
				End Using 'cmd
			End Using 'scrCN
			Return RetVal
		End Function

		''' <summary>
		''' alle Verfügungen selektieren, haben aber kaum Info!
		''' </summary>
		''' <param name="verfNotizID">Number of tblElo_Verfuegt</param>
		''' <returns></returns>
		Private Function tblElo_Verfuegt_Select(ByVal verfNotizID As Integer) As DataTable

			Dim RetVal As DataTable
			Using scrcn As dmsSql.IConnectionCreator = CreatConnectionCreator()
				' The select is built by the shared builder with NR as the only criterion, so
				' deleted rows (negative DokumentID) are not filtered out here.
				Dim scrcmd As System.Data.Common.DbCommand = CommandBuilder.CreateSelectCommand(scrcn, "tblElo_Verfuegt", Nothing, New CommandBuilder.CommandParameter() {New CommandBuilder.CommandParameter("NR", verfNotizID)}, 1, "", False)
				RetVal = New DataTable
				Using da As System.Data.Common.DbDataAdapter = DBProviderFactory.CreateDataAdapter()
					da.SelectCommand = scrcmd
					Try
						da.Fill(RetVal)
					Catch ex As OleDb.OleDbException
						For Each oleDbErr As OleDb.OleDbError In ex.Errors
							Select Case oleDbErr.NativeError
								Case -2147217885
									Exit Try
								Case Else
									Throw
							End Select
						Next
					End Try
				End Using

			End Using
			Return RetVal
		End Function

		''' <summary>
		''' select all tblElo_verfuegt for one DocumentID
		''' </summary>
		''' <param name="documentID">Document-Id of the tblElo_verfügt you want</param>
		''' <returns></returns>
		Private Function tblElo_Verfuegt_Select(ByVal documentID As Integer, ByVal includeDeletedVerf As Boolean) As DataTable
			Tracer.funcIn("documentID={0}", documentID)
			Dim RetVal As DataTable
			Using scrcn As dmsSql.IConnectionCreator = CreatConnectionCreator()
				Using cmd As System.Data.Common.DbCommand = scrcn.CreateCommand()
					With cmd
						' The document id is bound as a parameter, not pasted into the text; only
						' rows with exactly this DokumentID match, so deleted rows stored under
						' the negated id are not returned.
						.CommandText = "Select [NR], [Art], [Dateiname], [Text], [Erstellt], [DokumentID], [vonBenutzer] FROM [tblElo_Verfuegt] WHERE (DokumentID=@DokumentID)"
						If Not includeDeletedVerf Then .CommandText += " And (DokumentID>=0)"
						.CommandText += ";"
						.CommandType = CommandType.Text
						AddNewParameter(.Parameters, "@DokumentID", DbType.Int32, 4, ParameterDirection.Input, "DokumentID", DataRowVersion.Current, documentID)
					End With 'cmd
					RetVal = New DataTable
					Using da As System.Data.Common.DbDataAdapter = DBProviderFactory.CreateDataAdapter()
						da.SelectCommand = cmd
						Try
							da.Fill(RetVal)
						Catch ex As OleDb.OleDbException
							For Each oleDbErr As OleDb.OleDbError In ex.Errors
								Select Case oleDbErr.NativeError
									Case -2147217885
										Exit Try
									Case Else
										Throw
								End Select
							Next
						End Try
					End Using
				End Using
			End Using
			Return RetVal
		End Function


		Protected Function tblElo_Verfuegt_Select_by_ID(recordID As Integer) As DataTable
			Tracer.funcIn("recordID={0}", recordID)
			Dim RetVal As DataTable
			Using scrcn As dmsSql.IConnectionCreator = CreatConnectionCreator()
				Using cmd As System.Data.Common.DbCommand = scrcn.CreateCommand()
					With cmd
						' Looks up one row by Nr without any deleted or type filter.
						.CommandText = "Select [NR], [Art], [Dateiname], [Text], [Erstellt], [DokumentID], [vonBenutzer] FROM [tblElo_Verfuegt] WHERE (NR=@Nr);"
						.CommandType = CommandType.Text
						AddNewParameter(.Parameters, "@Nr", DbType.Int32, 4, ParameterDirection.Input, "NR", DataRowVersion.Current, recordID)
					End With 'cmd
					RetVal = New DataTable
					Using da As System.Data.Common.DbDataAdapter = DBProviderFactory.CreateDataAdapter()
						da.SelectCommand = cmd
						Try
							da.Fill(RetVal)
						Catch ex As OleDb.OleDbException
							For Each oleDbErr As OleDb.OleDbError In ex.Errors
								Select Case oleDbErr.NativeError
									Case -2147217885
										Exit Try
									Case Else
										Throw
								End Select
							Next
						End Try
					End Using
				End Using
			End Using
			Return RetVal
		End Function

		Private Function tblElo_Verfuegt_MarkAsDeleted(ByVal recordID As Integer, ByVal documentID As Integer) As Integer
			' isDeleted = True
			Using writeconnection = New WriteConnection(Me)
				' Marks an entry as deleted by storing the negated document id, for example 120
				' becomes -120; the selects then skip it unless deleted entries are requested.
				Using cmd As System.Data.Common.DbCommand = CreateUpdateCommand("tblElo_Verfuegt", _
											New CommandBuilder.CommandParameter() {
												New CommandBuilder.CommandParameter("DokumentID", -documentID)
											},
											New CommandBuilder.CommandParameter("Nr", recordID)
											)
					Return cmd.ExecuteNonQuery()
				End Using
			End Using
		End Function
		''' <summary>
		''' löscht eine Notiz oder Verfügung aus tblElo_verfuegt
		''' </summary>
		''' <param name="recordID">Die Verf/Notiz ID ( "NR" column)</param>
		''' <remarks></remarks>
		Private Sub tblElo_Verfuegt_Delete(ByVal recordID As Integer)
			Tracer.funcIn("recordID={0}", recordID)
			Using writeconnection = New WriteConnection(Me)
				' Removes the row for good, unlike tblElo_Verfuegt_MarkAsDeleted.
				Using cmd As System.Data.Common.DbCommand = CreateDeleteCommand("tblElo_Verfuegt", New CommandBuilder.CommandParameter("Nr", recordID))

					cmd.ExecuteNonQuery()

				End Using
			End Using
			Tracer.funcOut("recordID={0}", recordID)
		End Sub

		Friend Overrides Function GetCountUndeletedDocuments(firstCount As Integer) As Integer
			' Passes the call through to the archive table counter with the same argument.
			Return tblElo_AktenArchiv_GetCountUndeleted(firstCount)

		End Function

		''' <summary>
		''' select by dokument creation time - quick and dirty
		''' </summary>
		''' <returns></returns>
		Friend Overrides Function QueryDocumentsByCreationDate(dateFrom As DateTime, dateTo As DateTime, RetList As DMSDocumentListBase) As Integer
			Trace(oTrace, XPtraceSysDebug.DMSDocSource, "QueryDocumentsByCreationDate", $"Von: {dateFrom.Date} bis: {dateTo.Date}")
			Try
				Using scrcn As dmsSql.IConnectionCreator = CreatConnectionCreator()
					Using cmd As System.Data.Common.DbCommand = scrcn.CreateCommand()
						With cmd
							Dim viewsource As String
							' The range runs from midnight of the first day up to, but not
							' including, midnight after the last day. A range from day 3 at 15:00
							' to day 5 at 09:00 therefore covers all of days 3, 4 and 5.
							dateFrom = dateFrom.Date
							dateTo = dateTo.Date + TimeSpan.FromDays(1)

							viewsource = "SELECT * FROM tblElo_Aktenarchiv WHERE (EinfDatum>=@Von) AND (EinfDatum<@Bis)"

							AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.[Default], dateFrom)
							AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.[Default], dateTo)

							' The pool and source filters add their own parameters to this same
							' command, so they must be applied to the command that will run.
							viewsource = _AddPoolAndQuelle(cmd, viewsource)

							viewsource += ";"

							.CommandText = viewsource

							.CommandType = CommandType.Text
							Return tblElo_Aktenarchiv_GetData(cmd, RetList)
						End With 'cmd
					End Using
				End Using
			Finally
				Trace(oTrace, XPtraceSysDebug.DMSDocSource_legacy, "QueryDocumentsByCreationDate")
			End Try
		End Function

		Private Function _AddPoolAndQuelle(cmd As System.Data.Common.DbCommand, sSQL As String) As String
			' The pool condition is left out when the IgnorePool flag is set; deleted documents
			' (negative Quelle) are excluded unless the IncludeDeletedDocs flag is set.
			Dim bIncludeDeletedDocuments As Boolean = (Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
			If Not ((Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool) Then
				sSQL += " AND (Pool=@Pool)"
				AddNewParameter(cmd.Parameters, "@Pool", DbType.[String], 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, sPool)
			End If

			If Not bIncludeDeletedDocuments Then sSQL += " AND (Quelle>=0)"
			Return sSQL
		End Function

		Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
			' Returns a fresh data source for the SQL Server model rather than a copy of this
			' instance.
			Return CreateNewDataSource(DataSourceModel.MSSQLServer)
		End Function

		Friend Overrides Function QueryDocuments(ByVal documentDateFrom As DateTime, ByVal documentDateTo As DateTime, ByVal quellen() As DMSDocument.EnumQuelle, RetList As DMSDocumentListBase) As Integer
			' Forwards to the overload with Nothing as the fourth argument.
			Return QueryDocuments(documentDateFrom, documentDateTo, quellen, Nothing, RetList)
		End Function
#End Region 'implementation of virtual methods from DMSDocumentDatasourceBase
#End Region 'Teil 3 : Dokument-Verfügungen in der Datenbank

	End Class

End Namespace
