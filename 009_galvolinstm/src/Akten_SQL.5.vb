' Finds the next free running number for a file year in tblAkten, reserves it by inserting a row
' and returns it as "number/yy", e.g. 8/25; put_Akte_SQL saves a file and retries once after a
' duplicate-key result when no number is set. holeneueAktennummer has two search paths, chosen by
' whether RADat(697) contains "J": without it, a single T-SQL batch walks the taken numbers from a
' start number; with it, one of three queries finds a gap and collisions retry with a growing
' offset. Both paths loop until the candidate is not yet in tblAkten, then insert it inside an
' AdrAktDS transaction and set mbKeineNeueTransaction after the commit. Any exception returns an
' empty string.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports System.Data.Common

Partial Friend Class Akten_SQL

#Region "Deklarationen"

#End Region

	''' <summary>
	''' holt in Abhängigkeit vom eingestellten Namenkreis den Nummernkreis oder die Restart-Nummer, die Zwischennummer wenn
	''' es solche gibt die Nachfolgerummer
	''' </summary>
	''' <param name="iJahrgang">4-stelliger Jahrgang für den die Nummer ermittelt werden soll</param>
	''' <param name="iStartnummer">[optional] Startnummer , ab der im Jahrgang nach einem Platz gesucht werden soll </param>
	''' <returns>Aktennummer für einen Jahrgang oder Unteraktennummer für einen Teilrang oder einen Prüfgang</returns>
	''' <remarks></remarks>
	Public Function holeneueAktennummer(iJahrgang As Integer, iStartnummer As Integer) As String
		Dim rdQueryResult As DbDataReader
		Dim cmdSQLBefehl As DbCommand
		Dim iMaxNummer As Integer
		Dim sFindAktennummer As String
		Dim sSelectBefehl As String
		' Tells the catch block whether to roll back; only the non-"J" success path resets it.
		Dim bTransactionStarted As Boolean = False
		Dim sSBAnlageNummernkreiswhere As String = String.Empty
		Dim iSBAnlageAnzahlFelder As Integer = 0
		' Counts collision retries on the "J" path; each one adds one more to the next candidate.
		Dim iExtrawhileschleifenzähler As Integer = 0
		' Counts passes on the non-"J" path, so overflowing the range wraps to the range start
		' only once.
		Dim iSuchdurchlauf As Integer = 0
		Dim sNummernkreisAkte As String
		' The default range is 1 to 99999, widened to 999999 when RADat(697) contains "G"; with
		' "A" in RADat(649) these bounds are passed to AnlageNummernkreisErmitteln.
		Dim iSBNummernkreisVon As Integer = 1
		Dim iSBNummernkreisBis As Integer = 99999
		' -1 means the range lookup has not run yet, so it runs at most once per call even across
		' loop passes.
		Dim iMaxNrSB As Integer = -1
		If RARuntime.Instance.RADat(697).Contains("G") Then iSBNummernkreisBis = 999999
		Try
			While True

				' On the "J" path a transaction is opened on every pass, and each collision
				' further down rolls it back before the next pass.
				If RARuntime.Instance.RADat(697).Contains("J") Then
					AdrAktDS.BeginTransaktion()
					bTransactionStarted = True
				End If

				' A negative year means the current year; two-digit years below 70 map to 20xx and
				' the rest to 19xx, e.g. 25 becomes 2025 and 85 becomes 1985.
				If iJahrgang < 0 Then iJahrgang = Year(Now())
				If iJahrgang < 100 Then iJahrgang = iJahrgang + If(iJahrgang < 70, 2000, 1900)

				If Not RARuntime.Instance.RADat(697).Contains("J") Then
					If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "In", "Variante ab 10.12.2021")
					iSuchdurchlauf += 1
					If RARuntime.Instance.RADat(649).Contains("A") Then
						If iMaxNrSB < 0 Then
							iMaxNrSB = AnlageNummernkreisErmitteln(m_SetzeSB_Anlagenummernkreis, iSBNummernkreisVon, iSBNummernkreisBis)
						End If
						' A negative result means no range applies to this setting, so the call
						' gives up with an empty string.
						If iMaxNrSB < 0 Then
							If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "Out", $"SB {m_SetzeSB_Anlagenummernkreis} ist keinem Nummernkreis zugeordnet")
							holeneueAktennummer = String.Empty
							Exit Function
						End If
						' Without a start number, the part before "/" in the string from
						' Me(iJahrgang, iMaxNrSB, False) is used; an unparsable value becomes 0
						' and is clamped below.
						If iStartnummer = 0 Then
							sNummernkreisAkte = Me(iJahrgang, iMaxNrSB, False)
							If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "NummernkreisAkte", sNummernkreisAkte)
							RARuntime.Instance.RASplitABC(sNummernkreisAkte, String.Empty, "/")
							If Not Integer.TryParse(sNummernkreisAkte, iStartnummer) Then
								iStartnummer = 0
							End If
						End If
						' Clamps the start into the range, so 0 or a number past the end restarts
						' at the range start.
						If iStartnummer < iSBNummernkreisVon OrElse iStartnummer > iSBNummernkreisBis Then
							iStartnummer = iSBNummernkreisVon
						End If
					End If
					Dim iSBNummernkreisRestart As String = iSBNummernkreisVon.ToString
					' For year 2050 the search never starts below 1000; the "J" path applies the
					' same floor.
					If iJahrgang = 2050 And iStartnummer < 1000 Then iStartnummer = 1000
					Dim tID As String = iStartnummer.ToString
					Dim iJahrgang4 As String = iJahrgang.ToString
					Dim sJahrgang As String = iJahrgang4.Substring(2)
					' The batch assigns @value row by row in ascending order. If the start number
					' (raised to the range start) is free, @value stays at start-1 and the result
					' is the start. Otherwise @value follows the consecutive run from the start
					' and stops at its last number. With no rows, ISNULL returns the start.
					' Example: start 5 with 5, 6, 7 and 9 taken gives 8. Only main files
					' (yIDUnterakte = 0) inside the range count.
					sSelectBefehl = "DECLARE @value INT SELECT @value = CASE WHEN NOT EXISTS (SELECT iLaufendeNummer FROM tblAkten WHERE iAktenjahrgang = " _
						& iJahrgang4 & " AND iLaufendeNummer = " _
						& "CASE WHEN " & tID & " < " & iSBNummernkreisRestart & " THEN " & iSBNummernkreisRestart & " ELSE " & tID & " END AND yIDUnterakte = 0) THEN " _
						& "CASE WHEN " & tID & " < " & iSBNummernkreisRestart & " THEN " & (iSBNummernkreisVon - 1).ToString & " ELSE " & (iStartnummer - 1).ToString & " END " _
						& "WHEN @value IS NULL Or @value + 1 = iLaufendeNummer THEN iLaufendeNummer ELSE @value END" _
						& " FROM tblAkten WHERE iAktenjahrgang = " & iJahrgang4 _
						& " AND (" & tID & " = 0 OR iLaufendeNummer >= " & tID & ") AND iLaufendeNummer >= " & iSBNummernkreisRestart & " AND iLaufendeNummer <= " & iSBNummernkreisBis.ToString _
						& " AND yIDUnterakte = 0 ORDER BY iLaufendeNummer ASC SELECT ISNULL(@value + 1, CASE WHEN " & tID & " < " & iSBNummernkreisRestart & " THEN " & iSBNummernkreisRestart _
						& " ELSE " & tID & " END) AS NeueNummer"

					' hole höchste vorhandene Nummer (hier nur Aktennummern und keine Kopf / Prozessakten, 
					' weil erstere immer gleichzeitig mit der Hauptakte angelegt werden 
					rdQueryResult = AdrAktDS.Fill_Data(sSelectBefehl)

					' An empty reader leaves 0, which ends the call with an empty string below.
					If rdQueryResult.HasRows Then
						rdQueryResult.Read()
						iMaxNummer = CInt(rdQueryResult("NeueNummer"))
					Else
						iMaxNummer = 0
					End If

					rdQueryResult.Close()

					If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "freie lfd. Nummer", iMaxNummer.ToString)
					If iMaxNummer = 0 Then
						If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "Out")
						holeneueAktennummer = String.Empty
						Exit Function
					End If
					' A result past the range end means the run filled the range. The first pass
					' searches again from the range start; a second pass shows the
					' all-files-created message (not when RADat(649) contains "A") and gives up.
					If iMaxNummer > iSBNummernkreisBis Then
						If iSuchdurchlauf > 1 Then
							If Not RARuntime.Instance.RADat(649).Contains("A") Then MsgBox(RARuntime.Instance.RAGetText(RAResStringID.stm163313_Meldung_Alle_Akten_angelegt))
							If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "out", "Alle Akten bereits angelegt.")
							holeneueAktennummer = String.Empty
							Exit Function
						End If
						iStartnummer = iSBNummernkreisVon
						If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", iSBNummernkreisBis.ToString & "/" & sJahrgang & " vorhanden", "neue Suche ab " & iStartnummer.ToString & "/" & iJahrgang.ToString.Substring(2))
						Continue While
					End If

					' The number is followed by a slash and the last two digits of the year, e.g.
					' 8 in 2025 gives 8/25.
					Dim sAktennummerZumSpeichern As String = iMaxNummer.ToString & "/" & sJahrgang

					'zur Sicherheit in Aktennummerettabelle prüfen
					rdQueryResult = AdrAktDS.Fill_Data("SELECT * FROM tblAkten WHERE sAktenNummer = '" & sAktennummerZumSpeichern & "'")
					' If this full number string already exists, the next pass resumes the search
					' from that number.
					If rdQueryResult.HasRows Then
						rdQueryResult.Close()
						iStartnummer = iMaxNummer
						AdrAktDS.RollbackTransaktion()
						If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", sAktennummerZumSpeichern & " vorhanden", "neue Suche")
						Continue While
					End If
					rdQueryResult.Close()
					' Nummer speichern
					AdrAktDS.BeginTransaktion()
					bTransactionStarted = True
					sSelectBefehl = "Insert INTO tblAkten(GuidAkte, iAktenjahrgang, yIDUnterakte, iLaufendeNummer, sAktenNummer, dtAnlage)" _
					& "VALUES(@GuidAkte, @iAktenjahrgang, @yIDUnterakte, @iLaufendeNummer, @sAktenNummer, @dtAnlage)"

					' The command object is shared, so old parameters are removed before the six
					' insert parameters are added.
					cmdSQLBefehl = AdrAktDS.CmdCommand
					With cmdSQLBefehl
						.CommandText = sSelectBefehl
						.CommandType = CommandType.Text
						.Transaction = AdrAktDS.Get_Transaction

						While (.Parameters.Count > 0)
							.Parameters.RemoveAt(0)
						End While

						AddNewParameter(.Parameters, "@sAktenNummer", Data.DbType.String, 15, ParameterDirection.Input, "sAktenNummer", Data.DataRowVersion.Current, sAktennummerZumSpeichern)
						AddNewParameter(.Parameters, "@iLaufendeNummer", Data.DbType.Int32, 2, ParameterDirection.Input, "iLaufendeNummer", Data.DataRowVersion.Current, iMaxNummer)
						AddNewParameter(.Parameters, "@iAktenjahrgang", Data.DbType.Int32, 2, ParameterDirection.Input, "iAktenjahrgang", Data.DataRowVersion.Current, iJahrgang)
						AddNewParameter(.Parameters, "@yIDUnterakte", Data.DbType.Byte, 2, ParameterDirection.Input, "yIDUnterakte", Data.DataRowVersion.Current, 0)
						AddNewParameter(.Parameters, "@GuidAkte", Data.DbType.Guid, 9, ParameterDirection.Input, "GuidAkte", Data.DataRowVersion.Current, Guid.NewGuid)
						AddNewParameter(.Parameters, "@dtAnlage", Data.DbType.Date, 9, ParameterDirection.Input, "dtAnlage", Data.DataRowVersion.Current, Now.Date)
						.ExecuteNonQuery()
					End With

					AdrAktDS.CommitTransaktion()

					' Set after every successful commit in this method.
					mbKeineNeueTransaction = True
					bTransactionStarted = False
					If _RMTrace.RADebugFlag Then _RMTrace.Monitor("holeneueAktennummer", "Out", sAktennummerZumSpeichern)
					Return sAktennummerZumSpeichern

				End If

				' Returns a WHERE fragment for the configured range; when it is empty, one of the
				' other two queries is used. iSBAnlageAnzahlFelder is passed here and later handed
				' to Me(...).
				sSBAnlageNummernkreiswhere = ermittleAnlageNummernkreis(m_SetzeSB_Anlagenummernkreis, iStartnummer, iSBAnlageAnzahlFelder)

				sSelectBefehl = ""

				If sSBAnlageNummernkreiswhere.Length > 0 Then

					' Lists every number in the range whose successor is free. The read loop keeps
					' the last row, so the highest candidate wins: with 1-3 and 7-8 taken, the
					' candidates are 4 and 9, and 9 is kept.
					sSelectBefehl = "SELECT iLaufendeNummer + 1 as neuenummer FROM tblAkten WHERE iaktenjahrgang= " & iJahrgang.ToString & sSBAnlageNummernkreiswhere & " and iLaufendeNummer + 1 NOT IN (SELECT iLaufendeNummer"
					sSelectBefehl &= " FROM tblAkten AS tblAkten_1 WHERE iAktenjahrgang = " & iJahrgang.ToString & sSBAnlageNummernkreiswhere & ") ORDER BY iLaufendeNummer"

				ElseIf RARuntime.Instance.RADat(274).Contains("?") Then

					' With "?" in RADat(274), the variable walk covers the whole year from its
					' lowest number and yields the first gap after that run. An empty year yields
					' NULL, which is handled as DBNull below.
					sSelectBefehl = $"declare @value int select @value  = case                   when @value is null or @value + 1 = iLaufendeNummer                     then iLaufendeNummer                   else @value end    from tblAkten WHERE iAktenjahrgang = {iJahrgang.ToString()}    order by iLaufendeNummer select @value + 1 as NeueNummer;"

				Else

					' By default, TOP 1 of the ascending numbers (from the start number, if one is
					' given) whose successor is free, i.e. the first gap at or after the start.
					sSelectBefehl = "Select top 1 iLaufendeNummer + 1 As NeueNummer FROM tblAkten WHERE iaktenjahrgang= " & iJahrgang.ToString & If(iStartnummer > 0, " AND iLaufendeNummer >= " & iStartnummer, "") & " And iLaufendeNummer + 1 Not In (Select iLaufendeNummer"
					sSelectBefehl &= " FROM tblAkten As tblAkten_1 WHERE iAktenjahrgang = " & iJahrgang.ToString & ") ORDER BY iLaufendeNummer"

				End If

				'hole höchste vorhandene Nummer (hier nur Aktennummern und keine Kopf / Prozessakten, weil erstere immer gleichzeitig mit der Hauptakte angelegt werden 
				rdQueryResult = AdrAktDS.Fill_Data(sSelectBefehl)

				If rdQueryResult.HasRows Then
					Do While rdQueryResult.Read()

						' NULL means the year has no numbers yet, so use 1 or the start number,
						' with the 2050 floor.
						If rdQueryResult("neuenummer") Is DBNull.Value Then
							iMaxNummer = 1
							If iStartnummer > 0 Then iMaxNummer = iStartnummer
							If iJahrgang = 2050 And iMaxNummer < 1000 Then iMaxNummer = 1000
						Else
							iMaxNummer = CInt(rdQueryResult("neuenummer"))

							'Nummer aus Startnummer geben lassen , falls eingetragen
							If iStartnummer > 0 AndAlso iStartnummer < iMaxNummer Then iMaxNummer = iStartnummer
						End If

						' Past five digits the candidate falls back to the start number or 1; the
						' existence check below then moves it on.
						If iMaxNummer > 99999 Then
							iMaxNummer = If(iStartnummer > 0, iStartnummer, 1)
						End If
					Loop

				Else
					'kann man zu diesem Jahr auch mit Nummer 1 starten
					iMaxNummer = 1
					' With no rows, the year starts at 1, or at the start number when one is
					' given.
					If iStartnummer > 0 Then iMaxNummer = iStartnummer
					If iJahrgang = 2050 And iMaxNummer < 1000 Then iMaxNummer = 1000
				End If

				rdQueryResult.Close()

				'Generelle Aktennummer zur freien laufenden Nummer und dem Jahrgang , verkürzt und formatiert , bilden
				' nur bei Hauptakten-Nummernkreis:
				If sSBAnlageNummernkreiswhere.Length > 0 OrElse iStartnummer = 0 Then
					' Consulted only when a range fragment exists or no start was given.
					' trenneAkte receives this string with the candidate, and the candidate is
					' incremented only when the string is non-empty.
					sNummernkreisAkte = Me(iJahrgang, iSBAnlageAnzahlFelder, False)
					If sNummernkreisAkte.Length > 0 Then
						trenneAkte(sNummernkreisAkte, iMaxNummer, iJahrgang, 0, False, True)
						iMaxNummer += 1 + iExtrawhileschleifenzähler
					End If
				Else
					' Here the increment is unconditional; the retry counter makes each collision
					' pass try one number higher.
					iMaxNummer += 1 + iExtrawhileschleifenzähler
				End If

				' E.g. candidate 12 in year 2025 gives 12/25.
				sFindAktennummer = iMaxNummer.ToString & "/" & iJahrgang.ToString.Substring(2)

				'initiieren , dass keine Aktenteile gleicher Nummer angelegt werden können , zur Sicherheit in Aktennummerettabelle prüfen
				rdQueryResult = AdrAktDS.Fill_Data("SELECT * FROM tblAkten where saktennummer='" & sFindAktennummer & "'")

				' A free number leaves the loop with the reader still open; it is closed right
				' after the loop.
				If Not rdQueryResult.HasRows Then Exit While

				rdQueryResult.Close()
				AdrAktDS.RollbackTransaktion()
				' The rollback undoes this pass's transaction, and the counter pushes the next
				' candidate one further, e.g. a second collision adds 2 to the base the query
				' found.
				iExtrawhileschleifenzähler += 1
			End While

			rdQueryResult.Close()

			' Inserts the row inside the transaction opened on the "J" path.
			sSelectBefehl = "Insert INTO tblAkten(GuidAkte,iaktenjahrgang,yIDUnterakte,iLaufendeNummer,saktennummer,dtAnlage)"
			sSelectBefehl &= "VALUES(@GuidAkte,@iaktenjahrgang,@yIDUnterakte,@iLaufendeNummer,@sAktennummer,@dtAnlage)"

			cmdSQLBefehl = AdrAktDS.CmdCommand
			With cmdSQLBefehl
				.CommandText = sSelectBefehl
				.CommandType = CommandType.Text
				.Transaction = AdrAktDS.Get_Transaction

				While (.Parameters.Count > 0)
					.Parameters.RemoveAt(0)
				End While

				AddNewParameter(.Parameters, "@sAktennummer", Data.DbType.String, 15, ParameterDirection.Input, "sAktennummer", Data.DataRowVersion.Current, sFindAktennummer)
				AddNewParameter(.Parameters, "@iLaufendeNummer", Data.DbType.Int32, 2, ParameterDirection.Input, "iLaufendeNummer", Data.DataRowVersion.Current, iMaxNummer)
				AddNewParameter(.Parameters, "@iaktenjahrgang", Data.DbType.Int32, 2, ParameterDirection.Input, "iaktenjahrgang", Data.DataRowVersion.Current, iJahrgang)
				AddNewParameter(.Parameters, "@yIDUnterakte", Data.DbType.Byte, 2, ParameterDirection.Input, "yIDUnterakte", Data.DataRowVersion.Current, 0)
				AddNewParameter(.Parameters, "@GuidAkte", Data.DbType.Guid, 9, ParameterDirection.Input, "GuidAkte", Data.DataRowVersion.Current, Guid.NewGuid)
				AddNewParameter(.Parameters, "@dtAnlage", Data.DbType.Date, 9, ParameterDirection.Input, "dtAnlage", Data.DataRowVersion.Current, Now.Date)
				.ExecuteNonQuery()
			End With

			' Val reads only the leading digits, so 100000/25 gives 100000; the row already
			' inserted is then rolled back and the all-files-created message is shown.
			If Val(sFindAktennummer) > 99999 Then
				Selvolio.Central.Ui.Dialogs.MessageDialog.Show(RARuntime.Instance.RAGetText(RAResStringID.stm163313_Meldung_Alle_Akten_angelegt))
				AdrAktDS.RollbackTransaktion()
				Return ""
			End If

			AdrAktDS.CommitTransaktion()
			mbKeineNeueTransaction = True
			Return sFindAktennummer

		Catch ex As Exception
			MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "holeneueAktennummer")
			' Rolls back only when this method has marked a transaction as open.
			If bTransactionStarted Then AdrAktDS.RollbackTransaktion()
			Return String.Empty
		End Try

	End Function

	''' <summary>
	''' A start number of 0 means none: the start then comes from the range lookup, or the queries
	''' search from the year's lowest number.
	''' </summary>
	Friend Function holeneueAktennummer(iJahrgang As Integer) As String
		holeneueAktennummer = holeneueAktennummer(iJahrgang, 0)
	End Function

	Friend Function put_Akte_SQL(clsakte As clsAkte, bNeu As Boolean, leseArt As clsAktenroutinen.raEnumlleseart) As String

		Dim lResultcode As String = String.Empty

		' Save_Akte returns a result code as text.
		lResultcode = Save_Akte(clsakte, bNeu, leseArt)

		' Code 2627 on a new file is treated as a duplicate number, as the message below shows. If
		' the file has no number set, the save is tried once more and that result is returned as
		' is.
		If lResultcode = "2627" And bNeu Then

			If clsakte.sAktennummer.Length = 0 Then

				lResultcode = Save_Akte(clsakte, bNeu, leseArt)
			Else

				' A number set on the file is kept, so the duplicate is reported and an empty
				' string returned.
				MsgBox("Diese Aktennummer existiert schon.")

				Return String.Empty

			End If

		End If

		put_Akte_SQL = lResultcode

	End Function

End Class
