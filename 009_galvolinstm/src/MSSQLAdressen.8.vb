' Reads address numbers from tblAdressen and files each one into a 100-slot string array, keyed by
' the number's last two digits. The rows are split into two disjoint ranges: 89001 to 199999 for
' the GO methods, and everything else for the LeseAdr methods. Each range can be read through a
' reused ADODB recordset or through an ADO.NET data reader obtained from the shared dbManager.
' GetFieldData maps one ADODB row onto an Adresse, trimming the text columns and turning nulls
' into defaults. On an error, every method shows a message box and returns False or leaves the
' target partly filled, rather than throwing.
Imports System.Data.SqlClient

Partial Friend Class MSSQLAdressen

    ''' <summary>
    ''' Key into dbManagerList for the GO ADO.NET read only; LeseAdrAllMSSQLADONET picks its
    ''' database through DBGetName() instead.
    ''' </summary>
    Private Const C_DATABASE As String = "SELVOLIO"





    ''' <summary>
    ''' Appends one entry per GO address (89001 to 199999 inclusive) to sAdrArray, which must have
    ''' indexes 0 to 99. Entries are only ever appended, so the caller clears the array if a
    ''' repeated call must not produce duplicates.
    ''' </summary>
    Public Function LeseGOAdrAllMSSQL(ByRef sAdrArray() As String) As Boolean


        Try

            ' The GO connection is opened lazily on the first call and kept in the field for later
            ' calls.
            If m_adoconGOAdressen Is Nothing Then
                DBOpen(m_adoconGOAdressen, String.Empty)
            End If
            ' The recordset object is reused, and an open one must be closed before its connection
            ' and properties can be reassigned for the new Open.
            If m_rstadoAlleGOAdressen Is Nothing Then
                m_rstadoAlleGOAdressen = New ADODB.Recordset
            Else
                If m_rstadoAlleGOAdressen.State <> 0 Then
                    m_rstadoAlleGOAdressen.Close()
                End If
            End If
            With m_rstadoAlleGOAdressen
                .ActiveConnection = m_adoconGOAdressen
                .LockType = ADODB.LockTypeEnum.adLockOptimistic
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                ' Lets ADO fetch up to 65535 rows per round trip into its local cache, cutting
                ' server calls while walking the result.
                .CacheSize = 65535

                .Open("SELECT * FROM tblAdressen WHERE (iAdressNummer > 89000) AND (iAdressNummer < 200000)")
                Dim lListenNr As Integer

                While Not .EOF
                    Dim strAdressStruktur As New Text.StringBuilder
                    'Adressnummer
                    strAdressStruktur.Append(.Fields("iadressnummer").Value.ToString & "*")
                    strAdressStruktur.Append(vbCrLf)
                    strAdressStruktur.Append(vbCrLf)

                    ' Val followed by CInt turns the stored number into an integer bucket; for
                    ' example, 123456 Mod 100 = 56, so "123456*" plus two line breaks is appended
                    ' to sAdrArray(56).
                    lListenNr = CInt(Val(.Fields("iadressnummer").Value.ToString)) Mod 100
                    ' Concatenating onto an unset element works because VB's & treats Nothing as
                    ' an empty string.
                    sAdrArray(lListenNr) = sAdrArray(lListenNr) & strAdressStruktur.ToString
                    .MoveNext()
                End While
            End With

            ' True is reached only after every row was appended; an exception leaves the rows read
            ' so far in the array and ends at Return False.
            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "MSSQLAdressen.LeseGOAdrAllMSSQL")
        End Try


        Return False

    End Function

    ''' <summary>
    ''' ADO.NET counterpart of LeseGOAdrAllMSSQL, with the same range and the same bucket layout,
    ''' using a forward reader instead of a recordset.
    ''' </summary>
    Public Function LeseGOAdrAllMSSQLADONET(ByRef sAdrArray() As String) As Boolean

        Dim dbConnection As IDbConnection = Nothing
        Dim dbReader As IDataReader = Nothing

        Try
            ' Sets the shared dbManager field; the Finally block below relies on this same
            ' instance to close the connection.
            dbManager = dbManagerList(C_DATABASE)

            Dim sSQL As String = "SELECT * FROM tblAdressen WHERE (iAdressNummer > 89000) AND (iAdressNummer < 200000)"

            dbReader = dbManager.GetDataReader(sSQL, CommandType.Text, Nothing, dbConnection)

            While dbReader.Read()

                Dim strAdressStruktur As New Text.StringBuilder

                'Adressnummer
                strAdressStruktur.Append(dbReader("iadressnummer").ToString & "*")
                strAdressStruktur.Append(vbCrLf)
                strAdressStruktur.Append(vbCrLf)

                ' Same bucketing as the ADODB version: for example, address 95007 goes into slot
                ' 7.
                Dim lListenNr As Integer = CInt(Val(dbReader("iadressnummer").ToString)) Mod 100
                sAdrArray(lListenNr) = sAdrArray(lListenNr) & strAdressStruktur.ToString

            End While

            ' The Finally block still runs before this value is returned, so the reader and
            ' connection are released on success as well as on failure.
            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString,
                MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "MSSQLAdressen.LeseGOAdrAllMSSQL")

        Finally

            ' bei Rückgabe IDataReader Verbindung nicht automatisch schließen
            If dbReader IsNot Nothing Then
                ' Closing the reader first releases it before the connection it reads from is
                ' handed back.
                dbReader.Close()
            End If

            If dbConnection IsNot Nothing Then
                dbManager.CloseConnection(dbConnection)
            End If

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Fills sAdrArray with all addresses outside the GO range, meaning 89000 or below and 200000
    ''' or above. Together with LeseGOAdrAllMSSQL this covers every address number exactly once.
    ''' </summary>
    Public Function LeseAdrAllMSSQL(ByRef sAdrArray() As String) As Boolean

        Try


            ' Any open representatives recordset is closed before the address read starts.
            If m_rstadoVertreterAdressen Is Nothing Then
                m_rstadoVertreterAdressen = New ADODB.Recordset
            Else
                If m_rstadoVertreterAdressen.State <> 0 Then
                    m_rstadoVertreterAdressen.Close()
                End If
            End If


            If m_rstadoAlleAdressen Is Nothing Then
                m_rstadoAlleAdressen = New ADODB.Recordset
            Else
                If m_rstadoAlleAdressen.State <> 0 Then
                    m_rstadoAlleAdressen.Close()
                End If
            End If
            With m_rstadoAlleAdressen
                ' m_adoconAdressen is not opened here, so it must already hold an open connection
                ' when this method is called.
                .ActiveConnection = m_adoconAdressen
                .LockType = ADODB.LockTypeEnum.adLockOptimistic
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                .CacheSize = 65535

                ' Exact complement of the GO query's range: (iAdressNummer < 89001) OR
                ' (iAdressNummer > 199999).
                .Open("SELECT * FROM tblAdressen WHERE (iAdressNummer < 89001) OR (iAdressNummer > 199999)")
                Dim lListenNr As Integer

                While Not .EOF
                    Dim strAdressStruktur As New Text.StringBuilder
                    'Adressnummer
                    strAdressStruktur.Append(.Fields("iadressnummer").Value.ToString & "*")
                    strAdressStruktur.Append(vbCrLf)
                    strAdressStruktur.Append(vbCrLf)
                    ' 2012-01-04 Adressverdichtung relevant!!

                    lListenNr = CInt(Val(.Fields("iadressnummer").Value.ToString)) Mod 100
                    ' Same Mod 100 bucketing as the GO read; for example, 12345 lands in slot 45.
                    sAdrArray(lListenNr) = sAdrArray(lListenNr) & strAdressStruktur.ToString
                    .MoveNext()
                End While
            End With

            Return True


        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "MSSQLAdressen.LeseAdrAllMSSQL")

        End Try

        Return False

    End Function

    ''' <summary>
    ''' ADO.NET counterpart of LeseAdrAllMSSQL, using the non-GO range and the same 100-slot layout.
    ''' </summary>
    Public Function LeseAdrAllMSSQLADONET(ByRef sAdrArray() As String) As Boolean

        Dim dbConnection As IDbConnection = Nothing
        Dim dbReader As IDataReader = Nothing

        Try

            ' The database key comes from DBGetName() at call time rather than from C_DATABASE, so
            ' this read follows whichever database is currently selected.
            dbManager = dbManagerList(DBGetName())

            ' MusterAdressen bleiben außen vor (> 99.000) und auch alle sonstigen Adressen mit Anstrich GO.APP (bis 200.000) wie
            ' RADB-Admin-Adressen etc.
            Dim sSQL As String = "SELECT * FROM tblAdressen WHERE (iAdressNummer < 89001) OR (iAdressNummer > 199999)"

            dbReader = dbManager.GetDataReader(sSQL, CommandType.Text, Nothing, dbConnection)

            While dbReader.Read()

                Dim strAdressStruktur As New Text.StringBuilder

                'Adressnummer
                strAdressStruktur.Append(dbReader("iadressnummer").ToString & "*")
                strAdressStruktur.Append(vbCrLf)
                strAdressStruktur.Append(vbCrLf)
                ' 2012-01-04 Adressverdichtung relevant!!

                Dim lListenNr As Integer = CInt(Val(dbReader("iadressnummer").ToString)) Mod 100
                sAdrArray(lListenNr) = sAdrArray(lListenNr) & strAdressStruktur.ToString

            End While

            Return True


        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "MSSQLAdressen.LeseAdrAllMSSQL")

        Finally
            ' bei Rückgabe IDataReader Verbindung nicht automatisch schließen
            If dbReader IsNot Nothing Then dbReader.Close()
            If dbConnection IsNot Nothing Then dbManager.CloseConnection(dbConnection)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Copies one ADODB row into AdrStruktur, which is passed ByRef so that the assignments reach
    ''' the caller's variable. An exception part-way through leaves the earlier fields set and the
    ''' later ones untouched, after the message box is shown.
    ''' </summary>
    Private Sub GetFieldData(ByRef AdrStruktur As Adresse, ByRef adoFields As ADODB.Fields)

        Try
            ' gespeicherte werte aus den Feldern aufbereiten und in die Struktur abstellen
            With adoFields
                AdrStruktur.Adr1 = .Item("sErsteAdresszeile").Value.ToString.Trim
                AdrStruktur.sErsteAdressZeile = .Item("sErsteAdresszeile").Value.ToString.Trim
                AdrStruktur.Alkz = .Item("sLänderkennzeichen").Value.ToString.Trim

                AdrStruktur.Code = .Item("sAnrede").Value.ToString.Trim
                AdrStruktur.Bem = .Item("sBemerkung").Value.ToString.Trim
                AdrStruktur.Ber = .Item("sBeruf").Value.ToString.Trim
                ' A null flag gives False, and a true value gives True.
                If Not IsDBNull(.Item("bVorsteuerabzugsberechtigt").Value) Then
                    If .Item("bVorsteuerabzugsberechtigt").Value Then
                        AdrStruktur.bVorsteuerabzug = True
                    End If
                Else
                    AdrStruktur.bVorsteuerabzug = False
                End If

                ' ab hier neu zur definierten ebene9 version 07.02.2006
                If Not IsDBNull(.Item("bKorrespondenzMitVertreter").Value) Then
                    If .Item("bKorrespondenzMitVertreter").Value Then
                        AdrStruktur.Ver = "A"
                    Else
                        AdrStruktur.Ver = String.Empty
                    End If
                Else
                    AdrStruktur.Ver = String.Empty
                End If
                'Korrespondenz mit Vertreter ist jetzt als WertSystem 2 mit Wert2Text1="A" hinterlegt.
                AdrStruktur.fax = .Item("sTelefax").Value.ToString.Trim
                Dim geburts_dat As Date
                ' GDat is set only when the column is non-null and differs from DateSerial(1899,
                ' 12, 30); the value is written as a short date in the current culture.
                If Not IsDBNull(.Item("dtGeburtstag").Value) Then
                    geburts_dat = .Item("dtGeburtstag").Value
                    If geburts_dat <> DateSerial(1899, 12, 30) Then
                        AdrStruktur.GDat = geburts_dat.ToShortDateString
                    End If
                End If
                AdrStruktur.GNam = .Item("sGeburtsname").Value.ToString.Trim
                AdrStruktur.HandelRegisterNr = .Item("sRegisterNummer").Value.ToString.Trim
                AdrStruktur.HomePage = .Item("sHomepage").Value.ToString.Trim
                AdrStruktur.IAnr = .Item("sBriefanrede").Value.ToString.Trim
                ' A missing legal-protection address number is stored as 0.
                If Not IsDBNull(.Item("iRechtsschutzAdresse").Value) Then
                    AdrStruktur.lRechtsschutzAdrNr = CInt(.Item("iRechtsschutzAdresse").Value)
                Else
                    AdrStruktur.lRechtsschutzAdrNr = 0
                End If
                AdrStruktur.MAIL = .Item("sEMail").Value.ToString.Trim
                AdrStruktur.Nam = .Item("sNachname").Value.ToString.Trim
                AdrStruktur.Notiz = AdressenClass.GBKIDOderSAFEIDVerwenden(AdrStruktur.Nr.ToString(),
                                                             .Item("sAdressNotiz").Value.ToString.Trim)
                AdrStruktur.Nr = .Item("iAdressNummer").Value.ToString
                AdrStruktur.OrtNam = .Item("sOrt").Value.ToString.Trim
                AdrStruktur.PLZ = .Item("sPLZ").Value.ToString.Trim
                AdrStruktur.Postfach_Nr = .Item("sPostfachNummer").Value.ToString.Trim
                AdrStruktur.Postfach_Ort = .Item("sPostfachOrt").Value.ToString.Trim
                AdrStruktur.Postfach_PLZ = .Item("sPostfachPLZ").Value.ToString.Trim
                AdrStruktur.Registergericht = .Item("sRegistergericht").Value.ToString.Trim
                AdrStruktur.RSV = .Item("sVersicherungsNummer").Value.ToString
                AdrStruktur.sAdelsprädikat = .Item("sAdelsprädikat").Value.ToString.Trim
                AdrStruktur.sAkademischerTitel = .Item("sTitel").Value.ToString.Trim
                AdrStruktur.Sel = .Item("sAdressKennzeichen").Value.ToString.Trim
                AdrStruktur.Selektion2 = .Item("sAdressKennzeichen2").Value.ToString.Trim
                AdrStruktur.sGeburtsOrt = .Item("sGeburtsOrt").Value.ToString.Trim
                AdrStruktur.sMobilTelefon = .Item("sMobiltelefon").Value.ToString.Trim
                AdrStruktur.sInternetTelefon = .Item("sInternettelefon").Value.ToString.Trim
                AdrStruktur.sRechtsform = .Item("sRechtsform").Value.ToString.Trim
                AdrStruktur.sStaatangehörigkeit = .Item("sStaatsangehörigkeit").Value.ToString.Trim
                AdrStruktur.Stra = .Item("sStraße").Value.ToString.Trim
                AdrStruktur.Tel = .Item("sTelefon").Value.ToString.Trim
                AdrStruktur.Tel_2 = .Item("sTelefon2").Value.ToString.Trim
                AdrStruktur.Vor = .Item("sVorname").Value.ToString.Trim

                AdrStruktur.sUSt_ID_Nummer = .Item("sUStIdNR").Value.ToString.Trim
                AdrStruktur.sVermerkeZusaetze = .Item("sVermerkeZusätze").Value.ToString.Trim
                ' This inner Try swallows any error from these two columns, so the rest of the
                ' mapping continues and BeaUser and BeaId keep their previous values.
                Try
                    AdrStruktur.BeaUser = .Item("beAUser").Value.ToString.Trim
                    AdrStruktur.BeaId = .Item("beAID").Value.ToString.Trim
                Catch ex As Exception

                End Try

                ' With m_NurRufnameAusgeben set, only the text between the first two Chr(183)
                ' markers is kept. For example, with Vor = "Anna" & marker & "Maria" & marker & "
                ' Luise", intAnfang = 4 and intEnde = 10, and Substring(5, 5) gives "Maria". With
                ' a single marker intEnde is -1, so Vor stays unchanged.
                If m_NurRufnameAusgeben And AdrStruktur.Vor.IndexOf(Chr(183)) > -1 Then
                    ' Sollen aus den Vornamen nur die Begriffe ausgegeben werden, welche mit ShiftO umklammert sind?
                    Dim intAnfang As Integer = AdrStruktur.Vor.IndexOf(Chr(183))
                    Dim intEnde As Integer = AdrStruktur.Vor.IndexOf(Chr(183), intAnfang + 1)
                    If intAnfang > -1 And intEnde > 0 Then
                        AdrStruktur.Vor = AdrStruktur.Vor.Substring(intAnfang + 1, intEnde - intAnfang - 1)
                    End If

                End If
                AdrStruktur.Zus = .Item("sAdresszusatz").Value.ToString.Trim
                AdrStruktur.sSteuernummer = .Item("ssteuernummer").Value.ToString.Trim
                ' bEBriefkasten defaults to False, and sEBriefkastenNummer is read only when the
                ' flag is true; otherwise it keeps whatever it held before.
                AdrStruktur.bEBriefkasten = False
                If Not IsDBNull(.Item("bEBriefkasten").Value) Then
                    AdrStruktur.bEBriefkasten = CBool(.Item("bEBriefkasten").Value)
                End If
                If AdrStruktur.bEBriefkasten Then AdrStruktur.sEBriefkastenNummer = .Item("sEBriefkastenNummer").Value.ToString.Trim

                ' addiere Selektion3
                AdrStruktur.sKennzeichen3 = .Item("sAdressKennzeichen3").Value.ToString.Trim

                ' neue Eigenschaften für Cloud-Services
                AdrStruktur.SetProperty("sCloudAccount", .Item("sCloudAccount").Value.ToString)
                ' The raw column value is passed through unconverted, so it may be DBNull.
                AdrStruktur.SetProperty("bNotifyCloudChanged", .Item("iNotifyCloudChanged").Value)
                AdrStruktur.SetProperty("sCloudService", .Item("sCloudService").Value.ToString)
                If Not IsDBNull(.Item("dtZustellungGeaendert").Value) Then
                    ' The geburts_dat variable is reused here to carry the change timestamp of the
                    ' delivery setting.
                    geburts_dat = .Item("dtZustellungGeaendert").Value
                    AdrStruktur.SetProperty("dtZustellungGeaendert", geburts_dat)
                End If
                AdrStruktur.SetProperty("lBenutzerNrZustellungGeaendert", CInt(.Item("lBenutzerNrZustellungGeaendert").Value))

                ' The delivery mode and its encryption setting are converted with CInt into
                ' integer codes.
                AdrStruktur.Zustellung = CInt(adoFields.Item("iZustellung").Value)
                AdrStruktur.Zustellungsverschluesselung = CInt(.Item("iZustellungsVerschluesselung").Value)

                If Not IsDBNull(.Item("sAppAkteEMailAdresse").Value) Then AdrStruktur.SetProperty("sAppAkteEMailAdresse", .Item("sAppAkteEMailAdresse").Value.ToString.Trim)
                ' The stored password passes through RADecodier before it is kept as a property,
                ' and only when the column is non-null.
                If Not IsDBNull(.Item("sAppAktePasswort").Value) Then AdrStruktur.SetProperty("sAppAktePasswort", galvolin.common.ramain.RARuntime.Instance.RADecodier(.Item("sAppAktePasswort").Value.ToString))

            End With

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "MSSQLAdressen.GetFieldData")
        End Try

    End Sub


End Class
