' Reads address rows into the Adresse structure and keeps tblAdressenHistorie entries and
' GUIDAdresse keys for address numbers. Most operations come in two forms: one over the shared
' ADODB connection m_adoconAdressen and one through a DBManager passed in by the caller. The
' history rows reference an address by the GUIDAdresse key, which the GUID lookups return. History
' writes and GUID lookups return early for numbers between 89000 and 200000 (both ends excluded).
' Every method catches its own exceptions and shows a system-modal message box with the message
' and stack trace instead of rethrowing, and the functions then return False or an empty string.
Imports galvolin.trace.utility
Imports galvolin.vertrauensstellungen
Imports System.Text
Imports System.Data.Common
Imports Selvolio.Central.Ui.Dialogs
Imports galvolin.ac.entities
Imports galvolin.con.components
Imports galvolin.common.ramain
Partial Friend Class MSSQLAdressen

#Region "Declarations"

#End Region

#Region "Konvertierungsreutinen"

    ''' <summary>
    ''' Copies the row the reader is positioned on into AdrStruktur, so the caller must have called
    ''' Read first. Text columns pass through ToString, which turns DBNull into an empty string, and
    ''' then Trim. An exception stops the copy partway and is only shown to the user, so the caller
    ''' gets a partly filled structure and no signal.
    ''' </summary>
    Private Sub GetFieldDataADONET(ByRef AdrStruktur As Adresse, ByRef dr As IDataReader)
        Try
            With AdrStruktur
                ' Adressenstruktur erweitert
                .Adr1 = dr("sErsteAdresszeile").ToString().Trim()
                ' Adr1 and sErsteAdressZeile are both filled from the same column.
                .sErsteAdressZeile = dr("sErsteAdresszeile").ToString().Trim()
                .Alkz = dr("sLänderkennzeichen").ToString().Trim()
                .Code = dr("sAnrede").ToString().Trim()
                .Bem = dr("sBemerkung").ToString().Trim()
                .Ber = dr("sBeruf").ToString().Trim()
                ' True in the column sets the flag and DBNull clears it. A stored False leaves
                ' whatever value the structure already carried.
                If Not IsDBNull(dr("bVorsteuerabzugsberechtigt")) Then
                    If DirectCast(dr("bVorsteuerabzugsberechtigt"), Boolean) Then
                        .bVorsteuerabzug = True
                    End If
                Else
                    .bVorsteuerabzug = False
                End If

                ' Ver becomes "A" only for a stored True. False and DBNull both give an empty
                ' string.
                If Not IsDBNull(dr("bKorrespondenzMitVertreter")) Then
                    If DirectCast(dr("bKorrespondenzMitVertreter"), Boolean) Then
                        .Ver = "A"
                    Else
                        .Ver = String.Empty
                    End If
                Else
                    .Ver = String.Empty
                End If

                .fax = dr("sTelefax").ToString().Trim()

                Dim dtGeburt As DateTime

                ' GDat stays untouched for DBNull and for 30.12.1899. Any other date is written as
                ' a short date string in the current culture's format.
                If Not IsDBNull(dr("dtGeburtstag")) Then
                    dtGeburt = DirectCast(dr("dtGeburtstag"), DateTime)
                    If dtGeburt <> DateSerial(1899, 12, 30) Then
                        .GDat = dtGeburt.ToShortDateString
                    End If
                End If

                .GNam = dr("sGeburtsname").ToString().Trim()
                .HandelRegisterNr = dr("sRegisterNummer").ToString().Trim()
                .HomePage = dr("sHomepage").ToString().Trim()
                .IAnr = dr("sBriefanrede").ToString().Trim()

                ' A missing protection address number is represented as 0.
                If Not IsDBNull(dr("iRechtsschutzAdresse")) Then
                    .lRechtsschutzAdrNr = CInt(dr("iRechtsschutzAdresse"))
                Else
                    .lRechtsschutzAdrNr = 0
                End If

                .MAIL = dr("sEMail").ToString().Trim()
                .Nam = dr("sNachname").ToString().Trim()
                .Notiz = AdressenClass.GBKIDOderSAFEIDVerwenden(.Nr.ToString(), dr("sAdressNotiz").ToString().Trim())
                .Nr = dr("iAdressNummer").ToString()
                .OrtNam = dr("sOrt").ToString().Trim()
                .PLZ = dr("sPLZ").ToString().Trim()
                .Postfach_Nr = dr("sPostfachNummer").ToString().Trim()
                .Postfach_Ort = dr("sPostfachOrt").ToString().Trim()
                .Postfach_PLZ = dr("sPostfachPLZ").ToString().Trim()
                .Registergericht = dr("sRegistergericht").ToString().Trim()
                .RSV = dr("sVersicherungsNummer").ToString()
                .sAdelsprädikat = dr("sAdelsprädikat").ToString().Trim()
                .sAkademischerTitel = dr("sTitel").ToString().Trim()
                .Sel = dr("sAdressKennzeichen").ToString().Trim()
                .Selektion2 = dr("sAdressKennzeichen2").ToString().Trim()
                .sGeburtsOrt = dr("sGeburtsOrt").ToString().Trim()

                .sMobilTelefon = dr("sMobiltelefon").ToString().Trim()
                .sInternetTelefon = dr("sInternettelefon").ToString().Trim()
                .sRechtsform = dr("sRechtsform").ToString().Trim()
                .sStaatangehörigkeit = dr("sStaatsangehörigkeit").ToString().Trim()
                .Stra = dr("sStraße").ToString().Trim()
                .Tel = dr("sTelefon").ToString().Trim()
                .Tel_2 = dr("sTelefon2").ToString().Trim()
                .Vor = dr("sVorname").ToString().Trim()
                .sUSt_ID_Nummer = dr("sUStIdNR").ToString().Trim()
                .sVermerkeZusaetze = dr("sVermerkeZusätze").ToString().Trim()
                '00014-2009-04-08 - beA-User und AD-ID ergänzt
                Try
                    .BeaUser = dr("beAUser").ToString().Trim()
                    .BeaId = dr("beAID").ToString().Trim()
                Catch ex As Exception
                End Try


                ' Wenn im Vornamen der Rufname mit Chr(183) eingeschlossen ist -> nur den Rufnamen returnen
                If m_NurRufnameAusgeben And .Vor.IndexOf(Chr(&HB7)) > -1 Then
                    ' Takes the text between the first and second middle-dot marker. For example,
                    ' "Karl ·Heinz· Maria" gives start 5 and temp 11, so Substring(6, 5) yields
                    ' "Heinz". With only one marker, temp is -1 and Vor stays unchanged.
                    Dim start As Integer = .Vor.IndexOf(Chr(&HB7))
                    Dim temp As Integer = .Vor.IndexOf(Chr(&HB7), start + 1)
                    If start > -1 And temp > 0 Then
                        .Vor = .Vor.Substring(start + 1, temp - start - 1)
                    End If
                End If
                .Zus = dr("sAdresszusatz").ToString().Trim()
                .sSteuernummer = dr("ssteuernummer").ToString().Trim()
                ' The flag is reset before reading. The mailbox number is only read when the flag
                ' is True, otherwise it keeps its earlier value.
                .bEBriefkasten = False
                If Not IsDBNull(dr("bEBriefkasten")) Then .bEBriefkasten = DirectCast(dr("bEBriefkasten"), Boolean)

                If .bEBriefkasten Then .sEBriefkastenNummer = dr("sEBriefkastenNummer").ToString().Trim()
                .sKennzeichen3 = dr("sAdressKennzeichen3").ToString().Trim()

                'Cloud-Daten
                .SetProperty("sCloudAccount", dr("sCloudAccount").ToString())
                ' Unlike the text properties next to it, this stores the raw column object, which
                ' may be DBNull.
                .SetProperty("bNotifyCloudChanged", dr("iNotifyCloudChanged"))
                .SetProperty("sCloudService", dr("sCloudService").ToString())
                'Zustellungs-Daten
                If Not IsDBNull(dr("dtZustellungGeaendert")) Then
                    ' dtGeburt is reused here as a scratch variable. dtZustellungGeaendert is only
                    ' set when the column is not null.
                    dtGeburt = DirectCast(dr("dtZustellungGeaendert"), DateTime)
                    .SetProperty("dtZustellungGeaendert", CObj(dtGeburt))
                End If
                ' This column and the two enum columns below are converted without a null check. A
                ' DBNull here throws into the outer handler, and every field after it stays unset.
                .SetProperty("lBenutzerNrZustellungGeaendert", CInt(dr("lBenutzerNrZustellungGeaendert")))
                ' CType to an enum does not validate, so an integer outside the defined members is
                ' stored as is.
                .Zustellung = CType(CInt(dr("iZustellung")), AdressenClass.RAADRZUSTELLUNG)
                .Zustellungsverschluesselung = CType(CInt(dr("iZustellungsVerschluesselung")), AdressenClass.RMADRZUSTELLUNGSVERSCHLUESSELUNG)

                If Not IsDBNull(dr("sAppAkteEMailAdresse")) Then
                    .SetProperty("sAppAkteEMailAdresse", dr("sAppAkteEMailAdresse").ToString().Trim)
                End If
                If Not IsDBNull(dr("sAppAktePasswort")) Then
                    ' The password is run through RARuntime.Instance.RADecodier before it is
                    ' stored on the structure.
                    .SetProperty("sAppAktePasswort", RARuntime.Instance.RADecodier(dr("sAppAktePasswort").ToString()))
                End If

            End With
        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.GetFieldDataADONET")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Deletes every history row whose GUIDAdresse belongs to any tblAdressen row with this number.
    ''' CInt converts the number before it is put into the SQL, so a non-numeric string throws, is
    ''' caught, and the method returns False.
    ''' </summary>
    Public Function DeleteHistorie(ByVal sAdressNummer As String) As Boolean

        Try
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = m_adoconAdressen
            ' ADODB timeouts are in seconds, so this allows 5 * 60 = 300 seconds for large
            ' histories.
            cmd.CommandTimeout = 5 * 60
            cmd.CommandText = "DELETE FROM tblAdressenHistorie WHERE GUIDAdresse IN (SELECT GUIDAdresse FROM tblAdressen WHERE iAdressNummer = " & CInt(sAdressNummer) & ")"
            cmd.Execute()

            Return True
        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.DeleteHistorie")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the same delete through the caller's DBManager, without the explicit 300-second timeout
    ''' of the ADODB overload.
    ''' </summary>
    Public Function DeleteHistorie(ByVal dbManager As DBManager, ByVal sAdressNummer As String) As Boolean

        Try
            dbManager.Delete("DELETE FROM tblAdressenHistorie WHERE GUIDAdresse IN (SELECT GUIDAdresse FROM tblAdressen WHERE iAdressNummer = " & CInt(sAdressNummer) & ")", CommandType.Text, Nothing)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.DeleteHistorie")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Appends one history row holding the postal parts of tAdresse, the remark, the time and the
    ''' user's dictation mark. Val gives 0 for non-numeric text, so such numbers are historised.
    ''' "95000" returns True without writing, while 89000 and 200000 themselves are written.
    ''' </summary>
    Public Function AddHistorie(ByVal tAdresse As Adresse, ByVal sBemerkung As String, ByVal sGUID As String) As Boolean

        Try
            'Alte Testadressen nicht historisieren, die Adressen sind inzwischen nicht mehr eindeutig
            If Val(tAdresse.Nr) > 89000 And Val(tAdresse.Nr) < 200000 Then
                Return True
            End If

            Dim ado_rs As New ADODB.Recordset

            ado_rs.ActiveConnection = m_adoconAdressen

            ado_rs.LockType = ADODB.LockTypeEnum.adLockOptimistic
            ado_rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ado_rs.CursorType = ADODB.CursorTypeEnum.adOpenStatic
            ' The TOP 1 query only provides an updatable recordset with the table's schema. AddNew
            ' adds a new row, and the fetched row is never read.
            ado_rs.Open("SELECT TOP 1 * FROM tblAdressenHistorie")

            With ado_rs
                .AddNew()
                With .Fields
                    .Item("GUIDAdresse").Value = sGUID
                    ' Each text is limited using the column's DefinedSize from the opened schema,
                    ' so the limits follow the table definition rather than fixed numbers.
                    .Item("sStraße").Value = GetRestrictedText(tAdresse.Stra, .Item("sStraße").DefinedSize)
                    .Item("sLänderkennzeichen").Value = GetRestrictedText(tAdresse.Alkz, .Item("sLänderkennzeichen").DefinedSize)
                    ' Chr(0) characters are stripped from the postcode. When PLZ is Nothing, the
                    ' column is not assigned at all and keeps the database default.
                    If Not tAdresse.PLZ Is Nothing Then .Item("sPLZ").Value = GetRestrictedText(tAdresse.PLZ.Replace(Chr(0), String.Empty), .Item("sPLZ").DefinedSize)
                    .Item("sOrt").Value = GetRestrictedText(tAdresse.OrtNam, .Item("sOrt").DefinedSize)
                    .Item("sPostfachNummer").Value = GetRestrictedText(tAdresse.Postfach_Nr, .Item("sPostfachNummer").DefinedSize)
                    .Item("sPostfachOrt").Value = GetRestrictedText(tAdresse.Postfach_Ort, .Item("sPostfachOrt").DefinedSize)

                    '20051222 Chr(0) durch String.Empty ersetzt
                    If Not tAdresse.Postfach_PLZ Is Nothing Then .Item("sPOstfachPLZ").Value = GetRestrictedText(tAdresse.Postfach_PLZ.Replace(Chr(0), String.Empty), .Item("sPOstfachPLZ").DefinedSize)


                    .Item("sBemerkung").Value = GetRestrictedText(sBemerkung, .Item("sBemerkung").DefinedSize)
                    ' Now is local machine time. The dictation mark comes from rabenutzer with
                    ' Chr(0) removed.
                    .Item("dtÄnderung").Value = Now
                    .Item("sDiktatzeichen").Value = GetRestrictedText(rabenutzer.sDiktatzeichen.Replace(Chr(0), String.Empty), .Item("sDiktatzeichen").DefinedSize)
                End With

                ' Update writes the new row through the client-side cursor before the recordset is
                ' closed.
                .Update()
                .Close()

            End With
            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.AddHistorie")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the same history row as AddHistorie with a parameterized INSERT through dbManager.
    ''' The same 89000 to 200000 skip applies.
    ''' </summary>
    Public Function AddHistorieADONET(ByVal dbManager As DBManager, ByVal tAdresse As Adresse, ByVal sBemerkung As String, ByVal sGUID As String) As Boolean
        Try
            'Alte Testadressen nicht historisieren, die Adressen sind inzwischen nicht mehr eindeutig
            If Val(tAdresse.Nr) > 89000 And Val(tAdresse.Nr) < 200000 Then
                Return True
            End If

            Dim sbSQL = New StringBuilder
            sbSQL.Append("INSERT INTO tblAdressenHistorie (GUIDAdresse, sStraße, sLänderkennzeichen, sPLZ, sOrt, sPostfachNummer, sPostfachOrt, sPostfachPLZ, sBemerkung, dtÄnderung , sDiktatzeichen)")
            sbSQL.Append("VALUES ( @GUIDAdresse, @sStraße, @sLänderkennzeichen, @sPLZ, @sOrt, @sPostfachNummer, @sPostfachOrt, @sPostfachPLZ, @sBemerkung, @dtÄnderung , @sDiktatzeichen)")

            Dim params As New List(Of IDbDataParameter)()
            params.Add(dbManager.CreateParameter("@GUIDAdresse", sGUID, DbType.String))

            ' Column lengths here are fixed numbers rather than read from the schema, so they must
            ' be kept in step with tblAdressenHistorie when the table changes.
            params.Add(dbManager.CreateParameter("@sStraße", 50, GetRestrictedText(tAdresse.Stra, 50), DbType.String))

            params.Add(dbManager.CreateParameter("@sLänderkennzeichen", 3, GetRestrictedText(tAdresse.Alkz, 3), DbType.String))

            ' Unlike the ADODB variant, a Nothing postcode is written as an empty string instead
            ' of leaving the column unassigned.
            Dim sPLZ = String.Empty
            If Not tAdresse.PLZ Is Nothing Then
                sPLZ = GetRestrictedText(tAdresse.PLZ.Replace(Chr(0), String.Empty), 10)
            End If
            params.Add(dbManager.CreateParameter("@sPLZ", 10, sPLZ, DbType.String))

            params.Add(dbManager.CreateParameter("@sOrt", 50, GetRestrictedText(tAdresse.OrtNam, 50), DbType.String))

            params.Add(dbManager.CreateParameter("@sPostfachNummer", 8, GetRestrictedText(tAdresse.Postfach_Nr, 8), DbType.String))

            params.Add(dbManager.CreateParameter("@sPostfachOrt", 10, GetRestrictedText(tAdresse.Postfach_Ort, 50), DbType.String))

            Dim sPostfachPLZ = String.Empty
            If Not tAdresse.Postfach_PLZ Is Nothing Then
                sPostfachPLZ = GetRestrictedText(tAdresse.Postfach_PLZ.Replace(Chr(0), String.Empty), 24)
            End If
            params.Add(dbManager.CreateParameter("@sPostfachPLZ", 24, sPostfachPLZ, DbType.String))

            params.Add(dbManager.CreateParameter("@sBemerkung", 255, GetRestrictedText(sBemerkung, 255), DbType.String))

            ' Stamped with local time, the same as the ADODB variant.
            params.Add(dbManager.CreateParameter("@dtÄnderung", Now, DbType.DateTime))

            params.Add(dbManager.CreateParameter("@sDiktatzeichen", 5, GetRestrictedText(rabenutzer.sDiktatzeichen.Replace(Chr(0), String.Empty), 5), DbType.String))

            dbManager.Insert(sbSQL.ToString(), CommandType.Text, params.ToArray())

            Return True
        Catch ex As Exception
            ' Failures are reported under the same caption as the ADODB AddHistorie.
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.AddHistorie")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the GUIDAdresse of the first tblAdressen row with this number, or an empty string in
    ''' the skip range or on any failure. When sVertreterZuAdresse is non-empty and no row exists, a
    ''' placeholder address row is inserted and its new GUID is returned.
    ''' </summary>
    Public Function GUIDZurAdresseADONET(ByVal dbManager As DBManager, ByVal sAdressNummer As String) As String

        Dim drGUID As IDataReader = Nothing
        Dim con As IDbConnection = Nothing

        Try
            'Alte Testadressen nicht historisieren, die Adressen sind inzwischen nicht mehr eindeutig
            If Val(sAdressNummer) > 89000 And Val(sAdressNummer) < 200000 Then
                Return String.Empty
            End If

            Dim sVertreterUeberPrüfen As String = String.Empty
            ' The extra columns are only selected when a representative name is set. This variant
            ' reads nothing but GUIDAdresse from the reader.
            If sVertreterZuAdresse.Length > 0 Then
                sVertreterUeberPrüfen = ",iAdressnummer,sNachname "
            End If

            ' con is handed to GetDataReader. If it is set afterwards, the Finally block closes it
            ' through dbManager along with the reader.
            drGUID = dbManager.GetDataReader("SELECT TOP 1 GUIDAdresse" & sVertreterUeberPrüfen & " FROM tblAdressen WHERE iAdressNummer = " & CInt(sAdressNummer), CommandType.Text, Nothing, con)

            ' The loop returns on the first row. Returning inside Try still runs Finally, so the
            ' reader and connection are closed on this path too.
            While drGUID.Read()
                Return drGUID("GUIDAdresse").ToString

            End While

            If sVertreterZuAdresse.Length > 0 Then
                Dim sbSQL = New StringBuilder
                sbSQL.Append("INSERT INTO tblAdressen (GUIDAdresse, iAdressNummer, sNachname)")
                sbSQL.Append("VALUES ( @GUIDAdresse, @iAdressNummer, @sNachname)")

                ' GUIDs are stored in braces, "{" + 36-character form + "}", the same format as in
                ' the ADODB variant.
                Dim sGUID As String = "{" & System.Guid.NewGuid.ToString & "}"

                Dim params As New List(Of IDbDataParameter)()
                params.Add(dbManager.CreateParameter("@GUIDAdresse", sGUID, DbType.String))

                params.Add(dbManager.CreateParameter("@iAdressNummer", CType(sAdressNummer, Integer), DbType.Int32))

                ' The placeholder's last name records which address the representative belongs to,
                ' so it can be recognised later.
                params.Add(dbManager.CreateParameter("@sNachname", 255, "Vertreter-Adresse zu " & sVertreterZuAdresse, DbType.String))

                dbManager.Insert(sbSQL.ToString(), CommandType.Text, params.ToArray())

                Return sGUID
            Else
                ' This exception lands in the Catch below. The caller then sees the same empty
                ' string as for the skip range, with only the message box telling the two cases
                ' apart.
                Throw (New Exception("Schlüssel (GUID) zur Adresse " & sAdressNummer & " konnte nicht ermittelt werden!"))
            End If

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.GUIDZurAdresse")
            Return String.Empty
        Finally
            If Not drGUID Is Nothing Then
                drGUID.Close()
            End If
            If Not con Is Nothing Then
                dbManager.CloseConnection(con)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Does the same lookup over m_adoconAdressen, inserting a placeholder row through the
    ''' recordset itself when needed.
    ''' </summary>
    Public Function GUIDZurAdresse(ByVal sAdressNummer As String) As String
        Try

            'Alte Testadressen nicht historisieren, die Adressen sind inzwischen nicht mehr eindeutig
            If Val(sAdressNummer) > 89000 And Val(sAdressNummer) < 200000 Then
                Return String.Empty
            End If

            Dim rs As ADODB.Recordset
            rs = New ADODB.Recordset
            rs.ActiveConnection = m_adoconAdressen

            rs.LockType = ADODB.LockTypeEnum.adLockOptimistic
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' With a client-side cursor, RecordCount is filled after Open, which the check below
            ' relies on.
            rs.CursorType = ADODB.CursorTypeEnum.adOpenKeyset

            ' iAdressnummer and sNachname must be part of the selected columns, because AddNew
            ' below writes them through the recordset.
            Dim sVertreterUeberPrüfen As String = String.Empty
            If sVertreterZuAdresse.Length > 0 Then
                sVertreterUeberPrüfen = ",iAdressnummer,sNachname "
            End If

            rs.Open("SELECT TOP 1 GUIDAdresse" & sVertreterUeberPrüfen & " FROM tblAdressen WHERE iAdressNummer = " & CInt(sAdressNummer))

            If rs.RecordCount > 0 Then
                Return rs.Fields("GUIDAdresse").Value.ToString

            ElseIf sVertreterZuAdresse.Length > 0 Then
                ' AddNew and Update insert the placeholder row. Requery then reruns the SELECT for
                ' this number, so the current record afterwards is the newly inserted row whose
                ' GUID is returned.
                rs.AddNew()
                rs.Fields("GUIDAdresse").Value = "{" & System.Guid.NewGuid.ToString & "}"
                rs.Fields("iAdressNummer").Value = CType(sAdressNummer, Integer)
                rs.Fields("sNachname").Value = "Vertreter-Adresse zu " & sVertreterZuAdresse

                rs.Update()
                rs.Requery()

                Return rs.Fields("GUIDAdresse").Value.ToString
            Else
                ' The recordset is closed before the throw. The message box in the Catch then
                ' reports the missing key, and the method returns an empty string.
                rs.Close()
                Throw (New Exception("Schlüssel (GUID) zur Adresse " & sAdressNummer & " konnte nicht ermittelt werden!"))
            End If

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + vbQuestion + MsgBoxStyle.SystemModal, "MSSQLAdressen.GUIDZurAdresse")
            Return String.Empty
        End Try


    End Function

End Class
