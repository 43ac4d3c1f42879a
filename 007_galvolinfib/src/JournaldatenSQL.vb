''' <summary>
''' Loads financial journal data from the SQL tables tblFibuHaupt and tblFibuTeil through a
''' clsFunktionenAccess_SQL helper, which each constructor creates. listBuchungsjahre reads the
''' distinct booking years. journalFillBinary runs one large SELECT for a single year and loads the
''' rows into the JournalTab of the FibuDataset held in m_FibuDS. That dataset has to be assigned
''' through afibuds before journalFillBinary runs, because the method uses m_FibuDS directly.
''' </summary>
Public Class JournaldatenSQL
    Implements iJournaldaten
    Private m_FibuDS As FibuDataset
    Private filePath As String
    Private clsSql As clsFunktionenAccess_SQL
    Dim _DataCheckErrMsg As Boolean

    Private Property afibuds As FibuDataset Implements iJournaldaten.afibuds
        Get
            Return m_FibuDS
        End Get
        Set(value As FibuDataset)
            m_FibuDS = value
        End Set
    End Property


    Public WriteOnly Property poolPath As String Implements iJournaldaten.poolPath

        Set(value As String)
            filePath = value
        End Set
    End Property

    Private Property DataCheckErrMsg As Boolean Implements iJournaldaten.DataCheckErrMsg
        Get
            Return _DataCheckErrMsg
        End Get
        Set(value As Boolean)
            _DataCheckErrMsg = value
        End Set
    End Property

    Sub New(aFilePath As String)

        filePath = aFilePath
        clsSql = New clsFunktionenAccess_SQL
    End Sub

    Public Sub New()

        ' Without an explicit path, the pool path is taken from the RAPlatz of the runtime
        ' singleton.
        filePath = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath
        clsSql = New clsFunktionenAccess_SQL
    End Sub

    Public Function listBuchungsjahre(theFilePath As String, Optional iStartJahr As Integer = 0) As String() Implements iJournaldaten.listBuchungsjahre
        Dim sJahreListe As New List(Of String)

        Dim theSqlReader As System.Data.Common.DbDataReader = clsSql.Fill_Data("SELECT DISTINCT year(dtbuchungsdatum) as iBuchjahr FROM tblFibuHaupt ORDER BY iBuchjahr")

        If theSqlReader.HasRows Then
            While theSqlReader.Read
                ' Years come back as strings and are compared through Val, so the default
                ' iStartJahr of 0 keeps every year. The query orders them ascending, so the
                ' returned array is sorted.
                If Val(theSqlReader("iBuchjahr").ToString) >= iStartJahr Then
                    sJahreListe.Add(theSqlReader("iBuchjahr").ToString)
                End If
            End While
        End If
        theSqlReader.Close()

        Return sJahreListe.ToArray
    End Function
    Public Function journalFillBinary(theBuchungsjahr As String, Optional bDatasetLöschen As Boolean = True, Optional bDatenprüfen As Boolean = False, _
                          Optional bKeineMeldungOhneFehler As Boolean = True, Optional Gruppensumme As clsFunktionen.eJournalGruppensummen =
                          clsFunktionen.eJournalGruppensummen.Keine, Optional sAlternativerPoolPath As String = "") As Boolean Implements iJournaldaten.journalFillBinary
        Dim sZusatzFelder As String = String.Empty
        Dim sZusatzTable As String = String.Empty
        Dim iBuchungsjahr As Integer
        ' A year that does not parse leaves iBuchungsjahr at 0, and the WHERE clause then filters
        ' on year 0.
        Integer.TryParse(theBuchungsjahr, iBuchungsjahr)
        ' The connection is switched only when an alternative pool is given, and it is reset after
        ' the load further down.
        If sAlternativerPoolPath.Length > 0 Then
            clsSql.ChangeConnection = sAlternativerPoolPath
        End If
        ' Account columns are padded to four characters, so account 12 gives '0012', and style 104
        ' formats the date as dd.mm.yyyy. Net amounts subtract the VAT only when that side is
        ' nonzero: a line with Einnahmen 119 and VAT 19 yields EinnahmeNetto 100 and Ausgabenetto
        ' 0. For Belegnummer 'D0503', AuszugNummer takes 'D05', drops the D and converts it to 5,
        ' while BlattNummer takes '03' as 3. When lRechnungsnummer is 0, nothing is appended to
        ' Buchungstext_sicher, and the outer RTRIM removes the trailing blank.
        Dim sSQL As String = "SELECT RIGHT('0000' + RTRIM(tblFibuHaupt.iFinanzKonto), 4) AS Fiko, " +
            "RTRIM(tblFibuHaupt.sBelegnummer) AS Beleg, CONVERT(nchar(10), tblFibuHaupt.dtBuchungsdatum, 104) AS Datum, " +
            "RTRIM(tblFibuTeil.sAktennummer) AS AktenNummer, RTRIM(tblFibuHaupt.sBuchungstext)" + sZusatzFelder.Trim + " AS Buchtext, rtrim(RTRIM(tblFibuHaupt.sBuchungstext) + ' ' + case when tblFibuTeil.lRechnungsnummer=0 then '' else str(tblFibuTeil.lRechnungsnummer,10,0) end)" + sZusatzFelder.Trim + " AS Buchungstext_sicher, " +
            "CASE WHEN tblFibuTeil.cAusgaben = 0 THEN 0 ELSE tblFibuTeil.cAusgaben - tblFibuTeil.cMwStBetrag END AS Ausgabenetto, " +
            "CASE WHEN tblFibuTeil.cEinnahmen = 0 THEN 0 ELSE (tblFibuTeil.cEinnahmen - tblFibuTeil.cMwStBetrag) END AS EinnahmeNetto, " +
            "RIGHT('0000' + RTRIM(tblFibuTeil.iSachkonto), 4) AS Sako, RTRIM(tblFibuTeil.sSachbearbeiter) AS SB, " +
            "dbo.fn_FormatMoney(tblFibuTeil.cMwStSatz) AS MWStSatz, " +
            "(tblFibuTeil.cMwStBetrag) AS MwStBetrag, RTRIM(tblFibuHaupt.sDiktatzeichen) AS Diktatzeichen, " +
            "(tblFibuTeil.cAusgaben + tblFibuTeil.cEinnahmen) AS BetragBrutto, " +
            "tblFibuTeil.cAusgaben + tblFibuTeil.cEinnahmen - tblFibuTeil.cMwStBetrag AS BetragNetto, " +
            "tblFibuTeil.cAusgaben AS AusgabeBrutto, " +
            "'' as AktKurzBez, " +
            "'' as sBetreffMandant, " +
            "'' as sBetreffGegner, " +
            "'' as sBetreffRSV, " +
            "tblFibuTeil.cEinnahmen AS EinnahmeBrutto, " +
            "CASE WHEN tblFibuTeil.cEinnahmen <> 0 THEN 'H' ELSE 'S' " +
            "END AS HabenSoll, tblFibuTeil.cEinnahmen-tblFibuTeil.cAusgaben AS AuszugBetrag, convert(int,replace(SUBSTRING(tblFibuHaupt.sBelegnummer, 1, 3),'D','')) AS AuszugNummer, " +
            "convert(int,SUBSTRING(tblFibuHaupt.sBelegnummer, 4, 2)) AS BlattNummer, " +
            "'' AS sSozien, tblFibuTeil.dAktennummer AS SortAkte, tblFibuHaupt.ID as ID,bSoziengebucht, " +
            "'W' as sortASc, 'W' as sortDesc, '' as Poolpath, year(tblFibuHaupt.dtbuchungsdatum) as sJahrgang  "


        ' The inner join yields one row per tblFibuTeil line, and lines with iSachkonto 0 or less
        ' are left out.
        sSQL = sSQL + " FROM tblFibuHaupt INNER JOIN tblFibuTeil ON tblFibuHaupt.ID = tblFibuTeil.tblFiBuHaupt_ID" +
            sZusatzTable.Trim + " WHERE  tblFibuTeil.iSachkonto > 0 AND YEAR(dtBuchungsdatum)=" + iBuchungsjahr.ToString
        Dim dr As System.Data.Common.DbDataReader = clsSql.Fill_Data(sSQL)
        ' Without clearing, the loaded rows are added to whatever JournalTab already holds, so
        ' several calls can gather several years into one table.
        If bDatasetLöschen Then
            m_FibuDS.JournalTab.Clear()
        End If
        m_FibuDS.JournalTab.Load(dr)
        dr.Close()
        If sAlternativerPoolPath.Length > 0 Then
            clsSql.ChangeConnection = ""
        End If
        Return True
    End Function

End Class
