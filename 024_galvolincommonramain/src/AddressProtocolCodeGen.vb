' Writes address access protocol entries either to per-address text files or to a SQL table,
' depending on a runtime conversion-state flag. The factory hands out one of two lazily created
' shared writers. Both writers fill in a missing time and user number through their base classes
' before writing. The file writer builds its path from the pool folder, an adr or zadr subfolder
' and a file named after the last two digits of the address number, with a system-drive fallback.
' The SQL writer gives its base class the connection strings, table name, creation script name and
' a parameterized insert.
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Composition
Imports System.Data.SqlClient
Imports galvolin.common.contracts

''' <summary>
''' COM registration takes its class, interface and events identifiers from the three constants
''' below, and ProgId gives the name COM clients use.
''' </summary>
<ComClass(AddressProtocolWriterFactory.ClassId, AddressProtocolWriterFactory.InterfaceId, AddressProtocolWriterFactory.EventsId)>
<ComVisible(True)>
<ProgId("galvolin.common.ramain.AddressProtocolWriterFactory")>
Public Class AddressProtocolWriterFactory

    Public Const ClassId As String = "8305AFDD-D02C-4E9E-ACE5-3281CFD898B0"
    Public Const InterfaceId As String = "D81F1EA4-3E5F-4973-A38A-4310BC8CA6AC"
    Public Const EventsId As String = "E711D5CC-0737-4787-AD00-3AC11DF05C43"

    ''' <summary>
    ''' The fields are Shared, so each Lazy builds its writer on the first read of Value and returns
    ''' that same writer to every factory instance afterwards.
    ''' </summary>
    Private Shared _protWriter As New Lazy(Of IAddressProtocolWriter)(Function() New AddressProtocolToFileWriter())
    Private Shared _protWriterSQL As New Lazy(Of IAddressProtocolWriter)(Function() New AddressProtocolToSQLWriter())

    ''' <summary>
    ''' The flag is read on every access, so a change in conversion state moves later callers
    ''' between the SQL writer and the file writer without recreating either one.
    ''' </summary>
    Public ReadOnly Property Instance As IAddressProtocolWriter
        Get
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Pfade_verlassen_und_SQL_verwenden) Then
                Return _protWriterSQL.Value
            Else
                Return _protWriter.Value
            End If
        End Get
    End Property
End Class

