' Builds SQL text for the file table tblAkten and its participant table tblAktenBeteiligte and
' runs it through AdrAktDS.Fill_Data. Each method then either returns the open reader or reads one
' count or sum from it itself. Status filters follow one pattern: filed files have an
' iAblagenummer above zero and a late dtAblage year, while running files have a zero number and a
' dtAblage year before 1900. Methods that return a reader pass CommandBehavior.CloseConnection, so
' closing the reader also closes the connection; methods that read their own value close the
' reader with Using and call AdrAktDS.closeConnection in Finally. Errors appear in a system-modal
' message box and the method keeps its default result, and clsakte_wrapper turns the current
' reader row into a clsAkte.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports CORE.DB.Schluessel
Imports DBTools.Core.Interfaces
Imports Selvolio.Adressen.Shared
Imports galvolin.common.ramain
Imports galvolin.core.db
Imports galvolin.utils
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Partial Friend Class Akten_SQL

    ''' <summary>
    ''' Reads ablnum.txt from the pr folder under the pool path and splits it into lines, then
    ''' splits each line on semicolons. The first line whose field 1 equals lsSB sets iNummernkreis
    ''' from field 0 and istartNummer from field 4, and returns a range fragment built from fields 4
    ''' and 5. Example: "3;AB;x;y;100;199" with lsSB "AB" gives 3, 100 and " and
    ''' iLaufendenummer&gt;=100 and iLaufendenummer&lt;=199". With no match the result is empty;
    ''' exceptions are swallowed, so the result stays empty then too.
    ''' </summary>
    Private Function ermittleAnlageNummernkreis(ByVal lsSB As String, ByRef istartNummer As Integer, ByRef iNummernkreis As Integer) As String
        Dim gcFNKLista As String = String.Empty
        Try
            Dim lTmpStrArray() As String = Split(FileIO.FileSystem.ReadAllText(IO.Path.Combine(modmain_adressen.RAPLATZ.sPoolPath, "pr\") & "ablnum.txt", System.Text.Encoding.Default), vbNewLine)
            Dim i As Integer
            ' The loop ends one short of the last array element; when the file ends with a line
            ' break, that element is the empty text after it.
            For i = 0 To lTmpStrArray.GetUpperBound(0) - 1
                Dim lTmpStrSubArray() As String = Split(lTmpStrArray(i), ";")
                If lTmpStrSubArray(1) = lsSB Then
                    iNummernkreis = CInt(lTmpStrSubArray(0))
                    istartNummer = CInt(lTmpStrSubArray(4))
                    ' The fragment starts with " and" so the caller can append it to an existing
                    ' WHERE clause; fields 4 and 5 are inserted as text, not parsed.
                    gcFNKLista = " and iLaufendenummer>=" & lTmpStrSubArray(4) & " and iLaufendenummer<=" & lTmpStrSubArray(5)
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return gcFNKLista
    End Function


    ''' <summary>
    ''' Returns the distinct address numbers of participants with iBeteiligtenart 1. The reader is
    ''' opened with CloseConnection, so the caller must close it to release the connection; the
    ''' result is Nothing after an error.
    ''' </summary>
    Friend Function Get_Mandanten() As DbDataReader
        Dim ObjDbReader As System.Data.Common.DbDataReader = Nothing
        Try
            Dim strSelect As String = "SELECT distinct iAdressnummer as AdrNr FROM tblAktenBeteiligte where iBeteiligtenart=1"
            ObjDbReader = AdrAktDS.Fill_Data(strSelect, CommandBehavior.CloseConnection)
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & ControlChars.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADRInAkte_AnzahlLaufenderAkten")
        End Try
        Return ObjDbReader
    End Function

    ''' <summary>
    ''' Returns the distinct address numbers of participants joined to their files, optionally
    ''' limited by file year range and status; as with Get_Mandanten, the caller owns and closes the
    ''' reader.
    ''' </summary>
    Friend Function Get_Beteiligte(ByVal abJahrgang As Integer, ByVal bisJahrgang As Integer, aktenStatus As AdrInAkte.eAktenstatus) As DbDataReader
        Dim strSelect As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim ObjDbReader As System.Data.Common.DbDataReader = Nothing
        Try
            strSelect = "SELECT distinct iAdressnummer as AdrNr FROM tblAktenBeteiligte INNER JOIN tblAkten ON tblAktenBeteiligte.GUIDAkte = tblAkten.GUIDAkte"
            ' The year range is applied only when abJahrgang lies between 1970 and the current
            ' year; bisJahrgang is not checked. Example: 2015 and 2020 give " Where
            ' (iAktenjahrgang >=2015) and (iAktenjahrgang <=2020)", while abJahrgang 0 adds no
            ' year clause.
            If abJahrgang >= 1970 And abJahrgang <= Now.Date.Year Then
                strWhere = " Where (iAktenjahrgang >=" & CStr(abJahrgang) & ") and (iAktenjahrgang <=" & CStr(bisJahrgang) & ")"
            End If

            ' The status clauses begin with " AND" and are appended after the year clause; any
            ' other status value adds nothing.
            Select Case aktenStatus
                Case AdrInAkte.eAktenstatus.eAbgelegteAkten
                    strWhere = strWhere & " AND (year(dtAblage)>1950 and iAblagenummer>0)"
                Case AdrInAkte.eAktenstatus.eLaufendeAkten
                    strWhere = strWhere & " AND (year(dtAblage)<1900 and iAblagenummer=0)"
            End Select
            strSelect &= strWhere

            ObjDbReader = AdrAktDS.Fill_Data(strSelect, CommandBehavior.CloseConnection)
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & ControlChars.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADRInAkte_AnzahlLaufenderAkten")
        End Try
        Return ObjDbReader
    End Function

    ''' <summary>
    ''' Counts files in tblAkten using the same year and status rules as Get_Beteiligte, with
    ''' running files as the default status. The result stays 0 when no row comes back or the query
    ''' fails.
    ''' </summary>
    Friend Function ADRInAkte_AnzahlAkten(ByVal AbJahrgang As Integer, ByVal iBisJahrgang As Integer, Optional ByVal Aktenstatus As AdrInAkte.eAktenstatus = AdrInAkte.eAktenstatus.eLaufendeAkten) As Integer
        Dim strSQLSelect As String = String.Empty
        Dim strWhere As String = String.Empty
        ADRInAkte_AnzahlAkten = 0
        Try
            strSQLSelect = "Select Count(sAktenNummer)as Anzahl from tblAkten "
            If AbJahrgang >= 1970 And AbJahrgang <= Now.Date.Year Then
                strWhere = " Where (iAktenjahrgang >=" & CStr(AbJahrgang) & ") and (iAktenjahrgang <=" & CStr(iBisJahrgang) & ")"
            End If

            Select Case Aktenstatus
                Case AdrInAkte.eAktenstatus.eAbgelegteAkten
                    strWhere = strWhere & " AND (year(dtAblage)>1950 and iAblagenummer>0)"
                Case AdrInAkte.eAktenstatus.eLaufendeAkten
                    strWhere = strWhere & " AND (year(dtAblage)<1900 and iAblagenummer=0)"
            End Select
            strSQLSelect = strSQLSelect & strWhere

            ' The reader is opened here without CloseConnection, so the Finally block releases the
            ' connection explicitly.
            Using ObjDbReader = AdrAktDS.Fill_Data(strSQLSelect)
                If (Not ObjDbReader.IsClosed) AndAlso ObjDbReader.HasRows Then
                    ObjDbReader.Read()
                    ADRInAkte_AnzahlAkten = CInt(ObjDbReader.Item("Anzahl"))
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & ControlChars.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADRInAkte_AnzahlLaufenderAkten")
        Finally
            AdrAktDS.closeConnection()
        End Try

    End Function

    ''' <summary>
    ''' Counts the participant links of one address number through inner joins to tbladressen and
    ''' tblakten, so only links whose address row and file row both exist are counted. The result
    ''' stays 0 on an empty result or an error.
    ''' </summary>
    Friend Function AdRInAkte_Count_Verküpfungen(ByVal lAdrNr As Integer, Optional ByVal yAnsprechpartner As Byte = 0, Optional Aktenstatus As AdrInAkte.eAktenstatus = AdrInAkte.eAktenstatus.eAlleAkten) As Integer
        Dim strSQLSelect As String = String.Empty
        Dim strSQLJoin As String = String.Empty
        Dim strWhere As String = String.Empty
        strSQLSelect = "SELECT COUNT(tblAktenBeteiligte.GuidAkte) AS Anzahl from tblAktenBeteiligte inner join tbladressen on tblAktenBeteiligte.guidadresse=tbladressen.guidadresse"
        strSQLSelect = strSQLSelect & " inner join tblakten on tblAktenBeteiligte.guidakte=tblakten.guidakte"
        strSQLSelect = strSQLSelect & " where tblaktenbeteiligte.iadressnummer = " & lAdrNr.ToString()
        ' A yAnsprechpartner of 0 counts links for all contact persons of the address; a positive
        ' value restricts the count to that contact.
        If yAnsprechpartner > 0 Then strSQLSelect = strSQLSelect & " and iIDAnsprechpartner=" & yAnsprechpartner.ToString()

        Select Case Aktenstatus
            Case AdrInAkte.eAktenstatus.eAbgelegteAkten
            Case AdrInAkte.eAktenstatus.eLaufendeAkten
        End Select
        Try
            Using ObjDbReader = AdrAktDS.Fill_Data(strSQLSelect)
                If ObjDbReader.HasRows Then
                    ObjDbReader.Read()
                    AdRInAkte_Count_Verküpfungen = CInt(ObjDbReader.Item("Anzahl"))
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & ControlChars.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "AdRINAkte_Count_Verküpfungen")
        Finally
            AdrAktDS.closeConnection()
        End Try
    End Function

    ''' <summary>
    ''' Returns through ByRef the number of files and the sum of their ages in months, measured from
    ''' dtAnlage to today. Example: two files created 3 and 10 months ago give Anzahl 2 and Alter
    ''' 13, a total rather than an average.
    ''' </summary>
    Friend Function ADRinAkte_LiefereAnzahl_und_Alter(ByRef Anzahl As Long, ByRef Alter As Integer, Optional ByVal AbJahrgang As Integer = 0, Optional ByVal Aktenstatus As AdrInAkte.eAktenstatus = AdrInAkte.eAktenstatus.eAlleAkten) As Boolean
        Dim SQL_Where As String = String.Empty
        Try
            Select Case Aktenstatus
                Case AdrInAkte.eAktenstatus.eAbgelegteAkten
                    SQL_Where = "where year(dtAblage)>1900 or iAblagenummer>0"
                Case AdrInAkte.eAktenstatus.eLaufendeAkten
                    SQL_Where = "where year(dtAblage)<1900 and iAblagenummer=0"
            End Select
            ' A lower year bound is added only for years from 1970 to the current year.
            If AbJahrgang >= 1970 And AbJahrgang <= Now.Date.Year Then
                SQL_Where = SQL_Where & " AND (tblAkte.lAktenjahrgang >=" & CStr(AbJahrgang) & ")"
            End If

            Dim strSQLSelect As String = "SELECT Sum(DateDiff(month,dtAnlage,'" & Format(Now, "dd.MM.yyyy") & "')) AS AktenAlter, count(*) AS Anzahl FROM tblakten " & SQL_Where
            Using ObjDbReader = AdrAktDS.Fill_Data(strSQLSelect)
                If ObjDbReader.HasRows Then
                    ' The aggregate query yields a single row, so the loop body assigns each ByRef
                    ' value once.
                    While ObjDbReader.Read()
                        Anzahl = CLng(ObjDbReader.Item("Anzahl"))
                        Alter = CInt(ObjDbReader.Item("Aktenalter"))
                    End While
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & ControlChars.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADRinAkte_LiefereAnzahl_und_Alter")
        Finally
            AdrAktDS.closeConnection()
        End Try
    End Function

    ''' <summary>
    ''' SelectAkte and FromAkte supply the base column list and FROM clause. With an address number,
    ''' the result is a UNION of two branches. The first covers files where the address is a
    ''' participant; the second covers files where it is the representative of a participant, with
    ''' Position fixed at 21. The rows are sorted by year, running number and subfile, and the
    ''' caller closes the reader.
    ''' </summary>
    Friend Function ADRInAkte_LiefereAktenNeu(ByVal Aktenstatus As AdrInAkte.eAktenstatus, Optional Referat As Integer = 0, Optional AdressNr As Integer = 0) As DbDataReader
        ADRInAkte_LiefereAktenNeu = Nothing
        'Aktenstatus = eAbgelegteAkten bewirkt, dass Akten in ADRInAkteliste aufgenommen werden, die bereits eine Aktenablagenummer haben
        '-> eLaufendeAkten bewirkt das Gegenteil
        'Referat = 0 bewirkt, dass alle Referate berücksichtigt werden
        '-> 1...n bewirkt, dass nur die entsprechenden Akten geliefert werden
        Dim strSQLSelect As String = SelectAkte.TrimEnd()
        If AdressNr > 0 Then
            ' These extra columns exist only with an address number; the second UNION branch
            ' depends on the exact text "iBeteiligtenArt AS Position" to swap in the constant 21.
            strSQLSelect &= ", sBeteiligtenKennzeichen AS [Kürzel], yAktenArt AS lAktenTyp, iBeteiligtenArt AS Position"
        End If
        strSQLSelect &= FromAkte
        If AdressNr > 0 Then
            strSQLSelect &= "INNER JOIN tblAktenBeteiligte ON tblAkten.GUIDAkte = tblAktenBeteiligte.GUIDAkte "
        End If

        ' The status clauses have no leading AND; " AND " is inserted only when text is already
        ' present. Example: filed files with Referat 3 give "iAblageNummer > 0 AND YEAR(dtAblage)
        ' > 1900 AND iReferat = 3".
        Dim strWhere As String = String.Empty
        Select Case Aktenstatus
            Case AdrInAkte.eAktenstatus.eAbgelegteAkten
                strWhere = "iAblageNummer > 0 AND YEAR(dtAblage) > 1900"
            Case AdrInAkte.eAktenstatus.eLaufendeAkten
                strWhere = "iAblageNummer = 0 AND YEAR(dtAblage) < 1900"
        End Select
        If Referat > 0 Then
            If strWhere.Length > 0 Then strWhere &= " AND "
            strWhere &= "iReferat = " & Referat.ToString()
        End If
        If AdressNr > 0 Then
            If strWhere.Length > 0 Then strWhere &= " AND "
            ' The condition is left as an open "IN (SELECT " subquery; each UNION branch below
            ' completes it with its own address lookup and closing parenthesis.
            strWhere &= "tblAktenBeteiligte.GUIDAdresse IN (SELECT "
        End If

        ' strSQLSelect is kept unchanged so that it can be reused as the second UNION branch.
        Dim strSelect1 As String = strSQLSelect
        If strWhere.Length > 0 Then strSelect1 &= "WHERE " & strWhere

        Dim strAdrNr As String = AdressNr.ToString()
        ' The address table is qualified with the SELVOLIO database only for address numbers from
        ' 89001 to 199999, and only when the pool path and data path differ (ignoring case).
        ' Otherwise tblAdressen is read from the current database.
        Dim strDBPrefix As String = If(AdressNr > 89000 AndAlso AdressNr < 200000 AndAlso Not RARuntime.Instance.RAPlatz.sPoolPath.Equals(RARuntime.Instance.RAPlatz.sDatPath, StringComparison.OrdinalIgnoreCase), "SELVOLIO.dbo.", String.Empty)

        ' With an address number, strWhere always holds the open subquery, so both branches
        ' receive a WHERE clause. Example: AdressNr 500 closes the first branch with
        ' "tblAdressen.GUIDAdresse FROM tblAdressen WHERE iAdressNummer = 500) ".
        If AdressNr > 0 Then
            strSelect1 &= "tblAdressen.GUIDAdresse FROM " & strDBPrefix & "tblAdressen WHERE iAdressNummer = " & strAdrNr & ") "

            ' The second branch finds participants whose representative, linked through
            ' tblAdressenVertreter.GUIDAdresseVertreter, has the given address number. UNION drops
            ' duplicate rows, and the ORDER BY sorts the combined result.
            strSelect1 &= "UNION " & strSQLSelect.Replace("iBeteiligtenArt AS Position", "21 AS Position")
            If strWhere.Length > 0 Then strSelect1 &= "WHERE " & strWhere
            strSelect1 &= "tblAdressenVertreter.GUIDAdresse FROM tblAdressenVertreter INNER JOIN " & strDBPrefix & "tblAdressen ON tblAdressenVertreter.GUIDAdresseVertreter = tblAdressen.GUIDAdresse WHERE tblAdressen.iAdressNummer = " & strAdrNr & ") ORDER BY iAktenjahrgang ASC, iLaufendeNummer ASC, yIDUnterakte ASC"
        End If

        Try
            ADRInAkte_LiefereAktenNeu = AdrAktDS.Fill_Data(strSelect1, CommandBehavior.CloseConnection)
        Catch ex As Exception
            Dim strMessage As String = String.Empty
            ' The address number is placed at the top of the message so the failing query can be
            ' traced back to its input.
            If AdressNr > 0 Then
                strMessage = "AdressNr " & strAdrNr & Environment.NewLine
            End If
            strMessage = strMessage & ex.Message & Environment.NewLine & ex.StackTrace
            MsgBox(strMessage, MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADRInAkte_LiefereAktenNeu")
        End Try
    End Function

    ''' <summary>
    ''' Lists files with a fixed column list and a constant AdrRelID of 0, filtered by status and
    ''' optionally by clerk. The reader is opened with CloseConnection for the caller to close; the
    ''' result is Nothing after an error.
    ''' </summary>
    Friend Function ADRInAkte_LiefereSachbearbeiterAktenNeu(ByVal Aktenstatus As AdrInAkte.eAktenstatus, ByVal Sachbearbeiter As String) As DbDataReader
        'Aktenstatus = eAbgelegteAkten bewirkt, dass Akten in ADRInAkteliste aufgenommen werden, die bereits eine Aktenablagenummer haben
        '-> eLaufendeAkten bewirkt das Gegenteil
        'Sachbearbeiter = "" bewirkt, dass alle sachbearbeiter berücksichtigt werden
        '-> "XY" bewirkt, dass nur die entsprechenden Akten geliefert werden
        Dim strSQLSelect As String = String.Empty
        Dim SQL_Where As String = String.Empty
        ADRInAkte_LiefereSachbearbeiterAktenNeu = Nothing
        Try
            strSQLSelect = "SELECT iAktenjahrgang, iLaufendeNummer, yIDUnterakte, 0 AS AdrRelID, sAktenNummer AS AktenNr, sAktenKurzBezeichnung AS AktenKurz, sAktenBezeichnung AS AktenLang, sAktenSachbearbeiter AS Sachbearbeiter, iReferat AS Referat, dtAnlage AS dtAnlageDatum, sAktenKennzeichen AS KennZeichen  FROM tblAkten "
            Select Case Aktenstatus
                Case AdrInAkte.eAktenstatus.eAbgelegteAkten
                    SQL_Where = " Year(dtAblage) > 1900 And iAblagenummer > 0"
                Case AdrInAkte.eAktenstatus.eLaufendeAkten
                    SQL_Where = " Year(dtAblage) < 1900 And iAblagenummer = 0"
            End Select
            If Not String.IsNullOrEmpty(Sachbearbeiter) Then
                ' " and " is inserted only when a status clause is already present, so a clerk
                ' filter alone still gives valid WHERE text.
                If SQL_Where.Length > 0 Then SQL_Where = SQL_Where & " and "
                ' The clerk is trimmed and single quotes are doubled so the value stays inside the
                ' SQL literal; for example "X'Y " becomes saktensachbearbeiter='X''Y'.
                SQL_Where = SQL_Where & " saktensachbearbeiter='" & Sachbearbeiter.Trim.Replace("'", "''") & "'"
            End If

            If SQL_Where.Length > 0 Then strSQLSelect = strSQLSelect & " where " & SQL_Where

            ADRInAkte_LiefereSachbearbeiterAktenNeu = AdrAktDS.Fill_Data(strSQLSelect, CommandBehavior.CloseConnection)
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & ControlChars.NewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "ADRInAkte_LiefereSachbearbeiterAktenNeu")
        End Try
    End Function

    ''' <summary>
    ''' Copies the reader's current row into a new clsAkte, so the caller must already have called
    ''' Read. sLog records the section being mapped and is shown in the error caption to find the
    ''' failing column. After an error the partly filled object is still returned.
    ''' </summary>
    Private Function clsakte_wrapper(dbreader As DbDataReader) As clsAkte

        Dim sLog As Integer
        Dim myElement As New clsAkte()
        Try
            With dbreader
                sLog = 0
                myElement.sAktennummer = .Item("sAktennummer").ToString.Trim
                myElement.bAkteAusDatenImport = .Item("bAkteAusDatenImport")
                myElement.cAktenumsatz = .Item("caktenumsatz")
                myElement.clsInfoDatei.curSaldoForderung = .Item("cSaldoForderungskonto")
                myElement.clsInfoDatei.curSaldoAktenkonto = .Item("cSaldoAktenkonto")
                myElement.cGegenstandswert = .Item("cGegenstandswert")
                ' Filing dates up to the year 1900 are treated as no filing date, in line with the
                ' status filters above.
                myElement.dtAblagedatum = myElement.DBNull_ToNothing(.Item("dtablage"))
                If myElement.dtAblagedatum.Year <= 1900 Then myElement.dtAblagedatum = Nothing
                sLog = 1
                myElement.dtAnlagedatum = .Item("dtanlage")
                myElement.lAblagenummer = .Item("iablagenummer")
                myElement.lAktenJahrgang = .Item("iaktenjahrgang")
                myElement.sUnterakte = String.Empty
                myElement.sHauptAkteZurUnterakte = String.Empty
                myElement.lLaufendenummer = .Item("iLaufendeNummer")
                ' For a subfile, sHauptAkteZurUnterakte becomes running number and two-digit year;
                ' for example, number 42 in year 2019 gives "42/19".
                If CInt(.Item("yIDUnterakte")) > 0 Then
                    myElement.sUnterakte = .Item("yIDUnterakte").ToString
                    myElement.sHauptAkteZurUnterakte = myElement.lLaufendenummer.ToString & "/" & myElement.lAktenJahrgang.ToString.Substring(2)
                End If
                sLog = 2
                myElement.lAktenTyp = dbreader.Item("yaktenart")
                sLog = 21
                myElement.lAnzahlAuftraggeber = .Item("yanzahlauftraggeber")
                sLog = 22
                myElement.lMindestZeit = .Item("yMindestzeit")
                sLog = 23
                ' Null characters are removed from these texts before they are stored.
                myElement.sGerichtsstand = .Item("sGerichtsstand").ToString.Replace(vbNullChar, "").Trim
                sLog = 24
                myElement.sHonorarschlüssel = .Item("shonorarschlüssel").ToString.Replace(vbNullChar, "")
                sLog = 3
                myElement.sInsolvensverfahrensstatus = .Item("sInsolvensverfahrensstatus").ToString.Trim
                myElement.sMandatsstatus = .Item("sMandatsStatus").ToString.Trim
                myElement.sVerfahrensstatus = .Item("sVerfahrensStatus").ToString.Trim
                myElement.clsInfoDatei.sBemerkung = .Item("sAktenstand").ToString.Trim
                myElement.clsInfoDatei.sGeplanteFolgeaktion = .Item("sKünftigeAktion").ToString.Trim
                myElement.sAktenkurzbezeichnung_1 = .Item("saktenkurzbezeichnung").ToString.Trim
                sLog = 4
                myElement.sAktenlangbezeichnung_1 = .Item("saktenbezeichnung").ToString.Trim

                ' Only the text before the first tab is kept. Without "A" in RADat(607), values
                ' longer than one character are cleared and single characters are uppercased.
                ' After trimming, exactly "N" marks a notary file; for example, "N" followed by a
                ' tab and more text gives bNotarAkte True.
                myElement.sAktenkennzeichen = .Item("saktenkennzeichen").ToString.Split(vbTab)(0)
                If Not RARuntime.Instance.RADat(607).Contains("A") Then
                    'nur Notarakten
                    If myElement.sAktenkennzeichen.Length > 1 Then myElement.sAktenkennzeichen = String.Empty
                    If myElement.sAktenkennzeichen.Length > 0 Then myElement.sAktenkennzeichen = myElement.sAktenkennzeichen.ToUpper()
                End If
                myElement.sAktenkennzeichen = myElement.sAktenkennzeichen.Trim
                If myElement.sAktenkennzeichen = "N" Then
                    myElement.bNotarAkte = True
                Else
                    myElement.bNotarAkte = False
                End If
                myElement.sAktenArt = myElement.sAktenkennzeichen
                myElement.sAktenNotiz = .Item("sAktenNotiz").ToString
                sLog = 5
                myElement.sAktensachbearbeiter = .Item("sAktensachbearbeiter").ToString.Trim
                myElement.lReferat = .Item("ireferat")
                myElement.sVorsteuerabzug = String.Empty
                myElement.sUnterAkteZurHauptakte = String.Empty
                sLog = 6
                myElement.sAktenStandort = .Item("sAktenStandort").ToString.Trim
                myElement.sAktenBemerkung = .Item("sbemerkung").ToString.Trim
                myElement.OnlineAufschlagArt = .Item("yonlineAufschlagart")
                myElement.dOnlineAufschlag = .Item("cOnlineAufschlag")
                myElement.bHonorarVereinbarung = .Item("bHonorarvereinbarung")
                myElement.bWebAkte = .Item("bwebakte")
                myElement.sDezernat = .Item("sDezernat").ToString.Trim
                sLog = 7
                myElement.sdiktatzeichenerfasser = .Item("sDiktatzeichenersteller").ToString.Trim
                ' A missing note colour is stored as 0 instead of DBNull.
                If IsDBNull(.Item("iFarbeAktennotiz")) Then
                    myElement.lFarbeAktennotiz = 0
                Else
                    myElement.lFarbeAktennotiz = .Item("iFarbeAktennotiz")
                End If
                myElement.bRSVDeckungszusage = .Item("bRSVDeckungszusage")
                myElement.dtHonorarvereinbarung = myElement.DBNull_ToNothing(.Item("dtHonorarvereinbarung"))
                'neu in TblAkten für nationale Fremdwährungen
                Try
                    myElement.sWaehrung = myElement.DBNull_ToNothing(.Item("sWaehrung")).ToString.Trim
                Catch
                End Try
                Try
                    myElement.sAktenBezeichnungZusatz = .Item("sAktenBezeichnungZusatz").ToString.Trim
                Catch
                End Try

                Try
                    ' For UserAdressnummer 49999 these three fields are not read and keep their
                    ' defaults.
                    If Not galvolin.common.ramain.RARuntime.Instance.UserAdressnummer = 49999 Then myElement.dtEAkteArchivierung = .Item("dtEAkteArchivierung")
                Catch
                End Try
                Try
                    If Not galvolin.common.ramain.RARuntime.Instance.UserAdressnummer = 49999 Then myElement.lAufbewahrungsfrist = .Item("lAufbewahrungsfrist")
                Catch
                End Try
                Try
                    If Not galvolin.common.ramain.RARuntime.Instance.UserAdressnummer = 49999 Then myElement.bLoeschschutz = .Item("bLoeschschutz")
                Catch
                End Try
                Try
                    myElement.lPruefungGwG = .Item("lPruefungGwG")
                Catch
                End Try
                Try
                    myElement.sPasswort = .Item("sPasswort").ToString
                Catch
                End Try
                sLog = 8
                ' dtAblagedatum was already cleared for years up to 1900, so either a real filing
                ' date or a filing number marks the file as filed; this line only ever sets the
                ' flag to True.
                If (myElement.dtAblagedatum.Year > 1900) Or (myElement.lAblagenummer > 0) Then myElement.bAkteIstAbgelegt = True
                ' Only the local ByVal parameter is cleared; the caller's reader stays open and
                ' keeps its position.
                dbreader = Nothing
                ' A non-empty fee key forces bHonorarVereinbarung to True even when the column
                ' said False.
                If Not String.IsNullOrEmpty(myElement.sHonorarschlüssel) AndAlso myElement.bHonorarVereinbarung = False Then
                    myElement.bHonorarVereinbarung = True
                End If
            End With
        Catch ex As Exception
            ' The caption carries the file number read so far and the sLog section, which shows
            ' roughly which column failed.
            MsgBox(String.Concat(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString), MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "clsAkte_wrapper bei Akte: " & myElement.sAktennummer & " Abschnitt: " & sLog.ToString())
        End Try
        Return myElement
    End Function

End Class
