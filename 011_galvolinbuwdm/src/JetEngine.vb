Class JetEngine
    Inherits galvolin.common.out.COMReflection

    Public Sub New()
        MyBase.New("JRO", "JetEngine")
    End Sub

    ''' <summary>
    ''' Both connection strings carry the same token. JRO writes the compacted copy to a new
    ''' file and fails if the destination already exists.
    ''' </summary>
    Public Sub CompactDatabase(sbSourceFilename As String, dbDestinationFilename As String, securityToken As Object)

        MyBase.ExecuteMethod(
            "CompactDatabase",
            New Object() {
                GetConnectionString(sbSourceFilename, securityToken),
                GetConnectionString(dbDestinationFilename, securityToken)
            })

    End Sub

    ''' <summary>
    ''' The token's text is appended as a further connection-string segment followed by ";", so
    ''' it must be "key=value" text without a trailing semicolon. A ";" inside sDBName would
    ''' split the Data Source value.
    ''' </summary>
    Public Shared Function GetConnectionString(sDBName As String, securityToken As Object) As String
        Const jroConnectionstring = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};"

        If securityToken Is Nothing Then
            Return String.Format(jroConnectionstring, sDBName)
        Else
            Return String.Format(jroConnectionstring & "{1};", sDBName, securityToken.ToString())
        End If
    End Function

    ''' <summary>
    ''' ADO DB Connection Open Mode
    ''' </summary>
    ''' <remarks>http://msdn.microsoft.com/de-de/library/ms681390(en-us,VS.85).aspx
    ''' </remarks>
    <Flags>
    Private Enum OleDBConnectionOpenMode

        ''' <summary>
        ''' Indicates read-only permissions.
        ''' </summary>
        adModeRead = &H1

        ''' <summary>
        ''' A value that indicates write-only permissions.
        ''' </summary>
        ''' <remarks>This value is not available for record set operations.
        ''' </remarks>
        adModeWrite = &H2

        ''' <summary>
        ''' A value that indicates both read and write permissions. The default value is adModeReadWrite.
        ''' </summary>
        ''' <remarks>This value is not available for record set operations.
        ''' </remarks>
        adModeReadWrite = &H3

        ''' <summary>
        ''' A value that prevents others from opening connections with read permissions.
        ''' </summary>
        ''' <remarks>This value is not available for record set operations.
        ''' </remarks>
        adModeShareDenyRead = &H4

        ''' <summary>
        ''' A value that prevents others from opening connections with write permissions.
        ''' </summary>
        ''' <remarks>This value is not available for record set operations.
        ''' </remarks>
        adModeShareDenyWrite = &H8

        ''' <summary>
        ''' A value that prevents others from opening connections of any kind.
        ''' </summary>
        ''' <remarks>This value is not available for record set operations.
        ''' </remarks>
        adModeShareDenyExclusive = &HC

        ''' <summary>
        ''' A value that allows others to open connections with any permissions. This value is the default.
        ''' </summary>
        ''' <remarks>This value is not available for record set operations.
        ''' </remarks>
        adModeShareDenyNone = &H10

    End Enum

    ''' <summary>
    ''' Gets the connection string.
    ''' </summary>
    ''' <param name="sDBName">The file name of the database.</param>
    ''' <param name="cm">The connection mode.</param>
    Public Shared Function GetConnectionString(sDBName As String, cm As ConnectionOpenMode, securityToken As Object) As String

        Dim connectionString As String = GetConnectionString(sDBName, securityToken)
        ' Unmatched modes stay 0 and produce "Mode=0;".
        Dim openmode As OleDBConnectionOpenMode = Nothing
        Select Case cm
            Case ConnectionOpenMode.ExclusiveWrite
                ' 12 is ShareDenyRead (4) plus ShareDenyWrite (8), giving "Mode=12;".
                openmode = OleDBConnectionOpenMode.adModeShareDenyExclusive
            Case ConnectionOpenMode.ReadOnly
                openmode = OleDBConnectionOpenMode.adModeRead
            Case ConnectionOpenMode.WriteOnly
                openmode = OleDBConnectionOpenMode.adModeReadWrite
        End Select

        connectionString &= String.Format("Mode={0};", CType(openmode, Integer))

        Return connectionString

    End Function

    ''' <summary>
    ''' Determines whether the filename database is locked.
    ''' </summary>
    ''' <param name="sDBName">The filename of database.</param>
    ''' <returns>
    ''' <c>True</c> if locked; otherwise, <c>false</c>.
    ''' </returns>
    ''' <remarks>Test file locked by deleting the ldb file.</remarks>
    Public Shared Function IsDatabaseLocked(sDBName As String) As Boolean

        ' Jet keeps its lock file beside the database: "C:\d\a.mdb" gives "C:\d\a.ldb".
        Dim sLDBFile As String = System.IO.Path.ChangeExtension(sDBName, ".ldb")

        If System.IO.File.Exists(sLDBFile) Then
            Try
                ' The delete fails while the lock file is held open. Any exception, including
                ' access denied, counts as locked. A successful delete also removes a leftover
                ' lock file.
                System.IO.File.Delete(sLDBFile)
                Return False
            Catch ex As Exception
                Return True
            End Try
        Else
            ' No lock file means not locked.
            Return False
        End If

    End Function

End Class
