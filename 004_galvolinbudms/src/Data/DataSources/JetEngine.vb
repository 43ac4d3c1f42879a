' Builds OLE DB connection strings for Access database files and compacts such files through the
' JRO JetEngine COM object. The shared GetConnectionString overloads pick the provider by process
' bitness, append an optional security token and, in the mode overload, an ADO Mode value.
' CompactDatabase feeds two of these strings to the COM method. IsDatabaseLocked judges a database
' by whether its .ldb lock file can be removed.
Option Strict On
Option Explicit On

Imports galvolin.common.contracts

Namespace Data.DataSources

    Friend Class JetEngine
        Inherits COMReflection

        'http://www.connectionstrings.com/
        Const AccessOleDbConnectionStringFormat As String = "Data Source={0};Provider=Microsoft.Jet.OLEDB.4.0;"

        'https://support.microsoft.com/en-us/help/306518/how-to-manipulate-a-database-by-using-compact-see-kb

        Public Sub New()
            MyBase.New("JRO", "JetEngine")
        End Sub

        ''' <summary>
        ''' Values follow ADO ConnectModeEnum; the combined members are ORs, for example
        ''' adModeReadWrite is 1 Or 2 = 3 and adModeShareDenyExclusive is 4 Or 8 = 12.
        ''' </summary>
        <Flags()>
        Private Enum OleDBConnectionOpenMode
            adModeRead = &H1
            adModeWrite = &H2
            adModeReadWrite = (adModeRead Or adModeWrite)
            adModeShareDenyRead = &H4
            adModeShareDenyWrite = &H8
            adModeShareDenyExclusive = (adModeShareDenyRead Or adModeShareDenyWrite)
            adModeShareDenyNone = &H10
        End Enum

        Public Sub CompactDatabase(ByVal sbSourceFilename As String, _
                                   ByVal dbDestinationFilename As String, _
                                   ByVal securityToken As Object)
            ' Source and destination strings carry the same security token and no Mode part.
            Call Me.ExecuteMethod("CompactDatabase", _
                                  GetConnectionString(sbSourceFilename, securityToken), _
                                  GetConnectionString(dbDestinationFilename, securityToken))
        End Sub

        Public Overloads Shared Function GetConnectionString(ByVal sDBName As String, _
                                                             ByVal securityToken As Object) As String
            Dim sReturnValue = String.Empty
            ' 64-bit processes get the ACE 12.0 provider and 32-bit ones the Jet 4.0 provider. A
            ' token is appended with ToString and a closing semicolon; for example, x.mdb with no
            ' token in a 32-bit process gives Provider=Microsoft.Jet.OLEDB.4.0;Data Source=x.mdb;
            If (securityToken Is Nothing) Then
                If Environment.Is64BitProcess Then
                    sReturnValue = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};", sDBName)
                Else
                    sReturnValue = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};", sDBName)
                End If
            Else
                If Environment.Is64BitProcess Then
                    sReturnValue = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};{1};", sDBName, securityToken.ToString())
                Else
                    sReturnValue = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};{1};", sDBName, securityToken.ToString())
                End If
            End If
            clsDebug.Trace("OpenConnection", sReturnValue)
            Return sReturnValue
        End Function

        Public Overloads Shared Function GetConnectionString(ByVal sDBName As String, _
                                                             ByVal cm As ConnectionOpenMode, _
                                                             ByVal securityToken As Object) As String

            Dim returnValue = GetConnectionString(sDBName, securityToken)

            Dim oleDbCm As OleDBConnectionOpenMode
            ' ExclusiveWrite becomes 12, ReadOnly 1 and WriteOnly 3. Any other mode leaves the
            ' value at 0, so Mode=0; is appended.
            Select Case cm
                Case ConnectionOpenMode.ExclusiveWrite
                    oleDbCm = OleDBConnectionOpenMode.adModeShareDenyExclusive
                Case ConnectionOpenMode.ReadOnly
                    oleDbCm = OleDBConnectionOpenMode.adModeRead
                Case ConnectionOpenMode.WriteOnly
                    oleDbCm = OleDBConnectionOpenMode.adModeReadWrite
            End Select

            returnValue &= String.Format("Mode={0};", CInt(oleDbCm))
            clsDebug.Trace(XPtraceSysDebug.OpenConnection, "OpenConnection", returnValue)
            Return returnValue

        End Function


        Public Shared Function IsDatabaseLocked(ByVal sDBName As String) As Boolean

            ' The lock file sits next to the database, with the same name and the extension .ldb.
            Dim sLdbFile = System.IO.Path.ChangeExtension(sDBName, ".ldb")

            ' A missing lock file, or one that can be deleted, means not locked; a failed delete
            ' is taken as the database being in use. A deletable lock file is removed as a side
            ' effect of the check.
            If System.IO.File.Exists(sLdbFile) Then
                Try
                    System.IO.File.Delete(sLdbFile)
                    Return False
                Catch ex As Exception

                    Return True
                End Try
            Else
                Return False
            End If

        End Function

    End Class

End Namespace
