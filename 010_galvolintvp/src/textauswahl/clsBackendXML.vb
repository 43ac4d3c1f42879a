' Keeps the text-selection tree in a shared DataSet and moves it between an OleDb database, an XML
' file that carries its own schema, and either the main data folder or a separate pool folder.
' InitVerwendungPool works out once, on first use, whether the main folder or the pool folder
' applies, and the path helpers read that cached mode through GetSerializePath. DoXMLSerializing
' and AktualisiereKacheln rebuild the XML from the database or start a fresh import through
' TextImport. ReadXMLDatenbank loads the XML, SchreibeXML saves it and PruefeObGeaendertXML spots
' a changed write time. ImportAutorentexteXML merges a second database's tree into the loaded
' DataSet and saves the result.
Imports System.Data.OleDb
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.tvp.textauswahl.ui
Imports System.Text

Namespace textauswahl
    Friend Class clsBackendXML

        ''' <summary>
        ''' Shared working copy of all tables for the whole dialog. It stays Nothing until
        ''' CreateTables, DoXMLSerializing or ReadXMLDatenbank assigns it, and SetzeDatenbankZurueck
        ''' clears it again.
        ''' </summary>
        Private Shared InterneDatenbank As DataSet = Nothing
        Private Shared MainForm As frmTextauswahl = Nothing
        Private Shared oXPTrace As XPTrace = Nothing
        ''' <summary>
        ''' Cached pool mode. InitVerwendungPool fills it only while it is nicht_bestimmt, and
        ''' DoXMLSerializing can overwrite it from the user's answers. All checks compare it for
        ''' equality, never as bit flags.
        ''' </summary>
        Private Shared bDatenpool As Poolverwendung = Poolverwendung.nicht_bestimmt

        Private Enum Poolverwendung
            nicht_bestimmt = 0
            IstHauptpool = 1
            IstDatenPoolUseDatenpool = 2
            IstDatenPoolUseHauptpool = 4
        End Enum

        Friend Shared Property Tracer() As XPTrace
            Get
                Return oXPTrace
            End Get
            Set(ByVal value As XPTrace)
                oXPTrace = value
            End Set
        End Property

        Friend Shared Property MainDialog() As frmTextauswahl
            Get
                Return MainForm
            End Get
            Set(ByVal value As frmTextauswahl)
                MainForm = value
            End Set
        End Property

        Friend Shared ReadOnly Property Datenbank() As DataSet
            Get
                Return InterneDatenbank
            End Get
        End Property

        Friend Shared ReadOnly Property TextauswahlImPool() As Boolean
            Get
                'JB 11.09.07
                InitVerwendungPool()
                ' Only IstDatenPoolUseDatenpool counts as working in the pool.
                ' IstDatenPoolUseHauptpool returns False, so that setup resolves to the main
                ' folder just like IstHauptpool.
                Return bDatenpool = Poolverwendung.IstDatenPoolUseDatenpool
            End Get
        End Property

        Friend Shared Sub SetzeDatenbankZurueck()
            ' The next ReadXMLDatenbank or CreateTables call builds a new DataSet in its place.
            InterneDatenbank = Nothing
        End Sub

        Friend Shared Function GetINIpfad(ByVal sIniName As String) As String

            Dim sIni As String
            ' The name is appended under the Benutzer subfolder of whichever base folder applies.
            ' For example, "x.ini" in pool mode becomes the pool path, a backslash, "Benutzer", a
            ' separator and "x.ini".
            sIni = "Benutzer" & IO.Path.DirectorySeparatorChar & sIniName


            'JB 11.09.07
            InitVerwendungPool()
            If bDatenpool = Poolverwendung.IstDatenPoolUseDatenpool Then
                sIni = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & sIni
            Else
                sIni = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & sIni
            End If

            Return sIni
        End Function

        <Obsolete("Immer True")> _
        Friend Shared Function UseXMLData() As Boolean
            Return True
        End Function


        ''' <summary>
        ''' Runs its check only while the mode is undetermined, so the INI file is read at most once
        ''' until the mode changes.
        ''' </summary>
        Private Shared Sub InitVerwendungPool()
            Dim fPoolnutzung As String = Nothing
            If bDatenpool = Poolverwendung.nicht_bestimmt Then
                ' Pool and data paths of equal length are taken as the same folder, which means no
                ' separate pool exists. Only the lengths are compared, not the text.
                If RARuntime.Instance.RAPlatz.sPoolPath.Length = RARuntime.Instance.RAPlatz.sDatPath.Length Then
                    bDatenpool = Poolverwendung.IstHauptpool
                Else
                    'Datenpool - aber in welcher Nutzungsart
                    Dim bLesen As Boolean = True
                    PoolOrNotPool(bLesen, fPoolnutzung)
                    ' An INI value of exactly "0" means the user chose to keep using the main
                    ' pool. Any other value, including an empty one, selects the pool's own copy.
                    If fPoolnutzung = "0" Then
                        bDatenpool = Poolverwendung.IstDatenPoolUseHauptpool
                    Else
                        bDatenpool = Poolverwendung.IstDatenPoolUseDatenpool
                    End If
                End If
            End If
        End Sub

        Friend Shared Function TestXMLFile(Optional ByRef sPfad As String = Nothing) As Boolean
            Dim bExist As Boolean = False

            'JB 11.09.07 getestet: funktioniert in jedem Fall
            InitVerwendungPool()

            ' The argument is True for both IstHauptpool and IstDatenPoolUseHauptpool, so the file
            ' is looked for in the data path in both cases.
            Dim sFile As String = GetSerializePath(bDatenpool <> Poolverwendung.IstDatenPoolUseDatenpool)
            bExist = File.Exists(sFile)

            ' The found path is handed back only when the caller passed a non-Nothing string.
            ' Called without an argument, the method only tests whether the file exists.
            If sPfad IsNot Nothing And bExist Then sPfad = sFile

            Return bExist
        End Function

        Private Shared Function GetSerializePath(ByVal bHauptpool As Boolean) As String
            Dim sPath As String
            ' The subfolder is written with a literal backslash here, while GetINIpfad uses the
            ' platform separator.
            Dim sXMLPath As String = "Benutzer\" & GetSerializeFilename()

            If bHauptpool Then
                sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & sXMLPath
            Else
                sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & sXMLPath
            End If
            Return sPath
        End Function

        Private Shared Function GetSerializeFilename() As String
            Dim sFile As String = "RAMTxtB.mdb"
            Dim sDateiTyp As String = "dat"

            ' Keeps everything up to and including the first dot and appends the new type. Traced
            ' through: "RAMTxtB.mdb" becomes "RAMTxtB." and then "RAMTxtB.dat".
            Dim sXMLFile As String = sFile.Substring(0, sFile.IndexOf(".") + 1) & sDateiTyp

            Return sXMLFile
        End Function

        ''' <summary>
        ''' Copies the tree of a separately installed database under a new top-level node in
        ''' InterneDatenbank and saves the result with a backup. The INI entry "Autorentexte", keyed
        ''' by the pool directory, records the outcome: "0" means declined and "1" means imported or
        ''' already present. Returns True only after a completed import, and any exception is shown
        ''' in a message box instead of being thrown.
        ''' </summary>
        Friend Shared Function ImportAutorentexteXML(ByVal bNeuKonvertiert As Boolean) As Boolean
            Dim bAutorenImportiert As Boolean = False

            Try

                Dim sINI As String = clsDatenbank.GetTextauswahlINI
                Dim sPool As String = clsDatenbank.GetPoolVerzeichnis(TextauswahlImPool)

                ' When no fresh conversion was done, a stored "0" or "1" ends the call without
                ' asking again. After a fresh conversion the entry is cleared, so the question
                ' comes back.
                If bNeuKonvertiert = False Then
                    Select Case RARuntime.Instance.RAGetProfile("Autorentexte", sPool, "", sINI)
                        Case "0"
                            Exit Function
                        Case "1"
                            Exit Function
                    End Select
                Else
                    Helper.SetIniEntryFromFile("Autorentexte", sPool, String.Empty, sINI)
                End If

                Dim sAutorDat As String = clsDatenbank.GetPfadDatenbank(True)

                If System.IO.File.Exists(sAutorDat) = True Then

                    Select Case MsgBox("Sollen die Autorentexte (SELVOLIO E-Formularhandbuch)" & Chr(13) & "importiert werden?", _
                                MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton3, "Textbausteinverwaltung")
                        ' No stores the refusal as "0", Cancel leaves without storing anything,
                        ' and every other answer goes on with the import.
                        Case MsgBoxResult.No
                            Helper.SetIniEntryFromFile("Autorentexte", sPool, "0", sINI)
                            Exit Function
                        Case MsgBoxResult.Cancel
                            Exit Function
                    End Select

                    ' This is a reference to the same DataSet, not a copy, so every row added
                    ' below changes InterneDatenbank directly.
                    Dim dsAutorenDB As DataSet = InterneDatenbank

                    If Not dsAutorenDB Is Nothing Then

                        Dim dt As DataTable = dsAutorenDB.Tables("tblT01Structur")

                        Dim drExisting() As DataRow = clsDatenbank.GetEntries(0, dt)
                        Dim drTotCount As Integer

                        If drExisting.Count > 0 Then
                            'Feststellen, ob Autorentexte bereits vorhanden sind
                            drTotCount = clsDatenbank.GibItemWertInt(drExisting(drExisting.Count - 1).Item("iPosInEbene"))
                            For i As Integer = 0 To drExisting.Count - 1
                                ' -10 in iALTDescription marks rows this import created, both the
                                ' root node and the nodes with the "clos" icon. Finding one means
                                ' the import already ran.
                                If clsDatenbank.GibItemWertInt(drExisting(i).Item("iALTDescription")) = -10 Then
                                    MsgBox("Autorentexte sind bereits vorhanden." & Chr(13) & "Der Import wird abgebrochen.", _
                                        MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Textbausteinverwaltung")
                                    Helper.SetIniEntryFromFile("Autorentexte", sPool, "1", sINI)
                                    Exit Function
                                End If
                            Next
                        End If

                        Dim dsAutorenInstallationDB As New DataSet("Autorentexte")

                        dsAutorenInstallationDB.Tables.Add(clsDatenbank.GetTabelle(sAutorDat, "tblT01Structur", "System.Data.OleDb", True))
                        dsAutorenInstallationDB.Tables.Add(clsDatenbank.GetTabelle(sAutorDat, "tblT01Files", "System.Data.OleDb", True))

                        Dim drAutorenStruct As DataRow
                        Dim drStructDB As DataRow

                        Dim iAutorenDateien As Integer = dsAutorenInstallationDB.Tables("tblT01Files").Rows.Count
                        ' VB sizes the array by its upper bound, so it has count+1 slots and the
                        ' source FileIDs 1..count can be used as indexes directly. It maps each
                        ' source FileID to the FileID the target table assigns.
                        Dim arAutorenDateien(iAutorenDateien) As Integer
                        Dim drAutorenDat As DataRow
                        Dim sAutorenDat As String
                        Dim iAutorenDat As Integer
                        Dim iDBDat As Integer

                        'Autorentexte in dsAutorenDB speichern
                        Dim dtAutor As DataTable = dsAutorenDB.Tables("tblT01Files")
                        For Each drAutorenDat In dsAutorenInstallationDB.Tables("tblT01Files").Rows

                            sAutorenDat = clsDatenbank.GibItemWertStr(drAutorenDat.Item("sFilePathName"), True)
                            iAutorenDat = clsDatenbank.GibItemWertInt(drAutorenDat.Item("FileID"))

                            'Prüfung der Gültigkeit
                            If (iAutorenDat > 0 And iAutorenDat <= iAutorenDateien) Then

                                drStructDB = dtAutor.NewRow
                                drStructDB.Item("sFilePathName") = sAutorenDat
                                dtAutor.Rows.Add(drStructDB)
                                ' Reads back the key the target table gave the new row on Add.
                                ' This relies on FileID being auto-incrementing, as
                                ' DoXMLSerializing sets it up and writes it into the XML schema.
                                iDBDat = clsDatenbank.GibItemWertInt(drStructDB.Item("FileID"))

                                arAutorenDateien(iAutorenDat) = iDBDat
                            Else
                                MsgBox(sAutorenDat, MsgBoxStyle.OkOnly, "Ungültiger Datensatz!")
                            End If
                        Next

                        iAutorenDateien = dsAutorenInstallationDB.Tables("tblT01Structur").Rows.Count
                        ' Maps source StructurID to new StructurID. Slot 0 holds the new root
                        ' node, so source rows whose MutterID is 0 end up under that root.
                        Dim arAutorenStruct(iAutorenDateien) As Integer

                        ' Struktur der Autorentexte in dsAutorenDB speichern

                        drStructDB = dt.NewRow()

                        drStructDB.Item("iPosInEbene") = drTotCount + 1
                        drStructDB.Item("MutterID") = 0
                        drStructDB.Item("sBezeichnung") = "SELVOLIO E-Formularhandbuch"
                        drStructDB.Item("sIconName") = "clos"
                        drStructDB.Item("FileID") = 0
                        drStructDB.Item("iALTDescription") = -10
                        dt.Rows.Add(drStructDB)

                        arAutorenStruct(0) = CInt(drStructDB.Item("StructurID"))

                        For Each drAutorenStruct In dsAutorenInstallationDB.Tables("tblT01Structur").Rows

                            iAutorenDat = clsDatenbank.GibItemWertInt(drAutorenStruct.Item("FileID"))

                            ' Rows without a valid file reference get FileID 0.
                            If (iAutorenDat > 0 And iAutorenDat <= iAutorenDateien) Then
                                iDBDat = arAutorenDateien(iAutorenDat)
                            Else
                                iDBDat = 0
                            End If

                            drStructDB = dt.NewRow

                            drStructDB.Item("iPosInEbene") = drAutorenStruct.Item("iPosInEbene")
                            ' Parent IDs are translated through the map, so a parent row must come
                            ' before its children in the source table. A parent not yet seen maps
                            ' to 0. A StructurID or MutterID above the row count overflows the
                            ' array and lands in the outer Catch.
                            drStructDB.Item("MutterID") = arAutorenStruct(clsDatenbank.GibItemWertInt(drAutorenStruct.Item("MutterID")))
                            drStructDB.Item("sBezeichnung") = drAutorenStruct.Item("sBezeichnung")
                            drStructDB.Item("sIconName") = drAutorenStruct.Item("sIconName")
                            drStructDB.Item("FileID") = iDBDat

                            If clsDatenbank.GibItemWertStr(drAutorenStruct.Item("sIconName"), True) = "clos" Then
                                drStructDB.Item("iALTDescription") = -10
                            End If
                            'Übertragen der Daten in die DB
                            dt.Rows.Add(drStructDB)

                            ' Records the new key under the source key so that later children can
                            ' find their parent.
                            arAutorenStruct(clsDatenbank.GibItemWertInt(drAutorenStruct.Item("StructurID"))) = clsDatenbank.GibItemWertInt(drStructDB.Item("StructurID"))

                        Next

                        ' Marks all added rows as unchanged before the DataSet is written out with
                        ' a backup by SchreibeXML.
                        dsAutorenDB.Tables("tblT01Structur").AcceptChanges()
                        dsAutorenDB.Tables("tblT01Files").AcceptChanges()
                        InterneDatenbank = dsAutorenDB
                        SchreibeXML(True)
                        Helper.SetIniEntryFromFile("Autorentexte", sPool, "1", sINI)
                        bAutorenImportiert = True
                    Else
                        MsgBox("Datenbank leer", MsgBoxStyle.Exclamation, "ImportAutorentexteXML")
                    End If
                End If

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ImportAutorentexteXML")
            End Try

            Return bAutorenImportiert
        End Function

        ''' <summary>
        ''' Builds the main-pool XML from the OleDb database and, in a data pool, takes it over into
        ''' the pool. It asks the user which pool to use and falls back to TextImport when the
        ''' database is missing or new masks should be converted. bDBInit returns whether the
        ''' DataSet can now be loaded from XML: it is False after TextImport and otherwise matches
        ''' the result. The code reads bDatenpool without calling InitVerwendungPool;
        ''' AktualisiereKacheln calls it first.
        ''' </summary>
        Friend Shared Function DoXMLSerializing(ByRef bDBInit As Boolean) As Boolean
            Dim dsTextauswahlDB As DataSet = Nothing
            Dim bIsSerialized As Boolean = False
            Dim sDBPath As String
            Dim sXMLPath As String

            Dim bFromNewPool As Boolean = False
            If bDatenpool = Poolverwendung.IstDatenPoolUseDatenpool Then
                ' A non-empty name returned for MASKET1.TXT in the pool path counts as masks
                ' existing in that pool.
                bFromNewPool = modRA_LIB.GetPoolOrDatFileName(
                    "MASKET1.TXT", "MAS", RARuntime.Instance.RAPlatz.sPoolPath).Length > 0
                If bFromNewPool Then
                    If MsgBox("Es existieren Textauswahlmasken in diesem Datenpool." & Chr(13) & _
                        "Soll die Textbausteinverwaltung diese Masken neu konvertieren?" & Chr(13) & _
                        "Ansonsten wird die Auswahl des Hauptpools verwendet.", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                        "Textauswahl - Konvertierung") = MsgBoxResult.No Then


                        bFromNewPool = False
                    End If
                End If

                ' Reached when the pool has no masks of its own or the user declined converting
                ' them. The answer decides between a pool-specific copy and sharing the main
                ' pool's selection.
                If bFromNewPool = False Then
                    If MsgBox("Soll eine eigene Textbausteinverwaltung im Datenpool" & Chr(13) & _
                        "angelegt werden, so dass sich zukünftige Änderungen" & Chr(13) & _
                        "nur auf diesen Pool auswirken?" _
                            , MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Textauswahl poolbezogen") = MsgBoxResult.No Then

                        bDatenpool = Poolverwendung.IstDatenPoolUseHauptpool
                    Else
                        bDatenpool = Poolverwendung.IstDatenPoolUseDatenpool
                    End If
                End If
            End If

            ' Without a new conversion, any pool setup first tries to reuse an existing main-pool
            ' XML. If that works, the database is not read at all.
            If bFromNewPool = False And bDatenpool <> Poolverwendung.IstHauptpool Then
                If UebernimmXML() = True Then
                    bDBInit = True
                    Return True
                End If
            End If

            sDBPath = clsDatenbank.GetPfadDatenbank(False)
            Dim bDBExist As Boolean = File.Exists(sDBPath)

            ' Starts a full import instead of loading the database. The call reports True and
            ' bDBInit False whatever TextImport returns.
            If bFromNewPool = True Or bDBExist = False Then
                TextImport()
                bDBInit = False
                Return True
            End If

            ' Wenn die Datenbank in irgend einer Form vorhanden ist, diese laden

            If bDBExist = True Then
                dsTextauswahlDB = New DataSet("Textbausteinverwaltung")
                ' Set before the tables are loaded, so InterneDatenbank already points at this
                ' DataSet while it is being filled.
                InterneDatenbank = dsTextauswahlDB
                Try
                    dsTextauswahlDB.Tables.Add(clsDatenbank.GetTabelle(sDBPath, "tblT01Structur", "System.Data.OleDb", True))
                    dsTextauswahlDB.Tables.Add(clsDatenbank.GetTabelle(sDBPath, "tblT01Files", "System.Data.OleDb", True))
                    dsTextauswahlDB.Tables.Add(clsDatenbank.GetTabelle(sDBPath, "tblT01LastPos", "System.Data.OleDb", True))
                    dsTextauswahlDB.Tables.Add(clsDatenbank.GetTabelle(sDBPath, "tblT01LastOpen", "System.Data.OleDb", True))
                    dsTextauswahlDB.Tables.Add(clsDatenbank.GetTabelle(sDBPath, "tblT01Einstellungen", "System.Data.OleDb", True))

                    bIsSerialized = True
                Catch ex As Exception
                    If Tracer IsNot Nothing Then
                        If Tracer.RADebugFlag Then
                            Tracer.Monitor("clsBackendXML", "Add Tables", ex.Message)
                        End If
                    End If
                End Try

                If bIsSerialized = True Then
                    ' Turns the key columns into non-null, unique, auto-incrementing columns. Rows
                    ' added later, as in ImportAutorentexteXML, then get new keys, and WriteSchema
                    ' stores these settings in the XML.
                    dsTextauswahlDB.Tables("tblT01Files").Columns("FileID").AutoIncrement = True
                    dsTextauswahlDB.Tables("tblT01Files").Columns("FileID").AllowDBNull = False
                    dsTextauswahlDB.Tables("tblT01Files").Columns("FileID").Unique = True

                    dsTextauswahlDB.Tables("tblT01Structur").Columns("StructurID").AutoIncrement = True
                    dsTextauswahlDB.Tables("tblT01Structur").Columns("StructurID").AllowDBNull = False
                    dsTextauswahlDB.Tables("tblT01Structur").Columns("StructurID").Unique = True
                End If

            End If

            If bIsSerialized = True Then
                ' The database always belongs to the main folder, so the XML is written there
                ' first and only afterwards taken over into a pool.
                sXMLPath = GetSerializePath(True)

                Try
                    dsTextauswahlDB.WriteXml(sXMLPath, XmlWriteMode.WriteSchema)
                    dsTextauswahlDB.Dispose()
                    dsTextauswahlDB = Nothing

                    If bDatenpool <> Poolverwendung.IstHauptpool Then
                        ' In a pool setup the final result depends on UebernimmXML, which copies
                        ' the file or records that the main pool is used.
                        bIsSerialized = UebernimmXML()
                    End If

                Catch ex As Exception
                    bIsSerialized = False
                    If Tracer IsNot Nothing Then
                        If Tracer.RADebugFlag Then
                            Tracer.Monitor("clsBackendXML", "WriteXml", ex.Message)
                        End If
                    End If
                End Try
            End If

            bDBInit = bIsSerialized

            Return bIsSerialized
        End Function

        ''' <summary>
        ''' Returns False only when the main-pool XML does not exist. Otherwise it records the
        ''' choice in the INI entry "Pool": "0" when the main pool is used, or "1" after copying the
        ''' file into the pool folder, where an existing copy is overwritten.
        ''' </summary>
        Private Shared Function UebernimmXML() As Boolean

            'Erfolg bedeutet zugleich, dass die Textauswahl im Datenpool geöffnet wird!
            Dim sSource As String = GetSerializePath(True)
            If File.Exists(sSource) = False Then
                Return False
            End If

            If bDatenpool = Poolverwendung.IstDatenPoolUseHauptpool Then
                'USER will keine eigene Textauswahl im Datenpool
                PoolOrNotPool(False, "0")
            Else
                'USER will von Datenpool aus Textauswahl serialisieren
                Try
                    File.Copy(sSource, GetSerializePath(False), True)
                    PoolOrNotPool(False, "1")
                Catch ex As Exception
                    MsgBox("Textauswahl des Hauptpools konnte nicht kopiert werden!", , "Textauswahl - neu Pool")
                End Try
            End If

            Return True
        End Function

        Friend Shared Function TextImport() As Boolean
            Dim th As clsDatenbank.WorkerThread = Nothing
            Dim sDBPath As String = Nothing
            Dim bIsSerialized As Boolean = False

            ' Without the empty table layout from CreateTables, the function leaves with its
            ' default result, False.
            If CreateTables() = False Then Exit Function

            Try
                ' The argument is True unless the pool keeps its own copy, matching the folder
                ' that GetSerializePath picks below.
                th = clsDatenbank.ImportTexte(bDatenpool <> Poolverwendung.IstDatenPoolUseDatenpool)

                ' MainDialog must be assigned beforehand, because the handler is bound to that
                ' form instance.
                AddHandler th.CenterForm, AddressOf MainDialog.CenterForm

                ' Blocks until the worker thread ends, so KonvertResult below holds the final
                ' outcome.
                th.WorkingThread.Join()

            Catch ex As Exception
                If Tracer IsNot Nothing Then
                    If Tracer.RADebugFlag Then
                        Tracer.Monitor("TextImport", "myWorker", ex.Message, ex.StackTrace)
                    End If
                End If
            Finally
                RemoveHandler th.CenterForm, AddressOf MainDialog.CenterForm
            End Try

            If clsDatenbank.KonvertResult = False Then
                If Tracer IsNot Nothing Then
                    If Tracer.RADebugFlag Then
                        Tracer.Monitor("TextImport", "clsBackendXML", "die Konvertierung der Texte war nicht erfolgreich!")
                    End If
                End If
                MsgBox("Die Konvertierung der Texte war nicht erfolgreich!")

            Else
                'Texte nun importiert
                sDBPath = GetSerializePath(Not (bDatenpool = Poolverwendung.IstDatenPoolUseDatenpool))
                Try
                    InterneDatenbank.WriteXml(sDBPath, XmlWriteMode.WriteSchema)
                    bIsSerialized = True
                Catch ex As Exception
                    If Tracer IsNot Nothing Then
                        If Tracer.RADebugFlag(XPtraceSysDebug.Fehler) Then
                            Tracer.Monitor("TextImport", "WriteXml", ex.Message)
                        End If
                    End If
                End Try

            End If

            Return bIsSerialized

        End Function

        ''' <summary>
        ''' Creates an empty InterneDatenbank from the table structure embedded as an XML resource.
        ''' Returns False, and logs only when tracing is on, if the resource cannot be read.
        ''' </summary>
        Protected Shared Function CreateTables() As Boolean
            'Import is needed
            Dim bRes As Boolean = False
            Dim ms As MemoryStream = Nothing

            Try
                Dim byt() As Byte = System.Text.Encoding.UTF8.GetBytes(My.Resources.TableStructure)
                ms = New MemoryStream
                ms.Write(byt, 0, byt.Length)
                ' Write leaves the stream position at the end, so without rewinding ReadXml would
                ' find no data.
                ms.Seek(0, SeekOrigin.Begin)

                InterneDatenbank = New DataSet

                InterneDatenbank.ReadXml(ms)

                bRes = True

            Catch ex As Exception
                If Tracer IsNot Nothing Then
                    If Tracer.RADebugFlag Then
                        Tracer.Monitor("clsBackendXML", "CreateTables", ex.Message)
                    End If
                End If
            Finally
                If ms IsNot Nothing Then
                    ms.Close()
                    ms.Dispose()
                End If
            End Try
            Return bRes
        End Function

        ''' <summary>
        ''' Loads InterneDatenbank from the XML that matches the current pool mode and returns True
        ''' on success. dtLastWritten is set before reading to serve as the baseline for
        ''' PruefeObGeaendertXML. On an error, a colon, two line breaks and the message are appended
        ''' to sFehlertext. When the file is missing, nothing changes and the result is False.
        ''' </summary>
        Friend Shared Function ReadXMLDatenbank(ByRef dtLastWritten As DateTime, ByRef sFehlertext As String) As Boolean

            Dim bRes As Boolean = False
            Dim sXmlPath As String = GetSerializePath(bDatenpool <> Poolverwendung.IstDatenPoolUseDatenpool)
            If File.Exists(sXmlPath) Then
                Try
                    dtLastWritten = GetDate(sXmlPath)
                    InterneDatenbank = New DataSet("Textbausteinverwaltung")
                    InterneDatenbank.ReadXml(sXmlPath, XmlReadMode.Auto)
                    bRes = True
                Catch ex As Exception
                    sFehlertext = sFehlertext & ":" & vbCr & vbCr & ex.Message
                End Try
            End If

            Return bRes
        End Function

        Private Shared Sub PoolOrNotPool(ByVal bLesen As Boolean, ByRef sWert As String)

            Dim sINI As String = clsDatenbank.GetTextauswahlINI
            ' The key is always the directory from GetPoolVerzeichnis(True), whatever the current
            ' mode is.
            Dim sPool As String = clsDatenbank.GetPoolVerzeichnis(True)

            ' True reads the stored value into sWert, and False writes sWert.
            If bLesen Then
                sWert = RARuntime.Instance.RAGetProfile("Pool", sPool, "", sINI)
            Else
                Helper.SetIniEntryFromFile("Pool", sPool, sWert, sINI)
            End If
        End Sub

        Friend Shared Sub SchreibeXML(Optional ByRef bSicherungErstellen As Boolean = False)
            Try
                If InterneDatenbank IsNot Nothing Then
                    InitVerwendungPool()
                    Dim sXMLPath As String = GetSerializePath(bDatenpool <> Poolverwendung.IstDatenPoolUseDatenpool)

                    If bSicherungErstellen = True AndAlso File.Exists(sXMLPath) = True Then
                        Dim strBakFile As String = sXMLPath & ".bak"
                        Try

                            If File.Exists(strBakFile) Then
                                ' Die Datei löschen
                                Kill(strBakFile)
                                ' Short pauses from RABSleep are placed between deleting the old
                                ' backup, copying and the main write.
                                RARuntime.Instance.RABSleep(100)
                            End If

                            File.Copy(sXMLPath, strBakFile)

                            RARuntime.Instance.RABSleep(100)

                            ' A backup failure leaves the flag True and only shows a message; the
                            ' main file is still written afterwards.
                            bSicherungErstellen = False

                        Catch ex As Exception
                            MsgBox("Fehler: " & ex.Message, , "Textauswahl - Erstelle Sicherung")
                        End Try
                    End If

                    ' WriteSchema keeps column types and key settings, so a later ReadXml with
                    ' XmlReadMode.Auto restores the auto-increment keys.
                    InterneDatenbank.WriteXml(sXMLPath, XmlWriteMode.WriteSchema)

                    If Helper.AufParameterAktiv(256, 0) = True Then
                        RARuntime.Instance.RAMsgBoxEx("Geänderte Struktur wurde weggeschrieben.", "Textbausteinverwaltung", MessageBoxButtons.OK)
                    End If
                End If

            Catch ex As Exception
                MsgBox("Fehler beim Schreiben der Verwaltungsinformationen: " & vbCr & ex.Message, , "clsBackendXML - SchreibeXML")
            End Try
        End Sub

        ''' <summary>
        ''' Any difference in write time counts as a change, including an older one, and the new
        ''' time is stored in dtLast for the next check. A missing file or any exception gives
        ''' False.
        ''' </summary>
        Friend Shared Function PruefeObGeaendertXML(ByRef dtLast As DateTime) As Boolean

            Dim bGeaendert As Boolean = False

            Try

                InitVerwendungPool()
                Dim sXMLPath As String = GetSerializePath(bDatenpool <> Poolverwendung.IstDatenPoolUseDatenpool)
                If File.Exists(sXMLPath) = True Then
                    Dim dtExact As DateTime = GetDate(sXMLPath)
                    If dtExact <> dtLast Then
                        dtLast = dtExact
                        bGeaendert = True
                    End If
                End If

            Catch
            End Try

            Return bGeaendert
        End Function

        ''' <summary>
        ''' Rebuilds the XML when the OleDb database is newer than the main-pool XML, or when the
        ''' database exists and the XML does not. If the database is missing, nothing happens.
        ''' </summary>
        Friend Shared Function AktualisiereKacheln() As Boolean
            Dim bAktualisiertXMLData As Boolean = False
            Dim bOkSerializing As Boolean
            Dim bDBaktiv As Boolean = False
            Dim sDBPfad As String = clsDatenbank.GetPfadDatenbank(False)
            If RARuntime.Instance.RAFileExist(sDBPfad) Then

                Dim sXMLPfad As String = GetSerializePath(True)
                If RARuntime.Instance.RAFileExist(sXMLPfad) Then

                    Dim dtDBwritten As DateTime = GetDate(sDBPfad)
                    Dim dtLastWritten As DateTime = GetDate(sXMLPfad)
                    ' GetDate returns Date's default value when reading fails. A failed XML
                    ' timestamp therefore makes the database look newer and triggers a rebuild.
                    bDBaktiv = (dtDBwritten > dtLastWritten)
                Else
                    bDBaktiv = True
                End If
            End If

            If bDBaktiv Then
                InitVerwendungPool() 'Quasi: wenn als 'neu' importiert..., dann Pool, falls Hauptpool zuvor neu importiert, dann eigener Pool

                ' Runs only when serialization reported success, including the case where
                ' TextImport was started.
                If DoXMLSerializing(bOkSerializing) Then
                    clsDatenbank.rm8writeFlexXMLfile(False)
                End If
            End If

            Return bAktualisiertXMLData
        End Function

        ''' <summary>
        ''' Shows any error in a message box and then returns the default Date instead of throwing.
        ''' </summary>
        Private Shared Function GetDate(ByVal sDatei As String) As Date
            Dim dt As Date
            Try
                dt = File.GetLastWriteTime(sDatei)
            Catch ex As Exception
                MsgBox(ex.Message, , "clsBackendXML - GetDate")
            End Try

            Return dt
        End Function

    End Class
End Namespace
