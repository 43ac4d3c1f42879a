' Runs a full-text address search against SQL Server and fills a typed address table with the
' matching rows. The search turns one or two terms into LIKE conditions with a column placeholder.
' It then reads one sample row from each of three address tables to find the date, integer and
' text columns, and repeats each condition across them. The combined condition filters a DISTINCT
' select over the tables joined by address GUID, and each result row is copied into the caller's
' table. With the GO option and differing data paths, the same select text also runs on a second
' connection and its rows are appended.
Imports galvolin.trace
Imports galvolin.database
Imports galvolin.Global_Definitions
Imports galvolin.Routines


Partial Friend Class MSSQLAdressen

#Region "Datenbankanbindung"

#End Region

#Region "Volltextsuche"

    ''' <summary>
    ''' Returns True after filling adressendata. It returns False, leaving rows already added in
    ''' place, when tbladressen has no rows or an exception is caught. bOder_Verknüpfung is an
    ''' Integer used as a Boolean: any nonzero value joins the two term groups with OR, and zero
    ''' joins them with AND.
    ''' </summary>
    Public Function AdressenVolltextsucheMSSQLADONET(ByVal Suchbegriff1 As String, ByVal Suchbegriff2 As String, ByVal bOder_Verknüpfung As Integer, ByVal bGanzeswort As Boolean, ByVal bGrossKlein As Boolean, ByVal bMitGO As Boolean, ByRef adressendata As STMdataset.AdressenTabDataTable) As Boolean
        Dim Suchen1 As String = String.Empty
        Dim Suchen2 As String = String.Empty
        Dim Such1 As String = String.Empty
        Dim Such2 As String = String.Empty
        Dim cGrossKlein As String = String.Empty

        ' Passed to every GetDataReader call and closed through dbManager.CloseConnection once it
        ' is set, both before switching to the GO connection and in Finally.
        Dim dbCmd As IDbConnection = Nothing
        Dim tbladressenReader As IDataReader = Nothing

        Try
            ' Opens the connection first, because the dbManager picked from dbManagerList under
            ' the same name is what runs every query below.
            DBOpen(m_adoconAdressen, DBGetName())
            dbManager = Me.dbManagerList(DBGetName())
            ' The case- and accent-sensitive collation is appended only to text LIKE conditions,
            ' not to date conditions.
            If bGrossKlein Then cGrossKlein = " COLLATE Latin1_General_CS_AS"
            If Suchbegriff1.Length > 0 Then
                ' A term that parses as a date is compared as a DATETIME value, not as text. The
                ' slicing below assumes the dd.MM.yyyy layout, so any other length is first
                ' rewritten into it; for example, d.M.yyyy becomes dd.MM.yyyy.
                If IsDate(Suchbegriff1) Then
                    If Not Suchbegriff1.Length = 10 Then
                        Suchbegriff1 = DateValue(Suchbegriff1).ToString("dd.MM.yyyy")
                    End If
                    ' Slicing dd.MM.yyyy gives yyyy (last 4 characters), MM (characters 4–5) and
                    ' dd (first 2), so the literal reaches CONVERT as yyyy-MM-dd with style 102.
                    Suchbegriff1 = "CONVERT(DATETIME, '" & Right(Suchbegriff1, 4) & "-" & Mid(Suchbegriff1, 4, 2) & "-" & Left(Suchbegriff1, 2) & "', 102)"
                    ' ChrW(1) stands in for the column name and is replaced once per searchable
                    ' column when the column lists are read below.
                    Such1 = "(" & ChrW(1) & " like " & Suchbegriff1 & ")"
                Else
                    ' Without whole-word matching, % on both sides turns the LIKE into a substring
                    ' match. Doubling the single quotes afterwards keeps the term inside its SQL
                    ' string literal.
                    If Not bGanzeswort Then Suchbegriff1 = "%" & Suchbegriff1 & "%"
                    Suchbegriff1 = Suchbegriff1.Replace("'", "''")
                    'Wenn in den Sucheinstellungen Groß- Kleinschreibung aktiviert ist ver 
                    Such1 = "(" & ChrW(1) & " like '" & Suchbegriff1 & "'" & cGrossKlein & ")"
                End If
            End If
            If Suchbegriff2.Length > 0 Then
                If IsDate(Suchbegriff2) Then
                    If Not Suchbegriff2.Length = 10 Then
                        Suchbegriff2 = DateValue(Suchbegriff2).ToString("dd.MM.yyyy")
                    End If
                    Suchbegriff2 = "CONVERT(DATETIME, '" & Right(Suchbegriff2, 4) & "-" & Mid(Suchbegriff2, 4, 2) & "-" & Left(Suchbegriff2, 2) & "', 102)"
                    ' Such2 starts empty, so &= gives the same result as plain assignment here.
                    Such2 &= "(" & ChrW(1) & " like " & Suchbegriff2 & ")"
                Else
                    If Not bGanzeswort Then Suchbegriff2 = "%" & Suchbegriff2 & "%"
                    Suchbegriff2 = Suchbegriff2.Replace("'", "''")
                    Such2 &= "(" & ChrW(1) & " like '" & Suchbegriff2 & "'" & cGrossKlein & ")"
                End If
            End If
            ' Reads only one row to get column names and types. An empty tbladressen ends the
            ' search before any query on the other tables.
            tbladressenReader = dbManager.GetDataReader("SELECT TOP 1 * from tbladressen", CommandType.Text, Nothing, dbCmd)
            If tbladressenReader.Read Then
                For j = 0 To tbladressenReader.FieldCount - 1
                    Dim fieldtype As Type = tbladressenReader.GetFieldType(j)
                    ' Only DateTime, Integer and String columns get a condition; other column
                    ' types are skipped. Every condition is followed by " or " so that the pieces
                    ' form one OR chain.
                    If fieldtype = GetType(DateTime) OrElse fieldtype = GetType(Integer) OrElse fieldtype = GetType(String) Then
                        If Suchbegriff1.Length > 0 Then
                            Suchen1 &= Such1.Replace(ChrW(1), "tbladressen." & tbladressenReader.GetName(j)) & " or "
                        End If
                        If Suchbegriff2.Length > 0 Then
                            Suchen2 &= Such2.Replace(ChrW(1), "tbladressen." & tbladressenReader.GetName(j)) & " or "
                        End If
                    End If
                Next
            Else
                MsgBox("Es sind noch keine Adressen angelegt.", MsgBoxStyle.Information)
                AdressenVolltextsucheMSSQLADONET = False
                Exit Function
            End If
            tbladressenReader.Close()
            tbladressenReader = dbManager.GetDataReader("SELECT TOP 1 * from tbladressenBankverbindungen", CommandType.Text, Nothing, dbCmd)
            If tbladressenReader.Read Then
                For j = 0 To tbladressenReader.FieldCount - 1
                    Dim fieldtype As Type = tbladressenReader.GetFieldType(j)
                    If fieldtype = GetType(DateTime) OrElse fieldtype = GetType(Integer) OrElse fieldtype = GetType(String) Then
                        Dim tblprefix As String = String.Empty
                        ' Among the bank-detail columns, only sBemerkung is qualified with its
                        ' table name; the other names go into the condition unqualified.
                        If tbladressenReader.GetName(j).ToUpper = "SBEMERKUNG" Then
                            tblprefix = "tblAdressenbankverbindungen."
                        End If
                        If Suchbegriff1.Length > 0 Then
                            Suchen1 &= Such1.Replace(ChrW(1), tblprefix & tbladressenReader.GetName(j)) & " or "
                        End If
                        ' Unlike tbladressen, this loop appends to Suchen2 without checking
                        ' whether the second term is empty.
                        Suchen2 &= Such2.Replace(ChrW(1), tblprefix & tbladressenReader.GetName(j)) & " or "
                    End If
                Next
            End If
            tbladressenReader.Close()
            tbladressenReader = dbManager.GetDataReader("SELECT TOP 1 * from tbladressenansprechpartner", CommandType.Text, Nothing, dbCmd)
            If tbladressenReader.Read Then
                For j = 0 To tbladressenReader.FieldCount - 1
                    Dim fieldtype As Type = tbladressenReader.GetFieldType(j)
                    If fieldtype = GetType(DateTime) OrElse fieldtype = GetType(Integer) OrElse fieldtype = GetType(String) Then
                        If Suchbegriff1.Length > 0 Then
                            Suchen1 &= Such1.Replace(ChrW(1), "tbladressenansprechpartner." & tbladressenReader.GetName(j)) & " or "
                        End If
                        Suchen2 &= Such2.Replace(ChrW(1), "tbladressenansprechpartner." & tbladressenReader.GetName(j)) & " or "
                    End If
                Next
            End If
            tbladressenReader.Close()
            ' Cutting the last 3 characters removes "or " and leaves a trailing space. For
            ' example, "(a) or (b) or " becomes "((a) or (b) )".
            If Suchbegriff1.Length > 0 Then
                Suchen1 = "(" & Left(Suchen1, Suchen1.Length - 3) & ")"
            End If
            ' This checks Such2 instead of the term. Suchen2 is merged into Suchen1 only when the
            ' first term is also set.
            If Such2.Length > 0 Then
                Suchen2 = "(" & Left(Suchen2, Suchen2.Length - 3) & ")"
                If Suchbegriff1.Length > 0 Then
                    If bOder_Verknüpfung Then
                        Suchen1 &= " or " & Suchen2
                    Else
                        Suchen1 &= " and " & Suchen2
                    End If
                End If
            End If
            ' Without the GO option, addresses numbered from 89001 through 199999 are excluded.
            ' When there is no term condition, this range is the whole WHERE clause.
            If bMitGO = False Then
                If Suchen1.Length > 0 Then
                    Suchen1 = "(" & Suchen1 & ") and (iadressnummer<=89000 or iadressnummer>=200000)"
                Else
                    Suchen1 = "(iadressnummer<=89000 or iadressnummer>=200000)"
                End If
            End If
            Such1 = "select DISTINCT iadressnummer," & _
                                                                "sadresskennzeichen," & _
                                                                "sadresskennzeichen2," & _
                                                                "tbladressen.sNachname," & _
                                                                "sAdresszusatz,"
            Such1 &= "tbladressen.sVorname," & _
                                                                "sStraße," & _
                                                                "splz," & _
                                                                "sOrt," & _
                                                                "tbladressen.stelefon," & _
                                                                "tbladressen.stelefon2," & _
                                                                "tbladressen.sMobiltelefon," & _
                                                                "tbladressen.stelefax from tbladressen"
            ' FULL OUTER joins on guidadresse let a match in bank details or contact persons
            ' return the owning address. DISTINCT then collapses the duplicate rows that several
            ' matching child rows would produce.
            Such1 &= " FULL OUTER join tbladressenbankverbindungen on tbladressen.guidadresse=tbladressenbankverbindungen.guidadresse" & _
                            " FULL OUTER join tbladressenansprechpartner on tbladressen.guidadresse=tbladressenansprechpartner.guidadresse"
            If Suchen1.Length > 0 Then
                Such1 &= " where " & Suchen1
            End If
            Such1 &= " order by iadressnummer"
            tbladressenReader = dbManager.GetDataReader(Such1, CommandType.Text, Nothing, dbCmd)
            Dim Row As STMdataset.AdressenTabRow
            ' Each result row becomes a new AdressenTabRow. Text columns go through ToString, so a
            ' DBNull value is stored as an empty string. iadressnummer is assigned unconverted.
            While tbladressenReader.Read
                Row = adressendata.NewAdressenTabRow
                Row.Adressnr = tbladressenReader("iadressnummer")
                Row.K1 = tbladressenReader("sadresskennzeichen").ToString
                Row.K2 = tbladressenReader("sadresskennzeichen2").ToString
                Row.Nachname = tbladressenReader("sNachname").ToString
                Row.Adresszusatz = tbladressenReader("sAdresszusatz").ToString
                Row.Vorname = tbladressenReader("sVorname").ToString
                Row.Straße = tbladressenReader("sStraße").ToString
                Row.PLZ = tbladressenReader("splz").ToString
                Row.Ort = tbladressenReader("sOrt").ToString
                Row.Telefon = tbladressenReader("stelefon").ToString
                Row.Telefon2 = tbladressenReader("stelefon2").ToString
                Row.Mobilnummer = tbladressenReader("sMobiltelefon").ToString
                adressendata.AddAdressenTabRow(Row)
            End While
            If bMitGO Then
                ' The second database is queried only when an alternative data pool is set and
                ' differs from RAPLATZ.sDatPath, or when sDatPath differs from sPoolPath.
                If (Not String.IsNullOrEmpty(sAlternativerDatenpool) AndAlso sAlternativerDatenpool <> RAPLATZ.sDatPath) OrElse (RAPLATZ.sDatPath <> RAPLATZ.sPoolPath) Then
                    ' The reader and connection are closed before the switch, because both
                    ' variables are reused for the GO connection.
                    If tbladressenReader IsNot Nothing Then
                        tbladressenReader.Close()
                    End If
                    If dbCmd IsNot Nothing Then
                        dbManager.CloseConnection(dbCmd)
                    End If
                    ' The GO connection is registered in dbManagerList under the empty name, and
                    ' dbManager is repointed to that entry.
                    DBOpen(m_adoconGOAdressen, String.Empty)
                    dbManager = Me.dbManagerList(String.Empty)
                    If Suchen1.Length > 0 Then
                        Suchen1 = "(" & Suchen1 & ") and (iadressnummer>=89000 and iadressnummer<=200000)"
                    Else
                        Suchen1 = "(iadressnummer>=89000 and iadressnummer<=200000)"
                    End If
                    ' Runs the select text already in Such1 on the GO connection and appends its
                    ' rows after those from the first database.
                    tbladressenReader = dbManager.GetDataReader(Such1, CommandType.Text, Nothing, dbCmd)
                    While tbladressenReader.Read
                        Row = adressendata.NewAdressenTabRow
                        Row.Adressnr = tbladressenReader("iadressnummer")
                        Row.K1 = tbladressenReader("sadresskennzeichen").ToString
                        Row.K2 = tbladressenReader("sadresskennzeichen2").ToString
                        Row.Nachname = tbladressenReader("sNachname").ToString
                        Row.Adresszusatz = tbladressenReader("sAdresszusatz").ToString
                        Row.Vorname = tbladressenReader("sVorname").ToString
                        Row.Straße = tbladressenReader("sStraße").ToString
                        Row.PLZ = tbladressenReader("splz").ToString
                        Row.Ort = tbladressenReader("sOrt").ToString
                        Row.Telefon = tbladressenReader("stelefon").ToString
                        Row.Telefon2 = tbladressenReader("stelefon2").ToString
                        Row.Mobilnummer = tbladressenReader("sMobiltelefon").ToString
                        adressendata.AddAdressenTabRow(Row)
                    End While
                End If
            End If
            Return True
        Catch ex As Exception
            ' After the message box the function returns its default value, False.
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAdressen.AdressenVolltextsucheMSSQL")
        Finally
            ' Runs on every exit, including the early exit for an empty tbladressen, so the last
            ' reader and the connection are released once.
            If tbladressenReader IsNot Nothing Then
                tbladressenReader.Close()
            End If
            If dbCmd IsNot Nothing Then
                dbManager.CloseConnection(dbCmd)
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The setter stores the value in m_NurRufnameAusgeben, and the getter returns that field.
    ''' </summary>
    Public Property bNurRufnameAusgeben As Boolean
        Get
            Return m_NurRufnameAusgeben
        End Get
        Set(ByVal Value As Boolean)
            m_NurRufnameAusgeben = Value
        End Set
    End Property

End Class
