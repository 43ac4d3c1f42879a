' Builds an ordered list of data pools, unique by path, from standard\pool.txt under the data
' path, adds a main pool and a pool for the place's pool path, and marks each pool active or
' inactive from a binary status file under Benutzer. The constructor settles the data and pool
' paths, possibly writing the pool path into the shared place settings, and then reads everything
' through PoolTXTLesen. Exists and the three flag properties rebuild the list from disk.
' WritePoolTXT writes the name and folder text file back and keeps backup copies.
' DatenPoolsSpeichern writes the active states as fixed 299-byte records, which
' LoadPoolActiveState reads back.
Imports System.Runtime.InteropServices
Imports galvolin.common.contracts
Imports System.Text
Imports System.ComponentModel.Composition

Public Class DatenPoolCollection
    Inherits CollectionBase


    ''' <summary>
    ''' Combining the data path with this single space and trimming the result gives the path with a
    ''' trailing backslash: "C:\RA" becomes "C:\RA\ " and then "C:\RA\". The main pool is stored and
    ''' looked up under that form.
    ''' </summary>
    Private Const M_CSASCII_032 As String = " "
    Private Const M_CSASCII_092 As String = "\"

    Private mbMitHauptpool As Boolean = True 'Kennzeichen ob Hauptpool immer gesetzt wird
    Private mbMitDatenPool As Boolean 'Kennzeichen ob Standard für den Zugriff auf Dateien im Datenpool
    Private mbPoolGelesen As Boolean 'Kennzeichen das TXT für Datenpool wurze gelesen
    Private mbKolliSERVER As Boolean 'Kennzeichen für KolliServer
    Private mdtGelesenAm As Date

    Private mDatPath As String
    Private mPoolPath As String

    ''' <summary>
    ''' Taken from the runtime when the instance is created; the constructor may write its pool path
    ''' into this settings object.
    ''' </summary>
    Private RAPlatz As RAclsPlatz = RARuntime.Instance.RAPlatz


    ''' <summary>
    ''' Any path passed in must be an existing directory, otherwise DirectoryNotFoundException is
    ''' thrown before any state changes.
    ''' </summary>
    Sub New(datPath As String, poolPath As String)
        If datPath IsNot Nothing Then
            If Not IO.Directory.Exists(datPath) Then
                Throw New IO.DirectoryNotFoundException("Der übergebene DatPath: """ & datPath & """ existiert nicht.")
            End If
        End If
        If poolPath IsNot Nothing Then
            If Not IO.Directory.Exists(poolPath) Then
                Throw New IO.DirectoryNotFoundException("Der übergebene PoolPath: """ & poolPath & """ existiert nicht.")
            End If
        End If

        If datPath IsNot Nothing AndAlso poolPath IsNot Nothing Then
            ' Settings are only written back when both paths differ from the place settings. If
            ' either one matches, nothing is changed there, but this instance still uses both
            ' given paths. When they are written back, Benutzer and Standard are first created
            ' under datPath.
            If String.Compare(RAPlatz.sDatPath, datPath, StringComparison.Ordinal) <> 0 AndAlso String.Compare(RAPlatz.sPoolPath, poolPath, StringComparison.Ordinal) <> 0 Then
                DatenPoolUtils.VerzeichnisseAnlagen(datPath)
                RARuntime.Instance.RAChangeProperties = RAChangeProperties.RAChgGlobalRADAT
                RAPlatz.sPoolPath = poolPath
                RARuntime.Instance.RAChangeProperties = RAChangeProperties.RAChgNULL
            End If
        Else
            ' If either path is Nothing, both are taken from the place settings, so a single path
            ' passed alone is ignored. The settings are reloaded first while no pool path is
            ' known.
            If RAPlatz.sPoolPath Is Nothing Then
                RARuntime.Instance.RARefresh()
                RARuntime.Instance.RAReadPlatz_Benutzerini()
            End If
            datPath = RAPlatz.sDatPath
            poolPath = RAPlatz.sPoolPath
        End If
        mDatPath = datPath
        mPoolPath = poolPath
        ' Without a separate pool path, the pool files are looked for under the data path.
        If mPoolPath Is Nothing Then mPoolPath = mDatPath
        mbMitDatenPool = InStr(RARuntime.Instance.RADatDollarDatPath(187), "K") > 0
        PoolTXTLesen()
    End Sub


    Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole list from disk before every lookup, so file changes are picked up.
    ''' Trailing backslashes are ignored on both sides. Nothing comes back when no pool matches.
    ''' </summary>
    Function Exists(sPoolPath As String) As DatenPoolInfo
        DatenAktualisieren()
        sPoolPath = UCase(sPoolPath)?.TrimEnd("\"c)
        For Each oPool As DatenPoolInfo In List
            If oPool.sPath?.TrimEnd("\"c) = sPoolPath Then Return oPool
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Switching this on also clears MitHauptpool; switching it off leaves MitHauptpool as it is.
    ''' Once a complete read has happened, every assignment, even of the same value, rebuilds the
    ''' list. bMitDatenPool and MitHauptpool behave the same way. The early returns in PoolTXTLesen
    ''' do not set mbPoolGelesen, so after such a return no re-read happens.
    ''' </summary>
    Public Property KolliSERVER As Boolean
        Get
            Return mbKolliSERVER
        End Get
        Set(value As Boolean)
            mbKolliSERVER = value
            If value = True Then
                mbMitHauptpool = False
            End If
            If mbPoolGelesen Then
                Call PoolTXTLesen()
            End If
        End Set
    End Property

    Public Property bMitDatenPool As Boolean
        Get
            Return mbMitDatenPool
        End Get
        Set(value As Boolean)
            mbMitDatenPool = value
            If mbPoolGelesen Then
                Call PoolTXTLesen()
            End If
        End Set
    End Property

    Public Property MitHauptpool As Boolean
        Get
            Return mbMitHauptpool
        End Get
        Set(value As Boolean)
            mbMitHauptpool = value
            If mbPoolGelesen Then
                Call PoolTXTLesen()
            End If
        End Set
    End Property


    Default Public Overloads ReadOnly Property Item(index As Integer) As DatenPoolInfo
        Get
            Return CType(List.Item(index), DatenPoolInfo)
        End Get
    End Property

    ''' <summary>
    ''' The key is upper-cased, trimmed and stripped of trailing backslashes. Stored paths are
    ''' already upper case through DatenPoolInfo.sPath, so "c:\ra" finds "C:\RA\". A Nothing key
    ''' throws.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(poolPath As String) As DatenPoolInfo
        Get
            poolPath = poolPath.ToUpper.Trim.TrimEnd("\"c)
            For Each oPool As DatenPoolInfo In List
                If oPool.sPath?.TrimEnd("\"c) = poolPath Then
                    Return oPool
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Entries are kept unique by path, and an existing entry is returned instead of the new one.
    ''' Otherwise the entry is placed before the first name that compares greater. Example: with
    ''' names HAUPTPOOL, Alpha, Zeta, adding Mitte finds Zeta at index 2 and inserts the entry
    ''' there.
    ''' </summary>
    Private Overloads Function Add(datenPool As DatenPoolInfo) As DatenPoolInfo
        Dim bInserted As DatenPoolInfo = Nothing
        Dim iInsert As Integer = -1

        For i As Integer = 0 To Count - 1
            If Me.Item(i).sDatenPoolName > datenPool.sDatenPoolName Then
                iInsert = i
                Exit For
            End If
        Next

        datenPool.sPath = datenPool.sPath.ToUpper
        bInserted = Item(datenPool.sPath)

        If Not bInserted Is Nothing Then
            Return bInserted
        Else
            ' Only the exact upper-case name HAUPTPOOL is moved to the front.
            If Not datenPool.sDatenPoolName Is Nothing AndAlso String.Compare(datenPool.sDatenPoolName, "HAUPTPOOL", StringComparison.Ordinal) = 0 Then
                If Count > 0 Then
                    List.Insert(0, datenPool)
                Else
                    List.Add(datenPool)
                End If
            Else
                ' An insert index of 0 or -1 both end up as an append at the end of the list.
                If iInsert > 0 Then
                    List.Insert(iInsert, datenPool)
                Else
                    List.Add(datenPool)
                End If
            End If
            Return datenPool
        End If
    End Function

    ''' <summary>
    ''' Writes one line per pool except the main pool (its name is compared case-insensitively): the
    ''' name cut or padded to 23 characters, then the pool folder. The file is overwritten and true
    ''' is always returned; IO errors propagate.
    ''' </summary>
    Public Function WritePoolTXT() As Boolean
        Dim sb As New StringBuilder
        Dim str As String
        Dim sDat As String = IO.Path.Combine(mDatPath, M_CSASCII_032).Trim.ToUpper
        Dim sPoolDat As String = RAclsPublic.ResolvePath(IO.Path.Combine(mDatPath, "standard\pool.txt").ToUpper)
        Dim item As DatenPoolInfo
        For i As Integer = 0 To Count - 1
            item = Me.Item(i)
            If Not "Hauptpool".Equals(item.sDatenPoolName, StringComparison.OrdinalIgnoreCase) Then
                str = DatenPoolUtils.ConvertTo850(item.sDatenPoolName.Trim)
                If str.Length > 23 Then str = str.Substring(0, 23)
                sb.Append(str.PadRight(23, " "c))
                ' The data path prefix and all backslashes are removed, and the rest is cut to 3
                ' characters. For example, "C:\RA\P01\" with data path "C:\RA" gives "P01", which
                ' is written as "p01\". Deeper folders lose their separators.
                str = item.sPath.Replace(sDat, "").Replace("\", "").Trim
                If str.Length > 3 Then str = str.Substring(0, 3)
                str = str & "\"
                ' Converting to 850 and then writing with the default encoding puts code page 850
                ' bytes on disk. Those are the bytes that PoolTXTLesen decodes with code page 850.
                sb.Append(DatenPoolUtils.ConvertTo850(str).ToLower)
                sb.Append(Environment.NewLine)
                item = Nothing
            End If
        Next

        ' pool.bak löschen/aktualisieren
        If IO.File.Exists(sPoolDat) Then
            If IO.File.Exists(sPoolDat.Replace(".TXT", ".bak")) Then
                If IO.File.Exists(sPoolDat.Replace(".TXT", ".sic")) Then
                    IO.File.Delete(sPoolDat.Replace(".TXT", ".sic"))
                End If
                IO.File.Copy(sPoolDat.Replace(".TXT", ".bak"), sPoolDat.Replace(".TXT", ".sic"))
                IO.File.Delete(sPoolDat.Replace(".TXT", ".bak"))
            End If
            IO.File.Copy(sPoolDat, sPoolDat.Replace(".TXT", ".bak"))
        End If

        Dim sw As New IO.StreamWriter(sPoolDat, False, System.Text.Encoding.Default)
        sw.Write(sb.ToString)
        sw.Close()

        Return True
    End Function

    ''' <summary>
    ''' Clears the list and rebuilds it in order: the main pool, then pools from pool.txt whose
    ''' directories exist, then the place pool, and finally the active states from the status file.
    ''' Each stage has its own Try, so a failing stage leaves the entries already added in place.
    ''' False is returned when pool.txt is missing or has no line break, and true otherwise.
    ''' </summary>
    Public Function PoolTXTLesen() As Boolean
        Dim sPoolDat As String
        Dim bEntferneWildeDatenPools As Boolean = InStr(RARuntime.Instance.RADat(273), "C") > 0
        Dim sDatenPoolList As String
        Dim iPoolListIndex As Integer = 0
        Dim sZeile As String
        Dim sKlar As String
        Dim sPfad As String
        Dim availaiblePools As New List(Of DatenPoolInfo)
        Dim oPoolItem As DatenPoolInfo


        Me.Clear()     'Liste löschen

        Dim poolData(0) As String

        Try
            'Datenpool im Dat Pfad
            sPoolDat = RAclsPublic.ResolvePath(IO.Path.Combine(mDatPath, "standard\pool.txt"))
            ' Without pool.txt, only an active main pool exists, whatever MitHauptpool is set to.
            If Not IO.File.Exists(sPoolDat) Then
                oPoolItem = New DatenPoolInfo
                oPoolItem.bAktiv = True
                oPoolItem.sPath = IO.Path.Combine(mDatPath, M_CSASCII_032).Trim
                oPoolItem.sDatenPoolName = "HAUPTPOOL"
                Me.Add(oPoolItem)
                Return False
            End If

            Using fileStream As New IO.FileStream(sPoolDat, IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                Using reader As New IO.StreamReader(fileStream, System.Text.Encoding.GetEncoding(850))
                    sDatenPoolList = reader.ReadToEnd()
                End Using
            End Using

            poolData = Split(sDatenPoolList, Environment.NewLine)
            ' A file without any line break counts as having no pool lines.
            If poolData.Length = 1 Then
                If mbMitHauptpool Then
                    oPoolItem = New DatenPoolInfo
                    oPoolItem.bAktiv = True
                    oPoolItem.sPath = IO.Path.Combine(mDatPath, M_CSASCII_032).Trim
                    oPoolItem.sDatenPoolName = "HAUPTPOOL"
                    Me.Add(oPoolItem)
                End If
                Return False
            End If
        Catch ex As Exception
        End Try

        'Haupt-PRDAT
        Try
            ' The main pool added here starts inactive; only the status file can activate it.
            If mbMitHauptpool AndAlso Me.Item(IO.Path.Combine(mDatPath, M_CSASCII_032).Trim) Is Nothing Then
                oPoolItem = New DatenPoolInfo
                oPoolItem.bAktiv = False
                oPoolItem.sPath = IO.Path.Combine(mDatPath, M_CSASCII_032).Trim()
                oPoolItem.sDatenPoolName = "HAUPTPOOL"
                Me.Add(oPoolItem)
                availaiblePools.Add(oPoolItem)
            End If
        Catch ex As Exception
        End Try

        Try
            'Datenpoollist
            If Not poolData Is Nothing AndAlso poolData.Length > 0 Then
                For iIndex As Integer = 0 To poolData.Length - 1
                    Try
                        sZeile = poolData(iIndex).Trim
                        If Not String.IsNullOrEmpty(sZeile) Then
                            ' Example: for the line "Testpool               p01\", the last
                            ' backslash is found, and then the last space before it. The name is
                            ' "Testpool" and the path is "p01\", which is joined to the data path.
                            ' A line without any backslash is skipped.
                            iPoolListIndex = InStrRev(sZeile, "\")
                            If iPoolListIndex > 0 Then
                                iPoolListIndex = InStrRev(sZeile, M_CSASCII_032, iPoolListIndex - 1)
                                If iPoolListIndex = 0 Then
                                    sKlar = "Keine Bezeichnung"
                                    sPfad = sZeile
                                Else
                                    sKlar = sZeile.Substring(0, iPoolListIndex).Trim
                                    sPfad = sZeile.Substring(iPoolListIndex)
                                End If
                                iPoolListIndex = sPfad.IndexOf(":\", StringComparison.Ordinal)
                                ' Paths that contain ":\" are accepted only when setting 273
                                ' contains "C". In that case, unless the path is the data path
                                ' itself, the name is taken from the line up to the offset at
                                ' which ":\" occurs in the path.
                                If iPoolListIndex < 0 OrElse bEntferneWildeDatenPools Then
                                    If iPoolListIndex > 0 Then
                                        If String.Compare(sPfad.ToUpper(), IO.Path.Combine(mDatPath, M_CSASCII_032).Trim().ToUpper(), StringComparison.Ordinal) <> 0 Then
                                            sKlar = sZeile.Substring(0, iPoolListIndex).Trim
                                        End If
                                    Else
                                        sPfad = IO.Path.Combine(mDatPath, sPfad)
                                    End If
                                    ' Pools whose directory cannot be found are left out silently.
                                    If IO.Directory.Exists(RAclsPublic.ResolvePath(sPfad)) Then
                                        oPoolItem = New DatenPoolInfo
                                        oPoolItem.bAktiv = False
                                        oPoolItem.sPath = sPfad
                                        oPoolItem.sDatenPoolName = sKlar
                                        Me.Add(oPoolItem)
                                        availaiblePools.Add(oPoolItem)
                                    End If
                                End If
                            End If
                        End If
                    Catch oex As Exception
                        ' A faulty line is logged and skipped; the remaining lines are still read.
                        RAclsPublic.Instance.TryMonitorInLogFile("DatenPoolCollection", "ERR", String.Empty, oex.Message)
                    End Try
                Next
            End If
        Catch ex As Exception
        End Try

        'alternativ Platz-Poolpath
        Try
            ' This is only checked against the data path entry, so it applies when MitHauptpool is
            ' off or the main pool could not be added. The new entry then points at the pool path.
            If Not mbKolliSERVER AndAlso Me.Item(IO.Path.Combine(mDatPath, M_CSASCII_032).Trim) Is Nothing Then
                oPoolItem = New DatenPoolInfo
                oPoolItem.bAktiv = False
                oPoolItem.sPath = IO.Path.Combine(mPoolPath, M_CSASCII_032).Trim
                oPoolItem.sDatenPoolName = RAPlatz.sPoolName
                Me.Add(oPoolItem)
            End If
        Catch ex As Exception
        End Try

        ' aktive Pools je Benutzer/Platz lesen
        Dim poolStatusFilePath As String = ""
        Dim bTestPlatz As Boolean = False
        Dim bConvert As Boolean = False
        Dim sKolliPoolDat As String = ""

        Try
            ' On the collection server, KollPool.dat is preferred. Falling back to AktPool.dat
            ' sets bConvert, so the states read from it are saved as KollPool.dat at the end.
            If mbKolliSERVER Then
                sPoolDat = IO.Path.Combine(mDatPath, "Benutzer\")
                sKolliPoolDat = IO.Path.Combine(sPoolDat, "KollPool.dat")
                If IO.File.Exists(sKolliPoolDat) Then
                    poolStatusFilePath = sKolliPoolDat
                Else
                    'FallBack
                    poolStatusFilePath = IO.Path.Combine(sPoolDat, "AktPool.dat")
                    bConvert = True
                End If
            Else
                bTestPlatz = True
                If mbMitDatenPool Then sPoolDat = mPoolPath Else sPoolDat = mDatPath
                poolStatusFilePath = IO.Path.Combine(sPoolDat, "Benutzer\AktPool.dat")
            End If
        Catch ex As Exception
        End Try

        Try
            FileSystemAccessor.TryAccess(AddressOf LoadPoolActiveState, poolStatusFilePath, 20)
        Catch ex As Exception
        End Try

        Try
            ' On a workstation, the pool at the pool path is always marked active, overriding the
            ' status file.
            If bTestPlatz AndAlso Not Me.Item(IO.Path.Combine(mPoolPath, M_CSASCII_032)) Is Nothing Then
                Me.Item(IO.Path.Combine(mPoolPath, M_CSASCII_032).Trim()).bAktiv = True
            End If
        Catch ex As Exception
        End Try

        If bConvert Then
            DatenPoolsSpeichern()
        End If

        ' Only a complete read sets this flag, which the property setters check.
        mbPoolGelesen = True
        Return True
    End Function

    ''' <summary>
    ''' Reads records of 299 bytes each: a 20-byte user, a 23-byte pool name, a 255-byte path and a
    ''' status byte. Only the path and the status are used.
    ''' </summary>
    Private Sub LoadPoolActiveState(ByVal fileName As String)
        If Not String.IsNullOrEmpty(fileName) AndAlso IO.File.Exists(fileName) Then
            Using fs As New System.IO.FileStream(fileName, IO.FileMode.Open)
                Using reader As New System.IO.BinaryReader(fs)
                    Dim endFile As Long = fs.Length()

                    ' Read position in stream
                    If reader.BaseStream.CanRead Then
                        reader.BaseStream.Position = 0
                        Dim item As DatenPoolInfo

                        While reader.BaseStream.Position <> endFile
                            Dim benutzer As String = System.Text.Encoding.Default.GetString(reader.ReadBytes(20)).Trim
                            Dim datenPool As String = System.Text.Encoding.Default.GetString(reader.ReadBytes(23)).Trim
                            Dim pfad As String = System.Text.Encoding.Default.GetString(reader.ReadBytes(255)).Trim
                            Dim status As Byte = reader.ReadByte

                            ' A rooted path replaces the data path in Combine. An empty path gives
                            ' the bare data path, which matches the main pool because the indexer
                            ' strips trailing backslashes.
                            item = Me.Item(IO.Path.Combine(mDatPath, pfad))

                            If item IsNot Nothing Then
                                ' Status 1 means active; any other byte means inactive. Records
                                ' for paths not in the list are ignored.
                                item.bAktiv = status = 1
                            End If
                        End While
                    End If
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Nothing is written for an empty list. Otherwise the target file is chosen in the same way as
    ''' in PoolTXTLesen.
    ''' </summary>
    Public Function DatenPoolsSpeichern() As Boolean
        If Count < 1 Then
            Return False
        End If

        ' The lock is shared by all instances, so only one save runs at a time within the process.
        SyncLock (WriteAktPoolLockObject)
            Dim sDatPoolPath As String

            If mbKolliSERVER Then
                sDatPoolPath = IO.Path.Combine(mDatPath, "Benutzer\KollPool.dat")
            ElseIf mbMitDatenPool Then
                sDatPoolPath = IO.Path.Combine(mPoolPath, "Benutzer\AktPool.dat")
            Else
                sDatPoolPath = IO.Path.Combine(mDatPath, "Benutzer\AktPool.dat")
            End If

            ' The old file is moved to .tmp, replacing an older .tmp. This is needed because
            ' WritePoolDataToFile opens the file with CreateNew, which fails if the file already
            ' exists.
            If IO.File.Exists(sDatPoolPath) Then
                If IO.File.Exists(sDatPoolPath.Replace(".dat", ".tmp")) Then
                    IO.File.Delete(sDatPoolPath.Replace(".dat", ".tmp"))
                End If
                IO.File.Move(sDatPoolPath, sDatPoolPath.Replace(".dat", ".tmp"))
            End If

            Dim sBenutzer As String = ""
            Dim pathDataIn255 As String
            Dim oPool As DatenPoolInfo


            Using memoryStreamData As New IO.MemoryStream
                For Each oPool In Me
                    With oPool
                        ' The user field is always written as 20 spaces.
                        memoryStreamData.Write(System.Text.Encoding.Default.GetBytes(sBenutzer.PadRight(20, " "c)), 0, 20)
                        memoryStreamData.Write(System.Text.Encoding.Default.GetBytes(.sDatenPoolName.PadRight(23, " "c)), 0, 23)
                        ' A path whose last character is dropped and which then ends in "\RA" is
                        ' stored as empty. For example, "C:\PROG\RA\" is written as "", and on
                        ' loading that empty value maps back to the data path. Names and paths
                        ' longer than their fields are cut to 23 and 255 bytes.
                        pathDataIn255 = .sPath.Substring(0, .sPath.Length - 1)
                        If pathDataIn255.ToUpper.EndsWith("\RA") Then
                            pathDataIn255 = ""
                        Else
                            pathDataIn255 = .sPath
                        End If
                        memoryStreamData.Write(System.Text.Encoding.Default.GetBytes(pathDataIn255.PadRight(255, " "c)), 0, 255)

                        If oPool.bAktiv = True Then
                            memoryStreamData.WriteByte(CByte(1))
                        Else
                            memoryStreamData.WriteByte(CByte(0))
                        End If
                    End With
                Next

                FileSystemAccessor.TryAccess(AddressOf WritePoolDataToFile, sDatPoolPath, memoryStreamData, 20)
            End Using
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' GetBuffer can be larger than the data, so only Length bytes are written.
    ''' </summary>
    Private Shared Sub WritePoolDataToFile(ByVal content As IO.MemoryStream, ByVal fileName As String)
        If Not content Is Nothing AndAlso content.Length >= 1 AndAlso Not String.IsNullOrEmpty(fileName) Then
            Using fileStream As New IO.FileStream(fileName, IO.FileMode.CreateNew)
                fileStream.Write(content.GetBuffer, 0, Convert.ToInt32(content.Length))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from disk; the result is the same as that of PoolTXTLesen.
    ''' </summary>
    Friend Function DatenAktualisieren() As Boolean
        Return PoolTXTLesen()
    End Function

#Region "Attribute"
    ''' <summary>
    ''' Shared, so saves from separate collections are also serialized.
    ''' </summary>
    Private Shared ReadOnly WriteAktPoolLockObject As New Object
#End Region

End Class