Partial Friend Class AddressProtocolToFileWriter
    Inherits TextEntryWriterBase(Of AddressProtocolEntry)
    Implements IAddressProtocolWriter

    ''' <summary>
    ''' Invoked on each path build, so a changed pool folder takes effect from the next entry on.
    ''' </summary>
    Private _poolPath As Func(Of String)

    Friend Sub New(currentUserNr As Func(Of Integer), poolPath As Func(Of String))
        MyBase.New(currentUserNr)
        Me._poolPath = poolPath
    End Sub

    ''' <summary>
    ''' If the appender creator or time getter is Nothing, the base class falls back to its UTF-8
    ''' file appender and DateTime.Now.
    ''' </summary>
    Friend Sub New(currentUserNr As Func(Of Integer), poolPath As Func(Of String), Optional appenderCreator As Func(Of String, IAppender) = Nothing, Optional currentTimeGetter As Func(Of DateTime) = Nothing)
        MyBase.New(currentUserNr, appenderCreator, currentTimeGetter)
        Me._poolPath = poolPath
    End Sub

    ''' <summary>
    ''' The result is pool\adr or zadr[\prot\year]\name, so address 1234 normally lands in
    ''' pool\adr\34a.dat plus a dot and the two-digit year.
    ''' </summary>
    Friend Overrides Function GetTargetFile(ae As AddressProtocolEntry) As String
        Dim targetfileName = GetTargetFileName(ae.AddressNrStr, ae.DateTime)
        Dim targetFolder As String = GetAdrFolderName(ae)
        Return IO.Path.Combine(_poolPath.Invoke(), targetFolder, targetfileName)
    End Function

    ''' <summary>
    ''' Puts the address number between the user number and the access type, giving
    ''' date|user|address|access|comment.
    ''' </summary>
    Protected Overrides Function BuildProtocolEntryLine(ae As AddressProtocolEntry) As String
        Return String.Join(_partSeparator, BuildGeneralProtocolEntryPart(ae), ae.AddressNrStr, ae.AccessType, ae.Comment)
    End Function

    ''' <summary>
    ''' When the forced temp dir setting contains the marker string, the year is left out of the
    ''' name because GetAdrFolderName puts it into a prot\year subfolder instead.
    ''' </summary>
    Private Function GetTargetFileName(adrNrStr As String, now As DateTime) As String
        Dim filename As String = GetLastTwoDigitsOfAdressNr(adrNrStr) & "a.dat"
        If Not RARuntime.Instance.RADat(RADatFeuer.gseForcedTmpDir).Contains("TFS42945X") Then
            filename &= "." & (now.Year Mod 100).ToString().PadLeft(2, "0"c)
        End If
        Return filename
    End Function

    Private Function GetLastTwoDigitsOfAdressNr(adrNrStr As String) As String
        ' Nothing stays Nothing through ?., and trailing Z or z characters are removed after
        ' trimming, so " 1234z " becomes "1234".
        adrNrStr = adrNrStr?.Trim().TrimEnd("Z"c, "z"c)
        Dim digits As String
        Dim number As Integer = 0
        ' Empty or non-numeric numbers all share the "xx" file, 7 is padded to "07", and 1234
        ' gives "34".
        If String.IsNullOrWhiteSpace(adrNrStr) OrElse Not Integer.TryParse(adrNrStr, number) Then
            digits = "xx"
        Else
            digits = (number Mod 100).ToString().PadLeft(2, "0"c)
        End If
        Return digits
    End Function

    ''' <summary>
    ''' Uses the same subfolder and file name as the regular target, but under the system drive's ra
    ''' folder, e.g. C:\ra\adr\34a.dat.NN when SystemDrive is "C:".
    ''' </summary>
    Friend Overrides Function GetFallbackTargetFile(entry As AddressProtocolEntry) As String
        Dim fileName = GetTargetFileName(entry.AddressNrStr, entry.DateTime)
        Dim subFolder = GetAdrFolderName(entry)
        Dim systemDrivePath = Environment.GetEnvironmentVariable("SystemDrive") & "\"
        Return IO.Path.Combine(systemDrivePath, "ra", subFolder, fileName)
    End Function

    Private Function GetAdrFolderName(entry As AddressProtocolEntry) As String
        ' Temporary addresses go to zadr and all others go to adr, both in the regular and in the
        ' fallback location.
        Dim targetFolder As String = If(entry.IsTemporaryAddress, "zadr", "adr")
        If RARuntime.Instance.RADat(RADatFeuer.gseForcedTmpDir).Contains("TFS42945X") Then
            targetFolder += "\prot\" & entry.DateTime.Year.ToString()
        End If
        Return targetFolder
    End Function

    ''' <summary>
    ''' Public Overloads lets both class and interface calls reach the base Write with its retry and
    ''' fallback.
    ''' </summary>
    Public Overloads Sub Write(entry As AddressProtocolEntry) Implements IAddressProtocolWriter.Write
        MyBase.Write(entry)
    End Sub
End Class

Partial Friend Class AddressProtocolToSQLWriter
    Inherits SQLEntryWriterBase(Of AddressProtocolEntry)
    Implements IAddressProtocolWriter

    Private _poolPath As Func(Of String)

    Friend Sub New(currentUserNr As Func(Of Integer), poolPath As Func(Of String))
        MyBase.New(currentUserNr)
        Me._poolPath = poolPath
    End Sub

    ''' <summary>
    ''' A Nothing time getter makes the base class use Date.Now.
    ''' </summary>
    Friend Sub New(currentUserNr As Func(Of Integer), poolPath As Func(Of String), Optional currentTimeGetter As Func(Of DateTime) = Nothing)
        MyBase.New(currentUserNr, currentTimeGetter)
        Me._poolPath = poolPath
    End Sub

    ''' <summary>
    ''' Being Private, this is reachable only through IAddressProtocolWriter.
    ''' </summary>
    Private Overloads Sub Write(entry As AddressProtocolEntry) Implements IAddressProtocolWriter.Write
        MyBase.Write(entry)
    End Sub

    Friend Overrides Function GetConnectionString() As String
        Return Me.ConnectionString
    End Function

    Friend Overrides Function GetConnectionStringRA() As String
        Return Me.ConnectionStringRA
    End Function

    Friend Overrides Function GetScriptName() As String
        Return Me.ScriptName
    End Function

    Friend Overrides Function GetProtocolTableName() As String
        Return Me.ProtocolTableName
    End Function

    ''' <summary>
    ''' The insert text is the same for every entry, and the values come only from
    ''' AddInsertParameters.
    ''' </summary>
    Friend Overrides Function GetInsertCommand(adressEntry As AddressProtocolEntry) As String
        Return Me.InsertCommand(adressEntry)
    End Function

    Friend Overrides Sub AddInsertParameters(command As SqlCommand, adressEntry As AddressProtocolEntry)
        ' All values are bound as strings, and the DateTime uses its culture-dependent default
        ' ToString format.
        command.Parameters.AddWithValue("@Datum_Uhrzeit", adressEntry.DateTime.ToString())
        command.Parameters.AddWithValue("@Benutzernummer", adressEntry.UserNr.ToString())
        command.Parameters.AddWithValue("@Adressnummer", adressEntry.AddressNrStr.ToString())
        ' A Nothing action or comment is stored as an empty string rather than NULL.
        command.Parameters.AddWithValue("@Aktion", If(adressEntry.AccessType, String.Empty))
        command.Parameters.AddWithValue("@Kommentar", If(adressEntry.Comment, String.Empty))
    End Sub

    ''' <summary>
    ''' Connection used for the table check and the insert, with the configured SQL user under SQL
    ''' authentication.
    ''' </summary>
    Private ReadOnly Property ConnectionString As String
        Get
            Dim ra7rt As RARuntime = RARuntime.Instance
            Dim cnstr = "Data Source=" & ra7rt.RAPlatz.sSQLServerName & ";Initial Catalog=" & GetDBName() & ";Connection Timeout=300;"
            If ra7rt.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.Windows_Authentifizierung Then
                cnstr &= "Integrated Security=SSPI;Persist Security Info=False"
            Else
                cnstr &= "Integrated Security=false;User ID=" & ra7rt.RAPlatz.sSQLServerBenutzer & ";Password=" & ra7rt.RAPlatz.sSQLServerPWD
            End If
            Return cnstr
        End Get
    End Property
    ''' <summary>
    ''' Same server and database as ConnectionString, but under SQL authentication it uses the
    ''' sSQL_sa_Name credentials, and the base class runs the table creation script over it.
    ''' </summary>
    Private ReadOnly Property ConnectionStringRA As String
        Get
            Dim ra7rt As RARuntime = RARuntime.Instance
            Dim cnstr = "Data Source=" & ra7rt.RAPlatz.sSQLServerName & ";Initial Catalog=" & GetDBName() & ";Connection Timeout=300;"
            If ra7rt.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.Windows_Authentifizierung Then
                cnstr &= "Integrated Security=SSPI;Persist Security Info=False"
            Else
                cnstr &= "Integrated Security=false;User ID=" & ra7rt.RAPlatz.sSQL_sa_Name & ";Password=" & ra7rt.RAPlatz.sSQL_sa_PWD
            End If
            Return cnstr
        End Get
    End Property
    ''' <summary>
    ''' A pool separate from the data path gets "SELVOLIO_" plus the stripped pool path; otherwise
    ''' the plain database is used.
    ''' </summary>
    Private Function GetDBName() As String
        Dim DBName As String = "SELVOLIO"
        With RARuntime.Instance
            ' Compares the paths case-insensitively, so paths differing only in letter case still
            ' use the plain database.
            If (.RAPlatz.sDatPath.ToLower = .RAPlatz.sPoolPath.ToLower) Then
                Return DBName
            Else
                Return DBName & "_" & RARuntime.Instance.RAStripPath(.RAPlatz.sPoolPath)
            End If
        End With
    End Function

    Private ReadOnly Property ScriptName As String
        Get
            Return "AdressenProtokoll.sql"
        End Get
    End Property

    ''' <summary>
    ''' Checked against information_schema, so it must match the table the script creates and the
    ''' insert targets.
    ''' </summary>
    Private ReadOnly Property ProtocolTableName As String
        Get
            Return "tblAdressenProtokoll"
        End Get
    End Property

    Private ReadOnly Property InsertCommand(adressEntry As AddressProtocolEntry) As String
        Get
            Return "INSERT INTO tblAdressenProtokoll (Datum_Uhrzeit, Benutzernummer, Adressnummer, Aktion, Kommentar) " &
                   "VALUES (@Datum_Uhrzeit, @Benutzernummer, @Adressnummer, @Aktion, @Kommentar)"
        End Get
    End Property
End Class
