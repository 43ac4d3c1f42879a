' Copies records from the SQL store into the file-based stores: files (Akten) with their history
' and resubmissions (Wiedervorlagen), addresses with their history, and the AdrRel relation
' database. The parameterless constructor pairs an SQL reader with a file writer for each kind of
' record and sets switches on the file side before any transfer runs. The relation source and
' target exist only once the conversion state Ste_DMS_Konvertierung6425 is reached, and the
' InsertAdrRel, DeleteAdrRel and Akte relation methods read from the source and write to the
' target. A Typ string of "Insert" or "Delete" selects extra steps for new or removed records.
Imports System.Data.Common
Imports System.Data.SqlClient

Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Public Class clsSqlToFile
    Dim cAktenSQL As Akten_SQL
    Dim cAktenFile As clsAktenroutinen
    Dim cAdrAkt As AdrInAkte
    ''' <summary>
    ''' Relation source for the Akte and AdrRel copy methods, which only read from it; cAktRelZiel
    ''' is the target that receives their inserts, updates and deletes.
    ''' </summary>
    Dim cAktRelQuelle As AdrrelDS
    Dim cAktRelZiel As AdrrelDS
    Dim cAdressenSQL As MSSQLAdressen
    Dim cAdressenFile As AdressenClass
    Dim cadrHistFile As clsAdressHistorie_Neu
    ''' <summary>
    ''' schreibt eine Akte aus SQL in eine akt-Datei
    '''  </summary>
    ''' <remarks>
    ''' schreibt auch Unterakten-Nr. = die Hauptakten-Nr. d. Unterakte
    '''   um sonst keine Fehlinterpretation in Relation Akte-Adresse und Rubrum-Suchindex zu erhalten
    ''' </remarks>
    Public Function AktenSQLToFile(ByVal sAktennummer As String, typ As String) As Boolean
        Dim clsAkte As clsAkte
        Dim cktuAkte As clsAkte
        Dim strAlteAktenKurzBez As String = String.Empty

        ' The full record always comes from SQL; the file store is read only for the old short
        ' label.
        clsAkte = cAktenSQL.getAkte_sql(sAktennummer, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen)
        If typ <> "Insert" Then
            strAlteAktenKurzBez = cAktenFile.getakte_net(sAktennummer, clsAktenroutinen.raEnumlleseart.RaLesePB, False).sAktenkurzbezeichnung
            ' sichern, um später geänderte Akten-Kurzbezeichnung löschen zu können 
            '   aus Suchindex und nicht mehr korrektes Rubrum ändern zu müssen!!
        End If

        ' A number containing a hyphen is a sub file and is written under the main number taken
        ' from sUnterAkteZurHauptakte, while index files still get the sub file number.
        Dim strAktennummerHaupt = sAktennummer
        If (sAktennummer.Contains("-")) Then
            strAktennummerHaupt = clsAkte.sUnterAkteZurHauptakte
        End If
        ' Both PutAkte switches are set again before each PutAkte call, here and for the parent
        ' below.
        cAktenFile.AktenDLL_PutAkteZulassen = True
        cAktenFile.AktenDLL_PutAkteNeueAkte = True
        cAktenFile.PutAkte(strAktennummerHaupt, clsAkte)
        Me.cAdrAkt.Insert_Relation_AkteAdr(clsAkte)
        ' Archived files are written and linked to their addresses, but they get no entry in the
        ' index files.
        If clsAkte.bAkteIstAbgelegt = False Then
            cAktenFile.AkteInIndexdateienSchreiben(sAktennummer, clsAkte, strAlteAktenKurzBez)
        End If
        If ((typ = "Insert") And (sAktennummer.Contains("-"))) Then
            ' die Hauptakte anpassen, die nächstfolgende Unterakten-Nr. muß usw. anders sein
            sAktennummer = sAktennummer.RASubString(0, sAktennummer.LastIndexOf("-"))
            cktuAkte = cAktenSQL.getAkte_sql(sAktennummer, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen)
            cAktenFile.AktenDLL_PutAkteZulassen = True
            cAktenFile.AktenDLL_PutAkteNeueAkte = True
            cAktenFile.PutAkte(sAktennummer, cktuAkte)
        End If
        Return True
    End Function

    Public Function AktenHistorieSQLToFile(ByVal sAktennummer As String, typ As String) As Boolean
        Dim ColInfos As colInfoDatei
        ColInfos = New colInfoDatei()
        If cAktenSQL.LeseAktenhistorie(ColInfos, "", sAktennummer) Then
            ' Keeps only the final 20 history entries by removing from the front; with 25 entries
            ' read, the first five are dropped.
            Do While ColInfos.Count > 20

                ColInfos.RemoveAt(0)
            Loop

            cAktenFile.SetInfo(sAktennummer, ColInfos)
        Else
            Return False
        End If
        Return True
    End Function

    Public Function AktenWiedervorlagenSQLToFile(ByVal sAktennummer As String, typ As String) As Boolean
        Dim Wv As colWiedervorlagen
        Dim WvOrg As clsAkte
        Dim sPoolPfad As String
        Wv = New colWiedervorlagen()
        If cAktenSQL.LeseWiedervorlagen(Wv, "", sAktennummer) Then
            WvOrg = New clsAkte()
            ' Keeps only the first two resubmissions. If the SQL read fails, the method returns
            ' False before anything is written.
            Do While Wv.Count > 2

                Wv.RemoveAt(Wv.Count - 1) ' wir müssen vom ende weg Löschen sonst fehler 
            Loop
            ' Resubmission data lives in the "pr" subfolder of the pool path, which gets a
            ' trailing backslash first.
            sPoolPfad = RARuntime.Instance().RAAddBackSlash(RAPLATZ.sPoolPath) & "pr\"
            Dim loadiertSachgebietsnummer As Integer
            Dim loadiertSachbearbeiternummer As Integer
            ' Sub file numbers are replaced by the internal number from
            ' liefereInterneUnteraktennummerFibu before being split.
            If sAktennummer.Contains("-") Then
                sAktennummer = cAktenSQL.liefereInterneUnteraktennummerFibu(sAktennummer)
            End If
            ' trenneAkte derives the two numbers that lese_wv and schreibe_wv use, together with
            ' the pool path, to address the stored record.
            modMain_akten.trenneAkte(sAktennummer, loadiertSachgebietsnummer, loadiertSachbearbeiternummer, CByte(0), False, False)
            ' Reads the stored record, replaces only its resubmission collection with the trimmed
            ' SQL list, and writes it back, so its other fields are kept.
            cAktenFile.lese_wv(WvOrg, loadiertSachgebietsnummer, loadiertSachbearbeiternummer, sPoolPfad)
            WvOrg.colWiedervorlagen = Wv
            cAktenFile.schreibe_wv(WvOrg, loadiertSachgebietsnummer, loadiertSachbearbeiternummer, sPoolPfad)
        Else
            Return False
        End If
        Return True
    End Function

    Public Function AdresseSQLToFile(ByVal Adressnummer As String, ByVal Typ As String) As Boolean
        Dim Adr As Adresse
        Dim cktuAdr As Adresse
        Dim sAlterName As String = ""
        Adr = cAdressenSQL.GetAdresseMSSQL(Adressnummer, "", sAlterName, True, True)
        ' For updates and deletes, the current file version is read so that its name-index entry
        ' can be removed; schreibe_nam_datei then writes the entry from the SQL data, and a
        ' changed name leaves no stale entry.
        If Typ <> "Insert" Then
            cktuAdr = New Adresse()
            cAdressenFile.GetAdresse(Adressnummer, cktuAdr, "", "", False, False)
            cAdressenFile.lösche_nam_eintrag(cktuAdr)
        End If
        ' The changed flag is set only on bank and contact collections that hold entries; empty
        ' ones keep the flag they were read with.
        If Adr.colBankverbindung.Count > 0 Then
            Adr.colBankverbindung.bGeändert = True
        End If
        If Adr.colAnsprechpartner.Count > 0 Then
            Adr.colAnsprechpartner.bGeändert = True
        End If
        ' The same call stores and deletes: the flag is True only when Typ is "Delete".
        cAdressenFile.PutAdresse(Adr, Typ = "Delete", False)
        cAdressenFile.schreibe_nam_datei(Adr, False)
        ' Only before the conversion state is reached are new addresses registered through
        ' AdrInAkte; after it, address relations are copied by InsertAdrRelSQLToFile.
        If (Typ = "Insert") And (RARuntime.Instance().RAbWelcherKonvertierungsStand(Konvertierungsstand.Ste_DMS_Konvertierung6425) = False) Then
            Me.cAdrAkt.Insert_NewAdr(CInt(Adressnummer))
        End If
        Return True
    End Function

    Public Function AdresseHistorieSQLToFile(ByVal Adressnummer As String, ByVal Typ As String) As Boolean
        Dim Hist As List(Of clsAdressHistorieDaten)
        Dim bVorgangOK As Boolean
        Hist = cAdressenSQL.GetAdressHistorieMSSQL(Adressnummer)
        ' Replaces the whole history of the address with the SQL list; CInt throws if Adressnummer
        ' is not numeric.
        bVorgangOK = Me.cadrHistFile.ErsetzeHistorie(CInt(Adressnummer), Hist)
        Return bVorgangOK
    End Function

    Public Function InsertAdrRelSQLToFile(ByVal AdrNr As Integer) As Boolean
        Dim strSQL As String
        Dim bnichtvorhanden As Boolean = True

        ' Any row for this address in the target clears the flag; the loop only drains the reader.
        Using Rdrziel As DbDataReader = Me.cAktRelZiel.Fill_Data("select * from AdrRel where AdrNr=" & AdrNr)
            If Rdrziel.HasRows Then
                Do While Rdrziel.Read
                    bnichtvorhanden = False
                Loop
            End If
        End Using

        ' Rows are copied only when the target has none for this address, so repeated calls add no
        ' duplicates.
        If bnichtvorhanden Then
            ' nur holen, wenn noch nicht vorhanden

            Using Rdr As DbDataReader = Me.cAktRelQuelle.Fill_Data("select * from AdrRel where AdrNr=" & AdrNr)
                If Rdr.HasRows Then
                    Do While Rdr.Read
                        ' Only the ID and AdrNr columns are copied, as numeric literals.
                        strSQL = "Insert into AdrRel (ID, AdrNr) Values(" & Rdr("ID").ToString() & "," & Rdr("AdrNr").ToString() & ")"
                        Me.cAktRelZiel.Insert_Data(strSQL, False, False)
                    Loop
                End If
            End Using
        End If
        Return True
    End Function

    Public Function DeleteAdrRelSQLToFile(ByVal ID As String) As Boolean
        Dim strSQL As String
        Dim nAdrNr As Long
        ' A non-numeric ID returns False and leaves the target untouched.
        If Not Long.TryParse(ID, nAdrNr) Then
            Return False
        End If
        strSQL = "delete * from AdrRel where Adrnr=" & nAdrNr
        Me.cAktRelZiel.Insert_Data(strSQL, False, False)
        Return True
    End Function


    Public Function DeleteAkteAdrRelSQLToFile(ByVal ID As String) As Boolean
        Dim strSQL As String
        ' Apostrophes in the file number are doubled so that it stays one SQL string literal.
        strSQL = "delete * from Akte where AktenNr='" & Replace(ID, "'", "''") & "'"
        Me.cAktRelZiel.Insert_Data(strSQL, False, False)
        Return True
    End Function


    Public Function UpdateAkteAdrRelSQLToFile(ByVal ID As Integer) As Boolean
        Dim strSQL As String
        ' For each source row with this primary ID, an UPDATE is built on the target and matched
        ' by AktenNr. Apostrophes are removed from the short label, long label and remark, and
        ' doubled in the other text fields.
        Using Rdr As DbDataReader = Me.cAktRelQuelle.Fill_Data("select * from Akte where ID_Primary=" & ID)
            If Rdr.HasRows Then
                Do While Rdr.Read
                    strSQL = "Update Akte set"
                    strSQL = strSQL & " AktenKurz ='" & Rdr("Aktenkurz").ToString().ToString().Replace("'", "") & "'"
                    strSQL = strSQL & ",AktenLang ='" & Rdr("Aktenlang").ToString().ToString().Replace("'", "") & "'"
                    strSQL = strSQL & ",Kennzeichen ='" & Rdr("kennzeichen").ToString().Replace("'", "''") & "'"
                    strSQL = strSQL & ",Sachbearbeiter ='" & Rdr("sachbearbeiter").ToString().Replace("'", "''") & "'"
                    strSQL = strSQL & ",Referat ='" & Rdr("Referat").ToString().Replace("'", "''") & "'"
                    strSQL = strSQL & ",dtAnlageDatum ='" & Rdr("dtAnlagedatum").ToString() & "'"
                    strSQL = strSQL & ",NotarAkte =" & Rdr("NotarAkte").ToString()
                    strSQL = strSQL & ",Art =" & Rdr("Art").ToString()
                    strSQL = strSQL & ",lAktenTyp =" & Rdr("lAktenTyp").ToString()
                    strSQL = strSQL & ",sBemerkung ='" & Rdr("sBemerkung").ToString().ToString().Replace("'", "") & " '"
                    strSQL = strSQL & " where AktenNr='" & Rdr("AktenNr").ToString().Replace("'", "''") & "'"
                    Me.cAktRelZiel.Insert_Data(strSQL, False, False)
                Loop
            End If
        End Using

        Return True
    End Function

    Public Function InsertAkteAdrRelSQLToFile(ByVal ID As Integer) As Boolean
        Dim strSQL As String

        Using Rdr As DbDataReader = Me.cAktRelQuelle.Fill_Data("select * from Akte where ID_Primary=" & ID)
            If Rdr.HasRows Then
                Do While Rdr.Read
                    ' The connection is reopened for each row, because every insert ends with
                    ' closeConnection.
                    If cAktRelZiel.DBConnection.State = ConnectionState.Closed Then
                        cAktRelZiel.DBConnection.Open()
                    End If

                    strSQL = "Insert INTO Akte (AdrRelID,AktenNr,Aktenkurz,AktenLang,Kennzeichen,Sachbearbeiter,Referat,[Position]," _
                        & "Art,Notarakte,Kürzel,Beteiligtenart,dtAnlagedatum,lAktentyp,sBemerkung,lAktenjahr,lAktennummer, lUnterakte,"
                    ' The target column names depend on the database kind: Access uses
                    ' lAnsprechpartner and lParentIDUB, SQL uses yAnsprechpartner and iParentIDUB.
                    ' The placeholders in VALUES are the same for both.
                    If Me.cAktRelZiel.Konvertierungslevel = AdrrelDS.eKindofDB.eAccess Then
                        strSQL = strSQL & "lAnsprechpartner,lParentIDUB"
                    Else
                        strSQL = strSQL & "yAnsprechpartner,iParentIDUB"
                    End If
                    strSQL = strSQL & ")"

                    strSQL = strSQL & "VALUES(@AdrRelID,@AktenNr,@Aktenkurz,@AktenLang,@Kennzeichen,@Sachbearbeiter,@Referat,@Position,@Art,@Notarakte," _
                        & "@Kürzel,@Beteiligtenart,@dtAnlagedatum,@lAktentyp,@sBemerkung,@lAktenjahr,@lAktennummer,@lUnterakte,@lAnsprechpartner,@lParentIDUB)"

                    Dim cmd As DbCommand = Me.cAktRelZiel.CmdCommand
                    cmd.CommandText = strSQL
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Clear()

                    ' Every value is passed as the reader's string text; the provider converts it
                    ' to the declared DbType, for example "1" for a Boolean or the date text for
                    ' dtAnlagedatum.
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@AdrRelID", DbType.Int32,
                                          2, ParameterDirection.Input, "AdrRelID", DataRowVersion.Current,
                                          Rdr("AdrRelID").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@AktenNr", DbType.String,
                                          255, ParameterDirection.Input, "AktenNr", DataRowVersion.Current,
                                          Rdr("AktenNr").ToString().Replace("'", ""))
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Aktenkurz", DbType.String,
                                          255, ParameterDirection.Input, "Aktenkurz", DataRowVersion.Current,
                                          Rdr("Aktenkurz").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@AktenLang", DbType.String,
                                          255, ParameterDirection.Input, "AktenLang", DataRowVersion.Current,
                                          Rdr("Aktenlang").ToString().ToString().Replace("'", ""))

                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Kennzeichen", DbType.String,
                                          255, ParameterDirection.Input, "Kennzeichen", DataRowVersion.Current,
                                          Rdr("kennzeichen").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Sachbearbeiter", DbType.String,
                                          255, ParameterDirection.Input, "@Sachbearbeiter", DataRowVersion.Current,
                                          Rdr("sachbearbeiter").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Referat", DbType.String,
                                          255, ParameterDirection.Input, "@Referat", DataRowVersion.Current,
                                          Format(Rdr("Referat").ToString(), "00"))
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Position", DbType.Int32,
                                          2, ParameterDirection.Input, "Position", DataRowVersion.Current, Rdr("Position").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Art", DbType.Boolean,
                                          1, ParameterDirection.Input, "Art", DataRowVersion.Current, Rdr("Art").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Notarakte", DbType.Boolean,
                                          1, ParameterDirection.Input, "Notarakte", DataRowVersion.Current, Rdr("NotarAkte").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Kürzel", DbType.String,
                                         4, ParameterDirection.Input, "Kürzel", DataRowVersion.Current, Rdr("kürzel").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@Beteiligtenart", DbType.Int32,
                                          2, ParameterDirection.Input, "Beteiligtenart", DataRowVersion.Current, Rdr("Beteiligtenart").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@dtAnlagedatum", DbType.Date,
                                          9, ParameterDirection.Input, "dtAnlagedatum", DataRowVersion.Current,
                                          Rdr("dtAnlagedatum").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lAktenTyp", DbType.Int32,
                                          2, ParameterDirection.Input, "lAktenTyp", DataRowVersion.Current,
                                          Rdr("lAktenTyp").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@sBemerkung", DbType.String,
                                          255, ParameterDirection.Input, "sBemerkung", DataRowVersion.Current,
                                        Rdr("sBemerkung").ToString().ToString().Replace("'", ""))


                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lAktenJahr", DbType.Int32,
                                          2, ParameterDirection.Input, "lAktenJahr", DataRowVersion.Current, Rdr("lAktenJahr").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lAktenNummer", DbType.Int32,
                                          2, ParameterDirection.Input, "lAktenNummer", DataRowVersion.Current, Rdr("lAktennummer").ToString())
                    AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lUnterakte", DbType.Int32,
                                          2, ParameterDirection.Input, "lUnterakte", DataRowVersion.Current, Rdr("lUnterakte").ToString())


                    ' The source row is read under the y and i column names in both branches; only
                    ' the SourceColumn of the target parameter changes.
                    If Me.cAktRelZiel.Konvertierungslevel = AdrrelDS.eKindofDB.eAccess Then
                        AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lAnsprechpartner", DbType.Int32,
                                          2, ParameterDirection.Input, "lAnsprechpartner", DataRowVersion.Current, Rdr("yAnsprechpartner").ToString())
                        AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lParentIDUB", DbType.Int32,
                                         2, ParameterDirection.Input, "lParentIDUB", DataRowVersion.Current, Rdr("iParentIDUB").ToString())

                    ElseIf Me.cAktRelZiel.Konvertierungslevel = AdrrelDS.eKindofDB.eSQL Then
                        AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lAnsprechpartner", DbType.Int32,
                                         2, ParameterDirection.Input, "yAnsprechpartner", DataRowVersion.Current, Rdr("yAnsprechpartner").ToString())
                        AddNewParameter(Me.cAktRelZiel.Konvertierungslevel, cmd.Parameters, "@lParentIDUB", DbType.Int32,
                                          2, ParameterDirection.Input, "iParentIDUB", DataRowVersion.Current, Rdr("iParentIDUB").ToString())

                    End If
                    ' One insert runs per source row, and the connection is closed after each one.
                    cmd.ExecuteNonQuery()
                    cmd = Nothing
                    cAktRelZiel.closeConnection()

                Loop
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Builds a provider-specific parameter: OleDb for Access, SqlClient otherwise. It is held as
    ''' Object, so the same late-bound property assignments work for both types before it joins the
    ''' command's collection. Value defaults to Nothing.
    ''' </summary>
    Private Sub AddNewParameter(ByVal kindOfDb As AdrrelDS.eKindofDB, ByVal Parameters As DbParameterCollection, ByVal parameterName As String, ByVal dbType As DbType, ByVal size As Integer, ByVal direction As ParameterDirection, ByVal sourceColumn As String, ByVal SourceVersion As DataRowVersion, Optional Value As Object = Nothing)
        Dim param As Object

        If kindOfDb = AdrrelDS.eKindofDB.eAccess Then
            param = New OleDb.OleDbParameter()
        Else
            param = New SqlParameter()
        End If

        param.ParameterName = parameterName
        param.DbType = dbType
        param.Size = size
        param.Direction = direction
        param.SourceColumn = sourceColumn
        param.SourceVersion = SourceVersion

        ' Null mapping is turned off and the value is set last, after the type and size.
        param.SourceColumnNullMapping = False
        param.Value = Value

        Parameters.Add(param)
    End Sub

    Sub New(ByVal bKorrSQL As Boolean)
        ' Only the target relation store is created here, with the name "SELVOLIO"; every other
        ' collaborator stays Nothing, so an instance built this way can run only code that uses
        ' cAktRelZiel alone.
        Me.cAktRelZiel = New AdrrelDS("SELVOLIO", "", False, False, True)
    End Sub

    Function SchreibeDiktatzeichenErsteller(ByVal saktennummer As String, ByVal sDiktatzeichen As String) As Boolean
        ' Both values go into string literals with their apostrophes doubled.
        Me.cAktRelZiel.Update_Data("update tblAkten Set sDiktatzeichenErsteller='" & Replace(sDiktatzeichen, "'", "''") & "' where saktennummer='" & Replace(saktennummer, "'", "''") & "'")
    End Function

    Sub New()
        Me.cAktenSQL = New Akten_SQL
        Me.cAktenFile = New clsAktenroutinen
        ' The file routines get their switches set here, before any transfer method uses them;
        ' AdrInAkte gets its conversion flag the same way.
        Me.cAktenFile.bAkten_Auf_SQL_Temporär_abgeschaltet = True

        Me.cAdrAkt = New AdrInAkte("", True)
        Me.cAdrAkt.KonvertierungSQLToFile = True

        ' The relation source at the pool path and the Access target adr\AdrRel.mdb under the pool
        ' path exist only once this conversion state is reached; otherwise both stay Nothing.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Ste_DMS_Konvertierung6425) Then
            Me.cAktRelQuelle = New AdrrelDS(RARuntime.Instance.RAPlatz.sPoolPath, "", False, False, True)
            Me.cAktRelZiel = New AdrrelDS("adr\AdrRel.mdb", RARuntime.Instance.RAPlatz.sPoolPath, True, False, True)
        End If

        Me.cAdressenSQL = New MSSQLAdressen()
        ' The SQL reader and the file writer both use separated name output, so the address read
        ' from SQL has the same name layout that the file side writes.
        Me.cAdressenSQL.GetrennteAusgabedesNamens = True

        Me.cAdressenFile = New AdressenClass
        Me.cAdressenFile.GetrennteAusgabedesNamens = True
        ' The file-side address and history objects get their switches before use, in the same way
        ' as the file routines above.
        Me.cAdressenFile.AdressDLL_KeinAustausch = True
        Me.cAdressenFile.bLesenSQLAdressenAbschalten = True
        Me.cadrHistFile = New clsAdressHistorie_Neu()
        Me.cadrHistFile.bLesenSQLHistorieAbschalten = True

    End Sub
End Class
