' Loads the contact persons of one address and runs a free-text address search against SQL Server,
' filling either a contact collection or a typed address table. The address number decides which
' database is used: numbers strictly between 89000 and 200000 are read through the GO address
' connection on C_DATABASE, and all other numbers through the main address connection on
' DBGetName(). Contacts can be read through an ADODB recordset or through the ADO.NET reader that
' the shared dbManager field supplies, and both map the same columns. The search learns the column
' names and types by sampling one row each of the address, bank and contact tables, builds a WHERE
' clause from up to two terms, then queries the main pool and, if asked, the GO pool. Errors are
' shown in a system-modal message box instead of being thrown.
Imports System
Imports galvolin.DB
Imports galvolin.DB.SQL7
Imports SELVOLIO.EBrief.ACHelper.AddressChecker

Partial Friend Class MSSQLAdressen

#Region "Ansprechpartner"
    ''' <summary>
    ''' Einlesen aller Ansprechpartner zu einer bestimmten adresse. Adressennummer als Übergabewert
    ''' </summary>
    Public Function leseAnsprechpartnerMSSQL(ByVal sadressnummer As String) As colAnsprechpartner

        ' Builds the contact collection of one address through ADODB, and it never returns
        ' Nothing. Val reads only the leading number of sadressnummer, so "95000x" becomes 95000
        ' and text without digits becomes 0. That same number picks the connection, filters the
        ' query and is stored in each contact's lAnsprechpartnerZurAdresse.
        Dim colAnsprechpartner As New colAnsprechpartner
        Dim tmpAnsprechpartner As clsAnsprechpartner
        Dim rs As ADODB.Recordset

        Try
            rs = New ADODB.Recordset
            'Anfügen von GO-Adressen und anders herum
            If Val(sadressnummer) > 89000 And Val(sadressnummer) < 200000 Then
                ' Reached only for numbers strictly between 89000 and 200000, e.g. 95000; 89000
                ' and 200000 themselves take the main branch. The GO connection is opened only
                ' when it is missing or not open, so an open connection is reused across calls.
                If m_adoconGOAdressen Is Nothing OrElse m_adoconGOAdressen.State <> ADODB.ObjectStateEnum.adStateOpen Then
                    DBOpen(m_adoconGOAdressen, C_DATABASE)
                End If
                rs.ActiveConnection = m_adoconGOAdressen
            Else
                ' The main connection is reused in the same way and is otherwise opened on the
                ' name from DBGetName.
                If m_adoconAdressen Is Nothing OrElse m_adoconAdressen.State <> ADODB.ObjectStateEnum.adStateOpen Then
                    DBOpen(m_adoconAdressen, DBGetName())
                End If
                rs.ActiveConnection = m_adoconAdressen
            End If
            ' Read-only, client-side, forward-only cursor: the rows are walked once from first to
            ' last.
            rs.LockType = ADODB.LockTypeEnum.adLockReadOnly
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
            ' Only a number reaches the SQL text because the parameter passes through
            ' CLng(Val(...)). Ordering by iIDAnsprechpartner fixes the order in which contacts are
            ' added to the collection.
            rs.Open("SELECT tblAdressenAnsprechpartner.* FROM tblAdressenAnsprechpartner inner join tbladressen on tbladressen.guidadresse=tblAdressenAnsprechpartner.guidadresse WHERE iadressnummer=" & CLng(Val(sadressnummer)).ToString & " ORDER BY iIDAnsprechpartner")

            Dim oFIeld As ADODB.Fields
            While Not rs.EOF
                oFIeld = rs.Fields
                tmpAnsprechpartner = New clsAnsprechpartner
                tmpAnsprechpartner.dtGeburtstag = DirectCast(oFIeld.Item("dtGeburtstag").Value, Date)
                tmpAnsprechpartner.E_Mail = oFIeld.Item("sEMail").Value.ToString.Trim
                tmpAnsprechpartner.lAnsprechpartnerNr = oFIeld.Item("iIDAnsprechpartner").Value
                tmpAnsprechpartner.sAbteilung = oFIeld.Item("sAbteilung").Value.ToString.Trim
                tmpAnsprechpartner.sAnrede = rs.Fields("sAnrede").Value.ToString.Trim
                tmpAnsprechpartner.sBemerkung = oFIeld.Item("sBemerkung").Value.ToString.Trim
                tmpAnsprechpartner.sBriefanrede = oFIeld.Item("sBriefanrede").Value.ToString.Trim
                tmpAnsprechpartner.sFax = oFIeld.Item("sTelefax").Value.ToString.Trim
                tmpAnsprechpartner.sMobilTelefon = oFIeld.Item("sMobiltelefon").Value.ToString.Trim
                tmpAnsprechpartner.sNachname = oFIeld.Item("sNachname").Value.ToString.Trim
                tmpAnsprechpartner.sTelefon1 = oFIeld.Item("sTelefon").Value.ToString.Trim
                tmpAnsprechpartner.sTelefon2 = oFIeld.Item("sTelefon2").Value.ToString.Trim
                tmpAnsprechpartner.sVorname = oFIeld.Item("sVorname").Value.ToString.Trim
                tmpAnsprechpartner.sTitel = oFIeld.Item("stitel").Value.ToString.Trim

                ' The beA columns are read in their own Try, so a table without them leaves
                ' BeaUser and BeaId unset instead of aborting the whole load.
                Try
                    tmpAnsprechpartner.BeaUser = oFIeld.Item("beAUser").Value.ToString.Trim
                    tmpAnsprechpartner.BeaId = oFIeld.Item("beAID").Value.ToString.Trim
                Catch ex As Exception
                End Try

                ' A NULL value is stored as an empty string, not as the text of DBNull.
                If Not IsDBNull(oFIeld.Item("sRAEAdresse").Value) Then
                    tmpAnsprechpartner.sRAEAdresse = oFIeld.Item("sRAEAdresse").Value.ToString.Trim
                Else
                    tmpAnsprechpartner.sRAEAdresse = String.Empty
                End If

                ' The address number comes from the parameter, not from the row, so every contact
                ' in this call gets the same value.
                tmpAnsprechpartner.lAnsprechpartnerZurAdresse = CInt(Val(sadressnummer))

                'Workaround:
                'wenn GUIDAdresseAP nicht leer ist in Adressnummer eintragen
                'da einzelne Kanzleien noch nicht neue Tabellenstruktur haben.
                If Not IsDBNull(oFIeld.Item("GUIDAdresseAP").Value) Then
                    ' Rows with NULL in GUIDAdresseAP leave lAdressnummer at its default.
                    tmpAnsprechpartner.lAdressnummer = AdresseNrZuGuiD(oFIeld.Item("GUIDAdresseAP").Value.ToString)
                End If

                colAnsprechpartner.AddCls(tmpAnsprechpartner)

                oFIeld = Nothing
                rs.MoveNext()
            End While
            rs.Close()
            Return colAnsprechpartner
        Catch ex As Exception
            ' The error is swallowed. The caller receives the contacts read so far and cannot tell
            ' them apart from a complete result.
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "MSSQLAdressen.leseAnsprechpartnerMSSQL")
            Return colAnsprechpartner
        End Try
    End Function

    ''' <summary>
    ''' Same contact load through ADO.NET, with the same range rule and the same partial result on
    ''' error. DBOpen is called for the chosen database on every call. The dbManager stored under
    ''' that database name in dbManagerList is then put into the shared dbManager field, which both
    ''' the reader call and the Finally block use.
    ''' </summary>
    Public Function leseAnsprechpartnerMSSQLADONET(ByVal sadressnummer As String) As colAnsprechpartner

        Dim colAnsprechpartner As New colAnsprechpartner
        Dim tmpAnsprechpartner As clsAnsprechpartner

        Dim reader As IDataReader = Nothing
        Dim cmd As IDbConnection = Nothing
        Try
            'Anfügen von GO-Adressen und anders herum
            If Val(sadressnummer) > 89000 And Val(sadressnummer) < 200000 Then
                DBOpen(m_adoconGOAdressen, C_DATABASE)
                dbManager = dbManagerList(C_DATABASE)
            Else
                DBOpen(m_adoconAdressen, DBGetName())
                dbManager = dbManagerList(DBGetName())
            End If
            ' cmd starts as Nothing. The Finally block closes a connection through dbManager only
            ' if cmd is no longer Nothing after this call.
            reader = dbManager.GetDataReader("SELECT tblAdressenAnsprechpartner.* FROM tblAdressenAnsprechpartner inner join tbladressen on tbladressen.guidadresse=tblAdressenAnsprechpartner.guidadresse WHERE iadressnummer=" & CLng(Val(sadressnummer)).ToString & " ORDER BY iIDAnsprechpartner", CommandType.Text, Nothing, cmd)

            While reader.Read
                tmpAnsprechpartner = New clsAnsprechpartner
                ' The birthday is copied only when it is not NULL and its year is after 1899. For
                ' example, 1975 is copied, while a NULL value or a year of 1899 leaves
                ' dtGeburtstag at its default; the ADODB version makes no such check.
                If reader("dtGeburtstag") IsNot DBNull.Value Then
                    If CDate(reader("dtGeburtstag")).Year > 1899 Then
                        tmpAnsprechpartner.dtGeburtstag = DirectCast(reader("dtGeburtstag"), Date)
                    End If
                End If
                tmpAnsprechpartner.E_Mail = reader("sEMail").ToString.Trim
                tmpAnsprechpartner.lAnsprechpartnerNr = reader("iIDAnsprechpartner")
                tmpAnsprechpartner.sAbteilung = reader("sAbteilung").ToString.Trim
                tmpAnsprechpartner.sAnrede = reader("sAnrede").ToString.Trim
                tmpAnsprechpartner.sBemerkung = reader("sBemerkung").ToString.Trim
                tmpAnsprechpartner.sBriefanrede = reader("sBriefanrede").ToString.Trim
                tmpAnsprechpartner.sFax = reader("sTelefax").ToString.Trim
                tmpAnsprechpartner.sMobilTelefon = reader("sMobiltelefon").ToString.Trim
                tmpAnsprechpartner.sNachname = reader("sNachname").ToString.Trim
                tmpAnsprechpartner.sTelefon1 = reader("sTelefon").ToString.Trim
                tmpAnsprechpartner.sTelefon2 = reader("sTelefon2").ToString.Trim
                tmpAnsprechpartner.sVorname = reader("sVorname").ToString.Trim
                tmpAnsprechpartner.sTitel = reader("stitel").ToString.Trim

                ' A missing beA column makes the reader indexer throw, and the empty Catch keeps
                ' the contact anyway.
                Try
                    tmpAnsprechpartner.BeaUser = reader("beAUser").ToString.Trim
                    tmpAnsprechpartner.BeaId = reader("beAID").ToString.Trim
                Catch ex As Exception
                End Try

                If Not IsDBNull(reader("sRAEAdresse")) Then
                    tmpAnsprechpartner.sRAEAdresse = reader("sRAEAdresse").ToString.Trim
                Else
                    tmpAnsprechpartner.sRAEAdresse = String.Empty
                End If

                tmpAnsprechpartner.lAnsprechpartnerZurAdresse = CInt(Val(sadressnummer))

                'Workaround:
                'wenn GUIDAdresseAP nicht leer ist in Adressnummer eintragen
                'da einzelne Kanzleien noch nicht neue Tabellenstruktur haben.
                If Not IsDBNull(reader("GUIDAdresseAP")) Then
                    tmpAnsprechpartner.lAdressnummer = AdresseNrZuGuiD(reader("GUIDAdresseAP").ToString)
                End If

                colAnsprechpartner.AddCls(tmpAnsprechpartner)
            End While

            Return colAnsprechpartner
        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "MSSQLAdressen.leseAnsprechpartnerMSSQL")
            Return colAnsprechpartner
        Finally
            ' Finally runs after success and after the message box alike. The reader is closed
            ' before the connection it reads from.
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If cmd IsNot Nothing Then
                dbManager.CloseConnection(cmd)
            End If
        End Try
    End Function

#End Region

#Region "Parteien"
    ''' <summary>
    ''' Full-text search over the address, bank and contact columns; matching addresses are appended
    ''' to adressendata and existing rows are kept. It returns True when done, and False when
    ''' tbladressen has no rows or after an exception. A nonzero bOder_Verknüpfung joins the two
    ''' terms with OR and zero joins them with AND. bGanzeswort drops the % wildcards, so a term
    ''' must match a whole value. bGrossKlein adds a case- and accent-sensitive collation, and
    ''' bMitGO adds the GO pool.
    ''' </summary>
    Public Function AdressenVolltextsucheMSSQL(ByVal Suchbegriff1 As String, ByVal Suchbegriff2 As String, ByVal bOder_Verknüpfung As Integer, ByVal bGanzeswort As Boolean, ByVal bGrossKlein As Boolean, ByVal bMitGO As Boolean, ByRef adressendata As STMdataset.AdressenTabDataTable) As Boolean
        Dim rs As New ADODB.Recordset
        Dim rstmp As New ADODB.Recordset
        Dim oField As ADODB.Field
        Dim Suchstring As String = String.Empty
        Dim Suchstring2 As String = String.Empty
        Dim sqlString As String = String.Empty
        Dim sqlString2 As String = String.Empty

        Dim Op As String = String.Empty

        Try
            ' The collation is appended only after text LIKE conditions; date terms never get it.
            If bGrossKlein Then Op = " COLLATE Latin1_General_CS_AS"

            ' Chr(1) is a placeholder for the column name and is replaced per column further down.
            ' For example, the term "Meier" without whole-word matching gives "(<Chr(1)> like
            ' '%Meier%')", which for column sOrt becomes "(tbladressen.sOrt like '%Meier%')".
            If Suchbegriff1.Length > 0 Then
                If IsDate(Suchbegriff1) Then
                    ' A date term of exactly 10 characters is assumed to be dd.MM.yyyy already.
                    ' Other lengths are normalised first; under a day-first culture, "1.2.2020"
                    ' becomes "01.02.2020".
                    If Not Suchbegriff1.Length = 10 Then
                        Dim dv As Date = DateValue(Suchbegriff1)
                        Suchbegriff1 = dv.ToString("dd.MM.yyyy")
                    End If
                    ' The text is cut by position into year-month-day order for CONVERT style 102.
                    ' With "01.02.2020", Right 4 gives "2020", Mid 4,2 gives "02" and Left 2 gives
                    ' "01", so the result is '2020-02-01'.
                    Suchbegriff1 = "CONVERT(DATETIME, '" & Right$(Suchbegriff1, 4) & "-" & Mid$(Suchbegriff1, 4, 2) & "-" & Microsoft.VisualBasic.Left$(Suchbegriff1, 2) & "', 102)"
                    Suchstring = "(" & Chr(1) & " like " & Suchbegriff1 & ")"
                Else
                    ' Single quotes are doubled so the term stays inside the SQL string literal;
                    ' O'Neil becomes O''Neil.
                    Suchbegriff1 = Suchbegriff1.Replace("'", "''")
                    If Not bGanzeswort Then Suchbegriff1 = "%" & Suchbegriff1 & "%"
                    Suchstring = "(" & Chr(1) & " like '" & Suchbegriff1 & "'" & Op & ")"
                End If
            End If
            ' The second term is prepared in the same way into Suchstring2.
            If Suchbegriff2.Length > 0 Then
                If IsDate(Suchbegriff2) Then
                    If Not Suchbegriff2.Length = 10 Then
                        Dim dv As Date = DateValue(Suchbegriff2)
                        Suchbegriff2 = dv.ToString("dd.MM.yyyy")
                    End If
                    Suchbegriff2 = "CONVERT(DATETIME, '" & Right$(Suchbegriff2, 4) & "-" & Mid$(Suchbegriff2, 4, 2) & "-" & Microsoft.VisualBasic.Left$(Suchbegriff2, 2) & "', 102)"
                    Suchstring2 = Suchstring2 & "(" & Chr(1) & " like " & Suchbegriff2 & ")"
                Else
                    Suchbegriff2 = Suchbegriff2.Replace("'", "''")
                    If Not bGanzeswort Then Suchbegriff2 = "%" & Suchbegriff2 & "%"
                    Suchstring2 = Suchstring2 & "(" & Chr(1) & " like '" & Suchbegriff2 & "'" & Op & ")"
                End If
            End If

            'Suchfelder holem
            With rs
                ' The main connection is used as it is here, so it must already be open when this
                ' method is called.
                .ActiveConnection = m_adoconAdressen
                .LockType = ADODB.LockTypeEnum.adLockReadOnly
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                ' One row is read only to obtain the column list with its types. Integer,
                ' timestamp and Unicode varchar columns each get a LIKE condition, and all other
                ' types are skipped.
                .Open("SELECT TOP 1 * from tbladressen")
                If Not .EOF Then
                    For Each oField In .Fields
                        Select Case oField.Type
                            Case ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adDBTimeStamp, ADODB.DataTypeEnum.adVarWChar
                                If Suchbegriff1.Length > 0 Then
                                    sqlString = sqlString & Suchstring.Replace(Chr(1), "tbladressen." & oField.Name) & " or "
                                End If
                                If Suchbegriff2.Length > 0 Then
                                    sqlString2 = sqlString2 & Suchstring2.Replace(Chr(1), "tbladressen." & oField.Name) & " or "
                                End If
                        End Select
                    Next
                Else
                    ' Without a row the column list cannot be read, so the search stops here and
                    ' returns False.
                    MsgBox("Es sind noch keine Adressen angelegt.", MsgBoxStyle.Information)
                    Return False
                End If
                .Close()
                'Bankverbindungen
                .Open("SELECT TOP 1 * from tbladressenBankverbindungen")
                Dim ssTable As String
                ' An empty bank table contributes no columns, and the search then covers the other
                ' tables only.
                If Not .EOF Then
                    For Each oField In .Fields
                        Select Case oField.Type
                            Case ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adDBTimeStamp, ADODB.DataTypeEnum.adVarWChar
                                ssTable = String.Empty
                                ' sBemerkung is qualified because the contact table has a column
                                ' with the same name. The other bank columns are written without a
                                ' table name.
                                If oField.Name.ToUpper = "SBEMERKUNG" Then ssTable = "tblAdressenbankverbindungen."
                                If Suchbegriff1.Length > 0 Then
                                    sqlString = sqlString & Suchstring.Replace(Chr(1), ssTable & oField.Name) & " or "
                                End If
                                ' sqlString2 goes into the query only when Suchstring2 is not
                                ' empty, as checked further down.
                                sqlString2 = sqlString2 & Suchstring2.Replace(Chr(1), ssTable & oField.Name) & " or "
                        End Select
                    Next
                End If
                .Close()

                'Ansprechpartner
                .Open("SELECT TOP 1 * from tbladressenansprechpartner")
                ' An empty contact table likewise contributes no conditions.
                If Not .EOF Then
                    For Each oField In .Fields
                        Select Case oField.Type
                            Case ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adDBTimeStamp, ADODB.DataTypeEnum.adVarWChar
                                If Suchbegriff1.Length > 0 Then
                                    sqlString = sqlString & Suchstring.Replace(Chr(1), "tbladressenansprechpartner." & oField.Name) & " or "
                                End If
                                sqlString2 = sqlString2 & Suchstring2.Replace(Chr(1), "tbladressenansprechpartner." & oField.Name) & " or "
                        End Select
                    Next
                End If
            End With

            ' Each piece ends in " or ", and cutting three characters removes "or " but keeps the
            ' space. For example, "(a like 'x') or " becomes "((a like 'x') )".
            If Suchbegriff1.Length > 0 Then sqlString = "(" & Microsoft.VisualBasic.Left$(sqlString, sqlString.Length - 3) & ")"
            ' The two term groups are merged into sqlString only when both terms were given.
            If Suchstring2.Length > 0 Then
                sqlString2 = "(" & Microsoft.VisualBasic.Left$(sqlString2, sqlString2.Length - 3) & ")"
                If Suchbegriff1.Length > 0 Then
                    If bOder_Verknüpfung Then
                        sqlString = sqlString & " or " & sqlString2
                    Else
                        sqlString = sqlString & " and " & sqlString2
                    End If
                End If
            End If

            With rstmp
                .ActiveConnection = m_adoconAdressen
                .LockType = ADODB.LockTypeEnum.adLockReadOnly
                .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                .CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                ' Without GO, numbers 89001 through 199999 are filtered out of the main query.
                ' With bMitGO the main query gets no range filter at all.
                If bMitGO = False Then
                    If sqlString.Length > 0 Then
                        sqlString = "(" & sqlString & ") and (iadressnummer<=89000 or iadressnummer>=200000)"
                    Else
                        sqlString = "(iadressnummer<=89000 or iadressnummer>=200000)"
                    End If
                End If
                Suchstring = "select DISTINCT iadressnummer,sadresskennzeichen,sadresskennzeichen2,tbladressen.sNachname,sAdresszusatz,"
                Suchstring = Suchstring & "tbladressen.sVorname,sStraße,splz,sOrt,tbladressen.stelefon,tbladressen.stelefon2,tbladressen.sMobiltelefon,tbladressen.stelefax from tbladressen"
                ' The FULL OUTER joins let a match in a bank or contact column return its address.
                ' DISTINCT keeps one row per address when several bank or contact rows match.
                Suchstring = Suchstring & " FULL OUTER join tbladressenbankverbindungen on tbladressen.guidadresse=tbladressenbankverbindungen.guidadresse FULL OUTER join tbladressenansprechpartner on tbladressen.guidadresse=tbladressenansprechpartner.guidadresse"
                If sqlString.Length > 0 Then Suchstring = Suchstring & " where " & sqlString
                .Open(Suchstring)
                ' The client cursor sorts the fetched rows, so they are appended in ascending
                ' address number.
                .Sort = "iadressnummer"
                While Not .EOF
                    ' Each result becomes a new row of the table passed in, with the fields mapped
                    ' one by one.
                    Dim adressrow As STMdataset.AdressenTabRow = adressendata.NewAdressenTabRow
                    With rstmp.Fields
                        adressrow.Adressnr = .Item("iadressnummer").Value
                        adressrow.K1 = .Item("sadresskennzeichen").Value.ToString
                        adressrow.K2 = .Item("sadresskennzeichen2").Value.ToString
                        adressrow.Nachname = .Item("sNachname").Value.ToString
                        adressrow.Adresszusatz = .Item("sAdresszusatz").Value.ToString
                        adressrow.Vorname = .Item("sVorname").Value.ToString
                        adressrow.Straße = .Item("sStraße").Value.ToString
                        adressrow.PLZ = .Item("splz").Value.ToString
                        adressrow.Ort = .Item("sOrt").Value.ToString
                        adressrow.Telefon = .Item("stelefon").Value.ToString
                        adressrow.Telefon2 = .Item("stelefon2").Value.ToString
                        adressrow.Mobilnummer = .Item("sMobiltelefon").Value.ToString
                    End With
                    adressendata.AddAdressenTabRow(adressrow)
                    .MoveNext()
                End While
                .Close()
            End With
            ' AndAlso binds tighter than OrElse. The GO pool is therefore queried when an
            ' alternative pool is set and differs from RAPLATZ.sDatPath, or whenever sDatPath
            ' differs from sPoolPath.
            If bMitGO Then
                If Not String.IsNullOrEmpty(Me.sAlternativerDatenpool) AndAlso Not Me.sAlternativerDatenpool = RAPLATZ.sDatPath OrElse RAPLATZ.sDatPath <> RAPLATZ.sPoolPath Then
                    'Kanzleidatenpool / Groupoffice
                    'Globale Adressdatenbank/Poolbereich
                    With rstmp
                        ' The GO connection is opened, with an empty database name, only when the
                        ' object is Nothing. An existing object is used whatever its state.
                        If m_adoconGOAdressen Is Nothing Then
                            DBOpen(m_adoconGOAdressen, String.Empty)
                        End If
                        .ActiveConnection = m_adoconGOAdressen
                        .LockType = ADODB.LockTypeEnum.adLockReadOnly
                        .CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        .CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
                        ' Here sqlString still holds only the term conditions, because the main
                        ' range filter is added only when bMitGO is False. The GO range is
                        ' inclusive, from 89000 to 200000.
                        If sqlString.Length > 0 Then
                            sqlString = "(" & sqlString & ") and (iadressnummer>=89000 and iadressnummer<=200000)"
                        Else
                            sqlString = "(iadressnummer>=89000 and iadressnummer<=200000)"
                        End If
                        Suchstring = "select DISTINCT iadressnummer,sadresskennzeichen,sadresskennzeichen2,tbladressen.sNachname,sAdresszusatz,"
                        Suchstring = Suchstring & "tbladressen.sVorname,sStraße,splz,sOrt,tbladressen.stelefon,tbladressen.stelefon2,tbladressen.sMobiltelefon,tbladressen.stelefax from tbladressen"
                        Suchstring = Suchstring & " FULL OUTER join tbladressenbankverbindungen on tbladressen.guidadresse=tbladressenbankverbindungen.guidadresse FULL OUTER join tbladressenansprechpartner on tbladressen.guidadresse=tbladressenansprechpartner.guidadresse"
                        If sqlString.Length > 0 Then Suchstring = Suchstring & " where " & sqlString
                        .Open(Suchstring)
                        .Sort = "iadressnummer"
                        ' GO rows are appended after all main rows, and each block is sorted on
                        ' its own.
                        While Not .EOF
                            Dim adressrow As STMdataset.AdressenTabRow = adressendata.NewAdressenTabRow
                            With rstmp.Fields
                                adressrow.Adressnr = .Item("iadressnummer").Value
                                adressrow.K1 = .Item("sadresskennzeichen").Value.ToString
                                adressrow.K2 = .Item("sadresskennzeichen2").Value.ToString
                                adressrow.Nachname = .Item("sNachname").Value.ToString
                                adressrow.Adresszusatz = .Item("sAdresszusatz").Value.ToString
                                adressrow.Vorname = .Item("sVorname").Value.ToString
                                adressrow.Straße = .Item("sStraße").Value.ToString
                                adressrow.PLZ = .Item("splz").Value.ToString
                                adressrow.Ort = .Item("sOrt").Value.ToString
                                adressrow.Telefon = .Item("stelefon").Value.ToString
                                adressrow.Telefon2 = .Item("stelefon2").Value.ToString
                                adressrow.Mobilnummer = .Item("sMobiltelefon").Value.ToString
                            End With
                            adressendata.AddAdressenTabRow(adressrow)
                            .MoveNext()
                        End While
                        .Close()
                    End With
                End If
            End If
            Return True
        Catch ex As Exception
            ' After the message box the function ends without a Return, so the caller receives
            ' False.
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "MSSQLAdressen.AdressenVolltextsucheMSSQL")
        End Try
    End Function

#End Region

End Class
