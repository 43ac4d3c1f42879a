' Writes file-related records to SQL Server through the shared AdrAktDS data source: history
' entries, account balances, label entries, resubmissions, partner shares, case workers, parties
' with their contact persons, and the file status. Each writer identifies the file either by its
' file number, resolved to GUIDAkte by a lookup or subquery, or by a GUID passed in directly. Each
' collection writer first deletes all rows stored for the file's GUID and then inserts one row per
' element, so the stored set always mirrors the collection passed in. Address and contact-person
' GUIDs for address numbers above 89000 and below 200000 come from a separate base database
' whenever the data path and the pool path differ.
Imports System.Text
Imports System.Data.SqlClient

Partial Friend Class Akten_SQL

#Region "Schreibewerte in Tabellen tblakten,tblaktenhistorie"
    ''Funktion tragen aktenhistorie
    Friend Function SchreibeEintragHistorie(ByVal saktennummer As String, ByVal infonr As Integer, Optional ilfdNr As Integer = 0) As Boolean
        ' Adds or updates one history entry for today's date. It returns True without writing
        ' anything when the file number is unknown, or when an entry with the same activity
        ' already exists for today. It returns False after a failure.
        Dim strSQL As String
        Dim drSql As System.Data.Common.DbDataReader
        Dim guidakte As String
        Dim lret As Integer = 0
        Try
            ' Single quotes in the file number are doubled so that a number such as 12'3 stays
            ' inside the SQL string literal.
            strSQL = "SELECT GUIDAkte FROM tblAkten WHERE sAktenNummer = '" & saktennummer.Replace("'", "''") & "'"
            drSql = AdrAktDS.Fill_Data(strSQL)
            If drSql.HasRows = True Then
                drSql.Read()
                guidakte = drSql("GUIDAkte").ToString
            Else
                drSql.Close()
                Return True
            End If
            drSql.Close()
            ' The duplicate check and the insert below both format today's date with
            ' ToShortDateString in the current culture, so they compare and store the same text.
            strSQL = "SELECT * FROM tblAktenhistorie WHERE GUIDAkte = '" & guidakte & "' AND [iTätigkeit] = " & infonr.ToString & " AND dtAktenHistorienEintrag = '" & Date.Today.ToShortDateString & "'"
            drSql = AdrAktDS.Fill_Data(strSQL)
            If drSql.HasRows = True Then
                ' Eintrag mit gleicher ID, gleichem Datum und gleicher TätigKeit schon vorhanden -> nichts weiter tun
                drSql.Close()
                Return True
            End If
            drSql.Close()

            ' A running number of 0 means a new entry is needed. Any other value names an existing
            ' entry, which is moved to today's date and the given activity.
            If ilfdNr = 0 Then
                ' The next ID is computed per file in the same batch as the insert. With existing
                ' IDs 1, 2 and 5 the new row gets 6, and a file with no history gets
                ' ISNULL(NULL,0)+1 = 1.
                strSQL = "DECLARE @MaxID int SET @MaxID = (SELECT ISNULL(MAX(iIDAktenhistorie), 0) + 1 FROM tblAktenhistorie WHERE GUIDAkte = '" & guidakte & "')"
                strSQL = strSQL & " INSERT INTO tblAktenhistorie (GUIDAkte, dtAktenHistorienEintrag, [iTätigkeit], iIDAktenhistorie)"
                strSQL = strSQL & " VALUES ('" & guidakte & "', '" & Date.Today.ToShortDateString & "', " & infonr.ToString & ", @MaxID)"
                ' The insert result goes through Val, so a non-numeric return value counts as 0
                ' and the method returns False.
                lret = CInt(Val(AdrAktDS.Insert_Data(strSQL, False, False)))
            Else
                strSQL = "UPDATE tblAktenhistorie SET dtAktenHistorienEintrag = '" & Date.Today.ToShortDateString & "', [iTätigkeit] = " & infonr.ToString & " WHERE GUIDAkte = '" & guidakte & "' AND iIDAktenhistorie = " & ilfdNr.ToString
                lret = AdrAktDS.Update_Data(strSQL)
            End If
            Return (lret > 0)
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeHistorie: ")
            Return False
        Finally
            ' The connection is closed on every path, including the early True returns, because
            ' the Finally block always runs.
            AdrAktDS.closeConnection()
        End Try
    End Function

    ''Funktion löscht aktenhistorie
    ''Eingabeparameter: Aktennummer
    ''Ausgabeparameter true oder false bei Fehler
    Friend Function löscheEintragAktenhistorie(ByVal saktennummer As String, ByVal ilfdNr As Integer) As Boolean
        Dim strSql As String = String.Empty
        Try
            ' The file is matched through a subquery on tblAkten. An unknown file number yields
            ' NULL, which matches no history row, so nothing is deleted and the method returns
            ' False.
            strSql = "Delete from tblAktenhistorie where GUIDAkte=(SELECT GUIDAkte from tblAkten where sAktennummer='" & saktennummer.Replace("'", "''") & "')"
            strSql &= " and iIDAktenhistorie=" & ilfdNr.ToString
            Return (AdrAktDS.Delete_Data(strSql) > 0)
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeHistorie: ")
            Return False
        Finally
            AdrAktDS.closeConnection()
        End Try
    End Function

    ''Funktion zum Schreiben der neuen Kontosaldi in tblakten
    ''Eingabeparameter:Akonten und Fokosaldo,Art der Änderung (1=addieren 2=Abziehen)
    'Achtung bei Bewegungen aus Unterakten!
    Friend Function schreibeKontostand(ByVal saktennummer As String, ByVal lcAenderungAktenkonto As Double, ByVal lcAenderungFoko As Double, ByVal yArtÄnderungAkto As Byte, ByVal yArtÄnderungFoko As Byte) As Boolean
        ' The balance mode bytes control each account separately. With 0 the column is left out of
        ' the UPDATE. With 1 the stored balance is added to the change. Any other positive value
        ' writes the passed amount as it stands.
        Dim strSql As String
        Dim dr As System.Data.Common.DbDataReader
        Dim lret As Integer = 0
        Dim t As structAkte
        ' Passed to AddYearOffset and also used as the Substring start, so the first two
        ' characters of the resulting year text are dropped.
        Dim i As Integer = 2
        Try
            'Wenn es eine Unterakte ist, müssen wir die Unterakte auf die Hauptakte und Jahr der Hauptakte umsetzen
            t = Split_Akte(saktennummer)
            ' Split_Akte is taken to yield a sub-file when the year part is below 1970. In that
            ' case the number is rebuilt as main file number, slash, shortened year, dash,
            ' sub-file ID before the balance lookup.
            If t.Jahrgang < 1970 Then
                'Es ist eine Unterakte
                strSql = "SELECT * FROM tblFibuUnterAkte where ilaufendeNummerUnterakte=" & t.Nummer.ToString & " and iaktejahrgangUnterakte=" & t.Jahrgang.ToString
                dr = AdrAktDS.Fill_Data(strSql)
                Dim drSql As System.Data.Common.DbDataReader = dr
                If dr.HasRows Then
                    ' If several sub-file rows match, each one overwrites saktennummer, so the
                    ' last row read decides the file number used.
                    While dr.Read
                        'Aktennummer zusammenbauen
                        saktennummer = drSql("ilaufendenummerhauptakte").ToString & "/" & AddYearOffset(CInt(drSql("iaktejahrgangunterakte")), i).ToString.Substring(i) & "-" & drSql("iIDUnterakte").ToString
                    End While
                End If
                ' drSql and dr refer to the same reader, so closing drSql also releases the reader
                ' that is reused for the next query.
                drSql.Close()
                drSql = Nothing
            End If

            dr = AdrAktDS.Fill_Data("SELECT * FROM tblAkten where saktennummer='" & saktennummer.Replace("'", "''") & "'")
            If dr.HasRows Then
                dr.Read()
                ' Example for mode 1: a stored balance of 100.5 and a change of 20 give 120.5,
                ' which is written back. For mode 2 the 20 itself would be written.
                If yArtÄnderungAkto = 1 Then lcAenderungAktenkonto += CDbl(dr("cSaldoAktenkonto").ToString)
                If yArtÄnderungFoko = 1 Then lcAenderungFoko += CDbl(dr("cSaldoForderungskonto").ToString)

                strSql = "Update tblakten Set "
                If yArtÄnderungAkto > 0 Then
                    ' ToString uses the current culture, so a German decimal comma is replaced by
                    ' the dot that SQL expects; 120,5 becomes 120.5.
                    strSql &= "csaldoaktenkonto=" & lcAenderungAktenkonto.ToString.Replace(",", ".")
                End If
                ' The comma separator is added only when both columns are being set, which keeps
                ' the SET list valid for a single column.
                If yArtÄnderungAkto > 0 And yArtÄnderungFoko > 0 Then
                    strSql &= ","
                End If
                If yArtÄnderungFoko > 0 Then
                    strSql &= "csaldoforderungskonto = " & lcAenderungFoko.ToString.Replace(",", ".")
                End If
                strSql &= " WHERE saktennummer='" & saktennummer.Replace("'", "''") & "'"
                ' The reader is closed before Update_Data runs. A file number not found in
                ' tblAkten leaves lret at 0, so the method returns False.
                dr.Close()
                lret = AdrAktDS.Update_Data(strSql)
            Else
                dr.Close()
            End If
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeKontostand ")
        Finally
            AdrAktDS.closeConnection()
        End Try
        ' The result is computed after the Finally block, so an exception also ends here with lret
        ' 0 and the result False.
        Return lret > 0
    End Function

