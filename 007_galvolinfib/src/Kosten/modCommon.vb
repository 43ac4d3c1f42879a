' Helpers shared by the Kosten code. InitGlobalVars fills global settings from the RAMain runtime,
' and a single SQL Server connection is opened on first use, creating the database and the Kosten
' tables when they are missing. Akte numbers such as 123/05-2 are converted to and from numeric
' keys in several layouts, and time entries are written to and read from the ZHII database. Every
' connection property, TableExist and the ZHII routines share the one field m_connFK, so whichever
' connects first decides the database later callers get until DisconnectServer clears it.
' LockWrite keeps one lock at a time, and GetChecksum builds its CRC-32 table once per process.
Imports System.Text
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace Kosten
Public Module modCommon
    Public Const APP_INI_NAME As String = "Kosten.ini"

    ''' <summary>
    ''' Lock helper used by LockWrite, which creates it when it is first needed and drops it when
    ''' called with bTerminate.
    ''' </summary>
    Public FileLock As galvolin.stm.SperrenClass
    ''' <summary>
    ''' Chosen by InitGlobalVars from runtime settings.
    ''' </summary>
    Public Enum eDataSource
        dsFileSystem
        dsSQLServer
        dsCloud
        dsSQLite
    End Enum
    ' Result of SaveToZHII, added by the callers to their count of saved records.
    Public Enum eDBErrors
        spSuccess = 1
        spNoResult = 0
        ''' <summary>
        ''' spNoSBFound has the same value 0 as spNoResult, so a caller adding the result to its
        ''' count cannot tell an unknown SB from a failed write.
        ''' </summary>
        spNoSBFound = spNoResult
    End Enum
    ''' <summary>
    ''' Runtime singleton behind every setting, path and licence lookup here; it must already be
    ''' usable when the module initialises, because g_bSQLAkten reads it at that point.
    ''' </summary>
    Public RAMain As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance

    Public colSachbearbeiter As New galvolin.stm.Sachbearbeiter.colSachbearbeiter

    ''' <summary>
    ''' Stays 1 until InitGlobalVars sets it to 1 or 2.
    ''' </summary>
    Public g_yFiBu As Byte = 1

    Public g_eDataSource As eDataSource
    ''' <summary>
    ''' Read once when the module initialises; it picks the numeric layout used by AkteToVal and
    ''' sDblToAkte, so both see the same value and round trips match.
    ''' </summary>
    Public g_bSQLAkten As Boolean = RAMain.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.SQLAkten)
    Public g_bIstEuroZeit As Boolean
    Public g_sEuro As String

    ''' <summary>
    ''' The data-source tests run in order and the first match wins: a setting containing "N"
    ''' selects SQLite even when the SQL Server or cloud test would also match, and the file system
    ''' is the fallback. On a mobile box the SQL Server test fails even when its setting matches,
    ''' which leaves the decision to the cloud test.
    ''' </summary>
    Public Sub InitGlobalVars()
        If RAMain.get_RADat(697).Contains("N") Then
            g_eDataSource = eDataSource.dsSQLite
        ElseIf RAMain.get_RADat(638).Contains("KKK") And Not RAMain.RAPlatz.IsMobileBox Then
            g_eDataSource = eDataSource.dsSQLServer
        ElseIf RAMain.get_RADat(671).Contains("KKK") Then
            g_eDataSource = eDataSource.dsCloud
        Else
            g_eDataSource = eDataSource.dsFileSystem
        End If
        ' An empty user setting falls back to " EUR" with a leading space, so the value can be
        ' appended directly after an amount.
        If RAMain.RABenutzer.sEuroZeichen.Length > 0 Then
            g_sEuro = RAMain.RABenutzer.sEuroZeichen
        Else
            g_sEuro = " EUR"
        End If
        g_bIstEuroZeit = RAMain.RAIstEuroZeit
        ' The flag is set before RAFibu_Zwei_aktiv is asked, so that check runs with it in place.
        RAMain.RAbFibu_Zwei_ohne_Meldung = True
        If RAMain.RAFibu_Zwei_aktiv(False) Then
            g_yFiBu = 2
        Else
            g_yFiBu = 1
        End If
    End Sub

    ''' <summary>
    ''' Pool name of the current shared connection; an empty name means ConnectServer derives the
    ''' suffix from the paths.
    ''' </summary>
    Private _poolname As String = String.Empty
    ''' <summary>
    ''' Connects on first use and reconnects whenever the pool name differs from the last one; the
    ''' comparison is case-sensitive, so "P2" followed by "p2" closes and reopens the connection.
    ''' </summary>
    Public ReadOnly Property connKosten(poolname As String) As SqlConnection
        Get
            If m_connFK Is Nothing Then
                _poolname = poolname
                ConnectServer()
            ElseIf Not _poolname.Equals(poolname) Then
                _poolname = poolname
                DisconnectServer()
                ConnectServer()
            End If
            Return m_connFK
        End Get
    End Property

    ''' <summary>
    ''' Reuses whatever connection is open, whatever pool it belongs to; only when none exists does
    ''' it connect, using the pool name kept from the last named call.
    ''' </summary>
    Public ReadOnly Property connKosten As SqlConnection
        Get
            If m_connFK Is Nothing Then
                ConnectServer()
            End If
            Return m_connFK
        End Get
    End Property

    ''' <summary>
    ''' Opens the ra2010sql database only when no shared connection exists, with the same pool
    ''' suffix rules as ConnectServer; an already open connection is returned as it is, whatever
    ''' database it was opened on.
    ''' </summary>
    Public ReadOnly Property connZHII As SqlConnection
        Get
            If m_connFK Is Nothing Then
                ConnectServer("ra2010sql")
            End If
            Return m_connFK
        End Get
    End Property
    ''' <summary>
    ''' Closes the shared connection if it is open and clears the field, so the next property access
    ''' builds a fresh one.
    ''' </summary>
    Public Function DisconnectServer() As Boolean
        If Not m_connFK Is Nothing Then
            If ((m_connFK.State And ConnectionState.Open) = ConnectionState.Open) Then
                m_connFK.Close()
            End If
            m_connFK = Nothing
        End If
    End Function
    ''' <summary>
    ''' When a connection exists, nothing is done. Otherwise it builds the database name, makes sure
    ''' the database and tables exist, and only then creates and opens m_connFK. This order matters
    ''' because TableExist assigns m_connFK itself and leaves it closed. Exceptions from Open reach
    ''' the caller.
    ''' </summary>
    Private Function ConnectServer(Optional ByVal sDBName As String = DatabaseName) As Boolean
        Dim bResult As Boolean = False

        If m_connFK Is Nothing = False Then
            bResult = True ' Verbindung besteht noch
        Else ' eine neue Verbindung herstellen
            ' Without a pool name, a pool path that differs from the data path appends '_' plus
            ' the last folder of the pool path. A named pool other than 'hauptpool' (any case)
            ' appends '_' plus the name, so pool 'P2' gives SELVOLIO_P2.
            If String.IsNullOrEmpty(_poolname) Then
                If RAMain.RAPlatz.sPoolPath.ToLower <> RAMain.RAPlatz.sDatPath.ToLower Then
                    sDBName &= "_" & Mid$(RAMain.RAPlatz.sPoolPath, InStrRev(RAMain.RAPlatz.sPoolPath, "\") + 1)
                End If
            ElseIf Not _poolname.ToLower.Equals("hauptpool") Then
                sDBName &= "_" & _poolname
            End If

            CreateDBandTableifnotExist(RAMain.RAPlatz.sSQLServerName, sDBName)

            ' Authentication follows the workplace setting: Windows integrated security, or a SQL
            ' login with the stored user name and password.
            Dim sConnectstr As String = "Data Source=" & RAMain.RAPlatz.sSQLServerName & ";Initial Catalog=" & sDBName & ";"
            If RAMain.RAPlatz.SQLAuthentifizierungsMode = galvolin.common.contracts.RASQLAuthentifizierung.IntegratedSecurity Then
                sConnectstr &= "Integrated Security=SSPI;Persist Security Info=False"
            Else
                sConnectstr &= "Integrated Security=false;User ID=" & RAMain.RAPlatz.sSQLServerBenutzer & ";Password=" & RAMain.RAPlatz.sSQLServerPWD
            End If

            m_connFK = New SqlConnection(sConnectstr)
            m_connFK.Open()
            bResult = True
        End If
        Return bResult
    End Function


    ''' <summary>
    ''' Default database name; ConnectServer may add a pool suffix to it, and the setup scripts
    ''' treat it as the text to replace.
    ''' </summary>
    Const DatabaseName As String = "SELVOLIO"

    ''' <summary>
    ''' The single connection shared by every connection property and ZHII routine in this module.
    ''' </summary>
    Private m_connFK As SqlConnection
    ''' <summary>
    ''' Creates the database from the setup script when it is missing, then runs the Kosten script
    ''' when tblKosten is absent, so an existing database that lacks those tables is completed too.
    ''' </summary>
    Public Sub CreateDBandTableifnotExist(ByVal server As String, ByVal sDatabaseName As String)
        Dim db As New galvolin.common.database.MSSQLFunktionen
        If Not db.DatabaseExists(sDatabaseName) Then
            db.CreateDatabase(sDatabaseName)

            Dim objReader2 As New System.IO.StreamReader(RAMain.RAPlatz.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\SELVOLIO.SQL", System.Text.Encoding.Default)
            Dim sSql = New StringBuilder(objReader2.ReadToEnd)
            objReader2.Close()
            ' When the pool and data paths differ (case-insensitive), every occurrence of the
            ' default name in the script is replaced by the actual database name, including
            ' occurrences inside longer identifiers.
            If RAMain.RAPlatz.sPoolPath.ToUpper <> RAMain.RAPlatz.sDatPath.ToUpper Then
                sSql = sSql.Replace(DatabaseName, sDatabaseName)
            End If
            Dim regEx As New Regex("^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Dim x = regEx.Split(sSql.ToString)
            ' The whole script text goes to ExecuteScript in one call, and logins are then created
            ' for the new database.
            db.ExecuteScript(sDatabaseName, sSql.ToString)
            db.CreateDatabaseLogins(sDatabaseName)
        End If
        If Not TableExist("tblKosten", sDatabaseName) Then
            CreateKostenTableifNotExist(server, sDatabaseName)
        End If

    End Sub
    ''' <summary>
    ''' Opens its own connection with the same server and authentication as ConnectServer, stores it
    ''' in m_connFK and closes it before returning, so any connection held there before is replaced
    ''' by a closed one.
    ''' </summary>
    Public Function TableExist(ByVal tblName As String, ByVal sDBName As String) As Boolean
        Dim sConnectstr As String = "Data Source=" & RAMain.RAPlatz.sSQLServerName & ";Initial Catalog=" & sDBName & ";"
        If RAMain.RAPlatz.SQLAuthentifizierungsMode = galvolin.common.contracts.RASQLAuthentifizierung.IntegratedSecurity Then
            sConnectstr &= "Integrated Security=SSPI;Persist Security Info=False"
        Else
            sConnectstr &= "Integrated Security=false;User ID=" & RAMain.RAPlatz.sSQLServerBenutzer & ";Password=" & RAMain.RAPlatz.sSQLServerPWD
        End If

        m_connFK = New SqlConnection(sConnectstr)
        With m_connFK
            .Open()
            ' Get a list of tables.  
            Dim restrictions(3) As String
            restrictions(2) = tblName
            Dim dtTables As DataTable = m_connFK.GetSchema("Tables", restrictions)

            If dtTables.Rows.Count = 0 Then
                TableExist = False
            Else
                TableExist = True
            End If
            dtTables.Dispose()
            .Close()
        End With
    End Function


    ''' <summary>
    ''' Runs the Kosten table script with the same name replacement as the database script; the
    ''' GRANT statements on tblKosten and tblKostenDetails run only when ExecuteScript reports
    ''' success.
    ''' </summary>
    Public Sub CreateKostenTableifNotExist(ByVal server As String, ByVal sDatabaseName As String)
        Dim db As New galvolin.common.database.MSSQLFunktionen
        Dim objReader2 As New System.IO.StreamReader(RAMain.RAPlatz.sNetRAPath & "\winexe\SQL_SCR\Kosten\Kosten.sql", System.Text.Encoding.Default)
        Dim sSql = New StringBuilder(objReader2.ReadToEnd)
        objReader2.Close()
        If RAMain.RAPlatz.sPoolPath.ToUpper <> RAMain.RAPlatz.sDatPath.ToUpper Then
            sSql = sSql.Replace(DatabaseName, sDatabaseName)
        End If

        Dim regEx As New Regex("^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        Dim x = regEx.Split(sSql.ToString)
        If db.ExecuteScript(sDatabaseName, sSql.ToString) Then
            db.ExecuteScript(sDatabaseName, "GRANT REFERENCES, SELECT, INSERT, DELETE, UPDATE ON tblKosten TO SELVOLIO")
            db.ExecuteScript(sDatabaseName, "GRANT REFERENCES, SELECT, INSERT, DELETE, UPDATE ON tblKosten TO appSELVOLIO")
            db.ExecuteScript(sDatabaseName, "GRANT REFERENCES, SELECT, INSERT, DELETE, UPDATE ON tblKostenDetails TO SELVOLIO")
            db.ExecuteScript(sDatabaseName, "GRANT REFERENCES, SELECT, INSERT, DELETE, UPDATE ON tblKostenDetails TO appSELVOLIO")
        End If
    End Sub
    ''' <summary>
    ''' Text without a slash returns 0, the function's default value. Otherwise the running number
    ''' comes before the slash, the year after it, and an optional suffix follows a dash.
    ''' </summary>
    Public Function AkteToVal(ByVal sAktenNr As String) As Int32
        If sAktenNr.Contains("/") Then
            Dim sAkte As String() = sAktenNr.Split("/")
            Dim lLaufNr As Int32 = Int32.Parse("0" & sAkte(sAkte.GetLowerBound(0)))
            Dim sJahrZehnte = Split(sAkte(sAkte.GetUpperBound(0)), "-")
            ' Only the last two year digits count, and they are shifted so 50..99 map to 0..49 and
            ' 0..49 map to 50..99: year 05 gives 55 and year 98 gives 48, so later years sort
            ' higher.
            Dim lJahr As Int32 = Int32.Parse("0" & sJahrZehnte(sJahrZehnte.GetLowerBound(0))) Mod 100
            lJahr += If(lJahr < 50, 100, 0) - 50
            ' For 123/05-2 with g_bSQLAkten: 55*10000000 + 123*100 = 550012300, plus suffix 2
            ' gives 550012302. Otherwise (55*1000000 + 123)*10 = 550001230, plus 2 gives
            ' 550001232. The SQL layout leaves two suffix digits and five running-number digits;
            ' the other leaves one and six.
            If g_bSQLAkten Then
                AkteToVal = lJahr * 10000000 + lLaufNr * 100
            Else
                AkteToVal = (lJahr * 1000000 + lLaufNr) * 10
            End If
            If sJahrZehnte.GetUpperBound(0) > 0 Then
                ' Byte.Parse throws for a suffix above 255 or one with non-digits. A suffix above
                ' 9 in the older layout, or above 99 in the SQL one, carries into the
                ' running-number digits.
                AkteToVal += Byte.Parse("0" & sJahrZehnte(sJahrZehnte.GetUpperBound(0)))
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the Int32 from AkteToVal unchanged.
    ''' </summary>
    Public Function dAkteToDbl(ByVal sAktenNr As String) As Int32
        Return AkteToVal(sAktenNr)
    End Function
    ''' <summary>
    ''' Reverses AkteToVal for the layout chosen by g_bSQLAkten; zero or negative input returns
    ''' Nothing.
    ''' </summary>
    Public Function sDblToAkte(ByVal dValue As Double) As String
        If dValue > 0 Then
            Dim lLaufnummer As Int32, Jahr As Short, Zehntelstellen As Byte
            ' Undoes the year shift: 550012302 gives Fix(55.0012302) + 50 = 105, minus 100 = 5,
            ' printed as "05".
            Jahr = Fix(dValue / 10000000) + 50
            Jahr -= If(Jahr < 100, 0, 100)
            If g_bSQLAkten Then
                ' Removes the year part: Fix(5500123.02) - 55*100000 = 123, and the remainder
                ' below 100 is suffix 2, giving "123/05-2". A zero suffix adds no dash.
                lLaufnummer = Fix(dValue / 100) - Fix(dValue / 10000000) * 100000
            Else
                lLaufnummer = Fix(dValue / 10) - Fix(dValue / 10000000) * 1000000
            End If
            If g_bSQLAkten Then
                Zehntelstellen = dValue - Fix(dValue / 100) * 100
            Else
                Zehntelstellen = dValue - Fix(dValue / 10) * 10
            End If
            sDblToAkte = lLaufnummer & "/" & Jahr.ToString("00") & If(Zehntelstellen > 0, "-" & Zehntelstellen, "")
        End If
    End Function
    ''' <summary>
    ''' Reads a share written as whole/thousandths: "3/250" gives 3.25. Text without a slash counts
    ''' as thousandths on top of 1, so "250" gives 1.25 and an empty string 1.0. Non-numeric parts
    ''' throw.
    ''' </summary>
    Public Function AnteilToSingle(ByVal sAnteil As String) As Single
        Dim anteilFloat As Single = 0
        If sAnteil.Contains("/") Then
            Dim anteil As String() = sAnteil.Split("/")
            anteilFloat = CSng(CLng(anteil(LBound(anteil))) + (CLng(anteil(UBound(anteil))) / 1000))
        Else
            anteilFloat = CSng(1 + (Int32.Parse("0" & sAnteil) / 1000))
        End If
        Return anteilFloat
    End Function
    ''' <summary>
    ''' Reverses AnteilToSingle: "3.25" gives "3/250". Or evaluates both parses, so when the text
    ''' also parses with its dots turned into commas, that second value is the one kept. Values at
    ''' or below 0.001 become 1.001, which prints as "1/1", and unparseable text also gives "1/1".
    ''' </summary>
    Public Function AnteilFromSingle(ByVal value As String) As String
        Dim result As String
        Dim anteil As Single = 0
        If Single.TryParse(value, anteil) Or Single.TryParse(value.Replace(".", ","), anteil) Then
            If anteil <= 0.001 Then anteil = 1.001
            result = Math.Floor(anteil).ToString & "/" & Math.Round((anteil - Math.Floor(anteil)) * 1000).ToString
        Else
            result = "1/1"
        End If
        Return result
    End Function
    ''' <summary>
    ''' Rounds halves away from zero instead of using Math.Round's default banker's rounding: 2.345
    ''' to two places gives 2.35, and -2.345 gives -2.35.
    ''' </summary>
    Public Function RoundKfm(ByVal Value As Decimal, ByVal decimals As Integer) As Decimal
        Return Math.Round(Value, decimals, MidpointRounding.AwayFromZero)
    End Function
    ''' <summary>
    ''' Searches all cost types for a key that matches without regard to case and copies the first
    ''' hit; an unknown key yields a default-type entry that keeps the key and has empty text.
    ''' </summary>
    Public Function getKostenArt(ByVal key As String) As clsKostenArt
        Dim result = From Item In New clsKostenArten(eKostenArt.dtAlle) Where Item.sKey.ToLower = key.ToLower Select Item.eType, Item.eSubType, Item.sKey, Item.sText
        If result.Count > 0 Then
            With result(0)
                Return New clsKostenArt(.eType, .eSubType, .sKey, .sText)
            End With
        Else
            Return New clsKostenArt(eKostenArt.dtDefault, eKostenUnterart.dtsDefault, key, String.Empty)
        End If
    End Function
    ''' <summary>
    ''' A new GUID in its 36-character hyphenated form.
    ''' </summary>
    Public Function getGUID() As String
        Return Guid.NewGuid().ToString
    End Function
    ''' <summary>
    ''' The running executable's file name without its folder.
    ''' </summary>
    Public Function getExeName() As String
        Dim exename = Application.ExecutablePath
        Return exename.Substring(exename.LastIndexOf("\") + 1)
    End Function
    ''' <summary>
    ''' Week number under the current culture's week rule and first day of the week, returned as
    ''' text.
    ''' </summary>
    Public Function getKW(ByVal dat As DateTime) As String
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        Return ci.Calendar.GetWeekOfYear(dat, ci.DateTimeFormat.CalendarWeekRule, ci.DateTimeFormat.FirstDayOfWeek).ToString
    End Function
    Public Function getUsername() As String
        Return galvolin.common.ramain.RARuntime.Instance.RABenutzer.sName
    End Function
    ''' <summary>
    ''' Wraps the text in double quotes and leaves its content unchanged.
    ''' </summary>
    Public Function addDoubleQuotes(ByVal s As String) As String
        Return """" & s & """"
    End Function
    ''' <summary>
    ''' Zero shows as blank; other values get two decimals in the current culture, so 3.5 shows as
    ''' 3.50 or 3,50.
    ''' </summary>
    Public Function ToDisplayValue(ByVal value As Decimal) As String
        Return If(value = 0, String.Empty, value.ToString("F2"))
    End Function
    Public Function MwST_fuer_Datum(ByVal Datum As Date) As Single     '08.06.2005
        Dim iJahr As Integer

        iJahr = Datum.Year
        iJahr = Year(Datum)
        ' Two-digit years are widened: below 40 into the 2000s, otherwise into the 1900s, so year
        ' 5 becomes 2005 and year 85 becomes 1985.
        If iJahr < 100 Then
            If iJahr < 40 Then
                iJahr += 2000
            Else
                iJahr += 1900
            End If
            Datum = New Date(iJahr, Datum.Month, Datum.Day)
        End If

        ' The cases are tested top to bottom, so each date gets the rate of the first cutoff it
        ' lies before; dates after the last cutoff get 19.
        Select Case Datum
            Case Is < #1/1/1978# ' VOR 78:11%
                DateSerial(1978, 1, 1)
                Return 11
            Case Is < #7/1/1979# ' 1.1.1978 - 30.6.1979: 12%
                Return 12
            Case Is < #7/1/1983# ' vom 01.07.1979 bis 30.06.1983 13%
                Return 13
            Case Is < #1/1/1993# ' vom 01.07.1983 bis 31.12.1992 14%
                Return 14
            Case Is < #4/1/1998# ' 1.1.1993 - 31.3.1998
                Return 15
            Case Is < #1/1/2007# ' 1.4.1998 - 31.12.2006: 16%
                Return 16
            Case Else
                Return 19
        End Select
    End Function
    ''' <summary>
    ''' Returns 0.3 for dates after the cutoff and 0.27 otherwise. The literal is midnight, so any
    ''' time later on the cutoff day already counts as after it.
    ''' </summary>
    Public Function KMSatzFuerDatum(ByVal datum As Date) As Decimal
        If datum > #6/30/2004# Then
            Return 0.3D
        Else
            Return 0.27D
        End If
    End Function
    ''' <summary>
    ''' The list, keyed by sID, works as a cache. On a miss with a non-empty number, the details are
    ''' loaded through AktenRoutinen and appended, so later calls skip the network read. An Akte
    ''' that fails to load, or an empty number, returns an empty structure, is not cached and is
    ''' read again on the next call.
    ''' </summary>
    Public Function GetAktenInfo(ByRef lstAktenDetails As List(Of strucAktenDetails), ByVal sAkte As String, ByRef AktenRoutinen As galvolin.stm.clsAktenroutinen) As strucAktenDetails
        Dim index As Integer = lstAktenDetails.FindIndex(Function(x) x.sID = sAkte)
        If index = -1 And sAkte.Length > 0 Then
            Dim akt = AktenRoutinen.getakte_net(sAkte, galvolin.stm.clsAktenroutinen.raEnumlleseart.Netzwerk, False)
            If akt.sAktennummer IsNot Nothing AndAlso akt.sAktennummer.Length > 0 Then
                Dim AkteDetail As New strucAktenDetails
                With AkteDetail
                    .sID = sAkte
                    .sKurzBez = akt.sAktenkurzbezeichnung
                    .sLangBez = akt.sAktenlangbezeichnung
                    .sSB = akt.sAktensachbearbeiter
                    .iRef = akt.lReferat
                    .dtAnlage = akt.dtAnlagedatum
                    .iAblageNr = akt.lAblagenummer
                    .iMindestzeit = akt.lMindestZeit
                    ' The Mandant is the first participant of that type; its address number
                    ' supplies sMdtName through the address lookup.
                    .iMdtAdr = akt.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.Mandant, 1).lAdressnummer
                    Dim addr As New galvolin.stm.AdressenClass
                    Dim adresse As galvolin.stm.Adresse = Nothing
                    addr.GetAdresse(.iMdtAdr.ToString, adresse, "", "", True, False)
                    .sMdtName = adresse.Nach_Vorname
                End With
                lstAktenDetails.Add(AkteDetail)
                index = lstAktenDetails.Count - 1
            End If
        End If
        If index = -1 Then
            Return New strucAktenDetails
        Else
            Return lstAktenDetails(index)
        End If
    End Function
    ''' <summary>
    ''' Formats minutes as hours and minutes: 135 gives "2 h 15", 120 gives "2 h", 45 gives "45",
    ''' and 0 gives an empty string.
    ''' </summary>
    Public Function Zeitsumme(ByVal Minuten As Integer) As String
        Dim std As Integer = Int(Minuten / 60)
        Dim min As Integer = Minuten - std * 60
        Dim result As String = String.Empty
        If std > 0 Then
            result &= std & " h"
        End If
        If min > 0 Then
            result &= " " & min
        End If
        Return result.Trim
    End Function
    ''' <summary>
    ''' Static locals keep the result for the life of the process once licence checking is on
    ''' (RAlLizenz2001 above 0); with checking off, the getter returns True and re-evaluates on
    ''' every call.
    ''' </summary>
    Public ReadOnly Property bLizenzZH As Boolean
        Get
            Static _bFirst As Boolean = False
            Static _bLicence As Boolean = False
            If Not _bFirst Then
                If RAMain.RAlLizenz2001 > 0 Then
                    ' True when module 20 is licensed without module 21, or when bLizenzHaendler
                    ' holds.
                    _bLicence = (bLizenzZH1 And Not bLizenzZH2) Or bLizenzHaendler
                    _bFirst = True
                Else
                    _bLicence = True
                End If
            End If
            Return _bLicence
        End Get
    End Property
    ''' <summary>
    ''' Caches like bLizenzZH but returns False when checking is off. It is True only when
    ''' bLizenzZH2 holds and bLizenzHaendler does not, so under active checking this property and
    ''' bLizenzZH are never both True.
    ''' </summary>
    Public ReadOnly Property bLizenzZHII As Boolean
        Get
            Static _bFirst As Boolean = False
            Static _bLicence As Boolean = False
            If Not _bFirst Then
                If RAMain.RAlLizenz2001 > 0 Then 'Lizenzierungsprüfung
                    _bLicence = bLizenzZH2 And Not bLizenzHaendler
                    _bFirst = True
                Else
                    _bLicence = False
                End If
            End If
            Return _bLicence
        End Get
    End Property
    Private ReadOnly Property bLizenzZH1 As Boolean
        Get
            Dim bLizenz = False
            If RAMain.RAlLizenz2001 > 0 Then 'Lizenzierungsprüfung
                If RAMain.RAb_ModulIstLizenziert(20) Then bLizenz = True 'ra.mo20=Zeithonorar 1 
            Else
                bLizenz = True
            End If
            Return bLizenz
        End Get
    End Property
    ''' <summary>
    ''' Needs module 21 and a runtime setting 23 that does not contain "RA Programmber"; with
    ''' checking off it is False.
    ''' </summary>
    Private ReadOnly Property bLizenzZH2 As Boolean
        Get
            Dim bLizenz As Boolean = False
            If RAMain.RAlLizenz2001 > 0 Then 'Lizenzierungsprüfung
                If RAMain.RAb_ModulIstLizenziert(21) And Not RAMain.get_RADat(23).Contains("RA Programmber") Then bLizenz = True
            End If
            Return bLizenz
        End Get
    End Property
    Private ReadOnly Property bLizenzHaendler As Boolean
        Get
            Dim iKdNr As Integer, iModNr As Integer
            Dim bLizenz As Boolean
            RAMain.RAErzeuge_KdNr(RAMain.get_RADat(199), "", "", iModNr, iKdNr)
            ' And binds tighter than Or, so the test reads: customer 1980 with any module, or
            ' module 1 with customer 1981, or module 140 with customer 1986. Any other combination
            ' leaves the result False.
            If iKdNr = 1980 Or iModNr = 1 And iKdNr = 1981 Or iModNr = 140 And iKdNr = 1986 Then
                ' For these customers the result is False when checking is on, module 21 is
                ' licensed and setting 247 lacks "B". Otherwise it is True, except under licence
                ' mode 2 without module 20.
                If RAMain.RAlLizenz2001 > 0 And RAMain.RAb_ModulIstLizenziert(21) And InStr(RAMain.get_RADat(247), "B") = 0 Then
                    bLizenz = False
                Else
                    bLizenz = True
                    If RAMain.RAlLizenz2001 = 2 AndAlso Not RAMain.RAb_ModulIstLizenziert(20) Then bLizenz = False
                End If
            End If
            Return bLizenz
        End Get
    End Property
    ''' <summary>
    ''' Writes one time entry through spTimeSheetWriteEntry on connZHII. Returns 1 on success, and 0
    ''' when the SB is unknown or the call throws.
    ''' </summary>
    Friend Function SaveToZHII(ByVal Item As Zeithonorar) As Integer
        Dim Time = Item.ZeitDauer
        ' Without start and end times, the entry gets the item's date at the fixed time 4:44:44,
        ' and its minutes come from ZeitDauer.
        Dim dtZeit As Date = New Date(Item.Datum.Year, Item.Datum.Month, Item.Datum.Day, 4, 44, 44)
        Dim MinDauer As Double = New TimeSpan(Time.Ticks).TotalMinutes
        Dim StdSatz As Double = getKanzleiStundensatz()
        Dim iSBSchreiber As Integer = getPersonalID(Item.SB)
        If Item.ZeitVon > Date.MinValue And Item.ZeitBis > Date.MinValue Then
            ' With both times set, the start time of day is used and the minutes are the rounded
            ' difference: 9:00 to 10:30 gives 90.
            dtZeit = New Date(Item.Datum.Year, Item.Datum.Month, Item.Datum.Day, Item.ZeitVon.Hour, Item.ZeitVon.Minute, Item.ZeitVon.Second)
            MinDauer = Math.Round(New TimeSpan(Item.ZeitBis.Ticks - Item.ZeitVon.Ticks).TotalMinutes, MidpointRounding.AwayFromZero)
        End If
        If iSBSchreiber = 0 Then
            MessageBox.Show($"Der Sachbearbeiter '{Item.SB}' ist nicht vorhanden.", "Zeithonorar II: Daten speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return eDBErrors.spNoSBFound
        End If
        ' Only the Akte is passed, so FindHourlyRate tries the Akte's own rate and then the ID 1
        ' row.
        StdSatz = Double.Parse(FindHourlyRate(Item.Akte, New Integer() {}, String.Empty, String.Empty))
        If RAMain.get_RADat(274).Contains("7") Then MessageBox.Show($"{MinDauer.ToString} Minuten werden zu {Item.SB} gespeichert", "SaveToZHII", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Try
            Dim cmd As New SqlCommand With {
                    .Connection = connZHII,
                    .CommandText = "dbo.spTimeSheetWriteEntry",
                    .CommandType = CommandType.StoredProcedure
                }
            cmd.Parameters.AddWithValue("@ID_Vorgang", 0)
            cmd.Parameters.AddWithValue("@FK_SBSchreiber", iSBSchreiber)
            cmd.Parameters.AddWithValue("@dtZeit", dtZeit)
            ' The value is the rate times the hours: rate 150 for 90 minutes gives 225.
            cmd.Parameters.AddWithValue("@curWert", StdSatz * MinDauer / 60)
            cmd.Parameters.AddWithValue("@FK_SBAuftraggeber", iSBSchreiber)
            cmd.Parameters.AddWithValue("@lMandantID", 0)
            ' The ID is the negated number with its slash removed: 123/05 gives -12305. A dash
            ' suffix makes CInt throw, and the Catch turns that into spNoResult.
            cmd.Parameters.AddWithValue("@lAkteID", -CInt(Item.Akte.Replace("/", "")))
            cmd.Parameters.AddWithValue("@FK_Kostenstelle", 1)
            cmd.Parameters.AddWithValue("@FK_Vorgangsart", 1)
            cmd.Parameters.AddWithValue("@lDauer", MinDauer)
            cmd.Parameters.AddWithValue("@lBillableDuration", MinDauer)
            cmd.Parameters.AddWithValue("@lChargeable", MinDauer)
            cmd.Parameters.AddWithValue("@ntxtVorgangsbezeichnung", Item.Text)
            cmd.Parameters.AddWithValue("@curStdSatz", StdSatz)
            cmd.Parameters.AddWithValue("@vcRA32Akte", Item.Akte)
            cmd.Parameters.AddWithValue("@nvcZusatz1", "")
            cmd.Parameters.AddWithValue("@nvcZusatz2", "")
            cmd.Parameters.AddWithValue("@nvcZusatz3", "")
            cmd.Parameters.AddWithValue("@dZusatz1", 0)
            cmd.Parameters.AddWithValue("@dZusatz2", 0)
            cmd.Parameters.AddWithValue("@dZusatz3", 0)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' Any exception, including connection errors, is reported only as 0, with no message.
            Return eDBErrors.spNoResult
        End Try
        Return eDBErrors.spSuccess
    End Function
    ''' <summary>
    ''' Returns an open reader over ZHII entries for one Akte, or for one invoice number when the
    ''' filter has one; the inner joins keep only entries already on an invoice. The caller must
    ''' close the reader. While it is open, the shared connection cannot run other commands, since
    ''' the connection string does not enable multiple active result sets.
    ''' </summary>
    Friend Function LoadFromZHII(ByVal filter As clsKostenFilter) As SqlDataReader
        Dim where As String
        ' The Akte ID is a Long from AF_RA32AktenNrToID, so only the invoice number needs a
        ' parameter.
        where = If(String.IsNullOrEmpty(filter.Rechnungsnummer),
                    $"tblVorgang.lAkteID = {AF_RA32AktenNrToID(filter.sAkteNr.von)}",
                    "nvcRechnungsnummer=@Rechnungsnummer")
        Dim cmd As New SqlCommand($"SELECT        tblVorgang.lAkteID, tblVorgang.dtVorgang, tblPersonal.nvcKürzel, tblPersonal.nvcBezeichnung, tblVorgang.ntxtVorgangsbezeichnung, tblVorgang.lDauer, tblVorgang.curStdSatz, tblVorgang.curWert, tblBillingRechnung.nvcRechnungsnummer
                                                    FROM           tblVorgang INNER JOIN
                                                                             tblPersonal ON tblVorgang.FK_SB = tblPersonal.ID_Personal INNER JOIN
                                                                             tblBillingRechnungsPosition ON tblVorgang.ID_Vorgang = tblBillingRechnungsPosition.lVorgangID INNER JOIN
                                                                             tblBillingRechnung ON tblBillingRechnungsPosition.lIDRechnung = tblBillingRechnung.ID_Rechnung
                                                    WHERE {where}", connZHII)
        If Not String.IsNullOrEmpty(filter.Rechnungsnummer) Then cmd.Parameters.AddWithValue("@Rechnungsnummer", filter.Rechnungsnummer)
        Return cmd.ExecuteReader
    End Function
    ''' <summary>
    ''' Turns a negative numeric ID back into text; zero and positive IDs give an empty string.
    ''' Examples: -12305 gives 123/05, -200012305 gives 123/05-2, and -120012305 gives 123/05-12.
    ''' </summary>
    Friend Function AF_GetRA32AktenNrFromID(ByVal l32BitAktenID As System.Int64) As String

        Dim lAkteTemp As Int64

        Dim iJahrZehntel As Int64

        Dim sAkték32 As String

        sAkték32 = String.Empty

        lAkteTemp = l32BitAktenID


        If lAkteTemp < 0 Then
            lAkteTemp = Math.Abs(lAkteTemp)


            ' A nonzero digit at the 10^7 position, or a value above 10^9, marks a suffix stored
            ' at 10^7 (10 and up). Otherwise a single-digit suffix sits at 10^8.
            If Fix(lAkteTemp / 10000000) Mod 10 > 0 Or lAkteTemp > 1000000000 Then

                If lAkteTemp > 1000000000 Then
                    ' Removes the extra 10^9 that AF_RA32AktenNrToID adds for suffixes divisible
                    ' by ten: 1200012305 becomes 200012305, whose 10^7 part gives suffix 20.
                    lAkteTemp = CLng(lAkteTemp - 1000000000)
                End If
                iJahrZehntel = CLng(Fix(lAkteTemp / 10000000))
                If iJahrZehntel > 0 Then
                    lAkteTemp = lAkteTemp - (iJahrZehntel * 10000000)
                End If
            Else
                iJahrZehntel = CLng(Fix(lAkteTemp / 100000000))
                If iJahrZehntel > 0 Then
                    lAkteTemp = lAkteTemp - (iJahrZehntel * 100000000)
                End If
            End If


            ' The "00" padding keeps at least two digits for the year, so a value of 5 becomes
            ' 0/05.
            sAkték32 = "00" & lAkteTemp



            sAkték32 = CLng(Left(sAkték32, Len(sAkték32) - 2)) & "/" & _
                                                                    Right(sAkték32, 2)

            If iJahrZehntel > 0 Then
                sAkték32 = sAkték32 & "-" & iJahrZehntel
            End If
        ElseIf l32BitAktenID = 0 Then
            sAkték32 = ""
        End If
        AF_GetRA32AktenNrFromID = sAkték32
    End Function
    ''' <summary>
    ''' Builds the negative ID from the running number followed by the last two year digits, adding
    ''' the suffix at 10^8 when it is 9 or less, or at 10^7 when it is larger.
    ''' </summary>
    Friend Function AF_RA32AktenNrToID(ByVal sAktenNr As String) As Long

        Dim iAllAkték32 As Long, iPos As Integer
        Dim sJahr, sLaufnummer As String

        sLaufnummer = String.Empty
        sAktenNr = Trim(sAktenNr)
        iPos = InStr(1, sAktenNr, "-")
        If iPos > 0 Then
            sLaufnummer = Mid(sAktenNr, iPos + 1)
            sAktenNr = Left(sAktenNr, iPos - 1)
        End If

        iPos = InStr(sAktenNr, "/")
        ' The year is the last two characters after the slash, so 123/2005 also yields 05.
        sJahr = Right$(Mid$(sAktenNr, iPos + 1), 2)
        If iPos > 0 Then sAktenNr = Left$(sAktenNr, iPos - 1)


        sAktenNr = sAktenNr & sJahr

        ' Suffix 12 gives -(12305 + 120000000) = -120012305. A multiple of ten such as 20 would
        ' give -200012305 and read back as suffix 2, so a further 10^9 is subtracted, giving
        ' -1200012305.
        If Val(sLaufnummer) > 9 Then
            iAllAkték32 = -CLng(Val(sAktenNr) + 10000000 * Val(sLaufnummer))
            If (Val(sLaufnummer) Mod 10) = 0 Then
                iAllAkték32 = CLng(iAllAkték32 - 1000000000)
            End If
        Else
            ' Suffix 2 gives -(12305 + 200000000) = -200012305; no suffix gives -12305.
            iAllAkték32 = -CLng(Val(sAktenNr) + 100000000 * Val(sLaufnummer))
        End If
        AF_RA32AktenNrToID = iAllAkték32
    End Function
    ''' <summary>
    ''' Reads the first selected column, dStdsatzVon, of the tblStdSatz row with ID 1.
    ''' </summary>
    Private Function getKanzleiStundensatz() As Double
        Return CDbl(New SqlCommand("SELECT dStdsatzVon, dStdSatzBis FROM tblStdSatz WHERE ID = 1", connZHII).ExecuteScalar)
    End Function
    ''' <summary>
    ''' No matching code returns 0, since CInt of Nothing is 0, and SaveToZHII treats 0 as an
    ''' unknown SB. A null code is searched as empty.
    ''' </summary>
    Private Function getPersonalID(ByVal sKuerzel As String) As Integer
        Dim cmd As New SqlCommand("SELECT ID_Personal FROM tblPersonal WHERE [nvcKürzel] = @Kuerzel", connZHII)
        cmd.Parameters.AddWithValue("@Kuerzel", If(sKuerzel, String.Empty))
        Return CInt(cmd.ExecuteScalar)
    End Function
    ''' <summary>
    ''' Goes from the most specific match to the least: Akte with SB and Vorgangsart, Akte with
    ''' Vorgangsart, Akte with SB, then Akte alone. Then the same four for each Mandant in turn,
    ''' where the first Mandant with a hit wins. Then SB with Vorgangsart, SB, Vorgangsart, and
    ''' finally the ID 1 row. The first result that is not Nothing ends the search.
    ''' </summary>
    Private Function FindHourlyRate(ByVal akte As String, ByVal mandant() As Integer, ByVal sb As String, ByVal va As String) As String
        Dim result As Object = Nothing
        ' The placeholder "<kein Eintrag>" counts as no Vorgangsart and is cleared, so it never
        ' acts as a filter.
        If va.Equals("<kein Eintrag>") Then va = ""
        If akte.Length > 0 AndAlso sb.Length > 0 AndAlso va.Length > 0 Then result = ExecuteCommand(akte, 0, sb, va)
        If result Is Nothing AndAlso akte.Length > 0 AndAlso va.Length > 0 Then result = ExecuteCommand(akte, 0, "", va)
        If result Is Nothing AndAlso akte.Length > 0 AndAlso sb.Length > 0 Then result = ExecuteCommand(akte, 0, sb, "")
        If result Is Nothing AndAlso akte.Length > 0 Then result = ExecuteCommand(akte, 0, "", "")
        If result Is Nothing AndAlso mandant.Length > 0 AndAlso sb.Length > 0 AndAlso va.Length > 0 Then
            For Each m In mandant
                result = ExecuteCommand("", m, sb, va)
                If Not result Is Nothing Then Exit For
            Next
        End If
        If result Is Nothing AndAlso mandant.Length > 0 AndAlso va.Length > 0 Then
            For Each m In mandant
                result = ExecuteCommand("", m, "", va)
                If Not result Is Nothing Then Exit For
            Next
        End If
        If result Is Nothing AndAlso mandant.Length > 0 AndAlso sb.Length > 0 Then
            For Each m In mandant
                result = ExecuteCommand("", m, sb, "")
                If Not result Is Nothing Then Exit For
            Next
        End If
        If result Is Nothing AndAlso mandant.Length > 0 Then
            For Each m In mandant
                result = ExecuteCommand("", m, "", "")
                If Not result Is Nothing Then Exit For
            Next
        End If
        If result Is Nothing AndAlso sb.Length > 0 AndAlso va.Length > 0 AndAlso Not va.Equals("<kein Eintrag>") Then result = ExecuteCommand("", 0, sb, va)
        If result Is Nothing AndAlso sb.Length > 0 Then result = ExecuteCommand("", 0, sb, "")
        If result Is Nothing AndAlso va.Length > 0 AndAlso Not va.Equals("<kein Eintrag>") Then result = ExecuteCommand("", 0, "", va)
        If result Is Nothing Then result = ExecuteCommand("", 0, "", "")
        ' A matching row whose rate is NULL returns DBNull, which is not Nothing, so it ends the
        ' search and parses as 0. The "0" prefix turns empty text into 0. The result is formatted
        ' N2 in the current culture, so 150 gives 150.00 or 150,00.
        Return Decimal.Parse("0" & result.ToString).ToString("N2")
    End Function
    ''' <summary>
    ''' With every argument empty, this selects the ID 1 row. Otherwise each criterion must either
    ''' match or be unset (0 or NULL), so an Akte-only lookup finds only rows without Mandant, SB
    ''' and Vorgangsart.
    ''' </summary>
    Private Function ExecuteCommand(ByVal akte As String, ByVal mandant As Integer, ByVal sb As String, ByVal va As String) As Object
        Dim where As String = " WHERE "
        If akte.Length = 0 AndAlso mandant = 0 AndAlso sb.Length = 0 AndAlso va.Length = 0 Then
            where &= "ID = 1"
        Else
            where &= "lAkte = " & If(akte.Length > 0, "@akte", "0")
            where &= " AND lMandant = " & If(mandant > 0, "-" & mandant, "0")
            where &= " AND nvcKürzel " & If(sb.Length > 0, " = @sb", " IS NULL")
            where &= " AND nvcVorgangsart " & If(va.Length > 0 AndAlso Not va.Equals("<kein Eintrag>"), "= @va", "IS NULL")
        End If
        Dim cmd As New SqlCommand("Select Top 1 tblStdSatz.dStdSatzVon
                                                FROM tblStdSatz LEFT OUTER JOIN
                                                    tblVorgangsart ON tblStdSatz.lVorgangsart = tblVorgangsart.ID_Vorgangsart LEFT OUTER JOIN
                                                    tblPersonal ON tblStdSatz.lSB = tblPersonal.ID_Personal" & where, connZHII)
        ' The Akte is matched as its negated number without the slash, passed as text ("123/05"
        ' becomes "-12305"); the Mandant, an Integer, is negated straight into the SQL text.
        If akte.Length > 0 Then cmd.Parameters.AddWithValue("@akte", "-" & akte.Replace("/", String.Empty))
        If sb.Length > 0 Then cmd.Parameters.AddWithValue("@sb", sb)
        If va.Length > 0 AndAlso Not va.Equals("<kein Eintrag>") Then cmd.Parameters.AddWithValue("@va", va)
        Return cmd.ExecuteScalar
    End Function
    ''' <summary>
    ''' Holds at most one lock, remembered in the static sActLock across calls. An empty sAkte
    ''' releases the held lock. A different Akte releases the old lock and locks the new one, unless
    ''' the held key is "Global", which is then kept and used as the requested key. Returns True
    ''' when the held key equals the request, including when that Akte was already held.
    ''' </summary>
    Public Function LockWrite(ByVal sAkte As String, Optional ByVal bNotLock As Boolean = False, Optional ByVal bTerminate As Boolean = False) As Boolean
        Static sActLock As String = String.Empty
        ' When runtime setting 274 contains "L", no lock is taken or released and True is
        ' returned.
        If RAMain.get_RADat(274).Contains("L") Then Return True 'disable server lock on tblKostenDetails
        If FileLock Is Nothing Then FileLock = New galvolin.stm.SperrenClass
        With FileLock
            If sAkte.Length = 0 Then 'noch eine Akte sperren?
                If sActLock.Length > 0 Then
                    .Entsperren(sActLock) 'nein, alte Akte entsperren
                    ' The held key is cleared only after IstGesperrt confirms the release, so a
                    ' failed release keeps it and the call returns False.
                    If Not .IstGesperrt(sActLock) Then sActLock = String.Empty 'sperre erfolgreich gelöscht?
                End If
            ElseIf sActLock <> sAkte Then
                If sActLock.Length > 0 Then
                    If sActLock = "Global" Then
                        sAkte = sActLock
                    Else
                        .Entsperren(sActLock) 'alte Akte entsperren
                        If Not .IstGesperrt(sActLock) Then sActLock = String.Empty 'sperre erfolgreich gelöscht?
                    End If
                End If
                ' Lock files go under Zeit\Sperren in the pool path, created when missing; the
                ' alternative text records the user and the time for other users' warnings.
                .sAlternativerPath = RAMain.RAAddBackSlash(RAMain.RAPlatz.sPoolPath) & "Zeit\Sperren"
                If RAMain.get_RADirExist(.sAlternativerPath) = 0 Then RAMain.RACreatePath(.sAlternativerPath)
                .sAlternativerText = "durch:" & vbTab & RAMain.RABenutzer.sName & Environment.NewLine & "seit:" & vbTab & DateTime.Now.ToLongDateString & " " & DateTime.Now.ToShortTimeString & " Uhr"
                ' A "Global" lock blocks every Akte unless bNotLock is set or "Global" itself is
                ' requested.
                If .IstGesperrt("Global") And Not (bNotLock Or sAkte = "Global") Then
                    MessageBox.Show("Kostenerfassungen sind global gesperrt" & Environment.NewLine & .SperrInfoLesen("Global"), "Aktensperre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Or does not short-circuit, so Sperren is attempted even with bNotLock set or for
                ' "Global"; the key is recorded either way.
                ElseIf .Sperren(sAkte) Or bNotLock Or sAkte = "Global" Then
                    sActLock = sAkte 'bestehende Sperre der neuen Akte übertragen
                Else
                    MessageBox.Show("Kostenerfassungen zur Akte '" & sAkte & "' sind gesperrt" & Environment.NewLine & .SperrInfoLesen(sAkte), "Aktensperre", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End With
        ' Dropping FileLock leaves sActLock unchanged, so the next call still treats that key as
        ' held.
        If bTerminate Then FileLock = Nothing
        Return sActLock = sAkte
    End Function
    ''' <summary>
    ''' Item 0 acts as a select-all entry. For a SelectedIndex above 0, item 0 becomes checked
    ''' exactly when all the other items are: with four items and the three others checked, item 0
    ''' gets checked. For 0 or below, every other item takes item 0's state.
    ''' </summary>
    Public Sub setXPComboSelectedIndex(ByVal SelectedIndex As Integer, ByRef Items As System.Windows.Forms.ComboBox.ObjectCollection)
        If Items.Count > 0 Then
            If SelectedIndex > 0 Then
                Dim itemsChecked = 0
                For Each Item In Items
                    If Item Is Items(0) Then Continue For
                    If TypeOf Item Is galvolin.ui.XPComfoItem Then
                        If CType(Item, galvolin.ui.XPComfoItem).Checked Then itemsChecked += 1
                    ElseIf TypeOf Item Is galvolin.ui.CboItem Then
                        If CType(Item, galvolin.ui.CboItem).ItemSelected Then itemsChecked += 1
                    End If
                Next
                If TypeOf Items(0) Is galvolin.ui.XPComfoItem Then
                    CType(Items(0), galvolin.ui.XPComfoItem).Checked = (itemsChecked = Items.Count - 1)
                ElseIf TypeOf Items(0) Is galvolin.ui.CboItem Then
                    CType(Items(0), galvolin.ui.CboItem).ItemSelected = If((itemsChecked = Items.Count - 1), 1, 0)
                End If
            Else
                ' Items of other types are skipped; the cast of item 0 assumes it has the same
                ' type as the item being set.
                For Each Item In Items
                    If Item Is Items(0) Then Continue For
                    If TypeOf Item Is galvolin.ui.XPComfoItem Then
                        CType(Item, galvolin.ui.XPComfoItem).Checked = CType(Items(0), galvolin.ui.XPComfoItem).Checked
                    ElseIf TypeOf Item Is galvolin.ui.CboItem Then
                        CType(Item, galvolin.ui.CboItem).ItemSelected = CType(Items(0), galvolin.ui.CboItem).ItemSelected
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Swaps commas for dots in the ToString text, so 3,5 from a comma culture becomes 3.5 for SQL
    ''' text; every comma is replaced, in strings too.
    ''' </summary>
    Public Function ToDbValue(Of T)(ByVal value As T) As String
        Return value.ToString.Replace(",", ".")
    End Function
    ''' <summary>
    ''' The values are joined with ";" first, so {"a","b"} and {"a;b"} give the same checksum.
    ''' </summary>
    Public Function GetChecksum(ByVal values() As String) As String
        Return GetChecksum(String.Join(";", values))
    End Function
    ''' <summary>
    ''' CRC-32 with the reflected polynomial EDB88320: the table is built on the first call, and
    ''' each call starts from all bits set, adds the characters and inverts the result, which is
    ''' printed in hex.
    ''' </summary>
    Public Function GetChecksum(ByVal value As String) As String
        'Initialize the Checksum generator
        Static CrcValue As Integer = 0
        ' InitCrc32 returns all bits set (-1), which is nonzero, so the table is built only once
        ' per process.
        If CrcValue = 0 Then
            'Initialize the Crc table and Preset variable
            CrcValue = InitCrc32(&HEDB88320, &HFFFFFFFF)
        End If
        ' X2 only sets a minimum of two digits: a result with leading zero nibbles prints shorter,
        ' and a negative Integer prints as eight digits.
        Return GetCrc32(AddCrc32(value, CrcValue)).ToString("X2")
    End Function
    Private Function GetCrc32(ByVal Crc32 As Integer) As Integer

        Dim lngX As Integer

        'Postcondition
        Try
            ' XOR with all bits set inverts every bit, the final step of CRC-32.
            lngX = Crc32 Xor &HFFFFFFFF
        Catch ex As Exception
            Return 0
        End Try
        Return lngX

    End Function

    ''' <summary>
    ''' Fills Crc32Table by shifting each byte value right eight times and XORing in the seed
    ''' whenever the bit shifted out is 1; the preset is returned unchanged.
    ''' </summary>
    Private Function InitCrc32(Optional ByVal Seed As Integer = &HEDB88320, _
                            Optional ByVal Precondition As Integer = &HFFFFFFFF) As Integer

        'Build the CRC Table - Do this once
        Dim i, j As Integer
        Dim CrcValue As Integer

        For i = 0 To 255
            CrcValue = i
            For j = 0 To 7
                ' Integer is signed, so masking before the division and clearing the top bit after
                ' it give an unsigned right shift: &HFFFFFFFE becomes &H7FFFFFFF.
                Dim Tmp As Integer = (CrcValue And &HFFFFFFFE) \ 2
                Tmp = Tmp And &H7FFFFFFF
                If (CrcValue And &H1) Then
                    CrcValue = Tmp Xor Seed
                Else
                    CrcValue = Tmp
                End If
            Next
            Crc32Table(i) = CrcValue
        Next
        'Preset the CRC-32 Generator to max value
        Return Precondition
    End Function

    ' Purpose   : Add a String to the CrcValue using the passed CrcValue And
    '             return the result.
    Private Function AddCrc32(ByVal Item As String, ByVal Crc32 As Integer) As Integer
        Dim Index As Integer
        Dim Byt As Byte
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer

        For I = 0 To Item.Length - 1
            ' Each character becomes its Asc code; CByte throws for codes above 255.
            Byt = CByte(Asc(Item.Substring(I, 1)))
            ' The CRC shifted right by eight bits, with its top byte cleared, is XORed with the
            ' table entry picked by the low byte XOR the character.
            J = ((Crc32 And &HFFFFFF00) \ &H100) And &HFFFFFF
            K = Crc32 And &HFF
            K = K Xor Byt
            Index = Crc32Table(K)
            Crc32 = J Xor Index
        Next
        Return Crc32
    End Function

    ''' <summary>
    ''' Indexed 0 to 255 and filled only by InitCrc32, so AddCrc32 depends on GetChecksum having
    ''' initialised it first.
    ''' </summary>
    Private Crc32Table(255) As Integer


End Module
End Namespace
