' Saves or deletes one address in SQL Server through ADO.NET. The main row and its bank accounts,
' contact persons and representatives are kept together inside a single transaction. The address
' number decides which database manager is used, and a lookup by number decides between INSERT and
' UPDATE. The GUID that results keys every child row. Child tables are rewritten by
' delete-then-insert, with two exceptions: stored bank accounts stay when the user declines a
' reduction, and contact persons whose number reappears keep their GUIDs. Only after the commit is
' the action appended to the address protocol; any exception rolls back, shows a message and is
' rethrown.
Imports System.Numerics
Imports System.Text
Imports Microsoft.VisualBasic.Strings
Imports galvolin.common
Imports galvolin.common.ramain

Partial Friend Class MSSQLAdressen

#Region "Methoden"


    ''' <summary>
    ''' Writes AdrStruktur to the database. With bAdresseLöschen set, it removes only the
    ''' tblAdressen row for the number and returns. Otherwise it inserts or updates the address and
    ''' rewrites its child tables. Validation failures show a message and return quietly. Database
    ''' errors roll back, show a message and propagate to the caller.
    ''' </summary>
    Public Sub PutAdresseMSSQLADONET(ByVal AdrStruktur As Adresse, Optional ByVal bAdresseLöschen As Boolean = False, Optional bSchnellAnlage As Boolean = False)


        ' Carries the single transaction: every INSERT, UPDATE and DELETE below runs on this
        ' connection, so they all commit or roll back together.
        Dim objConnection As IDbConnection = Nothing
        Dim objTransaction As IDbTransaction = Nothing
        ' Handed to each GetDataReader call for the read queries, and closed in the Finally block
        ' whenever it has been set.
        Dim objConnectionUpdate As IDbConnection = Nothing
        ' Reused for every read query below. Each use closes it before the next one, and the
        ' Finally block closes it again in case an exception left it open.
        Dim objDataReader As IDataReader = Nothing

        Try
            ' Stays empty unless the lookup by number finds an existing row, and that emptiness is
            ' what selects INSERT over UPDATE.
            Dim strGUID As String = String.Empty
            Dim strVertreterListe As String
            ' Set only in the INSERT branch. It then skips the bank-count prompt and all
            ' child-table deletes, since a new address has no child rows yet, and it picks the
            ' protocol action text.
            Dim bNeuAdresse As Boolean = False

            ' The three guards show a system-modal message and return before any connection is
            ' opened, so nothing is written and no exception reaches the caller.
            If AdrStruktur Is Nothing Then
                MsgBox("Ungültige Adress-Struktur!", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                Exit Sub
            End If

            If AdrStruktur.Nr Is Nothing Then
                MsgBox("Ungültige Adressnummer in Adress-Struktur!", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                Exit Sub
            End If

            If AdrStruktur.Nr.Length = 0 Then
                MsgBox("Adressnummer fehlt!", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                Exit Sub
            End If


            ' Handles den Fall das die Collection nicht gesetzt und nothing ist. Dadurch wird die Struktur einmal beschrieben als Fehler in erstem Schritt.
            Try
                ' The value in _testentry is discarded. The read only provokes any exception from
                ' the getter, so it is logged to the Stammdaten log as an error and the method
                ' carries on.
                If Not AdrStruktur.colAnsprechpartnerIsNothing Then
                    Dim _testentry = AdrStruktur.colAnsprechpartner
                End If
            Catch e As Exception
                LogDatei(e.ToString, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler, Nothing)
            End Try

            ' Address numbers strictly between 89000 and 200000 open m_adoconGOAdressen and use
            ' the C_DATABASE manager; all other numbers use the manager named by DBGetName(). For
            ' example, Nr "95000" gives Val 95000 and takes the first branch, while "89000" or
            ' "250000" take the second. Val reads only leading digits, so a non-numeric Nr gives 0
            ' and also takes the second branch.
            If _
        Val(AdrStruktur.Nr) > 89000 And
        Val(AdrStruktur.Nr) < 200000 _
    Then

                DBOpen(m_adoconGOAdressen, "")

                ' dbManager is not declared in this method. It is reassigned on every call, and
                ' every database step below goes through it.
                dbManager = dbManagerList.Item(C_DATABASE)

            Else
                ' The extra DBOpen happens only when two things hold: the active pool differs from
                ' the upper-cased RAPLATZ.sPoolPath, and no alternative pool path is set. The
                ' manager is fetched by DBGetName() either way.
                If m_sAktiverPool <> RAPLATZ.sPoolPath.ToUpper And m_sAlternativerPoolpath.Length = 0 Then
                    DBOpen(m_adoconAdressen, DBGetName())
                End If
                dbManager = dbManagerList(DBGetName())

            End If

            ' The connection is opened and the transaction begun before any write, for the delete
            ' path and the save path alike.
            objConnection = dbManager.GetDatabaseConnection()
            objConnection.Open()

            objTransaction = objConnection.BeginTransaction()

            ' Delete path: only the tblAdressen row is removed here. It commits, logs "gelöscht"
            ' to the protocol and leaves through Exit Sub, and the outer Finally still closes the
            ' connection.
            If bAdresseLöschen Then

                dbManager.DeleteWithOpenConnection(objConnection, objTransaction,
                    "DELETE FROM tblAdressen WHERE iAdressNummer = @iAdressNummer", CommandType.Text,
                    New IDbDataParameter() {dbManager.CreateParameter("@iAdressNummer", Val(AdrStruktur.Nr), DbType.Int32)})

                Try
                    objTransaction.Commit()
                    AppendToAddressProtocol(AdrStruktur, "gelöscht", False)
                Catch ex As Exception
                    objTransaction.Rollback()
                    MsgBox("Fehler beim Löschen der Adresse " & AdrStruktur.Nr,
                           MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQLADONET")
                    ' The rethrow sends the error to the outer Catch, which shows its own message
                    ' and rethrows again to the caller.
                    Throw ex
                Finally
                    objTransaction.Dispose()
                End Try
                Exit Sub
            End If

            ' Normalised here so that the later @sGeburtsort parameter is built from a string and
            ' not from Nothing.
            If AdrStruktur.sGeburtsOrt Is Nothing Then
                AdrStruktur.sGeburtsOrt = String.Empty
            End If

            ' Check, ob die Nummer bereits in der Datenbank existiert
            ' und in diesem Falle Update statt Insert machen.

            objDataReader = dbManager.GetDataReader(
                "SELECT TOP 1 * FROM tblAdressen WHERE iAdressNummer=@iAdressNummer",
                CommandType.Text, New IDbDataParameter() {dbManager.CreateParameter("@iAdressNummer", Val(AdrStruktur.Nr), DbType.Int32)}, objConnectionUpdate)

            ' TOP 1 means at most one row is read. The stored GUID is upper-cased and wrapped in
            ' braces, the same form the child-table statements below use in their WHERE clauses
            ' and inserts.
            While objDataReader.Read()
                strGUID = "{" & objDataReader("GUIDAdresse").ToString.ToUpper & "}"
            End While

            ' Closed as soon as the single value is read, so the reader variable can be reused by
            ' the next query.
            objDataReader.Close()

            Dim strSQL As New StringBuilder

            ' Falls die GUID leer ist muss ein INSERT erfolgen!
            If strGUID = String.Empty Then
                ' Guid.NewGuid.ToString yields the lower-case hyphenated form, so new addresses
                ' get a lower-case GUID in braces, while GUIDs read back from the table are
                ' upper-cased above.
                strGUID = "{" & Guid.NewGuid.ToString & "}"
                bNeuAdresse = True

                ' Only a new address gets a letter salutation generated, and only when IAnr is
                ' empty but a salutation key is present. Updates keep IAnr exactly as passed.
                If String.IsNullOrEmpty(AdrStruktur.IAnr) And Not String.IsNullOrEmpty(AdrStruktur.AnrSchl) Then
                    AdrStruktur.IAnr = SetBriefanrede(AdrStruktur)
                End If


                ' The column list and the VALUES list must stay in the same order and count. Any
                ' new column needs an entry in both lists, in the UPDATE statement, and in
                ' lstParams below.
                strSQL.Append("INSERT INTO tblAdressen (GUIDAdresse, iAdressNummer, sAnrede, sErsteAdresszeile, sTitel, sVorname, sAdelsprädikat, sNachname, sAdresszusatz, sStraße, sLänderKennzeichen, sPLZ, sOrt, 
									sBriefanrede, sTelefon, sTelefon2, sInternettelefon, sMobiltelefon, sTelefax, sEMail, sHomepage, sPostfachNummer, sPostfachPLZ, sPostfachOrt, 
									sAdressNotiz, sAdressKennzeichen, sAdressKennzeichen2, sStaatsangehörigkeit, dtGeburtstag, sGeburtsort, sGeburtsname, sRechtsform, sRegisterNummer, sRegistergericht, 
									bVorsteuerabzugsberechtigt, bKorrespondenzMitVertreter, iRechtsschutzAdresse, sVersicherungsNummer, sBemerkung, sBeruf, sSteuerNummer, sUStIdNR, sVermerkeZusätze, 
									bEBriefkasten, sEBriefkastenNummer, sAdressKennzeichen3, sCloudAccount, iNotifyCloudChanged, sCloudService, dtZustellungGeaendert, lBenutzerNrZustellungGeaendert, 
									iZustellung, beAUser, beAID, iZustellungsVerschluesselung, sAppAkteEMailAdresse, sAppAktePasswort)")
                strSQL.Append(" VALUES (@GUIDAdresse, @iAdressNummer, @sAnrede, @sErsteAdresszeile, @sTitel, @sVorname, @sAdelsprädikat, @sNachname, @sAdresszusatz, @sStraße, @sLänderKennzeichen, @sPLZ, @sOrt, 
									@sBriefanrede, @sTelefon, @sTelefon2, @sInternettelefon, @sMobiltelefon, @sTelefax, @sEMail, @sHomepage, @sPostfachNummer, @sPostfachPLZ, @sPostfachOrt, 
									@sAdressNotiz, @sAdressKennzeichen, @sAdressKennzeichen2, @sStaatsangehörigkeit, @dtGeburtstag, @sGeburtsort, @sGeburtsname, @sRechtsform, @sRegisterNummer, @sRegistergericht, 
									@bVorsteuerabzugsberechtigt, @bKorrespondenzMitVertreter, @iRechtsschutzAdresse, @sVersicherungsNummer, @sBemerkung, @sBeruf, @sSteuerNummer, @sUStIdNR, @sVermerkeZusätze, 
									@bEBriefkasten, @sEBriefkastenNummer, @sAdressKennzeichen3, @sCloudAccount, @iNotifyCloudChanged, @sCloudService, @dtZustellungGeaendert, @lBenutzerNrZustellungGeaendert, 
									@iZustellung, @beAUser, @beAID, @iZustellungsVerschluesselung, @sAppAkteEMailAdresse, @sAppAktePasswort)")
            Else
                ' The same @GUIDAdresse value both sets and identifies the row, so the UPDATE
                ' never changes the key. iAdressNummer is rewritten with the same number that was
                ' used to find the row.
                strSQL.Append("UPDATE tblAdressen Set GUIDAdresse=@GUIDAdresse, iAdressNummer=@iAdressNummer, sAnrede=@sAnrede, sErsteAdresszeile=@sErsteAdresszeile, sTitel=@sTitel, sVorname=@sVorname, sAdelsprädikat=@sAdelsprädikat, sNachname=@sNachname, sAdresszusatz=@sAdresszusatz, sStraße=@sStraße, sLänderKennzeichen=@sLänderKennzeichen, sPLZ=@sPLZ, sOrt=@sOrt, 
									sBriefanrede=@sBriefanrede, sTelefon=@sTelefon, sTelefon2=@sTelefon2, sInternettelefon=@sInternettelefon, sMobiltelefon=@sMobiltelefon, sTelefax=@sTelefax, sEMail=@sEMail, sHomepage=@sHomepage, sPostfachNummer=@sPostfachNummer, sPostfachPLZ=@sPostfachPLZ, sPostfachOrt=@sPostfachOrt, 
									sAdressNotiz=@sAdressNotiz, sAdressKennzeichen=@sAdressKennzeichen, sAdressKennzeichen2=@sAdressKennzeichen2, sStaatsangehörigkeit=@sStaatsangehörigkeit, dtGeburtstag=@dtGeburtstag, sGeburtsort=@sGeburtsort, sGeburtsname=@sGeburtsname, sRechtsform=@sRechtsform, sRegisterNummer=@sRegisterNummer, sRegistergericht=@sRegistergericht, 
									bVorsteuerabzugsberechtigt=@bVorsteuerabzugsberechtigt, bKorrespondenzMitVertreter=@bKorrespondenzMitVertreter, iRechtsschutzAdresse=@iRechtsschutzAdresse, sVersicherungsNummer=@sVersicherungsNummer, sBemerkung=@sBemerkung, sBeruf=@sBeruf, sSteuerNummer=@sSteuerNummer, sUStIdNR=@sUStIdNR, sVermerkeZusätze=@sVermerkeZusätze, 
									bEBriefkasten=@bEBriefkasten, sEBriefkastenNummer=@sEBriefkastenNummer, sAdressKennzeichen3=@sAdressKennzeichen3, sCloudAccount=@sCloudAccount, iNotifyCloudChanged=@iNotifyCloudChanged, sCloudService=@sCloudService, dtZustellungGeaendert=@dtZustellungGeaendert, lBenutzerNrZustellungGeaendert=@lBenutzerNrZustellungGeaendert,  
									iZustellung=@iZustellung, beAUser=@beAUser, beAID=@beAID, iZustellungsVerschluesselung=@iZustellungsVerschluesselung, sAppAkteEMailAdresse=@sAppAkteEMailAdresse, sAppAktePasswort=@sAppAktePasswort WHERE GUIDAdresse=@GUIDAdresse")
            End If


            ' One parameter per placeholder, shared by both statements. Text values go through
            ' GetRestrictedText with a limit that mostly equals the declared parameter size, for
            ' example 50 for sVorname.
            Dim lstParams As New List(Of IDbDataParameter)


            lstParams.Add(dbManager.CreateParameter("@GUIDAdresse", strGUID, DbType.String))
            ' Val turns the number string into a number, so "000123" is stored as 123, the same
            ' value the lookup above used.
            lstParams.Add(dbManager.CreateParameter("@iAdressNummer", Val(AdrStruktur.Nr), DbType.Int32))
            lstParams.Add(dbManager.CreateParameter("@sAnrede", 32, GetRestrictedText(AdrStruktur.AnrSchl, 32), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sErsteAdresszeile", 50, GetRestrictedText(AdrStruktur.Adr1, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sTitel", 50, GetRestrictedText(AdrStruktur.sAkademischerTitel, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sVorname", 50, GetRestrictedText(AdrStruktur.Vor, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sAdelsprädikat", 50, GetRestrictedText(AdrStruktur.sAdelsprädikat, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sNachname", 255, GetRestrictedText(AdrStruktur.Nam, 255), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sAdresszusatz", 256, GetRestrictedText(AdrStruktur.Zus, 256), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sStraße", 50, GetRestrictedText(AdrStruktur.Stra, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sLänderKennzeichen", 3, GetRestrictedText(AdrStruktur.Alkz, 3), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sPLZ", 10, GetRestrictedText(AdrStruktur.PLZ, 10), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sOrt", 50, GetRestrictedText(AdrStruktur.OrtNam, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sBriefanrede", 72, GetRestrictedText(AdrStruktur.IAnr, 72), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sTelefon", 50, GetRestrictedText(AdrStruktur.Tel, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sTelefon2", 50, GetRestrictedText(AdrStruktur.Tel_2, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sInternettelefon", 64, GetRestrictedText(AdrStruktur.sInternetTelefon, 64), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sMobiltelefon", 30, GetRestrictedText(AdrStruktur.sMobilTelefon, 30), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sTelefax", 50, GetRestrictedText(AdrStruktur.fax, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sEMail", 248, GetRestrictedText(AdrStruktur.MAIL, 248), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sHomepage", 260, GetRestrictedText(AdrStruktur.HomePage, 260), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sPostfachNummer", 8, GetRestrictedText(AdrStruktur.Postfach_Nr, 8), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sPostfachPLZ", 10, GetRestrictedText(AdrStruktur.Postfach_PLZ, 10), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sPostfachOrt", 24, GetRestrictedText(AdrStruktur.Postfach_Ort, 24), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sAdressNotiz", 2048, GetRestrictedText(AdrStruktur.Notiz, 2048), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sAdressKennzeichen", 1, GetRestrictedText(AdrStruktur.Sel, 1), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sAdressKennzeichen2", 5, GetRestrictedText(AdrStruktur.Selektion2, 3), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sStaatsangehörigkeit", 50, GetRestrictedText(AdrStruktur.sStaatangehörigkeit, 50), DbType.String))

            ' A non-empty birthday string is parsed with DateValue, which throws on text it cannot
            ' parse and so fails the whole save. An empty string writes the OLE Automation base
            ' date from DateTime.FromOADate(0) rather than NULL.
            If AdrStruktur.GDat.Length > 0 Then
                lstParams.Add(dbManager.CreateParameter("@dtGeburtstag", DateValue(AdrStruktur.GDat), DbType.DateTime))
            Else
                lstParams.Add(dbManager.CreateParameter("@dtGeburtstag", DateTime.FromOADate(0), DbType.DateTime))
            End If

            lstParams.Add(dbManager.CreateParameter("@sGeburtsort", 50, GetRestrictedText(AdrStruktur.sGeburtsOrt, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sGeburtsname", 75, GetRestrictedText(AdrStruktur.GNam, 75), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sRechtsform", 40, GetRestrictedText(AdrStruktur.sRechtsform, 40), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sRegisterNummer", 32, GetRestrictedText(AdrStruktur.HandelRegisterNr, 32), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sRegistergericht", 50, GetRestrictedText(AdrStruktur.Registergericht, 50), DbType.String))

            ' Flags are passed as the integers 1 and 0 with DbType.Boolean.
            If AdrStruktur.bVorsteuerabzug = True Then
                lstParams.Add(dbManager.CreateParameter("@bVorsteuerabzugsberechtigt", 1, DbType.Boolean))
            Else
                lstParams.Add(dbManager.CreateParameter("@bVorsteuerabzugsberechtigt", 0, DbType.Boolean))
            End If

            ' Ver holds a flag and a list together: a leading "A" means correspondence with the
            ' representative, and the rest is a comma-separated list of address numbers. For "A12,
            ' 34" the flag becomes 1 and strVertreterListe becomes "12, 34", which the
            ' representative loop at the end uses.
            strVertreterListe = AdrStruktur.Ver

            ' Nothing becomes an empty string so the Length test here and the later Split both
            ' work.
            If strVertreterListe Is Nothing Then : strVertreterListe = String.Empty : End If

            If strVertreterListe.Length > 0 AndAlso Left(strVertreterListe, 1) = "A" Then
                lstParams.Add(dbManager.CreateParameter("@bKorrespondenzMitVertreter", 1, DbType.Boolean))
                strVertreterListe = Mid(strVertreterListe, 2)
            Else
                lstParams.Add(dbManager.CreateParameter("@bKorrespondenzMitVertreter", 0, DbType.Boolean))
            End If

            lstParams.Add(dbManager.CreateParameter("@iRechtsschutzAdresse", AdrStruktur.lRechtsschutzAdrNr, DbType.Int32))
            lstParams.Add(dbManager.CreateParameter("@sVersicherungsNummer", 68, GetRestrictedText(AdrStruktur.RSV, 68), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sBemerkung", 68, GetRestrictedText(AdrStruktur.Bem, 68), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sBeruf", 50, GetRestrictedText(AdrStruktur.Ber, 50), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sSteuerNummer", 11, GetRestrictedText(AdrStruktur.sSteuernummer, 11), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sUStIdNR", 16, GetRestrictedText(AdrStruktur.sUSt_ID_Nummer, 16), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sVermerkeZusätze", 256, GetRestrictedText(AdrStruktur.sVermerkeZusaetze, 256), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@bEBriefkasten", AdrStruktur.bEBriefkasten, DbType.Boolean))
            lstParams.Add(dbManager.CreateParameter("@sEBriefkastenNummer", 32, GetRestrictedText(AdrStruktur.sEBriefkastenNummer, 32), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@sAdressKennzeichen3", 3, GetRestrictedText(AdrStruktur.sKennzeichen3, 3), DbType.String))
            ' The cloud and app values come from the GetProperty bag, and ToString is called on
            ' each result, so the bag must return a non-null object for these keys.
            lstParams.Add(dbManager.CreateParameter("@sCloudAccount", 248, GetRestrictedText(AdrStruktur.GetProperty("sCloudAccount").ToString, 248), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@iNotifyCloudChanged", AdrStruktur.GetProperty("bNotifyCloudChanged"), DbType.Int32))
            lstParams.Add(dbManager.CreateParameter("@sCloudService", 32, GetRestrictedText(AdrStruktur.GetProperty("sCloudService").ToString, 32), DbType.String))
            ' The change date is set to today's date whenever a positive user number is stored,
            ' and to NULL otherwise. For example, "7" gives 7 > 0 and so Now.Date. The user number
            ' itself is written unchanged by the next parameter.
            If CInt(Val(AdrStruktur.GetProperty("lBenutzerNrZustellungGeaendert"))) > 0 Then
                lstParams.Add(dbManager.CreateParameter("@dtZustellungGeaendert", Now.Date, DbType.DateTime))
            Else
                lstParams.Add(dbManager.CreateParameter("@dtZustellungGeaendert", DBNull.Value, DbType.DateTime))
            End If
            lstParams.Add(dbManager.CreateParameter("@lBenutzerNrZustellungGeaendert", AdrStruktur.GetProperty("lBenutzerNrZustellungGeaendert"), DbType.Int32))
            lstParams.Add(dbManager.CreateParameter("@iZustellung", AdrStruktur.Zustellung, DbType.Int32))
            lstParams.Add(dbManager.CreateParameter("@beAUser", 64, GetRestrictedText(AdrStruktur.BeaUser, 64), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@beAID", 256, GetRestrictedText(AdrStruktur.BeaId, 256), DbType.String))
            lstParams.Add(dbManager.CreateParameter("@iZustellungsVerschluesselung", AdrStruktur.Zustellungsverschluesselung, DbType.Int32))
            lstParams.Add(dbManager.CreateParameter("@sAppAkteEMailAdresse", 248, GetRestrictedText(AdrStruktur.GetProperty("sAppAkteEMailAdresse").ToString, 248), DbType.String))
            ' The app password is limited to 128 characters first and then passed through
            ' RARuntime.Instance.RACodier, so the column receives the coded form.
            lstParams.Add(dbManager.CreateParameter("@sAppAktePasswort", 128, RARuntime.Instance.RACodier(GetRestrictedText(AdrStruktur.GetProperty("sAppAktePasswort").ToString, 128)), DbType.String))

            ' Both statements take the same parameter list; only the command text and the manager
            ' method differ.
            If bNeuAdresse Then
                dbManager.InsertWithOpenConnection(objConnection, objTransaction, strSQL.ToString, CommandType.Text, lstParams.ToArray)
            Else
                dbManager.UpdateWithOpenConnection(objConnection, objTransaction, strSQL.ToString, CommandType.Text, lstParams.ToArray)
            End If

            ' Bankverbindungen übernehmen ohne Löschung der vorhandenen,
            ' falls keine neuen Bankverbindungen vorhanden sind
            Dim RABankverbindung As clsBankverbindung
            ' Running number for iIDBankverbindung, starting at 1 for the first account in
            ' collection order.
            Dim iNeueGUIDListe As Integer = 1
            ' Number of bank rows already stored; it stays 0 for new addresses because the count
            ' query runs only on update.
            Dim iAnzahlBestehend As Integer = 0
            ' Cleared only when the user answers No to the reduction prompt, which leaves the
            ' stored bank rows untouched and inserts nothing.
            Dim bSpeichern As Boolean = True

            ' When colBankverbindungIsNothing is true, the whole block is skipped and the stored
            ' accounts are neither counted nor replaced.
            If Not AdrStruktur.colBankverbindungIsNothing Then

                If bNeuAdresse = False Then
                    ' Counts the stored rows for this address. The GUID is built into the SQL text
                    ' rather than passed as a parameter.
                    objDataReader = dbManager.GetDataReader(
                        "SELECT Count(*) ANZAHL FROM tblAdressenBankverbindungen " &
                        $"WHERE GUIDAdresse='{strGUID}'",
                        CommandType.Text, Nothing, objConnectionUpdate)

                    While objDataReader.Read()
                        iAnzahlBestehend = Convert.ToInt32(objDataReader("ANZAHL"))
                    End While

                    objDataReader.Close()

                    ' Anzahl vergleichen
                    If AdrStruktur.colBankverbindung.Count < iAnzahlBestehend Then
                        ' Only a shrinking list prompts. With 3 stored and 2 submitted, the user
                        ' is asked; Yes deletes all 3 and inserts the 2 with IDs 1 and 2. With 2
                        ' stored and 3 submitted, the rows are replaced without asking. An empty
                        ' collection facing stored rows also prompts, and Yes removes them all.
                        If MsgBox("Anzahl der gespeicherten Bankverbindungen: " & iAnzahlBestehend.ToString &
                                  vbNewLine & "Anzahl der zu speichernden Bankverbindungen: " & AdrStruktur.colBankverbindung.Count.ToString &
                                  vbNewLine & "Sind Sie sicher, dass Bankverbindungen gelöscht werden sollen?",
                                  MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Adresse " & AdrStruktur.Nr & " speichern") = MsgBoxResult.No Then
                            bSpeichern = False
                        End If
                    End If

                End If

                If bSpeichern Then

                    ' Löschen der vorhandenen Bankverbindungen nur bei Update
                    If bNeuAdresse = False Then
                        ' On update with consent, every stored row for this GUID is removed before
                        ' the list is written again, so the IDs are renumbered from 1 on each
                        ' save.
                        dbManager.DeleteWithOpenConnection(
                            objConnection, objTransaction, $"DELETE FROM tblAdressenBankverbindungen WHERE GUIDAdresse='{strGUID}'", CommandType.Text, Nothing)
                    End If

                    ' Neueintrag der Bankverbindungen
                    If AdrStruktur.colBankverbindung IsNot Nothing Then
                        If AdrStruktur.colBankverbindung.Count > 0 Then

                            strSQL.Clear()
                            strSQL.Append("INSERT INTO tblAdressenBankverbindungen (GUIDAdresse, iIDBankverbindung, sGeldinstitut, sGeldinstitutOrt, sBLZ, sKontoNummer, sBIC, sIBAN, sKontoInhaber, sBemerkung, sMandatsRefNr, sMandatsDatum, bFirmenlastschrift, bStandardBankverbindung)")
                            ' This Append has no leading space, so the text reads
                            ' "…bStandardBankverbindung)VALUES (…"; the closing parenthesis is
                            ' what separates the two clauses.
                            strSQL.Append("VALUES (@GUIDAdresse, @iIDBankverbindung, @sGeldinstitut, @sGeldinstitutOrt, @sBLZ, @sKontoNummer, @sBIC, @sIBAN, @sKontoInhaber, @sBemerkung, @sMandatsRefNr, @sMandatsDatum, @bFirmenlastschrift, @bStandardBankverbindung)")

                            ' Rows are written in the collection's enumeration order, which fixes
                            ' their iIDBankverbindung numbers.
                            For Each RABankverbindung In AdrStruktur.colBankverbindung
                                ' A fresh list per row, so each INSERT sends only that row's
                                ' parameters.
                                lstParams = New List(Of IDbDataParameter)

                                lstParams.Add(dbManager.CreateParameter("@GUIDAdresse", strGUID, DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@iIDBankverbindung", iNeueGUIDListe, DbType.Int32))
                                lstParams.Add(dbManager.CreateParameter("@sGeldinstitut", 60, GetRestrictedText(RABankverbindung.sBankname, 60), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sGeldinstitutOrt", 35, GetRestrictedText(RABankverbindung.sBankOrt, 35), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sBLZ", 10, GetRestrictedText(RABankverbindung.sBankleitzahl, 10), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sKontoNummer", 10, GetRestrictedText(RABankverbindung.sKontonummer, 10), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sBIC", 11, GetRestrictedText(RABankverbindung.sBIC, 11), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sIBAN", 34, GetRestrictedText(RABankverbindung.sIBAN, 34), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sKontoInhaber", 40, GetRestrictedText(RABankverbindung.sKontoinhaber, 40), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sBemerkung", 64, GetRestrictedText(RABankverbindung.sBemerkung, 64), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sMandatsRefNr", 35, GetRestrictedText(RABankverbindung.sMandatsRefNr, 35), DbType.String))
                                lstParams.Add(dbManager.CreateParameter("@sMandatsDatum", 10, GetRestrictedText(RABankverbindung.sMandatsDatum, 10), DbType.String))
                                If RABankverbindung.bFirmenlastschrift = True Then
                                    lstParams.Add(dbManager.CreateParameter("@bFirmenlastschrift", 1, DbType.Boolean))
                                Else
                                    lstParams.Add(dbManager.CreateParameter("@bFirmenlastschrift", 0, DbType.Boolean))
                                End If
                                If RABankverbindung.bStandardwert = True Then
                                    lstParams.Add(dbManager.CreateParameter("@bStandardBankverbindung", 1, DbType.Boolean))
                                Else
                                    lstParams.Add(dbManager.CreateParameter("@bStandardBankverbindung", 0, DbType.Boolean))
                                End If

                                dbManager.InsertWithOpenConnection(objConnection, objTransaction, strSQL.ToString, CommandType.Text, lstParams.ToArray)

                                iNeueGUIDListe += 1
                            Next
                        End If
                    End If
                End If
            End If


            ' Ansprechpartner übernehmen
            Dim RAAnsprechpartner As clsAnsprechpartner

            ' Contact persons are handled only when the collection is set; otherwise their rows
            ' and their file links stay untouched.
            If Not AdrStruktur.colAnsprechpartnerIsNothing Then

                ' Maps "_" plus a contact number to that contact's stored GUID, for contacts that
                ' appear in tblAktenBeteiligteAnsprechpartner. It stays Nothing for new addresses.
                Dim htExisting As Hashtable = Nothing
                If Not bNeuAdresse Then

                    Try

                        htExisting = New Hashtable

                        strSQL.Clear()
                        ' The WHERE on the left table discards the unmatched rows of the RIGHT
                        ' OUTER JOIN. Only contacts of this address with at least one file link
                        ' are returned.
                        strSQL.Append("SELECT DISTINCT tblAktenBeteiligteAnsprechpartner.GUIDAnsprechpartner, tblAdressenAnsprechpartner.iIDAnsprechpartner ")
                        strSQL.Append("FROM          tblAdressenAnsprechpartner RIGHT OUTER JOIN")
                        strSQL.Append("                         tblAktenBeteiligteAnsprechpartner ON tblAdressenAnsprechpartner.GUIDAnsprechpartner = tblAktenBeteiligteAnsprechpartner.GUIDAnsprechpartner ")
                        strSQL.Append("WHERE         tblAdressenAnsprechpartner.GUIDAdresse = '" & strGUID & "'")

                        objDataReader = dbManager.GetDataReader(strSQL.ToString, CommandType.Text, Nothing, objConnectionUpdate)

                        While objDataReader.Read()

                            ' Hashtable.Add throws on a duplicate key. That exception lands in the
                            ' Catch below, which drops the whole map.
                            htExisting.Add("_" & objDataReader("iIDAnsprechpartner").ToString, objDataReader("GUIDAnsprechpartner"))

                        End While

                    Catch ex As Exception
                        ' Without the map, every contact gets a new GUID and no file links are
                        ' removed at the end.
                        htExisting = Nothing
                    Finally
                        objDataReader.Close()
                    End Try


                    ' All contact rows of the address are deleted before reinsertion. The map read
                    ' above keeps the GUIDs needed to reconnect existing file links.
                    dbManager.DeleteWithOpenConnection(objConnection,
                        objTransaction, $"DELETE FROM tblAdressenAnsprechpartner WHERE GUIDAdresse='{strGUID}'", CommandType.Text, Nothing)

                End If

                ' An empty collection inserts no contacts, but the map still drives the link
                ' deletion below, so every previously linked contact loses its file links.
                If AdrStruktur.colAnsprechpartner.Count > 0 Then

                    strSQL.Clear()
                    strSQL.Append("INSERT INTO tblAdressenAnsprechpartner (GUIDAnsprechpartner, GUIDAdresse, iIDAnsprechpartner, sAnrede, sNachname, sVorname, sAbteilung, sTelefon, sTelefon2, sMobiltelefon, sTelefax, sEMail, sBemerkung, dtGeburtstag, stitel, sBriefanrede, sRAEAdresse, beAUser, beAID, GUIDAdresseAP)")
                    strSQL.Append("VALUES (@GUIDAnsprechpartner, @GUIDAdresse, @iIDAnsprechpartner, @sAnrede, @sNachname, @sVorname, @sAbteilung, @sTelefon, @sTelefon2, @sMobiltelefon, @sTelefax, @sEMail, @sBemerkung, @dtGeburtstag, @stitel, @sBriefanrede, @sRAEAdresse, @beAUser, @beAID, @GUIDAdresseAP)")

                    For Each RAAnsprechpartner In AdrStruktur.colAnsprechpartner

                        lstParams = New List(Of IDbDataParameter)

                        If Not htExisting Is Nothing Then
                            ' A contact whose number was already linked keeps its old GUID, and
                            ' its key is removed from the map, so the keys left afterwards belong
                            ' to dropped contacts. Example: the map holds {_1: G1, _2: G2} and the
                            ' numbers submitted are 1 and 3. Number 1 reuses G1, number 3 gets a
                            ' new GUID, and G2 remains.
                            If htExisting.ContainsKey("_" & RAAnsprechpartner.lAnsprechpartnerNr.ToString) Then

                                lstParams.Add(dbManager.CreateParameter("@GUIDAnsprechpartner", htExisting("_" & RAAnsprechpartner.lAnsprechpartnerNr.ToString), DbType.Guid))
                                htExisting.Remove("_" & RAAnsprechpartner.lAnsprechpartnerNr.ToString)

                            Else
                                lstParams.Add(dbManager.CreateParameter("@GUIDAnsprechpartner", Guid.NewGuid(), DbType.Guid))
                            End If
                        Else
                            lstParams.Add(dbManager.CreateParameter("@GUIDAnsprechpartner", Guid.NewGuid(), DbType.Guid))
                        End If

                        ' Each contact row is tied to the address by the same brace-wrapped
                        ' strGUID used for the main row.
                        lstParams.Add(dbManager.CreateParameter("@GUIDAdresse", strGUID, DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@iIDAnsprechpartner", RAAnsprechpartner.lAnsprechpartnerNr, DbType.Int32))
                        lstParams.Add(dbManager.CreateParameter("@sAnrede", 32, GetRestrictedText(RAAnsprechpartner.sAnrede, 32), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sNachname", 55, GetRestrictedText(RAAnsprechpartner.sNachname, 55), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sVorname", 50, GetRestrictedText(RAAnsprechpartner.sVorname, 50), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sAbteilung", 40, GetRestrictedText(RAAnsprechpartner.sAbteilung, 40), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sTelefon", 30, GetRestrictedText(RAAnsprechpartner.sTelefon1, 30), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sTelefon2", 30, GetRestrictedText(RAAnsprechpartner.sTelefon2, 30), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sMobiltelefon", 30, GetRestrictedText(RAAnsprechpartner.sMobilTelefon, 30), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sTelefax", 30, GetRestrictedText(RAAnsprechpartner.sFax, 30), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sEMail", 248, GetRestrictedText(RAAnsprechpartner.E_Mail, 248), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sBemerkung", 250, GetRestrictedText(RAAnsprechpartner.sBemerkung, 250), DbType.String))
                        ' A DateTime.MinValue birthday is stored as the OLE Automation base date,
                        ' matching how the address birthday above handles a missing value.
                        lstParams.Add(dbManager.CreateParameter("@dtGeburtstag", IIf(DateTime.MinValue.Equals(RAAnsprechpartner.dtGeburtstag), DateTime.FromOADate(0), RAAnsprechpartner.dtGeburtstag), DbType.DateTime))
                        lstParams.Add(dbManager.CreateParameter("@stitel", 50, GetRestrictedText(RAAnsprechpartner.sTitel, 50), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sBriefanrede", 125, GetRestrictedText(RAAnsprechpartner.sBriefanrede, 125), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@sRAEAdresse", 32, GetRestrictedText(RAAnsprechpartner.sRAEAdresse, 32), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@beAUser", 64, GetRestrictedText(RAAnsprechpartner.BeaUser, 64), DbType.String))
                        lstParams.Add(dbManager.CreateParameter("@beAID", 256, GetRestrictedText(RAAnsprechpartner.BeaId, 256), DbType.String))
                        ' A positive address number links the contact to another address by that
                        ' address's GUID, looked up through GUIDZurAdresseADONET. Zero or less
                        ' writes NULL.
                        If RAAnsprechpartner.lAdressnummer > 0 Then
                            lstParams.Add(dbManager.CreateParameter("@GUIDAdresseAP", GUIDZurAdresseADONET(dbManager, RAAnsprechpartner.lAdressnummer.ToString), DbType.String))
                        Else
                            lstParams.Add(dbManager.CreateParameter("@GUIDAdresseAP", DBNull.Value, DbType.String))
                        End If

                        dbManager.InsertWithOpenConnection(objConnection, objTransaction, strSQL.ToString, CommandType.Text, lstParams.ToArray)
                    Next

                End If

                ' falls noch Ansprechpartner übrig sind, deren Aktenbeteiligungen löschen
                If Not htExisting Is Nothing Then

                    ' The leftover GUIDs are joined into an IN list such as ('G2','G5'), and their
                    ' file links are deleted inside the same transaction.
                    If htExisting.Count > 0 Then

                        dbManager.DeleteWithOpenConnection(objConnection, objTransaction, "DELETE FROM tblAktenBeteiligteAnsprechpartner WHERE GUIDAnsprechpartner IN ('" &
                           String.Join("','", htExisting.Values.Cast(Of Object)().Select(Function(x) x).ToArray()) & "')",
                           CommandType.Text, Nothing)
                    End If

                End If

            End If


            Dim strVertreter() As String
            Dim strGUIDVertreter As String
            Dim iVertreter As Integer
            Dim iLfdVertreter As Integer

            ' Uses the list left after the "A" prefix was stripped. An empty list yields only
            ' empty entries, which the loop skips.
            strVertreter = Split(strVertreterListe, ",")
            strGUIDVertreter = String.Empty
            iLfdVertreter = 0

            ' Vertreterliste: Vertreter löschen aber nur bei Update, neuer Anlage sind ja noch keine Vertreter vorhanden
            If bNeuAdresse = False Then
                ' Runs even when the new list is empty, so saving with no representatives removes
                ' all stored ones.
                dbManager.DeleteWithOpenConnection(objConnection,
                    objTransaction, $"DELETE FROM tblAdressenVertreter WHERE GUIDAdresse='{strGUID}'", CommandType.Text, Nothing)
            End If

            ' Vertreter eintragen
            strSQL.Clear()

            strSQL.Append("INSERT INTO tblAdressenVertreter (GUIDAdresse, GUIDAdresseVertreter, iIDVertreter)")
            strSQL.Append("VALUES (@GUIDAdresse, @GUIDAdresseVertreter, @iIDVertreter)")
            ' iIDVertreter counts only inserted rows. For "12, x, 0, 34", the entries "x" and "0"
            ' give Val 0 and are skipped. 12 and 34 then get IDs 1 and 2, provided both GUIDs are
            ' found.
            For iVertreter = 0 To strVertreter.Length - 1

                strVertreter(iVertreter) = strVertreter(iVertreter).Trim
                If strVertreter(iVertreter).Length > 0 Then

                    ' Ermittlung der GUID zur Vertreteradresse
                    Dim nVertreter As Integer
                    nVertreter = CInt(Val(strVertreter(iVertreter)))

                    If nVertreter > 0 Then

                        ' Init zwingend erforderlich, da im Modul modMain_Adressen_MSSQL
                        ' definiert!
                        sVertreterZuAdresse = AdrStruktur.Nr
                        strGUIDVertreter = GUIDZurAdresseADONET(dbManager, CStr(nVertreter))
                        sVertreterZuAdresse = String.Empty

                        ' An empty GUID result skips the entry without an error, and the counter
                        ' advances only on actual inserts.
                        If strGUIDVertreter.Length > 0 Then

                            iLfdVertreter += 1
                            lstParams = New List(Of IDbDataParameter)


                            lstParams.Add(dbManager.CreateParameter("@GUIDAdresse", strGUID, DbType.String))
                            lstParams.Add(dbManager.CreateParameter("@GUIDAdresseVertreter", strGUIDVertreter, DbType.String))
                            lstParams.Add(dbManager.CreateParameter("@iIDVertreter", iLfdVertreter, DbType.Int32))


                            dbManager.InsertWithOpenConnection(objConnection, objTransaction, strSQL.ToString, CommandType.Text, lstParams.ToArray)


                        End If
                    End If
                End If
            Next

            ' One commit covers the address, bank accounts, contacts, file-link removals and
            ' representatives. The protocol entry follows only if it succeeds.
            objTransaction.Commit()

            Dim sAction As String

            ' The protocol text follows the branch chosen earlier: "angelegt" for the INSERT and
            ' "geändert" for the UPDATE.
            If bNeuAdresse Then
                sAction = "angelegt"
            Else
                sAction = "geändert"
            End If

            ' Eintragprotokollieren
            AppendToAddressProtocol(AdrStruktur, sAction, False)
        Catch ex As Exception

            ' Undoes every write made since BeginTransaction. objTransaction is Nothing when the
            ' failure came earlier, for example while opening the connection.
            If objTransaction IsNot Nothing Then
                objTransaction.Rollback()
            End If

            ' The message includes the stack trace, and the exception is then rethrown so the
            ' caller sees the failure.
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString,
                   MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQLADONET")
            Throw ex
        Finally
            ' Runs on every exit, including the validation returns and the delete path's Exit Sub.
            ' Each close is guarded by a Nothing check because any of the three objects may never
            ' have been set.
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
            If objDataReader IsNot Nothing Then
                objDataReader.Close()
            End If
            If objConnectionUpdate IsNot Nothing Then
                objConnectionUpdate.Close()
            End If
        End Try

    End Sub
#End Region

End Class