#End Region

#Region "Schreibe Wertinirung in Tabelle AktenSchilder"
    ''' <summary>
    ''' Records one label entry for the file, stamped with the current local time and the current
    ''' user's number and dictation sign. There is no Catch here, so exceptions reach the caller,
    ''' while Finally still closes the connection.
    ''' </summary>
    Friend Function schreibeAktenschilder_sql(ByVal sAktennummer As String) As Boolean
        Try
            Dim strSQL As String

            strSQL = "insert into tblAktenSchilder "
            strSQL &= "(GuidAkte,dtEintragdatumzeit,ibenutzernummer,sDiktatzeichen)"
            ' Get_GuidAkte resolves the file number. The timestamp is inserted as Now.ToString
            ' text in the current culture.
            strSQL &= " values('" & Get_GuidAkte(sAktennummer).ToString & "','" & Now.ToString & "'," & rabenutzer.lNummer & ",'" & rabenutzer.sDiktatzeichen.Replace("'", "''") & "')"
            AdrAktDS.Insert_Data(strSQL, True, False)

        Finally

            AdrAktDS.closeConnection()
        End Try
    End Function

#End Region

#Region "Schreibe Wiedervorlagen"
    'Funktion schreibt neue Wiedervorlagen in Tabelle tblAktenwiedervorlage
    Friend Function SchreibeWiedervorlagen(ByVal colWiedervorlagen As colWiedervorlagen, ByVal GuidAkte As Guid) As Boolean
        Dim strSQL As String = String.Empty
        Dim lRet As Integer
        Dim i As Integer
        Try
            ' All existing resubmissions of the file are removed first. The delete and the inserts
            ' run as separate statements, so an error part way through leaves only the rows
            ' written so far.
            strSQL = "Delete from tblAktenWiedervorlagen where GUIDAkte='" & GuidAkte.ToString & "'"
            AdrAktDS.Delete_Data(strSQL)
            If Not colWiedervorlagen Is Nothing AndAlso colWiedervorlagen.Count > 0 Then
                For i = 0 To colWiedervorlagen.Count - 1
                    ' The optional log line is wrapped in its own empty Catch, so a logging
                    ' failure never stops the rows from being written.
                    If _WriteResubmissionInfosToLogFile Then
                        Try
                            ' The first character of the turnus is encoded with code page 1252. A
                            ' byte above 99 is reset to 0, and the log then shows the turnus text
                            ' instead of the number. For example, the letter x (120) is logged as
                            ' x.
                            Dim WVTurnus As Byte = If(colWiedervorlagen(i).sWiedervorlageturnus.Length > 0, System.Text.Encoding.GetEncoding(1252).GetBytes(colWiedervorlagen(i).sWiedervorlageturnus)(0), 0)
                            If WVTurnus > 99 Then WVTurnus = 0
                            ' The log text is padded to 40 characters and counts resubmissions
                            ' from 1, while the stored iIDWiedervorlage counts from 0.
                            LogDatei(("WV " + (i + 1).ToString + ":" + colWiedervorlagen(i).dtWiedervorlagedatum.ToString("dd.MM.yyyy") + " " + If(WVTurnus > 0, WVTurnus.ToString, colWiedervorlagen(i).sWiedervorlageturnus) + " " + colWiedervorlagen(i).lWiedervorlageGrund.ToString + " " + colWiedervorlagen(i).sWiedervorlageSB).PadRight(40), galvolin.stm.modMain_akten.LogDateien.Stammdaten, galvolin.stm.modMain_akten.AktionLog.Ändern, galvolin.stm.modMain_akten.StatusLog.test, galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath)
                        Catch
                        End Try
                    End If
                    strSQL = "Insert into tblAktenWiedervorlagen(GUIDAkte,dtWiedervorlage,iWiedervorlageGrund,sWiedervorlageTurnus,iWiedervorlageZeitaufwand"
                    strSQL &= ",sWiedervorlageSachbearbeiter,iIDWiedervorlage,sBemerkung "
                    strSQL &= ")VALUES('" & GuidAkte.ToString & "',"

                    strSQL &= "'" & colWiedervorlagen(i).dtWiedervorlagedatum.ToShortDateString & "'," & colWiedervorlagen(i).lWiedervorlageGrund.ToString & ","
                    strSQL &= "'" & GetRestrictedText(colWiedervorlagen(i).sWiedervorlageturnus, 1, False).Replace("'", "''") & "',"
                    ' The effort value is capped at 1439, so 2000 is stored as 1439. Smaller
                    ' values, including negative ones, pass unchanged.
                    strSQL &= Math.Min(1439, colWiedervorlagen(i).lWiedervorlagezeitaufwand) & ","
                    strSQL &= "'" & GetRestrictedText(colWiedervorlagen(i).sWiedervorlageSB, 2).Replace("'", "''") & "',"
                    ' The loop index becomes iIDWiedervorlage, so IDs are 0..Count-1 in collection
                    ' order. Quotes in the remark are doubled before GetRestrictedText applies the
                    ' 256 limit.
                    strSQL &= i.ToString & ",'" & GetRestrictedText(colWiedervorlagen(i).sBemerkung.Replace("'", "''"), 256) & "')"
                    lRet = CInt(AdrAktDS.Insert_Data(strSQL, False, False))
                Next
            End If
            ' True is returned whatever the individual insert results are. When an exception is
            ' caught, the function ends without a Return and yields False.
            Return True
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeWiedervorlagen")
        End Try
    End Function
#End Region

#Region "Schreibe Sozienanteile in Tabelle tblFibuSozienanteile"
    ''Funktion zum Schreiben der Sozienanteile 
    ''Eingabeparameter:GUID der neuen akte
    Friend Function SchreibeSozienanteile(ByVal colSozien As colSozietaetsAnteile, ByVal GUIDAkte As Guid) As Boolean
        Dim strSQL As String
        Dim lret As Integer
        Dim i As Integer
        Dim strGUIDAkte As String = GUIDAkte.ToString
        Try
            ' Existing partner shares are deleted first. A Nothing or empty collection therefore
            ' just clears the file's shares and still returns True.
            strSQL = "Delete from tblFibuSozienanteile where GUIDAkte='" & strGUIDAkte & "'"
            AdrAktDS.Delete_Data(strSQL)
            If Not colSozien Is Nothing AndAlso colSozien.Count > 0 Then
                For i = 0 To colSozien.Count - 1
                    strSQL = "Insert into tblFibuSozienanteile(GUIDAkte,sSB,cAnteil,iIDSozien)"
                    strSQL &= "VALUES('" & strGUIDAkte & "','" & GetRestrictedText(colSozien(i).sSachbearbeiterKürzel, 2).Replace("'", "''") & "',"
                    ' The share is written with a dot as the decimal separator, so 0,5 becomes
                    ' 0.5. The position in the collection becomes iIDSozien.
                    strSQL &= colSozien(i).dAnteil.ToString.Replace(",", ".") & "," & i.ToString & ")"
                    lret = CInt(AdrAktDS.Insert_Data(strSQL, False, False))
                Next
            End If
            Return True
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeSozienAnteile")
            Return False
        End Try
    End Function
#End Region

#Region "Schreibe Sachbearbeiter in Tabelle tblAktenSachbearbeiter"
    ''Funktion zum Schreiben der Sachbearbeiter Sozienanteile 
    ''Eingabeparameter:GUID der neuen akte
    Friend Function SchreibeSachbearbeiter(ByVal colSachbearbeiter As colSBsZurAkte, ByVal guidAkte As Guid) As Boolean
        ' Löschen der vorhandenen Einträge in tblAktenSachbearbeiter für die aktuelle Akte, Ersetzen durch neue
        Dim strSql As String = String.Empty
        ' The GUID text is built once and reused for the delete and for every insert.
        Dim guidAkteString As String = guidAkte.ToString()
        Try
            strSql = "Delete from tblAktenSachbearbeiter where GUIDAkte='" & guidAkteString & "'"
            AdrAktDS.Delete_Data(strSql)
            ' Only Nothing is checked here. An empty collection runs no iterations, so in both
            ' cases the file is left with no case workers.
            If Not colSachbearbeiter Is Nothing Then
                For Each objBek As clsSBsZurAkte In colSachbearbeiter
                    Dim lRet As Integer
                    ' Each case-worker row gets a new upper-case GUID in D format. The order
                    ' stored is the object's lReihenfolge, not its position in the collection.
                    Dim guidAktensachbearbeiter As String = System.Guid.NewGuid().ToString("D").ToUpper()
                    strSql = "Insert into tblAktenSachbearbeiter (GuidAktensachbearbeiter, GuidAkte, sAktensachbearbeiter, lReihenfolge)"
                    strSql &= "VALUES('" & guidAktensachbearbeiter & "','" & guidAkteString & "','" & objBek.sAktensachbearbeiter.Trim.Replace("'", "''") & "'," & objBek.lReihenfolge & ")"
                    lRet = CInt(AdrAktDS.Insert_Data(strSql, False, False))
                Next
            End If

            Return True
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeSachbearbeiter")
            Return False
        End Try
    End Function
#End Region

#Region "Schreibe Beteiligte in Tabelle tblAktenbeteiligte"
    'Funktion zum Schreiben der Beteiligten
    ''Eingabeparameter:GUID der neuen Akte 
    Friend Function SchreibeBeteiligte(ByVal colAktenbeteiligte As colAktenbeteiligte, ByVal GuidAkte As Guid) As Boolean
        Dim strSQL As String
        Dim lret As Integer
        Dim GUIDAdresse As String
        Dim objBekl As clsAktenbeteiligter
        Dim strGUIDAkte As String = GuidAkte.ToString
        Dim guidAktenbeteiligter As Guid

        Try
            ' All parties of the file are deleted before the loop re-inserts them. Their position
            ' in the collection becomes iIDBeteiligter.
            strSQL = "Delete from tblAktenBeteiligte where GUIDAkte='" & strGUIDAkte & "'"
            AdrAktDS.Delete_Data(strSQL)
            If Not colAktenbeteiligte Is Nothing AndAlso colAktenbeteiligte.Count > 0 Then
                For lret = 0 To colAktenbeteiligte.Count - 1
                    objBekl = colAktenbeteiligte(lret)
                    ' An empty result, which includes the address numbers 199998 and 199999, is
                    ' written as SQL null for GUIDAdresse.
                    GUIDAdresse = GetGuidFromAdrNr(objBekl.lAdressnummer)

                    If MehrereAnsprechpartnerZuAktenbeteiligteAufSqlVerwenden AndAlso objBekl.AnsprechpartnerListe IsNot Nothing Then
                        ' wenn wir mehrere Ansprechpartner unterstützen dann muss hier der Haupt-Ansprechpartner gesetzt werden
                        If objBekl.AnsprechpartnerListe.Any(Function(x) x IsNot Nothing AndAlso x.AnsprechpartnerNr = clsAktenbeteiligterAnsprechpartner.AnsprechpartnerNrWertFuerAuswahlliste) Then
                            objBekl.lAnsprechpartnerNr = clsAktenbeteiligterAnsprechpartner.AnsprechpartnerNrWertFuerAuswahlliste
                        End If
                    End If

                    strSQL = "INSERT INTO tblAktenbeteiligte(GUIDAkte,GUIDAdresse,iIDBeteiligter,iRangfolge,iUnterbeteiligte,iBeteiligtenArt,sBeteiligtenkennzeichen,sBetreffzeile1,sBetreffzeile2,sBetreffzeile3,"
                    strSQL &= "iIDAnsprechpartner,bDeaktiviert,bVorsteuerabzug,iAdressnummer,cSelbstbeteiligung)"
                    ' OUTPUT returns the generated GUIDBeteiligter as a result set. That is why
                    ' Fill_Data and a reader are used here instead of Insert_Data.
                    strSQL &= Environment.NewLine & "OUTPUT INSERTED.GUIDBeteiligter" & Environment.NewLine
                    strSQL &= "VALUES('" & GuidAkte.ToString & "'," & IIf(String.IsNullOrEmpty(GUIDAdresse), "null", "'" & GUIDAdresse & "'").ToString & "," & lret.ToString & ","
                    strSQL &= objBekl.lRangfolge.ToString & "," & objBekl.lUnterbeteiligte.ToString & "," & CInt(colAktenbeteiligte(lret).lBeteiligtenArt) & ",'"
                    ' The identifier is trimmed and cut to 4 characters with quotes doubled. The
                    ' subject lines below have quotes removed entirely and are cut to 75
                    ' characters. The ?. operator keeps a Nothing text from throwing at Replace or
                    ' Trim.
                    strSQL &= Left(objBekl.sKennzeichen?.Trim, 4).Replace("'", "''") & "','"
                    strSQL &= Left(objBekl.sBetreffzeile1?.Replace("'", "")?.Trim, 75) & "','" & Left(objBekl.sBetreffzeile2?.Replace("'", "")?.Trim, 75) & "','" & Left(objBekl.sBetreffzeile3?.Replace("'", "")?.Trim, 75) & "',"
                    ' The Boolean fields are written as the strings 'True' and 'False', which SQL
                    ' Server converts to bit. yVorsteuerabzug counts as set when it is above 0.
                    strSQL &= objBekl.lAnsprechpartnerNr.ToString & ",'" & objBekl.bDeaktiviert & "','" & (objBekl.yVorsteuerabzug > 0) & "'," & objBekl.lAdressnummer.ToString & "," & Replace(objBekl.dSelbstbeteiligung.ToString, ",", ".") & ")"

                    Using dr = AdrAktDS.Fill_Data(strSQL)
                        If dr.Read Then
                            guidAktenbeteiligter = dr.GetGuid(0)
                        End If
                    End Using

                    If MehrereAnsprechpartnerZuAktenbeteiligteAufSqlVerwenden Then
                        ' ansonsten wird kein AP hinzugefügt.
                        If guidAktenbeteiligter <> Guid.Empty Then

                            If objBekl.AnsprechpartnerListe IsNot Nothing AndAlso objBekl.AnsprechpartnerListe.Count > 0 Then

                                ' Entries carrying the marker number are excluded, and duplicates
                                ' by contact number are removed with the comparer. The position in
                                ' this filtered list becomes [Index], counting from 0.
                                Dim listOfAnsprechpartnerPartial = objBekl.AnsprechpartnerListe.Where(Function(x) x.AnsprechpartnerNr <> clsAktenbeteiligterAnsprechpartner.AnsprechpartnerNrWertFuerAuswahlliste).Distinct(New clsAktenbeteiligterAnsprechpartnerEqualityComparerByNr).ToList()

                                For idx = 0 To listOfAnsprechpartnerPartial.Count - 1

                                    Dim objAnsprechpartner = listOfAnsprechpartnerPartial(idx)

                                    ' For address numbers 89001..199999 while the data and pool
                                    ' paths differ, the contact GUID is resolved separately and
                                    ' inserted directly. Otherwise the INSERT…SELECT looks it up
                                    ' in the current database.
                                    If objBekl.lAdressnummer > 89000 And objBekl.lAdressnummer < 200000 And Not RAPLATZ.sDatPath.ToUpper = RAPLATZ.sPoolPath.ToUpper Then
                                        ' Neu hinzugefügt, Anspr-Sonderfall für das Adressen2-Unzulänglichkeitsmerkmal
                                        Dim guidAnsprechpartner As String = GetGuidAnsprechpartnerFromAdressenAnsprechpartner(GUIDAdresse, objBekl.lAdressnummer, objAnsprechpartner.AnsprechpartnerNr)
                                        strSQL = String.Format(vbCrLf & "INSERT INTO tblAktenBeteiligteAnsprechpartner(GUIDBeteiligter, GUIDAnsprechpartner, [Index])" & vbCrLf &
                                                               "VALUES (CAST('{0}' as UNIQUEIDENTIFIER), '{1}', {2})" & vbCrLf, guidAktenbeteiligter, guidAnsprechpartner, idx)
                                    Else
                                        strSQL = String.Format(vbCrLf & "INSERT INTO tblAktenBeteiligteAnsprechpartner(GUIDBeteiligter, GUIDAnsprechpartner, [Index])" & vbCrLf &
                                                               "SELECT CAST('{0}' as UNIQUEIDENTIFIER) as GUIDBeteiligter, adrAnsp.GUIDAnsprechpartner, {1} FROM tblAdressenAnsprechpartner adrAnsp" & vbCrLf &
                                                               "WHERE adrAnsp.GUIDAdresse = '{2}'" & vbTab & "AND adrAnsp.iIDAnsprechpartner = {3}" & vbCrLf, guidAktenbeteiligter, idx, GUIDAdresse, objAnsprechpartner.AnsprechpartnerNr)
                                    End If

                                    ' The INSERT…SELECT inserts nothing when no matching contact
                                    ' exists. Any count other than 1 is logged and the loop
                                    ' continues.
                                    If CInt(AdrAktDS.Insert_Data(strSQL, False, False)) <> 1 Then
                                        LogDatei($"Schreibe AktenBetAnspr Fehler: kein Anspr gefunden: {objAnsprechpartner.AnsprechpartnerNr}, {GUIDAdresse}", LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler, Nothing)
                                    End If

                                Next

                            End If

                        Else
                            ' This log entry is written when the OUTPUT row was not read and the
                            ' GUID is still empty.
                            LogDatei("Schreibe AktenBetAnspr Fehler: AktenBet-Id konnte nicht gelesen werden.", LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler, Nothing)

                        End If

                    End If
                    objBekl = Nothing
                Next
            End If

            Return True
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "SchreibeBeteiligte")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ermittelt die GUID des Ansprechpartners (in dem entsprechenden Dateipool-Pfad).
    ''' </summary>
    ''' <param name="guidAdresse">Guid der Adresse.</param>
    ''' <param name="lAdressnummer">Die Adressnummer (nur, um ggf. sicherzustellen, dass es sich nicht um 89xxx im Auftragsschreiber-Dateipool handelt).</param>
    ''' <param name="idAnsprechpartner">Die Ansprechpartner-ID.</param>
    ''' <returns>Die Guid des Ansprechpartners.</returns>
    Private Function GetGuidAnsprechpartnerFromAdressenAnsprechpartner(guidAdresse As String, lAdressnummer As Integer, idAnsprechpartner As Integer) As String
        ' Neu hinzugefügt, Anspr-Sonderfall für das Adressen2-Unzulänglichkeitsmerkmal
        Dim sqlCmd As String = "SELECT GUIDAnsprechpartner FROM tblAdressenAnsprechpartner WHERE GUIDAdresse = '" & guidAdresse & "' AND iIDAnsprechpartner = " + idAnsprechpartner.ToString()
        ' The same range and path test as in GetGuidFromAdrNr decides whether the lookup runs
        ' against the base database or through the shared command.
        If (lAdressnummer > 89000 And lAdressnummer < 200000) AndAlso Not RAPLATZ.sDatPath.ToUpper = RAPLATZ.sPoolPath.ToUpper Then
            ' The pool name is the pool path without the data path prefix. For example, data path
            ' c:\data and pool path c:\data\pool1 give pool1, and _pool1 is then removed from the
            ' connection string.
            Dim pool As String = RAPLATZ.sPoolPath.ToLower().Replace(RAPLATZ.sDatPath.ToLower() & "\", "")
            ' DB-Name: Basname _ & Poolpfad-Name
            Dim connStr As String = AdrAktDS.DBConnection.ConnectionString.Replace("_" & pool, String.Empty)
            ' With SQL Server authentication, the password setting is appended to the connection
            ' string built for the base database.
            If (galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = galvolin.common.contracts.RASQLAuthentifizierung.SQLAuthentifizierung) Then
                ' Password extra mitgeben, primär userId hier nicht benötigt, da der AuftragsSchreibe-SQL-Zugriff über auth. account ist
                connStr = connStr & ";" + "Password=" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerPWD & ";"
            End If
            ' A separate connection is opened and disposed here, so the shared AdrAktDS connection
            ' is not affected.
            Using constr As New SqlConnection(connStr)
                constr.Open()
                Dim cmd As New SqlCommand(sqlCmd, constr)
                Return cmd.ExecuteScalar().ToString
            End Using
        Else
            ' The shared command is reused and opened when needed, but it is not closed here. Its
            ' previous CommandText is replaced.
            With AdrAktDS.CmdCommand
                .CommandText = sqlCmd
                If .Connection.State = ConnectionState.Closed Then .Connection.Open()
                Return .ExecuteScalar().ToString
            End With
        End If
    End Function

    ''Funktion gibt zu Adressnummer die GUID zurück im Aktenmodul zurück
    ''Eingabeparameter:Adressnummer
    ''Ausgabeparameter:GUID
    Private Function GetGuidFromAdrNr(ByVal lAdressnummer As Integer) As String
        ' These two numbers return an empty string at once, which SchreibeBeteiligte turns into a
        ' null address GUID.
        If lAdressnummer = 199998 OrElse lAdressnummer = 199999 Then Return String.Empty 'ranew-52 .. diese Adressnummern gibt es nicht mehr
        Dim sSQL As String = "SELECT GUIDAdresse FROM tblAdressen WHERE iAdressNummer = " & lAdressnummer.ToString
        ' In the special range with differing paths, the address is read from the base database.
        ' Example: 95000 in a pool goes there, while 50000 always uses the current database.
        If (lAdressnummer > 89000 And lAdressnummer < 200000) AndAlso Not RAPLATZ.sDatPath.ToUpper = RAPLATZ.sPoolPath.ToUpper Then
            Dim pool As String = RAPLATZ.sPoolPath.ToLower().Replace(RAPLATZ.sDatPath.ToLower() & "\", "")
            Try
                Dim connStr As String = AdrAktDS.DBConnection.ConnectionString.Replace("_" & pool, String.Empty)
                If (galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = galvolin.common.contracts.RASQLAuthentifizierung.SQLAuthentifizierung) Then
                    ' Password extra mitgeben, primär userId hier nicht benötigt, da der AuftragsSchreibe-SQL-Zugriff über auth. account ist
                    connStr = connStr & ";" + "Password=" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerPWD & ";"
                End If
                Using constr As New SqlConnection(connStr)
                    constr.Open()
                    Dim cmd As New SqlCommand("select GUIDAdresse from tbladressen where iadressnummer=" & lAdressnummer.ToString(), constr)
                    ' Convert.ToString turns a missing row (Nothing) into an empty string instead
                    ' of throwing.
                    Return Convert.ToString(cmd.ExecuteScalar())
                End Using
            Catch ex As Exception
                ' After a failure with the base database, the message is shown and execution falls
                ' through to the lookup in the current database.
                MsgBox(ex.Message, , "GetGuidfromADR: " & lAdressnummer.ToString)
            End Try
        End If

        With AdrAktDS.CmdCommand
            .CommandText = sSQL
            If .Connection.State = ConnectionState.Closed Then .Connection.Open()
            Dim s As String = ""
            Try
                ' Errors here are swallowed, and the empty string is returned.
                s = Convert.ToString(.ExecuteScalar)
            Catch
            End Try
            Return s
        End With
    End Function

#End Region

#Region "Schreibe Aktenstand"
    ''' <summary>
    ''' Sets the planned next action and the status text of one file. The result is True only when
    ''' exactly one row was updated, so an unknown file number gives False. After an exception the
    ''' function returns False by default, and Finally closes the connection.
    ''' </summary>
    Public Function aktenstandschreiben(ByVal sAktennummer As String, ByVal sBemerkung As String, ByVal sGeplanteFolgeaktion As String) As Boolean
        Try
            Dim strSql As String
            Dim lret As Integer
            strSql = "update tblakten set aKünftigeAktion='" & sGeplanteFolgeaktion.Replace("'", "''") & "',sAktenstand='" & sBemerkung.Replace("'", "''") & "' WHERE saktennummer='" & sAktennummer.Replace("'", "''") & "'"
            lret = AdrAktDS.Update_Data(strSql)
            Return (lret = 1)
        Catch objException As Exception
            MsgBox(objException.Message.ToString & vbCrLf & objException.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "aktenstandschreiben")
        Finally
            AdrAktDS.closeConnection()
        End Try
    End Function
#End Region

End Class
