' Searches the address database by surname and optional first name across one or more data pools,
' appending one clsAdrInfo per matching address and, when enabled, one per matching contact person
' to the caller's collection. The search text is upper-cased, court and authority abbreviations
' are expanded, and a leading star can turn the prefix match into a contains match. Each selected
' pool is opened through DBOpen under its own context name and queried either through the
' dbManager reader or through ADO recordsets, depending on G.IsNewDataAccessHandler; both paths
' build the same tab-separated display line and fold joined rows per address. A second pass can
' query the pool at RAPLATZ.sDatPath restricted to a number range, and the shared connection is
' reopened on the default database at the end.
Imports talrevik.global.strings
Imports ADODB
Imports Selvolio.Central.Shared.Rmo
Imports talrevik.business.address
Imports talrevik.common
Imports galvolin.common.ramain

Partial Friend Class MSSQLAdressen

    ''' <summary>
    ''' Returns True when coldaten holds at least one entry after the search, and False for an empty
    ''' sName, an empty result or an error caught by the outer handler. Results are appended and the
    ''' collection is never cleared, so entries the caller added before the call count toward the
    ''' result. svorname is read with StartsWith and Length, so callers pass an empty string when no
    ''' first name is wanted.
    ''' </summary>
    Public Function SucheNachnamenEXMSSQL(sName As String, svorname As String, ByRef coldaten As colSuchNachnamenEx, bsondersuche2 As Boolean) As Boolean
        ' A second reference to the shared connection object. DBOpen below reopens this same
        ' object on each pool's database, which is why the outer Finally reopens m_adoconAdressen
        ' on the default database.
        Dim m_adoconAdress As ADODB.Connection = m_adoconAdressen
        Dim bAllePools As Boolean
        Dim bAGExpand As Boolean = False
        ' Both recordsets are created up front, but only the ADO branch opens them; they are
        ' reused for every pool.
        Dim m_ADORecordsetAdressen As New ADODB.Recordset
        Dim m_ADORecordsetAnsprechpartner As New ADODB.Recordset
        Dim bDatenaustausch As Boolean
        Dim sSQL As String
        Dim adrinfo As clsAdrInfo
        ' Long form used for the GFG abbreviation. It is upper-cased before use and already ends
        ' with a space, so the text typed after the abbreviation follows it directly.
        Dim sFind As String = "Gutachterausschuss für Grundstückswerte "
        Dim sZusatzWhere As String = ""
        ' True means a plain prefix match; False adds a leading percent sign so the name may occur
        ' anywhere. Only the star prefixes below set these to False.
        Dim bVorname2 As Boolean = True
        Dim bName2 As Boolean = True
        ' An empty or Nothing surname returns False before any pool or connection is touched.
        If String.IsNullOrEmpty(sName) Then Return False
        Try
            ' Data exchange is off only when pools are enabled and RADat(111) contains an A. The
            ' value is computed again further down from m_AdressDLL_KeineDatenPools, and that
            ' later value is the one the pool selection uses.
            If AdressDLL_KeineDatenPools = False Then
                If InStr(RARuntime.Instance.RADat(111), "A") > 0 Then
                    bDatenaustausch = False
                Else
                    bDatenaustausch = True
                End If
            Else
                bDatenaustausch = True
            End If

            ' All matching works on the upper-cased copy sNameU; sName itself stays unchanged.
            sFind = UCase(sFind)
            Dim sNameU As String = UCase(sName)

            ' Only when RADat(283) contains the marker string, a leading star requests a contains
            ' search: *MEIER becomes MEIER with bName2 False, which the reader path turns into
            ' LIKE '%MEIER%'.
            If RARuntime.Instance.RADat(283).Contains("TFS45145X") = True Then
                If sNameU.StartsWith("*") Then
                    sNameU = sNameU.Substring(1)
                    bName2 = False
                End If
            End If

            ' Quote characters are stripped only for this three-character test; the replacement
            ' runs on sNameU with its quotes, and Replace swaps every occurrence of the
            ' abbreviation, not just the leading one. Example: AG MÜNCHEN becomes AMTSGERICHT
            ' MÜNCHEN and sets bAGExpand, which later widens the pool selection and disables the
            ' special-character comparison.
            Select Case Left(Replace(sNameU, """", ""), 3)
                Case "AG "
                    sNameU = Replace(sNameU, "AG ", "AMTSGERICHT ")
                    bAGExpand = True
                Case "LG "
                    sNameU = Replace(sNameU, "LG ", "LANDGERICHT ")
                    bAGExpand = True
                Case "FA "
                    sNameU = Replace(sNameU, "FA ", "FINANZAMT ")
                    bAGExpand = True
                Case "SG "
                    sNameU = Replace(sNameU, "SG ", "SOZIALGERICHT ")
                    bAGExpand = True
                Case "VG "
                    ' For VG the extra OR condition is built from the unexpanded text, so surnames
                    ' literally starting with VG still match next to those starting with
                    ' VERWALTUNGSGERICHT. sZusatzWhere is applied only when no first name is
                    ' given.
                    sZusatzWhere = " OR tblAdressen.sNachname LIKE '" & sNameU.Replace("'", "''") & "%'"
                    sNameU = Replace(sNameU, "VG ", "VERWALTUNGSGERICHT ")
                    bAGExpand = True
            End Select
            ' OLG is checked on its own because it has four characters. The extra condition finds
            ' the literal text anywhere, and the expanded name gets a leading percent sign, so OLG
            ' KÖLN becomes %OBERLANDESGERICHT KÖLN and the later LIKE 'text%' finds that phrase
            ' anywhere in the surname.
            If Left(sNameU, 4) = "OLG " Then
                sZusatzWhere = " OR tblAdressen.sNachname LIKE '%" & sNameU.Replace("'", "''") & "%'"
                sNameU = Replace("%" & sNameU, "OLG ", "OBERLANDESGERICHT ")
                bAGExpand = True
            End If
            ' GFG expands to the upper-cased sFind, which ends in a space, so GFG KÖLN becomes the
            ' long phrase followed by KÖLN with one space between.
            If Left(sNameU, 4) = "GFG " Then
                sNameU = Replace(sNameU, "GFG ", sFind)
                bAGExpand = True
            End If
            ' STA and GBA expand like the two-letter forms, without an extra OR condition; at most
            ' one prefix rule can match because each tests a different leading text.
            If Left(sNameU, 4) = "STA " Then
                sNameU = Replace(sNameU, "STA ", "STAATSANWALTSCHAFT ")
                bAGExpand = True
            End If
            If Left(sNameU, 4) = "GBA " Then
                sNameU = Replace(sNameU, "GBA ", "GRUNDBUCHAMT ")
                bAGExpand = True
            End If

            ' Collapses double spaces left by an expansion: GFG followed by two spaces and X
            ' yields the phrase, its trailing space, the second typed space and X, which becomes a
            ' single space. Replace works on non-overlapping pairs, so three spaces end as two.
            sNameU = sNameU.Replace("  ", " ")

            ' Same star rule for the first name: *ANNA searches ANNA with bVorname2 False. Unlike
            ' the surname, svorname is not upper-cased.
            If RARuntime.Instance.RADat(283).Contains("TFS45145X") = True Then
                If svorname.StartsWith("*") Then
                    svorname = svorname.Substring(1)
                    bVorname2 = False
                End If
            End If
            ' An expanded abbreviation always searches by prefix, overriding any star given for
            ' either name.
            If bAGExpand Then
                bVorname2 = True
                bName2 = True
            End If
            ' The pool list whose bAktiv flags decide which pools the first pass queries; the
            ' flags are rewritten below only when data exchange is on.
            Dim coldatappools As New DatenPoolCollection
            If m_AdressDLL_KeineDatenPools = False Then
                If InStr(RARuntime.Instance.RADat(111), "A") > 0 Then
                    bDatenaustausch = False
                Else
                    bDatenaustausch = True
                End If
            Else
                bDatenaustausch = True
            End If
            ' With data exchange on, only the pool at RAPLATZ.sPoolPath is marked active, plus the
            ' pool at RAPLATZ.sDatPath when an abbreviation was expanded, so abbreviation searches
            ' cover both in one pass. Paths are compared upper-cased after RAAddBackSlash on both
            ' sides, so paths differing only in case count as equal.
            If bDatenaustausch Then
                For Each goo As DatenPoolInfo In coldatappools
                    goo.bAktiv = False
                    If RARuntime.Instance.RAAddBackSlash(goo.sPath).ToUpper = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper Then
                        goo.bAktiv = True
                    End If
                    If bAGExpand Then
                        If RARuntime.Instance.RAAddBackSlash(goo.sPath).ToUpper = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath).ToUpper Then
                            goo.bAktiv = True
                        End If
                    End If
                Next
            End If

            Dim spath As String

            Dim m_AktPool As Integer
            Dim intI As Integer
            Dim strKennzeichenLang As String
            Dim sDatenpoolKontext As String
            ' Empty on the first pass; set to an address-number range before a second pass and
            ' appended to each later surname query.
            Dim sZusatzAdrIDKennzeichenAbfrage As String = String.Empty
            Try
                ' Each iteration is one pass over the pools. A pass ends the loop only if it
                ' queried the pool whose path equals RAPLATZ.sDatPath, which sets bAllePools;
                ' otherwise the block after the For prepares a second pass limited to that pool
                ' and to numbers 89001 to 199999.
                Do Until bAllePools
                    For intI = 0 To coldatappools.Count - 1
                        m_AktPool = intI
                        ' spath first holds the normalised pool path and is then overwritten with
                        ' the short pool label stored in every entry from this pool.
                        spath = RARuntime.Instance.RAAddBackSlash(coldatappools(m_AktPool).sPath)

                        ' A pool is queried when flagged active or when its path equals
                        ' RAPLATZ.sPoolPath, so the current pool passes this test on every pass,
                        ' the second one included.
                        If coldatappools(m_AktPool).bAktiv = True Or spath.ToUpper = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper Then

                            ' The context name starts as C_DATABASE for the sDatPath pool and gets
                            ' an underscore and folder name appended for every other pool; it both
                            ' selects the database in DBOpen and keys dbManagerList.
                            sDatenpoolKontext = C_DATABASE
                            ' The sDatPath pool is labelled RA, clears the shared m_sAktiverPool
                            ' and marks all pools as done, so no second pass follows this one.
                            If RARuntime.Instance.RAAddBackSlash(coldatappools(m_AktPool).sPath).ToUpper = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sDatPath).ToUpper Then
                                spath = "RA"
                                strKennzeichenLang = RAPLATZ.sDatPath.ToUpper.Trim
                                m_sAktiverPool = String.Empty
                                bAllePools = True
                            Else
                                ' The folder name is the element before the last after splitting
                                ' on backslashes: D:\DATEN\POOL1\ splits into D:, DATEN, POOL1 and
                                ' an empty string, upper bound 3, so index 2 gives POOL1 and the
                                ' context becomes the C_DATABASE value followed by _POOL1.
                                Dim sPfadTeile As String() = spath.Split("\"c)
                                spath = sPfadTeile(sPfadTeile.GetUpperBound(0) - 1).ToUpper
                                sDatenpoolKontext = sDatenpoolKontext & "_" & spath
                                ' The long label joins the trimmed sDatPath and the folder name,
                                ' upper-cased: sDatPath D:\RA and folder POOL1 give D:\RA\POOL1.
                                ' It is also stored in the shared field m_sAktiverPool.
                                strKennzeichenLang = (RAPLATZ.sDatPath.Trim & "\" & spath).ToUpper
                                m_sAktiverPool = strKennzeichenLang
                            End If
                            ' A pool whose database cannot be opened is skipped without a message;
                            ' DBOpen reopens the shared connection object for this pool.
                            If DBOpen(m_adoconAdress, sDatenpoolKontext) = True Then


                                ' Chooses between the dbManager reader path and the ADO recordset
                                ' path. Both build the same entries, but only this path applies
                                ' the star wildcards held in bName2 and bVorname2.
                                If G.IsNewDataAccessHandler() Then
                                    ' TOP 9999 caps the rows per pool. The joins attach every
                                    ' representative, named from number, title, first name,
                                    ' nobility prefix and surname, and every contact person to the
                                    ' address, so one address can yield several rows; these rows
                                    ' are folded into one entry below.
                                    sSQL = "SELECT TOP 9999 tblAdressen.sadressnotiz,tblAdressen.iAdressNummer,tblAdressen.sPLZ,tblAdressen.sAdressKennzeichen,tblAdressen.sAdressKennzeichen2,tblAdressen.sAdressKennzeichen3,tblAdressen.sNachname,tblAdressen.sVorname,tblAdressen.sTelefon, tblAdressen.sTelefon2, tblAdressen.sTelefax, tblAdressen.sMobiltelefon   ,tblAdressen.sadresszusatz,tblAdressen.[sStraße],tblAdressen.semail,tblAdressen.dtgeburtstag,tblAdressen.sort, tblAdressen.GUIDAdresse,   LTRIM(CAST(tblAdressen_1.iAdressNummer as nvarchar) + ' ' + LTRIM(ISNULL(tblAdressen_1.sTitel, '') + ' ' + ISNULL(tblAdressen_1.sVorname, '') + ' ') + LTRIM(ISNULL(tblAdressen_1.sAdelsprädikat,'') + ' ' + ISNULL(tblAdressen_1.sNachname,''))) AS VertreterName, tblAdressenVertreter.GUIDAdresseVertreter,   LTRIM(ISNULL(tblAdressenAnsprechpartner.sTitel, '') + ' ' + ISNULL(tblAdressenAnsprechpartner.sVorname, '') + ' ') + LTRIM(ISNULL(tblAdressenAnsprechpartner.sAdelsprädikat,'') + ' ' + ISNULL(tblAdressenAnsprechpartner.sNachname,'')) AS AnsprechpartnerName, tblAdressenAnsprechpartner.GUIDAnsprechpartner FROM tblAdressen AS tblAdressen_1   INNER JOIN tblAdressenVertreter   ON tblAdressen_1.GUIDAdresse = tblAdressenVertreter.GUIDAdresseVertreter   RIGHT OUTER JOIN tblAdressen   LEFT OUTER JOIN tblAdressenAnsprechpartner   ON tblAdressen.GUIDAdresse = tblAdressenAnsprechpartner.GUIDAdresse   ON tblAdressenVertreter.GUIDAdresse = tblAdressen.GUIDAdresse "

                                    Dim sWhere As String = String.Empty
                                    Dim sDict As String = String.Empty
                                    ' The special-character-insensitive comparison is used only
                                    ' when the global option is on and no abbreviation was
                                    ' expanded.
                                    Dim bIgnoreSpecialCharsForSearch As Boolean = G.ShouldIgnoreSpecialCharsForAddressSearchByLastName() AndAlso Not bAGExpand

                                    ' Both sides are normalised, the search text through
                                    ' RemoveSpecialCharsForSearch and the column through SQL
                                    ' functions, so the LIKE compares cleaned surnames; sDict is
                                    ' kept for the contact query further down.
                                    If bIgnoreSpecialCharsForSearch = True Then
                                        sDict = G.RemoveSpecialCharsForSearch(sNameU)
                                        sWhere = G.AddSqlFunctionsToRemoveSpecialChars("tblAdressen.sNachname") & " LIKE '"
                                        If bName2 = False Then
                                            sWhere = sWhere & "%"
                                        End If
                                        sWhere = sWhere & sDict.Replace("'", "''") & "%'"
                                    Else
                                        ' Plain comparison on the stored surname, with single
                                        ' quotes doubled so a name such as O'NEIL stays one SQL
                                        ' literal.
                                        sWhere = "tblAdressen.sNachname LIKE '"
                                        If bName2 = False Then
                                            sWhere = sWhere & "%"
                                        End If
                                        If sNameU.Contains("'") Then
                                            sWhere = sWhere & sNameU.Replace("'", "''")
                                        Else
                                            sWhere = sWhere & sNameU
                                        End If
                                        sWhere = sWhere & "%'"
                                    End If
                                    ' With a first name, the surname condition is combined with a
                                    ' first-name prefix match that also accepts the first name
                                    ' preceded by Chr(183); the extra abbreviation condition
                                    ' sZusatzWhere is then left out. Without a first name,
                                    ' sZusatzWhere is ORed inside the surname parentheses.
                                    If svorname.Length > 0 Then
                                        sSQL = sSQL & "WHERE (" & sWhere & ") AND ((tblAdressen.sVorname LIKE '"
                                        If bVorname2 = False Then
                                            sSQL = sSQL & "%"
                                        End If
                                        sSQL = sSQL & svorname.Replace("'", "''") & "%') OR (tblAdressen.sVorname LIKE '"
                                        If bVorname2 = False Then
                                            sSQL = sSQL & "%"
                                        End If
                                        sSQL = sSQL & Chr(183) & svorname.Replace("'", "''") & "%'))"
                                    Else
                                        sSQL = sSQL & "WHERE (" & sWhere & sZusatzWhere & ")"
                                    End If
                                    ' Empty on the first pass, the number-range filter on the
                                    ' second. The ORDER BY that follows, surname then address
                                    ' number, keeps the joined rows of each address next to each
                                    ' other, which the GUID-change grouping in the read loop
                                    ' relies on.
                                    sSQL = sSQL & sZusatzAdrIDKennzeichenAbfrage
                                    ' tfs 463
                                    sSQL = sSQL & " ORDER BY tblAdressen.sNachname ASC, tblAdressen.iAdressNummer ASC"
                                    ' dbConnection is handed to GetDataReader and, if set
                                    ' afterwards, closed through the manager in the Finally block;
                                    ' the contact query reuses it.
                                    Dim dbConnection As IDbConnection = Nothing
                                    Dim dbReader As IDataReader = Nothing

                                    Try
                                        ' Picks the manager registered under this pool's context
                                        ' name; dbManager is a field, so it keeps this value after
                                        ' the method returns.
                                        dbManager = dbManagerList(sDatenpoolKontext)
                                        dbReader = dbManager.GetDataReader(sSQL, CommandType.Text, Nothing, dbConnection)
                                        Dim sGUIDAdresse As String = String.Empty
                                        Dim sGUIDVertreter As String = String.Empty
                                        Dim sGUIDAnsprechpartner As String = String.Empty

                                        ' A new GUIDAdresse starts a new entry; further rows with
                                        ' the same GUID only mark multiple representatives or
                                        ' contacts on the entry added last.
                                        While dbReader.Read
                                            If sGUIDAdresse <> dbReader("GUIDAdresse").ToString() Then
                                                sGUIDAdresse = dbReader("GUIDAdresse").ToString()
                                                adrinfo = New clsAdrInfo
                                                adrinfo.lAdressnummer = dbReader("iAdressNummer")
                                                adrinfo.sAdresszusatz = dbReader("sadresszusatz").ToString.TrimEnd()
                                                adrinfo.sDatenpoolbezeichnung = spath
                                                adrinfo.sDatenpoolbezeichnung_lang = strKennzeichenLang
                                                adrinfo.sEMail = (dbReader("semail")).ToString
                                                adrinfo.sGebDat = String.Empty
                                                ' A birthday is shown only if it is not null and its
                                                ' year is after 1899; any earlier year leaves
                                                ' sGebDat empty.
                                                If Not dbReader("dtgeburtstag") Is System.DBNull.Value Then
                                                    If CDate(dbReader("dtgeburtstag")).Year > 1899 Then
                                                        adrinfo.sGebDat = CDate(dbReader("dtgeburtstag")).ToShortDateString
                                                    End If
                                                End If

                                                adrinfo.sMobil = dbReader("sMobiltelefon").ToString.TrimEnd
                                                adrinfo.sNachname = dbReader("sNachname").ToString.TrimEnd
                                                adrinfo.sOrt = dbReader("sort").ToString.TrimEnd
                                                adrinfo.sPostleitzahl = String.Empty
                                                If Not dbReader("sPLZ") Is System.DBNull.Value Then
                                                    adrinfo.sPostleitzahl = dbReader("sPLZ")
                                                End If
                                                adrinfo.sSelektionskennzeichen = dbReader("sAdressKennzeichen").ToString.TrimEnd
                                                adrinfo.sStraße = dbReader("sstraße").ToString.TrimEnd
                                                adrinfo.sTelefax = dbReader("sTelefax").ToString.TrimEnd
                                                adrinfo.sTelefon1 = dbReader("sTelefon").ToString.TrimEnd
                                                adrinfo.sTelefon2 = dbReader("sTelefon2").ToString.TrimEnd
                                                adrinfo.sVorname = (dbReader("svorname")).ToString.TrimEnd
                                                adrinfo.sGerichtskennzahl = String.Empty
                                                ' The court code is the note text after the label
                                                ' Gerichtskennzahl: and its space, 18 characters in
                                                ' all, up to the end of the note: in Notiz
                                                ' Gerichtskennzahl: 1234 the label starts at 6, so
                                                ' the substring from 24 gives 1234. Only a label
                                                ' found after the note's first character is used.
                                                Dim iGerichtIndex As Integer = dbReader("sAdressNotiz").ToString.IndexOf("Gerichtskennzahl: ")
                                                If iGerichtIndex > 0 Then
                                                    adrinfo.sGerichtskennzahl = dbReader("sAdressNotiz").ToString.Substring(iGerichtIndex + 18).Trim
                                                End If

                                                ' The display line holds 15 tab-separated fields in
                                                ' a fixed order starting with number and pool label;
                                                ' the court code becomes a 16th field only when
                                                ' found. Contact entries below use the same 15
                                                ' fields in the same order.
                                                adrinfo.sStringEintrag = adrinfo.lAdressnummer.ToString() & vbTab & adrinfo.sDatenpoolbezeichnung & vbTab &
                                                    adrinfo.sNachname & vbTab &
                                                    adrinfo.sVorname & vbTab &
                                                    adrinfo.sPostleitzahl & vbTab &
                                                    adrinfo.sOrt & vbTab &
                                                    adrinfo.sStraße & vbTab &
                                                    adrinfo.sSelektionskennzeichen & vbTab &
                                                    adrinfo.sAdresszusatz & vbTab &
                                                    adrinfo.sTelefon1 & vbTab &
                                                    adrinfo.sTelefax & vbTab &
                                                    adrinfo.sTelefon2 & vbTab &
                                                    adrinfo.sMobil & vbTab &
                                                    adrinfo.sGebDat.ToString & vbTab &
                                                    adrinfo.sEMail

                                                If adrinfo.sGerichtskennzahl.Length > 0 Then
                                                    adrinfo.sStringEintrag = adrinfo.sStringEintrag & vbTab & adrinfo.sGerichtskennzahl
                                                End If

                                                ' An entry counts as current-pool when its pool is
                                                ' RAPLATZ.sPoolPath, or else when its number lies
                                                ' strictly between 89000 and 200000, the same range
                                                ' as the second-pass filter: 150000 from the RA pool
                                                ' is current, 42 is not.
                                                If RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper = Trim(RARuntime.Instance.RAAddBackSlash(coldatappools(m_AktPool).sPath).ToUpper) Then
                                                    adrinfo.bAktuellerDatenpool = True
                                                Else
                                                    If (CInt(dbReader("iAdressNummer")) > 89000 And CInt(dbReader("iAdressNummer")) < 200000) Then
                                                        adrinfo.bAktuellerDatenpool = True
                                                    Else
                                                        adrinfo.bAktuellerDatenpool = False
                                                    End If
                                                End If
                                                adrinfo.bAnsprechpartner = False

                                                ' The first row of an address sets the
                                                ' representative and contact names if the joined
                                                ' GUIDs are non-empty, and remembers those GUIDs so
                                                ' later rows can be compared against them.
                                                sGUIDVertreter = dbReader("GUIDAdresseVertreter").ToString()
                                                If sGUIDVertreter.Length > 0 Then
                                                    adrinfo.sVertreter = dbReader("VertreterName").ToString()
                                                Else
                                                    adrinfo.sVertreter = String.Empty
                                                End If
                                                sGUIDAnsprechpartner = dbReader("GUIDAnsprechpartner").ToString()
                                                If sGUIDAnsprechpartner.Length > 0 Then
                                                    adrinfo.sAnsprechpartner = dbReader("AnsprechpartnerName").ToString()
                                                Else
                                                    adrinfo.sAnsprechpartner = String.Empty
                                                End If

                                                adrinfo.sKennzeichen2 = dbReader("sAdressKennzeichen2").ToString()
                                                adrinfo.sKennzeichen3 = dbReader("sAdressKennzeichen3").ToString()

                                                coldaten.Add(adrinfo)
                                                adrinfo = Nothing

                                            Else
                                                ' A different representative GUID on a later row of
                                                ' the same address replaces the name with ... and
                                                ' stores ... as the GUID. Once set, every further
                                                ' row of that address takes this branch, so the
                                                ' contact check below runs only while the
                                                ' representative is unchanged. Rows (V1,A1),(V1,A2)
                                                ' give sAnsprechpartner ...; rows (V1,A1),(V2,A1)
                                                ' give sVertreter ....
                                                If sGUIDVertreter <> dbReader("GUIDAdresseVertreter").ToString() Then
                                                    coldaten.Item((coldaten.Count - 1)).sVertreter = "..."
                                                    sGUIDVertreter = "..."
                                                Else
                                                    If sGUIDAnsprechpartner <> dbReader("GUIDAnsprechpartner").ToString() Then
                                                        coldaten.Item((coldaten.Count - 1)).sAnsprechpartner = "..."
                                                        sGUIDAnsprechpartner = "..."
                                                    End If
                                                End If
                                            End If
                                        End While
                                        ' Closed here because the contact query reuses the
                                        ' dbReader variable; the Finally block closes whatever
                                        ' reader is current at that point.
                                        dbReader.Close()

                                        'ANSPRECHPARTNER
                                        If m_bAnsprechpartnerBeruecksichtigen = True Then
                                            ' Contact search, only when
                                            ' m_bAnsprechpartnerBeruecksichtigen is set: contact
                                            ' persons are matched by surname prefix without a
                                            ' leading wildcard and an optional first-name prefix
                                            ' without the Chr(183) variant, and each contact row
                                            ' becomes its own entry.
                                            Dim sCriteria As String
                                            sCriteria = "tblAdressenansprechpartner.snachname like '" & sNameU.Replace("'", "''") & "%'"
                                            ' tfs 438
                                            If bIgnoreSpecialCharsForSearch = True Then
                                                ' Reuses sDict from the address query, so both
                                                ' queries compare the same cleaned search text.
                                                sCriteria = G.AddSqlFunctionsToRemoveSpecialChars("tblAdressenansprechpartner.snachname") & " like '" & sDict.Replace("'", "''") & "%'"
                                            ElseIf sNameU.Contains("'") Then
                                                sCriteria = "tblAdressenansprechpartner.snachname LIKE '" & sNameU.Replace("'", "''") & "%'"
                                            Else
                                                sCriteria = "tblAdressenansprechpartner.snachname LIKE '" & sNameU & "%'"
                                            End If
                                            If svorname.Length > 0 Then
                                                ' The owner address columns get a 1 suffix so they
                                                ' do not clash with the contact columns brought in
                                                ' by tblAdressenAnsprechpartner.*; on a second pass
                                                ' the number-range filter is appended as well.
                                                sSQL = "SELECT TOP 9999 iadressnummer,splz,sAdresskennzeichen, tbladressen.sNachname as snachname1, tbladressen.sVorname as svorname1, tbladressen.stitel as stitel1, tbladressen.sAdelsprädikat as sAdelsprädikat1, tblAdressenAnsprechpartner.* FROM tblAdressenAnsprechpartner inner join tbladressen on tbladressen.GuidAdresse=tblAdressenansprechpartner.GuidAdresse WHERE " & sCriteria & " AND tblAdressenansprechpartner.sVorname LIKE '" & svorname.Replace("'", "''") & "%'"
                                            Else
                                                sSQL = "SELECT TOP 9999 iadressnummer,splz,sAdresskennzeichen, tbladressen.sNachname as snachname1, tbladressen.sVorname as svorname1, tbladressen.stitel as stitel1, tbladressen.sAdelsprädikat as sAdelsprädikat1, tblAdressenAnsprechpartner.* FROM tblAdressenAnsprechpartner inner join tbladressen on tbladressen.GuidAdresse=tblAdressenansprechpartner.GuidAdresse WHERE " & sCriteria
                                            End If
                                            sSQL = sSQL & sZusatzAdrIDKennzeichenAbfrage

                                            dbReader = dbManager.GetDataReader(sSQL, CommandType.Text, Nothing, dbConnection)

                                            ' No grouping here: every contact row adds one entry,
                                            ' even several contacts of the same address.
                                            While dbReader.Read
                                                adrinfo = New clsAdrInfo
                                                adrinfo.lAdressnummer = dbReader("iAdressNummer")
                                                adrinfo.sAdresszusatz = String.Empty
                                                adrinfo.sDatenpoolbezeichnung = spath
                                                adrinfo.sDatenpoolbezeichnung_lang = strKennzeichenLang
                                                adrinfo.sEMail = String.Empty
                                                adrinfo.sGebDat = String.Empty
                                                If Not dbReader("dtgeburtstag") Is System.DBNull.Value Then
                                                    If CDate(dbReader("dtgeburtstag")).Year > 1899 Then
                                                        ' Unlike address entries, this birthday is formatted
                                                        ' with ToString, which includes the time part.
                                                        adrinfo.sGebDat = CDate(dbReader("dtgeburtstag")).ToString
                                                    End If
                                                End If
                                                adrinfo.sMobil = dbReader("sMobiltelefon").ToString.TrimEnd
                                                Dim sAP As String
                                                ' The owner's display name is built by prepending
                                                ' nobility prefix, first name and title to the
                                                ' surname, skipping empty parts: Dr., Anna, von and
                                                ' Berg give Dr. Anna von Berg.
                                                sAP = dbReader("sNachname1").ToString.TrimEnd
                                                Dim sAP_prae As String = dbReader("sAdelsprädikat1").ToString().Trim
                                                If sAP_prae.Length > 0 Then
                                                    sAP = sAP_prae & " " & sAP
                                                End If
                                                sAP_prae = dbReader("svorname1").ToString().Trim
                                                If sAP_prae.Length > 0 Then
                                                    sAP = sAP_prae & " " & sAP
                                                End If
                                                sAP_prae = dbReader("stitel1").ToString().Trim
                                                If sAP_prae.Length > 0 Then
                                                    sAP = sAP_prae & " " & sAP
                                                End If
                                                ' The contact is listed under its own surname
                                                ' followed by the owner's name, and its title is
                                                ' appended after its first name; postal fields and
                                                ' the selection mark are left empty.
                                                adrinfo.sNachname = dbReader("sNachname").ToString.TrimEnd & ", Ansprechpartner bei " & sAP
                                                adrinfo.sVorname = dbReader("svorname").ToString
                                                If dbReader("stitel").ToString.Trim.Length > 0 Then
                                                    adrinfo.sVorname = adrinfo.sVorname & " " & dbReader("stitel").ToString.Trim
                                                End If
                                                adrinfo.sOrt = String.Empty
                                                adrinfo.sPostleitzahl = String.Empty
                                                adrinfo.sSelektionskennzeichen = String.Empty
                                                adrinfo.sStraße = String.Empty

                                                ' sIndexAnsprechpartner carries the contact's own id
                                                ' next to the address number, and together with
                                                ' bAnsprechpartner set below it marks the entry as a
                                                ' contact.
                                                adrinfo.sIndexAnsprechpartner = dbReader("iIDAnsprechpartner").ToString
                                                adrinfo.sTelefax = dbReader("sTelefax").ToString.TrimEnd
                                                adrinfo.sTelefon1 = dbReader("sTelefon").ToString.TrimEnd
                                                adrinfo.sTelefon2 = dbReader("sTelefon2").ToString.TrimEnd
                                                ' Same 15 fields in the same order as address
                                                ' entries, with postal fields, address suffix and
                                                ' e-mail empty; no court code is appended.
                                                adrinfo.sStringEintrag = adrinfo.lAdressnummer & vbTab _
                                                                        & adrinfo.sDatenpoolbezeichnung & vbTab _
                                                                        & adrinfo.sNachname & vbTab _
                                                                        & adrinfo.sVorname & vbTab _
                                                                        & adrinfo.sPostleitzahl & vbTab _
                                                                        & adrinfo.sOrt & vbTab _
                                                                        & adrinfo.sStraße & vbTab _
                                                                        & adrinfo.sSelektionskennzeichen & vbTab _
                                                                        & adrinfo.sAdresszusatz & vbTab _
                                                                        & adrinfo.sTelefon1 & vbTab _
                                                                        & adrinfo.sTelefax & vbTab _
                                                                        & adrinfo.sTelefon2 & vbTab _
                                                                        & adrinfo.sMobil & vbTab _
                                                                        & adrinfo.sGebDat.ToString() & vbTab _
                                                                        & adrinfo.sEMail

                                                ' Same current-pool rule as for address entries: the
                                                ' sPoolPath pool, or a number strictly between 89000
                                                ' and 200000.
                                                If RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper = Trim(RARuntime.Instance.RAAddBackSlash(coldatappools(m_AktPool).sPath).ToUpper) Then
                                                    adrinfo.bAktuellerDatenpool = True
                                                Else
                                                    If (CInt(dbReader("iAdressNummer")) > 89000 And CInt(dbReader("iAdressNummer")) < 200000) Then
                                                        adrinfo.bAktuellerDatenpool = True
                                                    Else
                                                        adrinfo.bAktuellerDatenpool = False
                                                    End If
                                                End If

                                                adrinfo.bAnsprechpartner = True
                                                coldaten.Add(adrinfo)
                                                adrinfo = Nothing
                                            End While
                                            dbReader.Close()
                                        End If

                                    Catch ex As Exception
                                        ' An error in this pool's queries is shown in a modal box
                                        ' and the loop goes on with the next pool; entries already
                                        ' added stay in coldaten.
                                        MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "MSSQLAdressen.VertreterEinlesen")
                                    Finally
                                        ' Runs after success or error: closes the current reader
                                        ' and hands the connection back to the manager when
                                        ' GetDataReader had set it.
                                        If Not dbReader Is Nothing Then
                                            dbReader.Close()
                                        End If
                                        If Not dbConnection Is Nothing Then
                                            dbManager.CloseConnection(dbConnection)
                                        End If
                                    End Try
                                Else
                                    ' ADO path: a client-side, read-only, forward-only recordset
                                    ' on the shared connection, opened for each pool and closed
                                    ' after reading so the same object can be reused.
                                    m_ADORecordsetAdressen.ActiveConnection = m_adoconAdress
                                    m_ADORecordsetAdressen.LockType = LockTypeEnum.adLockReadOnly
                                    m_ADORecordsetAdressen.CursorLocation = CursorLocationEnum.adUseClient
                                    m_ADORecordsetAdressen.CursorType = CursorTypeEnum.adOpenForwardOnly

                                    ' Same query text as the reader path, but the surname is
                                    ' always a prefix match because bName2 and bVorname2 are not
                                    ' read here, and the ORDER BY lists only the surname.
                                    sSQL = "SELECT TOP 9999 tblAdressen.sadressnotiz,tblAdressen.iAdressNummer,tblAdressen.sPLZ,tblAdressen.sAdressKennzeichen,tblAdressen.sAdressKennzeichen2,tblAdressen.sAdressKennzeichen3,tblAdressen.sNachname,tblAdressen.sVorname,tblAdressen.sTelefon, tblAdressen.sTelefon2, tblAdressen.sTelefax, tblAdressen.sMobiltelefon   ,tblAdressen.sadresszusatz,tblAdressen.[sStraße],tblAdressen.semail,tblAdressen.dtgeburtstag,tblAdressen.sort, tblAdressen.GUIDAdresse,   LTRIM(CAST(tblAdressen_1.iAdressNummer as nvarchar) + ' ' + LTRIM(ISNULL(tblAdressen_1.sTitel, '') + ' ' + ISNULL(tblAdressen_1.sVorname, '') + ' ') + LTRIM(ISNULL(tblAdressen_1.sAdelsprädikat,'') + ' ' + ISNULL(tblAdressen_1.sNachname,''))) AS VertreterName, tblAdressenVertreter.GUIDAdresseVertreter,   LTRIM(ISNULL(tblAdressenAnsprechpartner.sTitel, '') + ' ' + ISNULL(tblAdressenAnsprechpartner.sVorname, '') + ' ') + LTRIM(ISNULL(tblAdressenAnsprechpartner.sAdelsprädikat,'') + ' ' + ISNULL(tblAdressenAnsprechpartner.sNachname,'')) AS AnsprechpartnerName, tblAdressenAnsprechpartner.GUIDAnsprechpartner FROM tblAdressen AS tblAdressen_1   INNER JOIN tblAdressenVertreter   ON tblAdressen_1.GUIDAdresse = tblAdressenVertreter.GUIDAdresseVertreter   RIGHT OUTER JOIN tblAdressen   LEFT OUTER JOIN tblAdressenAnsprechpartner   ON tblAdressen.GUIDAdresse = tblAdressenAnsprechpartner.GUIDAdresse   ON tblAdressenVertreter.GUIDAdresse = tblAdressen.GUIDAdresse "
                                    Dim sWhere As String = String.Empty
                                    Dim sDict As String = String.Empty
                                    Dim bIgnoreSpecialCharsForSearch As Boolean = G.ShouldIgnoreSpecialCharsForAddressSearchByLastName() AndAlso Not bAGExpand

                                    ' tfs 438
                                    If bIgnoreSpecialCharsForSearch = True Then
                                        ' Special-character handling as in the reader path; sDict
                                        ' is kept for the contact query.
                                        sDict = G.RemoveSpecialCharsForSearch(sNameU)
                                        sWhere = G.AddSqlFunctionsToRemoveSpecialChars("tblAdressen.sNachname") & " LIKE '" & sDict.Replace("'", "''") & "%'"
                                    Else
                                        sWhere = "tblAdressen.sNachname LIKE '" & sNameU.Replace("'", "''") & "%'"
                                    End If
                                    If svorname.Length > 0 Then
                                        ' First name matched as a prefix, with or without a
                                        ' leading Chr(183); sZusatzWhere is used only when no
                                        ' first name is given.
                                        sSQL = sSQL & "WHERE (" & sWhere & ") AND ((tblAdressen.sVorname LIKE '" & svorname.Replace("'", "''") & "%') or (tblAdressen.sVorname LIKE '" & Chr(183) & svorname.Replace("'", "''") & "%'))"
                                    Else
                                        sSQL = sSQL & "WHERE (" & sWhere & sZusatzWhere & ")"
                                    End If
                                    sSQL = sSQL & sZusatzAdrIDKennzeichenAbfrage
                                    ' tfs 463
                                    sSQL = sSQL & " order by tbladressen.snachname"

                                    ' Opened with the command text on the connection set above;
                                    ' Fields is fetched once and reflects the current row after
                                    ' each MoveNext.
                                    m_ADORecordsetAdressen.Open(sSQL)
                                    Dim objFieldsAW As ADODB.Fields
                                    objFieldsAW = m_ADORecordsetAdressen.Fields
                                    Dim sGUIDAdresse As String = String.Empty
                                    Dim sGUIDVertreter As String = String.Empty
                                    Dim sGUIDAnsprechpartner As String = String.Empty

                                    While m_ADORecordsetAdressen.EOF = False
                                        ' Same GUID-change grouping as the reader loop: a new
                                        ' address GUID adds an entry, repeated GUIDs only mark
                                        ' multiple representatives or contacts with ....
                                        If sGUIDAdresse <> objFieldsAW("GUIDAdresse").Value.ToString() Then
                                            sGUIDAdresse = objFieldsAW("GUIDAdresse").Value.ToString()
                                            adrinfo = New clsAdrInfo
                                            adrinfo.lAdressnummer = objFieldsAW("iAdressNummer").Value
                                            adrinfo.sAdresszusatz = objFieldsAW("sadresszusatz").Value.ToString.TrimEnd()
                                            adrinfo.sDatenpoolbezeichnung = spath
                                            adrinfo.sDatenpoolbezeichnung_lang = strKennzeichenLang
                                            adrinfo.sEMail = (objFieldsAW("semail").Value).ToString
                                            adrinfo.sGebDat = String.Empty
                                            If Not objFieldsAW("dtgeburtstag").Value Is System.DBNull.Value Then
                                                If CDate(objFieldsAW("dtgeburtstag").Value).Year > 1899 Then
                                                    adrinfo.sGebDat = CDate(objFieldsAW("dtgeburtstag").Value).ToShortDateString
                                                End If
                                            End If
                                            adrinfo.sMobil = objFieldsAW("sMobiltelefon").Value.ToString.TrimEnd
                                            adrinfo.sNachname = objFieldsAW("sNachname").Value.ToString.TrimEnd
                                            adrinfo.sOrt = objFieldsAW("sort").Value.ToString.TrimEnd
                                            adrinfo.sPostleitzahl = String.Empty
                                            If Not objFieldsAW("sPLZ").Value Is System.DBNull.Value Then
                                                adrinfo.sPostleitzahl = objFieldsAW("sPLZ").Value
                                            End If
                                            adrinfo.sSelektionskennzeichen = objFieldsAW("sAdressKennzeichen").Value.ToString.TrimEnd
                                            adrinfo.sStraße = objFieldsAW("sstraße").Value.ToString.TrimEnd
                                            adrinfo.sTelefax = objFieldsAW("sTelefax").Value.ToString.TrimEnd
                                            adrinfo.sTelefon1 = objFieldsAW("sTelefon").Value.ToString.TrimEnd
                                            adrinfo.sTelefon2 = objFieldsAW("sTelefon2").Value.ToString.TrimEnd
                                            adrinfo.sVorname = (objFieldsAW("svorname").Value).ToString.TrimEnd
                                            adrinfo.sGerichtskennzahl = String.Empty
                                            ' Court code read as in the reader path: the text
                                            ' after the 18-character label up to the end of the
                                            ' note, taken only when the label is found after the
                                            ' first character.
                                            Dim iGerichtIndex As Integer = objFieldsAW("sAdressNotiz").Value.ToString.IndexOf("Gerichtskennzahl: ")
                                            If iGerichtIndex > 0 Then
                                                adrinfo.sGerichtskennzahl = objFieldsAW("sAdressNotiz").Value.ToString.Substring(iGerichtIndex + 18).Trim
                                            End If


                                            ' Display line with the same 15 fields and optional
                                            ' court code as in the reader path.
                                            adrinfo.sStringEintrag = adrinfo.lAdressnummer.ToString() & vbTab & adrinfo.sDatenpoolbezeichnung & vbTab &
                                                adrinfo.sNachname & vbTab &
                                                adrinfo.sVorname & vbTab &
                                                adrinfo.sPostleitzahl & vbTab &
                                                adrinfo.sOrt & vbTab &
                                                adrinfo.sStraße & vbTab &
                                                adrinfo.sSelektionskennzeichen & vbTab &
                                                adrinfo.sAdresszusatz & vbTab &
                                                adrinfo.sTelefon1 & vbTab &
                                                adrinfo.sTelefax & vbTab &
                                                adrinfo.sTelefon2 & vbTab &
                                                adrinfo.sMobil & vbTab &
                                                adrinfo.sGebDat.ToString & vbTab &
                                                adrinfo.sEMail

                                            If adrinfo.sGerichtskennzahl.Length > 0 Then
                                                adrinfo.sStringEintrag = adrinfo.sStringEintrag & vbTab & adrinfo.sGerichtskennzahl
                                            End If

                                            ' Current-pool rule as in the reader path.
                                            If RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper = Trim(RARuntime.Instance.RAAddBackSlash(coldatappools(m_AktPool).sPath).ToUpper) Then
                                                adrinfo.bAktuellerDatenpool = True
                                            Else
                                                If (CInt(objFieldsAW("iAdressNummer").Value) > 89000 And CInt(objFieldsAW("iAdressNummer").Value) < 200000) Then
                                                    adrinfo.bAktuellerDatenpool = True
                                                Else
                                                    adrinfo.bAktuellerDatenpool = False
                                                End If
                                            End If
                                            adrinfo.bAnsprechpartner = False

                                            sGUIDVertreter = objFieldsAW("GUIDAdresseVertreter").Value.ToString()
                                            If sGUIDVertreter.Length > 0 Then
                                                adrinfo.sVertreter = objFieldsAW("VertreterName").Value.ToString()
                                            Else
                                                adrinfo.sVertreter = String.Empty
                                            End If
                                            sGUIDAnsprechpartner = objFieldsAW("GUIDAnsprechpartner").Value.ToString()
                                            If sGUIDAnsprechpartner.Length > 0 Then
                                                adrinfo.sAnsprechpartner = objFieldsAW("AnsprechpartnerName").Value.ToString()
                                            Else
                                                adrinfo.sAnsprechpartner = String.Empty
                                            End If

                                            adrinfo.sKennzeichen2 = objFieldsAW("sAdressKennzeichen2").Value.ToString()
                                            adrinfo.sKennzeichen3 = objFieldsAW("sAdressKennzeichen3").Value.ToString()

                                            coldaten.Add(adrinfo)
                                            adrinfo = Nothing

                                        Else
                                            ' Placeholder marking as in the reader path; once the
                                            ' representative is ..., later rows of that address
                                            ' skip the contact comparison.
                                            If sGUIDVertreter <> objFieldsAW("GUIDAdresseVertreter").Value.ToString() Then
                                                coldaten.Item((coldaten.Count - 1)).sVertreter = "..."
                                                sGUIDVertreter = "..."
                                            Else
                                                If sGUIDAnsprechpartner <> objFieldsAW("GUIDAnsprechpartner").Value.ToString() Then
                                                    coldaten.Item((coldaten.Count - 1)).sAnsprechpartner = "..."
                                                    sGUIDAnsprechpartner = "..."
                                                End If
                                            End If
                                        End If

                                        ' Advances to the next row; without it EOF would never be
                                        ' reached and the loop would not end.
                                        m_ADORecordsetAdressen.MoveNext()
                                    End While
                                    m_ADORecordsetAdressen.Close()
                                    objFieldsAW = Nothing

                                    'ANSPRECHPARTNER
                                    If m_bAnsprechpartnerBeruecksichtigen = True Then
                                        ' Contact recordset with the same client-side, read-only,
                                        ' forward-only settings as the address recordset.
                                        m_ADORecordsetAnsprechpartner.ActiveConnection = m_adoconAdress
                                        m_ADORecordsetAnsprechpartner.LockType = LockTypeEnum.adLockReadOnly
                                        m_ADORecordsetAnsprechpartner.CursorLocation = CursorLocationEnum.adUseClient
                                        m_ADORecordsetAnsprechpartner.CursorType = CursorTypeEnum.adOpenForwardOnly
                                        Dim sCriteria As String
                                        ' The ADO contact criterion always doubles quotes and is
                                        ' replaced by the cleaned comparison when special
                                        ' characters are ignored; the second-pass number-range
                                        ' filter is not appended to this query.
                                        sCriteria = "tblAdressenansprechpartner.snachname like '" & sNameU.Replace("'", "''") & "%'"

                                        ' tfs 438
                                        If bIgnoreSpecialCharsForSearch = True Then
                                            sCriteria = G.AddSqlFunctionsToRemoveSpecialChars("tblAdressenansprechpartner.snachname") & " like '" & sDict.Replace("'", "''") & "%'"
                                        End If

                                        If svorname.Length > 0 Then
                                            sSQL = "SELECT TOP 9999 iadressnummer,splz,sAdresskennzeichen, tbladressen.sNachname as snachname1, tbladressen.sVorname as svorname1, tbladressen.stitel as stitel1, tbladressen.sAdelsprädikat as sAdelsprädikat1, tblAdressenAnsprechpartner.* FROM tblAdressenAnsprechpartner inner join tbladressen on tbladressen.GuidAdresse=tblAdressenansprechpartner.GuidAdresse WHERE " & sCriteria & " AND tblAdressenansprechpartner.sVorname LIKE '" & svorname.Replace("'", "''") & "%'"
                                        Else
                                            sSQL = "SELECT TOP 9999 iadressnummer,splz,sAdresskennzeichen, tbladressen.sNachname as snachname1, tbladressen.sVorname as svorname1, tbladressen.stitel as stitel1, tbladressen.sAdelsprädikat as sAdelsprädikat1, tblAdressenAnsprechpartner.* FROM tblAdressenAnsprechpartner inner join tbladressen on tbladressen.GuidAdresse=tblAdressenansprechpartner.GuidAdresse WHERE " & sCriteria
                                        End If

                                        m_ADORecordsetAnsprechpartner.Open(sSQL)

                                        ' One entry per contact row, built like the contact
                                        ' entries of the reader path.
                                        While m_ADORecordsetAnsprechpartner.EOF = False
                                            Dim objFields As ADODB.Fields
                                            objFields = m_ADORecordsetAnsprechpartner.Fields
                                            adrinfo = New clsAdrInfo
                                            adrinfo.lAdressnummer = objFields("iAdressNummer").Value
                                            adrinfo.sAdresszusatz = String.Empty
                                            adrinfo.sDatenpoolbezeichnung = spath
                                            adrinfo.sDatenpoolbezeichnung_lang = strKennzeichenLang
                                            adrinfo.sEMail = String.Empty
                                            adrinfo.sGebDat = String.Empty
                                            If Not objFields("dtgeburtstag").Value Is System.DBNull.Value Then
                                                If CDate(objFields("dtgeburtstag").Value).Year > 1899 Then
                                                    ' The birthday is formatted with the field value's
                                                    ' ToString, as in the reader path's contact entries.
                                                    adrinfo.sGebDat = objFields("dtgeburtstag").Value.ToString()
                                                End If
                                            End If
                                            adrinfo.sMobil = objFields("sMobiltelefon").Value.ToString.TrimEnd
                                            Dim sAP As String
                                            ' Owner display name built as in the reader path:
                                            ' title, first name, nobility prefix and surname,
                                            ' skipping empty parts.
                                            sAP = objFields("sNachname1").Value.ToString.TrimEnd
                                            Dim sAP_prae As String = objFields("sAdelsprädikat1").Value.ToString().Trim
                                            If sAP_prae.Length > 0 Then
                                                sAP = sAP_prae & " " & sAP
                                            End If
                                            sAP_prae = objFields("svorname1").Value.ToString().Trim
                                            If sAP_prae.Length > 0 Then
                                                sAP = sAP_prae & " " & sAP
                                            End If
                                            sAP_prae = objFields("stitel1").Value.ToString().Trim
                                            If sAP_prae.Length > 0 Then
                                                sAP = sAP_prae & " " & sAP
                                            End If
                                            adrinfo.sNachname = objFields("sNachname").Value.ToString.TrimEnd & ", Ansprechpartner bei " & sAP
                                            adrinfo.sVorname = objFields("svorname").Value.ToString
                                            If m_ADORecordsetAnsprechpartner.Fields("stitel").Value.ToString().Trim().Length > 0 Then
                                                adrinfo.sVorname = adrinfo.sVorname & " " & objFields("stitel").Value.ToString.Trim
                                            End If
                                            adrinfo.sOrt = String.Empty
                                            adrinfo.sPostleitzahl = String.Empty
                                            adrinfo.sSelektionskennzeichen = String.Empty
                                            adrinfo.sStraße = String.Empty
                                            adrinfo.sIndexAnsprechpartner = objFields("iIDAnsprechpartner").Value.ToString()
                                            adrinfo.sTelefax = objFields("sTelefax").Value.ToString.TrimEnd
                                            adrinfo.sTelefon1 = objFields("sTelefon").Value.ToString.TrimEnd
                                            adrinfo.sTelefon2 = objFields("sTelefon2").Value.ToString.TrimEnd
                                            adrinfo.sStringEintrag = adrinfo.lAdressnummer & vbTab _
                                                                    & adrinfo.sDatenpoolbezeichnung & vbTab _
                                                                    & adrinfo.sNachname & vbTab _
                                                                    & adrinfo.sVorname & vbTab _
                                                                    & adrinfo.sPostleitzahl & vbTab _
                                                                    & adrinfo.sOrt & vbTab _
                                                                    & adrinfo.sStraße & vbTab _
                                                                    & adrinfo.sSelektionskennzeichen & vbTab _
                                                                    & adrinfo.sAdresszusatz & vbTab _
                                                                    & adrinfo.sTelefon1 & vbTab _
                                                                    & adrinfo.sTelefax & vbTab _
                                                                    & adrinfo.sTelefon2 & vbTab _
                                                                    & adrinfo.sMobil & vbTab _
                                                                    & adrinfo.sGebDat.ToString() & vbTab _
                                                                    & adrinfo.sEMail

                                            ' Current-pool rule as for the other entries.
                                            If RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper = Trim(RARuntime.Instance.RAAddBackSlash(coldatappools(m_AktPool).sPath).ToUpper) Then
                                                adrinfo.bAktuellerDatenpool = True
                                            Else
                                                If (objFields("iAdressNummer").Value > 89000 And objFields("iAdressNummer").Value < 200000) Then
                                                    adrinfo.bAktuellerDatenpool = True
                                                Else
                                                    adrinfo.bAktuellerDatenpool = False
                                                End If
                                            End If

                                            adrinfo.bAnsprechpartner = True
                                            coldaten.Add(adrinfo)
                                            adrinfo = Nothing
                                            objFields = Nothing
                                            ' Advances the contact recordset; the Fields reference
                                            ' is fetched again for each row at the top of the
                                            ' loop.
                                            m_ADORecordsetAnsprechpartner.MoveNext()
                                        End While

                                        m_ADORecordsetAnsprechpartner.Close()
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' No pass has queried the sDatPath pool yet: only that pool is marked active
                    ' and later surname queries are limited to numbers 89001 to 199999, then the
                    ' loop runs a second pass. The pool at sPoolPath is queried again too, because
                    ' of the OR in the pool test. The loop relies on a pool path matching
                    ' sDatPath, since only that sets bAllePools.
                    If bAllePools = False Then
                        For Each goo As DatenPoolInfo In coldatappools
                            goo.bAktiv = False
                            If RARuntime.Instance.RAAddBackSlash(goo.sPath).ToUpper = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).ToUpper Then
                                goo.bAktiv = True
                            End If
                        Next
                        sZusatzAdrIDKennzeichenAbfrage = " AND (tblAdressen.iAdressNummer BETWEEN 89001 AND 199999)"
                    End If
                Loop
            Finally
                ' Runs even after an error: reopens the shared connection on the database named by
                ' DBGetName, replacing the per-pool database opened last by DBOpen.
                DBOpen(m_adoconAdressen, DBGetName())
            End Try
            ' The result reflects the whole collection, including entries present before the call.
            If Not coldaten Is Nothing Then
                If coldaten.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            ' Errors outside the per-pool handler, including failures in the ADO branch, are shown
            ' in a modal box after the Finally has reopened the connection; the function then ends
            ' without Return and yields False, the Boolean default.
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "MSSQLAdressen.SucheNachnamen")
        End Try
    End Function
End Class
