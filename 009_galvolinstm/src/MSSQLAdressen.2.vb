' Saves one address through ADODB into SQL Server, or deletes it, inside a single transaction on
' one connection. The main row in tblAdressen is inserted or updated by its number. Its bank
' accounts, contact persons and representatives are then replaced: the old child rows keyed by the
' address GUID are deleted and the rows from the structure are inserted again. The class fields
' m_adoconAdressen, m_adoconGOAdressen and sVertreterZuAdresse are shared with the other members
' that are called here. Work ends with a commit and a protocol entry, and any error rolls back and
' is rethrown.
Imports ADODB
Imports talrevik.central.global.definitions
Imports talrevik.central.trace.utility
Imports System.Text
Imports talrevik.central.compression
Imports talrevik.central.database.tier
Imports talrevik.central.user.interface.components
Imports talrevik.common
Imports talrevik.common.ramain
Imports galvolin.common.ramain
Imports galvolin.common.businessclient


Partial Friend Class MSSQLAdressen

#Region "Adresse in MSSQL schreiben"


    ''' <summary>
    ''' ExceptionHandling only decides whether validation and delete failures show a message box and
    ''' return quietly, or throw. bSchnellAnlage is used only by the ADO.NET path. With
    ''' bAdresseLöschen the address is deleted and nothing is written.
    ''' </summary>
    Friend Sub PutAdresseMSSQL(ByVal AdrStruktur As Adresse, ByVal ExceptionHandling As Enums.ExceptionHandling, Optional ByVal bAdresseLöschen As Boolean = False, Optional ByVal bSchnellAnlage As Boolean = False)
        ' When the new data access handler is active, all work goes to the ADO.NET variant and
        ' ExceptionHandling is not passed on.
        If G.IsNewDataAccessHandler Then
            PutAdresseMSSQLADONET(AdrStruktur, bAdresseLöschen, bSchnellAnlage)
            Exit Sub
        End If

        ' Starts on the default address connection and may be swapped for the GO connection below.
        ' BeginTrans, the command, the recordset and the rollback in the Catch all use whichever
        ' connection ends up here.
        Dim ActiveConnection As ADODB.Connection = m_adoconAdressen
        Try

            Dim rs As New ADODB.Recordset
            Dim cmd As ADODB.Command
            Dim sGuidAdresse As String
            Dim sVertr As String
            ' Decides whether old child rows must be deleted before inserting, and whether the
            ' protocol says "angelegt" or "geändert".
            Dim IsNew As Boolean = False 'Satz noch nicht vorhanden, also neue Adresse
            Dim strVertr() As String
            Dim lVertrNr As Integer
            Dim sGUID As String
            ' Running number written to iIDVertreter. It counts only representatives whose GUID
            ' was found, starting at 1.
            Dim lVertreterZurNaechstenAdresse As Integer = 0


            'Adresse übergeben?
            If AdrStruktur Is Nothing Then
                ' In display mode the user sees the message and the method returns without saving.
                ' Any other mode throws, which reaches the outer Catch and is rethrown to the
                ' caller.
                Select Case ExceptionHandling
                    Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                        MsgBox("Ungültige Adress-Struktur!", MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                    Case Else
                        Throw New Exception("Ungültige Adress-Struktur!")
                End Select
                Exit Sub
            End If

            'Adressnummer gültig?
            If AdrStruktur.Nr Is Nothing Then
                ' Same handling as above, for a structure whose number is Nothing.
                Select Case ExceptionHandling
                    Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                        MsgBox("Ungültige Adressnummer in Adress-Struktur!", MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                    Case Else
                        Throw New Exception("Ungültige Adressnummer in Adress-Struktur!")
                End Select
                Exit Sub
            End If

            'Adressnummer gefüllt?
            If AdrStruktur.Nr.Length = 0 Then
                ' An empty number string is refused the same way, because it cannot identify a row
                ' in tblAdressen.
                Select Case ExceptionHandling
                    Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                        MsgBox("Adressnummer fehlt!", MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                    Case Else
                        Throw New Exception("Adressnummer fehlt!")
                End Select
                Exit Sub
            End If

            Try
                If Not AdrStruktur.colAnsprechpartnerIsNothing() Then
                    If AdrStruktur.colAnsprechpartner.Count = 0 Then
                    End If
                End If
            Catch ex As Exception
                ' An error while reading the contact collection is only written to the master data
                ' log, and the save goes on.
                modMain_akten.LogDatei(ex.ToString, modMain_akten.LogDateien.Stammdaten, modMain_akten.AktionLog.Ändern, modMain_akten.StatusLog.Fehler, Nothing)
            End Try

            '*****Zweite Connection wenn Auslagerung weil Rapl über 89000?**********
            If Val(AdrStruktur.Nr) > 89000 And Val(AdrStruktur.Nr) < 200000 Then
                'Anderer Adresspool für Rapl als für die Akte
                If Not modmain_adressen.RAPLATZ.sPoolPath.ToUpper = modmain_adressen.RAPLATZ.sDatPath.ToUpper Then
                    'Wenn Rapl oder RANOTAR dann gehen wir in RAGO
                    If m_adoconGOAdressen Is Nothing Then
                        ' The GO connection is opened lazily, only for numbers strictly between
                        ' 89000 and 200000 and only when pool path and data path differ, ignoring
                        ' case. For example, "90500" with different paths goes to GO, while
                        ' "89000" stays on the default connection.
                        Me.DBOpen(m_adoconGOAdressen, String.Empty)
                        ' If opening did not produce a connection, the default connection stays
                        ' active.
                        If Not m_adoconGOAdressen Is Nothing Then ActiveConnection = m_adoconGOAdressen
                    Else
                        ' An already open GO connection is reused rather than opened again.
                        ActiveConnection = m_adoconGOAdressen
                    End If
                End If
            End If

            'Transaktion beginnen
            ActiveConnection.BeginTrans()

            'zu löschende Adresse?
            If bAdresseLöschen = True Then
                ' Delete branch: the result of DeleteAdresseMSSQL decides between rollback and
                ' commit. After a successful delete, only the protocol entry "gelöscht" is written
                ' and the method ends.
                If DeleteAdresseMSSQL(AdrStruktur.Nr) = False Then
                    ActiveConnection.RollbackTrans()
                    ActiveConnection.Cancel()
                    Select Case ExceptionHandling
                        Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                            MsgBox("Fehler beim Löschen der Adresse " & AdrStruktur.Nr, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
                        Case Else
                            Throw New Exception("Fehler beim Löschen der Adresse " & AdrStruktur.Nr)
                    End Select
                    Exit Sub
                Else
                    ActiveConnection.CommitTrans()
                    AppendToAddressProtocol(AdrStruktur, "gelöscht", False)
                    Exit Sub
                End If
            End If

            ' A missing birthplace becomes an empty string before it is passed to
            ' GetRestrictedText below.
            If AdrStruktur.sGeburtsOrt Is Nothing Then AdrStruktur.sGeburtsOrt = String.Empty

            'Command vorbereiten
            cmd = New ADODB.Command
            ' One command object runs every DELETE below on the transaction's connection.
            cmd.ActiveConnection = ActiveConnection

            'Recordset vorbereiten
            rs.ActiveConnection = ActiveConnection
            ' A client-side cursor with optimistic locking makes RecordCount reliable for the
            ' existence check, and lets the same recordset be reused for AddNew and Update.
            rs.LockType = LockTypeEnum.adLockOptimistic
            rs.CursorLocation = CursorLocationEnum.adUseClient
            rs.CursorType = ADODB.CursorTypeEnum.adOpenDynamic
            'Adresse schon vorhanden?
            rs.Open("SELECT TOP 1 * FROM tblAdressen WHERE iAdressNummer=" & CLng(Val(AdrStruktur.Nr)).ToString)
            ' The lookup uses CLng(Val(Nr)), so "00123" finds 123 and "12abc" finds 12. When no
            ' row is found, a new one gets a braced GUID; otherwise the stored GUID is kept. Every
            ' child table is linked through that GUID.
            If rs.RecordCount = 0 Then 'Neue Adresse
                sGuidAdresse = "{" & Guid.NewGuid.ToString & "}"
                rs.AddNew()
                rs.Fields("GUIDAdresse").Value = sGuidAdresse
                IsNew = True
            Else
                'Bestehende Adresse
                sGuidAdresse = DirectCast(rs.Fields("GUIDAdresse").Value, String)
            End If

            'Recordset vorbereiten
            LogDatei("PutAdr -Hauptdaten- AdrNr:" & AdrStruktur.Nr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)

            ' Text values are passed with the column's DefinedSize, so each value is fitted to its
            ' column before it is stored.
            With rs.Fields
                ' Written with Val as well, so the stored number matches the lookup key even for
                ' padded input.
                .Item("iAdressNummer").Value = Val(AdrStruktur.Nr)
                .Item("sAnrede").Value = GetRestrictedText(AdrStruktur.AnrSchl, .Item("sAnrede").DefinedSize)
                .Item("sErsteAdresszeile").Value = GetRestrictedText(AdrStruktur.Adr1, .Item("sErsteAdresszeile").DefinedSize)
                .Item("sTitel").Value = GetRestrictedText(AdrStruktur.sAkademischerTitel, .Item("sTitel").DefinedSize)
                .Item("sVorname").Value = GetRestrictedText(AdrStruktur.Vor, .Item("sVorname").DefinedSize)
                .Item("sAdelsprädikat").Value = GetRestrictedText(AdrStruktur.sAdelsprädikat, .Item("sAdelsprädikat").DefinedSize)
                .Item("sNachname").Value = GetRestrictedText(AdrStruktur.Nam, .Item("sNachname").DefinedSize)
                .Item("sAdresszusatz").Value = GetRestrictedText(AdrStruktur.Zus, .Item("sAdresszusatz").DefinedSize)
                .Item("sStraße").Value = GetRestrictedText(AdrStruktur.Stra, .Item("sStraße").DefinedSize)
                .Item("sLänderKennzeichen").Value = GetRestrictedText(AdrStruktur.Alkz, .Item("sLänderKennzeichen").DefinedSize)
                .Item("sPLZ").Value = GetRestrictedText(AdrStruktur.PLZ, .Item("sPLZ").DefinedSize)
                .Item("sOrt").Value = GetRestrictedText(AdrStruktur.OrtNam, .Item("sOrt").DefinedSize)
                .Item("sBriefanrede").Value = GetRestrictedText(AdrStruktur.IAnr, .Item("sBriefanrede").DefinedSize)
                .Item("sTelefon").Value = GetRestrictedText(AdrStruktur.Tel, .Item("sTelefon").DefinedSize)
                .Item("sTelefon2").Value = GetRestrictedText(AdrStruktur.Tel_2, .Item("sTelefon2").DefinedSize)
                .Item("sInternettelefon").Value = GetRestrictedText(AdrStruktur.sInternetTelefon, .Item("sInternettelefon").DefinedSize)
                .Item("sMobiltelefon").Value = GetRestrictedText(AdrStruktur.sMobilTelefon, .Item("sMobiltelefon").DefinedSize)
                .Item("sTelefax").Value = GetRestrictedText(AdrStruktur.fax, .Item("sTelefax").DefinedSize)
                .Item("sEMail").Value = GetRestrictedText(AdrStruktur.MAIL, .Item("sEMail").DefinedSize)
                .Item("sHomepage").Value = GetRestrictedText(AdrStruktur.HomePage, .Item("sHomepage").DefinedSize)
                .Item("sPostfachNummer").Value = GetRestrictedText(AdrStruktur.Postfach_Nr, .Item("sPostfachNummer").DefinedSize)
                .Item("sPostfachPLZ").Value = GetRestrictedText(AdrStruktur.Postfach_PLZ, .Item("sPostfachPLZ").DefinedSize)
                .Item("sPostfachOrt").Value = GetRestrictedText(AdrStruktur.Postfach_Ort, .Item("sPostfachOrt").DefinedSize)
                .Item("sAdressNotiz").Value = GetRestrictedText(AdrStruktur.Notiz, .Item("sAdressNotiz").DefinedSize)
                .Item("sAdressKennzeichen").Value = GetRestrictedText(AdrStruktur.Sel, .Item("sAdressKennzeichen").DefinedSize)
                .Item("sAdressKennzeichen2").Value = GetRestrictedText(AdrStruktur.Selektion2, .Item("sAdressKennzeichen2").DefinedSize)
                .Item("sStaatsangehörigkeit").Value = GetRestrictedText(AdrStruktur.sStaatangehörigkeit, .Item("sStaatsangehörigkeit").DefinedSize)
                ' A filled birth date goes through DateValue, and a string that is not a date
                ' throws and rolls back the whole save. An empty one stores numeric 0 rather than
                ' a null.
                If AdrStruktur.GDat.Length > 0 Then
                    .Item("dtGeburtstag").Value = DateValue(AdrStruktur.GDat)
                Else
                    .Item("dtGeburtstag").Value = 0
                End If
                .Item("sGeburtsort").Value = GetRestrictedText(AdrStruktur.sGeburtsOrt, .Item("sGeburtsort").DefinedSize)
                .Item("sGeburtsname").Value = GetRestrictedText(AdrStruktur.GNam, .Item("sGeburtsname").DefinedSize)
                .Item("sRechtsform").Value = GetRestrictedText(AdrStruktur.sRechtsform, .Item("sRechtsform").DefinedSize)
                .Item("sRegisterNummer").Value = GetRestrictedText(AdrStruktur.HandelRegisterNr, .Item("sRegisterNummer").DefinedSize)
                .Item("sRegistergericht").Value = GetRestrictedText(AdrStruktur.Registergericht, .Item("sRegistergericht").DefinedSize)
                ' Boolean flags are stored as 1 or 0.
                If AdrStruktur.bVorsteuerabzug = True Then
                    .Item("bVorsteuerabzugsberechtigt").Value = 1
                Else
                    .Item("bVorsteuerabzugsberechtigt").Value = 0
                End If

                'Korrespondenz mit Vertreter?
                sVertr = AdrStruktur.Ver
                If sVertr Is Nothing Then sVertr = String.Empty
                If sVertr.Length > 0 Then
                    If Strings.Left(sVertr, 1) = "A" Then
                        .Item("bKorrespondenzMitVertreter").Value = 1
                        sVertr = Strings.Mid(sVertr, 2)
                    Else
                        .Item("bKorrespondenzMitVertreter").Value = 0
                    End If
                Else
                    .Item("bKorrespondenzMitVertreter").Value = 0
                End If

                ' Written without conversion, unlike the text fields around it.
                .Item("iRechtsschutzAdresse").Value = AdrStruktur.lRechtsschutzAdrNr
                .Item("sVersicherungsNummer").Value = GetRestrictedText(AdrStruktur.RSV, .Item("sVersicherungsNummer").DefinedSize)
                .Item("sBemerkung").Value = GetRestrictedText(AdrStruktur.Bem, .Item("sBemerkung").DefinedSize)
                .Item("sBeruf").Value = GetRestrictedText(AdrStruktur.Ber, .Item("sBeruf").DefinedSize)
                .Item("ssteuernummer").Value = GetRestrictedText(AdrStruktur.sSteuernummer, .Item("ssteuernummer").DefinedSize)
                .Item("sUStIdNR").Value = GetRestrictedText(AdrStruktur.sUSt_ID_Nummer, .Item("sUStIdNR").DefinedSize)
                .Item("sVermerkeZusätze").Value = GetRestrictedText(AdrStruktur.sVermerkeZusaetze, .Item("sVermerkeZusätze").DefinedSize)
                .Item("bEBriefkasten").Value = AdrStruktur.bEBriefkasten
                .Item("sEBriefkastenNummer").Value = AdrStruktur.sEBriefkastenNummer
                .Item("sAdressKennzeichen3").Value = GetRestrictedText(AdrStruktur.sKennzeichen3, .Item("sAdressKennzeichen3").DefinedSize)

                ' These cloud values come from the structure's property bag, not from typed
                ' members.
                .Item("sCloudAccount").Value = AdrStruktur.GetProperty("sCloudAccount")
                .Item("iNotifyCloudChanged").Value = AdrStruktur.GetProperty("bNotifyCloudChanged")
                .Item("sCloudService").Value = AdrStruktur.GetProperty("sCloudService")

                ' The change date is set to today only when the user number parses above 0. With
                ' "0" or an empty value, an existing row keeps its old date.
                If CInt(Val(AdrStruktur.GetProperty("lBenutzerNrZustellungGeaendert"))) > 0 Then
                    .Item("dtZustellungGeaendert").Value = Now.Date()
                End If
                .Item("lBenutzerNrZustellungGeaendert").Value = AdrStruktur.GetProperty("lBenutzerNrZustellungGeaendert")
                .Item("iZustellung").Value = AdrStruktur.Zustellung
                .Item("beAUser").Value = AdrStruktur.BeaUser
                .Item("beAID").Value = AdrStruktur.BeaId
                .Item("iZustellungsVerschluesselung").Value = AdrStruktur.Zustellungsverschluesselung

                ' The value is turned into a string before it is fitted to the column size.
                .Item("sAppAkteEMailAdresse").Value = GetRestrictedText(AdrStruktur.GetProperty("sAppAkteEMailAdresse").ToString, .Item("sAppAkteEMailAdresse").DefinedSize)

                ' An empty password clears the column to DBNull. Otherwise the text is fitted to
                ' the column size first and then encoded with RACodier, so the encoded form is
                ' what gets stored.
                If String.IsNullOrEmpty(AdrStruktur.GetProperty("sAppAktePasswort").ToString) Then
                    .Item("sAppAktePasswort").Value = DBNull.Value
                Else
                    .Item("sAppAktePasswort").Value = RARuntime.Instance.RACodier(GetRestrictedText(AdrStruktur.GetProperty("sAppAktePasswort").ToString, .Item("sAppAktePasswort").DefinedSize))
                End If

            End With

            'Satz speichern
            rs.Update()
            ' Closed so that the same recordset object can be reopened on each child table below.
            rs.Close()

            LogDatei("PutAdr -Hauptdaten- AdrNr:" & AdrStruktur.Nr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)

            'Bankverbindungen?
            If Not AdrStruktur.colBankverbindungIsNothing() Then
                ' Bank accounts are handled only when the structure has a collection. BvNr numbers
                ' the new rows 1..n, whatever IDs the old rows had.
                Dim BvNr As Integer = 1
                Dim objBv As clsBankverbindung
                Dim lngBvInDB As Integer = 0
                Dim lngBvInColl As Integer = 0
                Dim bCommitTrans As Boolean = True

                'Anhand der GUID die in der Datenbank vorhandene Anzahl an Bankverbindungen ermitteln
                If Not IsNew Then
                    ' For an existing address, counts the stored bank accounts by GUID so they can
                    ' be compared with the collection.
                    rs.Open("SELECT * FROM tblAdressenBankverbindungen WHERE GUIDAdresse='" & sGuidAdresse.Replace("'", "''") & "'")
                    If rs.EOF = False Then
                        lngBvInDB = rs.RecordCount
                    End If

                    lngBvInColl = AdrStruktur.colBankverbindung.Count


                    'abfrage
                    If lngBvInColl < lngBvInDB Then
                        Select Case ExceptionHandling
                            Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                                'Rückfrage, ob soviele BV gelöscht werden sollen
                                If MsgBox("Anzahl der gespeicherten Bankverbindungen: " & lngBvInDB.ToString & vbNewLine & "Anzahl der zu speichernden Bankverbindungen: " & AdrStruktur.colBankverbindung.Count.ToString & vbNewLine & "Sind Sie sicher, dass Bankverbindungen gelöscht werden sollen?", vbQuestion + vbYesNo, "Adresse " & AdrStruktur.Nr & " speichern") = vbNo Then
                                    ' This skips only the bank account replacement, so the old
                                    ' accounts stay. Everything else is still saved and committed.
                                    bCommitTrans = False
                                End If
                        End Select
                    End If


                    rs.Close()
                End If

                If bCommitTrans Then
                    LogDatei("PutAdr -Bankverbindung- AdrNr:" & AdrStruktur.Nr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)

                    'Alte Bankverbindungen löschen
                    If Not IsNew Then
                        ' Replacement strategy: every stored account of this address is removed,
                        ' then the collection is inserted again.
                        cmd.CommandText = "DELETE FROM tblAdressenBankverbindungen WHERE GUIDAdresse='" & sGuidAdresse.Replace("'", "''") & "'"
                        cmd.Execute()
                    End If

                    'Neue Bankverbindungen schreiben
                    If Not AdrStruktur.colBankverbindung Is Nothing AndAlso AdrStruktur.colBankverbindung.Count > 0 Then
                        ' TOP 1 only opens the table as an insert target. AddNew appends new rows,
                        ' and the row that was read is never changed.
                        rs.Open("SELECT TOP 1 * FROM tblAdressenBankverbindungen")

                        For Each objBv In AdrStruktur.colBankverbindung
                            rs.AddNew()
                            With rs.Fields
                                .Item("GUIDAdresse").Value = sGuidAdresse
                                .Item("iIDBankverbindung").Value = BvNr
                                .Item("sGeldinstitut").Value = GetRestrictedText(objBv.sBankname, .Item("sGeldinstitut").DefinedSize)
                                .Item("sGeldinstitutOrt").Value = GetRestrictedText(objBv.sBankOrt, .Item("sGeldinstitutOrt").DefinedSize)
                                .Item("sBLZ").Value = GetRestrictedText(objBv.sBankleitzahl, .Item("sBLZ").DefinedSize)
                                .Item("sKontoNummer").Value = GetRestrictedText(objBv.sKontonummer, .Item("sKontoNummer").DefinedSize)
                                .Item("sBIC").Value = GetRestrictedText(objBv.sBIC, .Item("sBIC").DefinedSize)
                                .Item("sIBAN").Value = GetRestrictedText(objBv.sIBAN, .Item("sIBAN").DefinedSize)
                                .Item("sKontoInhaber").Value = GetRestrictedText(objBv.sKontoinhaber, .Item("sKontoInhaber").DefinedSize)
                                .Item("sBemerkung").Value = GetRestrictedText(objBv.sBemerkung, .Item("sBemerkung").DefinedSize)
                                .Item("sMandatsRefNr").Value = GetRestrictedText(objBv.sMandatsRefNr, .Item("sMandatsRefNr").DefinedSize)
                                .Item("sMandatsDatum").Value = GetRestrictedText(objBv.sMandatsDatum, .Item("sMandatsDatum").DefinedSize)
                                If objBv.bFirmenlastschrift = True Then
                                    .Item("bFirmenlastschrift").Value = 1
                                Else
                                    .Item("bFirmenlastschrift").Value = 0
                                End If
                                If objBv.bStandardwert = True Then
                                    .Item("bStandardBankverbindung").Value = 1
                                Else
                                    .Item("bStandardBankverbindung").Value = 0
                                End If
                            End With
                            rs.Update()
                            LogDatei("PutAdr -Bankverbindung- AdrNr:" & AdrStruktur.Nr & " BV:" & BvNr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)
                            BvNr = BvNr + 1
                        Next ' objBv
                    End If

                    ' State 1 means open. The recordset is open only when accounts were inserted
                    ' above.
                    If rs.State = 1 Then rs.Close()
                End If
            End If

            'Ansprechpartner?
            If Not AdrStruktur.colAnsprechpartnerIsNothing() Then
                ' Contacts are rebuilt the same way, but contacts used by file participants keep
                ' their GUID.
                Dim objAp As clsAnsprechpartner
                Dim AbschlussAnsprechpartnerListe As Hashtable = Nothing

                ''Ansprechpartner die in tblAktenBeteitligte verwendet werden nicht einfach löschen
                Dim drTemp As ADODB.Recordset = Nothing
                ' For an existing address, maps each contact ID that is referenced in
                ' tblAktenBeteiligteAnsprechpartner to its GUID, with keys such as "_5". The map
                ' must be filled before the delete below removes the rows it is read from.
                If Not IsNew Then
                    Try
                        AbschlussAnsprechpartnerListe = New Hashtable

                        Dim sbSQL As New StringBuilder
                        sbSQL.Append("SELECT DISTINCT tblAktenBeteiligteAnsprechpartner.GUIDAnsprechpartner, tblAdressenAnsprechpartner.iIDAnsprechpartner ")
                        sbSQL.Append("FROM          tblAdressenAnsprechpartner RIGHT OUTER JOIN")
                        sbSQL.Append("                         tblAktenBeteiligteAnsprechpartner ON tblAdressenAnsprechpartner.GUIDAnsprechpartner = tblAktenBeteiligteAnsprechpartner.GUIDAnsprechpartner ")
                        sbSQL.Append("WHERE         tblAdressenAnsprechpartner.GUIDAdresse = '" & sGuidAdresse.Replace("'", "''") & "'")

                        cmd.CommandText = sbSQL.ToString
                        drTemp = cmd.Execute
                        While drTemp.EOF = False
                            ' Hashtable.Add throws on a duplicate key. That lands in the Catch and
                            ' turns GUID reuse off.
                            AbschlussAnsprechpartnerListe.Add("_" & drTemp.Fields("iIDAnsprechpartner").Value.ToString, drTemp.Fields("GUIDAnsprechpartner").Value)
                            drTemp.MoveNext()
                        End While

                    Catch ex As Exception
                        ' Without the map, new contact rows get no GUID from it, and the cleanup
                        ' of stale references at the end is skipped.
                        AbschlussAnsprechpartnerListe = Nothing
                    Finally
                        If Not drTemp Is Nothing Then
                            If drTemp.State = 1 Then drTemp.Close()
                            ' Frees the COM recordset right away instead of waiting for garbage
                            ' collection.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(drTemp)
                        End If
                    End Try

                    'Alle Ansprechpartner löschen.. 
                    cmd.CommandText = "DELETE FROM tblAdressenAnsprechpartner WHERE GUIDAdresse='" & sGuidAdresse.Replace("'", "''") & "'"
                    ' Deletes every contact of the address. Referenced contacts get their old GUID
                    ' back below, so the links from file participants stay valid.
                    cmd.Execute()
                End If

                'Erst ab hier neue ansprechpartner anlegen..
                If AdrStruktur.colAnsprechpartner.Count > 0 Then
                    rs.Open("SELECT TOP 1 * FROM tblAdressenAnsprechpartner")
                    For Each objAp In AdrStruktur.colAnsprechpartner
                        LogDatei("PutAdr -Ansprechpartner- AdrNr:" & AdrStruktur.Nr & " AP:" & objAp.lAnsprechpartnerNr.ToString, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                        rs.AddNew()
                        With rs.Fields
                            ' When there is no map, or the ID is not in it, GUIDAnsprechpartner is
                            ' left unset on the new row.
                            If AbschlussAnsprechpartnerListe Is Nothing Then
                            ElseIf AbschlussAnsprechpartnerListe.ContainsKey("_" & objAp.lAnsprechpartnerNr.ToString) Then
                                ' The old GUID is reused and its entry removed, so the map ends up
                                ' holding only referenced contacts that are no longer present. For
                                ' example, with map {_1:G1, _2:G2} and only contact 1 saved, just
                                ' G2 remains.
                                .Item("GUIDAnsprechpartner").Value = AbschlussAnsprechpartnerListe.Item("_" & objAp.lAnsprechpartnerNr.ToString)
                                AbschlussAnsprechpartnerListe.Remove("_" & objAp.lAnsprechpartnerNr.ToString)
                            End If
                            .Item("GUIDAdresse").Value = sGuidAdresse
                            .Item("iIDAnsprechpartner").Value = objAp.lAnsprechpartnerNr
                            .Item("sAnrede").Value = GetRestrictedText(objAp.sAnrede, .Item("sAnrede").DefinedSize)
                            .Item("sNachname").Value = GetRestrictedText(objAp.sNachname, .Item("sNachname").DefinedSize)
                            .Item("sVorname").Value = GetRestrictedText(objAp.sVorname, .Item("sVorname").DefinedSize)
                            .Item("sAbteilung").Value = GetRestrictedText(objAp.sAbteilung, .Item("sAbteilung").DefinedSize)
                            .Item("sTelefon").Value = GetRestrictedText(objAp.sTelefon1, .Item("sTelefon").DefinedSize)
                            .Item("sTelefon2").Value = GetRestrictedText(objAp.sTelefon2, .Item("sTelefon2").DefinedSize)
                            .Item("sMobiltelefon").Value = GetRestrictedText(objAp.sMobilTelefon, .Item("sMobiltelefon").DefinedSize)
                            .Item("sTelefax").Value = GetRestrictedText(objAp.sFax, .Item("sTelefax").DefinedSize)
                            .Item("sEMail").Value = GetRestrictedText(objAp.E_Mail, .Item("sEMail").DefinedSize)
                            .Item("sBemerkung").Value = GetRestrictedText(objAp.sBemerkung, .Item("sBemerkung").DefinedSize)
                            ' The birthday and title are assigned directly, without the size
                            ' fitting used for the text columns.
                            .Item("dtGeburtstag").Value = objAp.dtGeburtstag
                            .Item("stitel").Value = objAp.sTitel
                            .Item("sBriefanrede").Value = GetRestrictedText(objAp.sBriefanrede, .Item("sBriefanrede").DefinedSize)
                            .Item("sRAEAdresse").Value = GetRestrictedText(objAp.sRAEAdresse, .Item("sRAEAdresse").DefinedSize)
                            .Item("beAUser").Value = objAp.BeaUser
                            .Item("beAID").Value = objAp.BeaId

                            If objAp.lAdressnummer > 0 Then
                                ' A contact that is itself an address is linked by that address's
                                ' GUID, which GUIDZurAdresse looks up.
                                .Item("GUIDAdresseAP").Value = GUIDZurAdresse(objAp.lAdressnummer.ToString)
                            End If
                        End With
                        rs.Update()
                        LogDatei("PutAdr -Ansprechpartner- AdrNr:" & AdrStruktur.Nr & " AP:" & objAp.lAnsprechpartnerNr.ToString, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)
                    Next ' objAp
                    ' Closed only inside this branch, because it was opened only when there were
                    ' contacts to insert.
                    rs.Close()

                End If

                ' Leftover GUIDs in the map belong to contacts that were dropped, so their
                ' participant references are deleted too.
                If Not AbschlussAnsprechpartnerListe Is Nothing AndAlso AbschlussAnsprechpartnerListe.Count > 0 Then
                    ' Builds an IN list from the remaining GUIDs with single quotes doubled, for
                    ' example ('G2','G7').
                    cmd.CommandText = "DELETE FROM tblAktenBeteiligteAnsprechpartner WHERE GUIDAnsprechpartner IN ('" & String.Join("','", (From x In AbschlussAnsprechpartnerListe.Values Select x.ToString().Replace("'", "''")).ToArray) & "')"
                    cmd.Execute()
                End If
            End If

            'Vertreter?
            strVertr = Split(sVertr, ",")
            ' Reset before the representative loop; sVertr already has the "A" prefix removed.
            sGUID = String.Empty
            lVertreterZurNaechstenAdresse = 0

            ' The representative links are always replaced completely, even when the list is
            ' empty.
            If Not IsNew Then
                cmd.CommandText = "DELETE FROM tblAdressenVertreter WHERE GUIDAdresse='" & sGuidAdresse.Replace("'", "''") & "'"
                cmd.Execute()
            End If

            ' Only the three columns that are written are selected, and the row that is read is
            ' never changed.
            rs.Open("SELECT TOP 1 GUIDAdresse, GUIDAdresseVertreter, iIDVertreter FROM tblAdressenVertreter")

            ' Each comma-separated entry is trimmed and empty entries are skipped, so "12, ,34"
            ' yields 12 and 34.
            For lngz As Integer = 0 To strVertr.Length - 1
                strVertr(lngz) = strVertr(lngz).Trim()
                If strVertr(lngz).Length > 0 Then
                    LogDatei("PutAdr -Ansprechpartner- AdrNr:" & AdrStruktur.Nr & " Vertr:" & lVertrNr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                    ' Val turns non-numeric entries into 0, and the check below drops them.
                    lVertrNr = Val(strVertr(lngz))
                    If lVertrNr > 0 Then

                        ' The GUID lookup runs while this shared field holds the current address
                        ' number, and the field is cleared again right after.
                        sVertreterZuAdresse = AdrStruktur.Nr
                        sGUID = GUIDZurAdresse(lVertrNr)
                        sVertreterZuAdresse = String.Empty

                        ' Numbers without a GUID are skipped and use no iIDVertreter value. With
                        ' "12,99,34" and 99 unknown, 12 gets 1 and 34 gets 2.
                        If sGUID.Length > 0 Then
                            lVertreterZurNaechstenAdresse += 1
                            rs.AddNew()
                            With rs
                                .Fields("GUIDAdresse").Value = sGuidAdresse
                                .Fields("GUIDAdresseVertreter").Value = sGUID
                                .Fields("iIDVertreter").Value = lVertreterZurNaechstenAdresse
                                .Update()
                            End With

                            LogDatei("PutAdr -Ansprechpartner- AdrNr:" & AdrStruktur.Nr & " Vertr:" & lVertrNr, LogDateien.AdressenDLL, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)
                        End If
                    End If
                End If
            Next
            ' Closes the representative recordset before the commit.
            rs.Close()

            'Alles fertig, alles speichern
            ActiveConnection.CommitTrans()

            ' The protocol entry is written only after the commit, so a failed save leaves no
            ' "angelegt" or "geändert" entry.
            Dim sGeanendert As String
            If IsNew = True Then sGeanendert = "angelegt" Else sGeanendert = "geändert"
            AppendToAddressProtocol(AdrStruktur, sGeanendert, False)

        Catch ex As Exception
            ' Any error after BeginTrans undoes every table change from this call.
            ActiveConnection.RollbackTrans()
            ActiveConnection.Cancel()


            ' In display mode the message and stack trace are shown first. The exception is
            ' rethrown in every mode, so callers still have to handle it.
            Select Case ExceptionHandling
                Case Enums.ExceptionHandling.CatchWithDisplayingErrorMsg
                    MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "MSSQLAdressen.PutAdresseMSSQL")
            End Select

            Throw ex
        End Try

    End Sub

#End Region

End Class
