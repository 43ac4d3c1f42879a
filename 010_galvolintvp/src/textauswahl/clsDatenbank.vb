Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.Threading
Imports galvolin.common.ramain

Namespace textauswahl
    ''' <summary>
    ''' Access to the tree of the text selection: tblT01Structur (StructurID, MutterID, iPosInEbene, sBezeichnung,
    ''' sIconName, FileID, iALTDescription) and tblT01Files (FileID, sFilePathName) of clsBackendXML.Datenbank,
    ''' and the old Access database RAMTxtB.mdb they are converted from.
    ''' </summary>
    Friend Class clsDatenbank

        Private Const TBL_STRUKTUR As String = "tblT01Structur"
        Private Const TBL_FILES As String = "tblT01Files"
        Private Const TBL_LASTPOS As String = "tblT01LastPos"
        Private Const DATENBANK As String = "RAMTxtB.mdb"
        Private Const DATENBANK_AUTOREN As String = "RAMTxtA.mdb"
        Private Const FLEX_XML As String = "Textauswahl.xml"

        ''' <summary>True makes the next PutStructureTable keep a backup of the previous file.</summary>
        Friend Shared gbSicherungErstellen As Boolean = False
        ''' <summary>Outcome of the last ImportTexte.</summary>
        Friend Shared KonvertResult As Boolean = False

#Region "Pfade"
        Friend Shared Function GetPoolVerzeichnis(ByVal bPool As Boolean) As String
            If bPool Then Return RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
            Return RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
        End Function

        Friend Shared Function GetTextauswahlINI() As String
            Return clsBackendXML.GetINIpfad("Textauswahl.ini")
        End Function

        ''' <summary>The Access database of the selection, with bAutoren the one of the author texts.</summary>
        Friend Shared Function GetPfadDatenbank(ByVal bAutoren As Boolean) As String
            Return GetPoolVerzeichnis(clsBackendXML.TextauswahlImPool) & "Benutzer" & Path.DirectorySeparatorChar & If(bAutoren, DATENBANK_AUTOREN, DATENBANK)
        End Function
#End Region

#Region "Werte"
        Friend Shared Function GibItemWertInt(ByVal oWert As Object) As Integer
            If oWert Is Nothing OrElse IsDBNull(oWert) OrElse Not IsNumeric(oWert) Then Return Integer.MinValue
            Return CInt(oWert)
        End Function

        Friend Shared Function GibItemWertStr(ByVal oWert As Object, ByVal bTrim As Boolean) As String
            If oWert Is Nothing OrElse IsDBNull(oWert) Then Return String.Empty
            Return If(bTrim, oWert.ToString.Trim, oWert.ToString)
        End Function

        Friend Shared Sub MessageMissingData(ByVal sProzedur As String)
            MsgBox("Die Daten der Textauswahl sind nicht geladen.", MsgBoxStyle.Exclamation, "Textauswahl - " & sProzedur)
        End Sub
#End Region

#Region "Tabellen"
        Private Shared ReadOnly Property Struktur() As DataTable
            Get
                If clsBackendXML.Datenbank Is Nothing Then Return Nothing
                Return clsBackendXML.Datenbank.Tables(TBL_STRUKTUR)
            End Get
        End Property

        ''' <summary>A table of the Access database, read through the named ADO.NET provider.</summary>
        Friend Shared Function GetTabelle(ByVal sPfad As String, ByVal sTabelle As String, ByVal sProvider As String, ByVal bMitSchluessel As Boolean) As DataTable
            Dim oFactory As DbProviderFactory = DbProviderFactories.GetFactory(sProvider)
            Dim dt As New DataTable(sTabelle)
            Using oConn As DbConnection = oFactory.CreateConnection()
                oConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sPfad
                Using oCmd As DbCommand = oConn.CreateCommand()
                    oCmd.CommandText = "SELECT * FROM [" & sTabelle & "]"
                    Using oAdapter As DbDataAdapter = oFactory.CreateDataAdapter()
                        oAdapter.SelectCommand = oCmd
                        If bMitSchluessel Then oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                        oAdapter.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>A working copy of the structure; PutStructureTable writes the backend.</summary>
        Friend Shared Function GetStructureTable() As DataTable
            If Struktur Is Nothing Then Return Nothing
            Return Struktur.Copy()
        End Function

        Friend Shared Sub PutStructureTable()
            clsBackendXML.SchreibeXML(gbSicherungErstellen)
        End Sub

        ''' <summary>The entries of a folder, in their order.</summary>
        Friend Shared Function GetEntries(ByVal iMutterID As Integer, ByVal dt As DataTable) As DataRow()
            Return dt.Select("MutterID = " & iMutterID.ToString, "iPosInEbene")
        End Function

        ''' <summary>The row of an entry; sID is a tree node's name, the StructurID with a marker behind it or not.</summary>
        Private Shared Function GetRow(ByVal sID As String) As DataRow
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(sID, ""), "^\d+")
            If Struktur Is Nothing OrElse Not m.Success Then Return Nothing
            Dim rows() As DataRow = Struktur.Select("StructurID = " & m.Value)
            Return If(rows.Length > 0, rows(0), Nothing)
        End Function

        Friend Shared Function GetMutterID(ByVal sID As String) As Integer
            Dim row As DataRow = GetRow(sID)
            Return If(row Is Nothing, 0, GibItemWertInt(row("MutterID")))
        End Function

        Friend Shared Function GetPosInEbene(ByVal sID As String) As Integer
            Dim row As DataRow = GetRow(sID)
            Return If(row Is Nothing, 1, GibItemWertInt(row("iPosInEbene")))
        End Function

        ''' <summary>The file of an entry, Integer.MinValue for a folder or an unknown entry.</summary>
        Friend Shared Function GetFileID(ByVal sID As String) As Integer
            Dim row As DataRow = GetRow(sID)
            If row Is Nothing Then Return Integer.MinValue
            Dim iFileID As Integer = GibItemWertInt(row("FileID"))
            Return If(iFileID > 0, iFileID, Integer.MinValue)
        End Function

        Friend Shared Function GetTextFilename(ByVal sID As String) As String
            Dim iFileID As Integer = GetFileID(sID)
            Return If(iFileID = Integer.MinValue, String.Empty, GetTextFilenameByID2(iFileID))
        End Function

        Friend Shared Function GetTextFilenameByID2(ByVal iFileID As Integer) As String
            Dim rows() As DataRow = clsBackendXML.Datenbank.Tables(TBL_FILES).Select("FileID = " & iFileID.ToString)
            Return If(rows.Length > 0, GibItemWertStr(rows(0)("sFilePathName"), True), String.Empty)
        End Function

        ''' <summary>Adds a file to tblT01Files and returns its FileID (an existing entry of the same file is reused).</summary>
        Friend Shared Function InsertFile(ByVal sDateiname As String, ByVal iFileID As Integer) As Integer
            Dim dt As DataTable = clsBackendXML.Datenbank.Tables(TBL_FILES)
            For Each row As DataRow In dt.Rows
                If String.Equals(GibItemWertStr(row("sFilePathName"), True), sDateiname, StringComparison.OrdinalIgnoreCase) Then Return GibItemWertInt(row("FileID"))
            Next
            Dim drNeu As DataRow = dt.NewRow()
            If iFileID > 0 Then drNeu("FileID") = iFileID
            drNeu("sFilePathName") = sDateiname
            dt.Rows.Add(drNeu)
            Return GibItemWertInt(drNeu("FileID"))
        End Function

        ''' <summary>Moves the entries of a folder from position iPosition on one place down.</summary>
        Friend Shared Sub IncrementPosition(ByVal iMutterID As Integer, ByVal iPosition As Integer)
            For Each row As DataRow In GetEntries(iMutterID, Struktur)
                Dim iPos As Integer = GibItemWertInt(row("iPosInEbene"))
                If iPos >= iPosition Then row("iPosInEbene") = iPos + 1
            Next
        End Sub

        ''' <summary>Adds an entry and returns its StructurID; bUebernehmen commits the change at once.</summary>
        Friend Shared Function InsertNewStruct(ByVal iMutterID As Integer, ByVal iPosition As Integer, ByVal sBezeichnung As String,
                                               ByVal sIconName As String, ByVal iFileID As Integer, ByVal bUebernehmen As Boolean) As Integer
            Dim drNeu As DataRow = Struktur.NewRow()
            drNeu("MutterID") = iMutterID
            drNeu("iPosInEbene") = iPosition
            drNeu("sBezeichnung") = sBezeichnung
            drNeu("sIconName") = sIconName
            drNeu("FileID") = iFileID
            Struktur.Rows.Add(drNeu)
            If bUebernehmen Then Struktur.AcceptChanges()
            Return GibItemWertInt(drNeu("StructurID"))
        End Function

        ''' <summary>As InsertNewStruct after making room; sVorIDs, where numeric, goes into iALTDescription.</summary>
        Friend Shared Function InsertNewStructEx(ByVal iMutterID As Integer, ByVal iPosition As Integer, ByVal sBezeichnung As String,
                                                 ByVal sIconName As String, ByVal iFileID As Integer, ByVal sVorIDs As String) As Integer
            IncrementPosition(iMutterID, iPosition)
            Dim iID As Integer = InsertNewStruct(iMutterID, iPosition, sBezeichnung, sIconName, iFileID, False)
            If IsNumeric(sVorIDs) Then GetRow(iID.ToString)("iALTDescription") = CInt(sVorIDs)
            Return iID
        End Function

        Friend Shared Function DeleteFolderWithAllChildren(ByVal iID As Integer) As Boolean
            Dim row As DataRow = GetRow(iID.ToString)
            If row Is Nothing Then Return False
            For Each child As DataRow In GetEntries(iID, Struktur)
                DeleteFolderWithAllChildren(GibItemWertInt(child("StructurID")))
            Next
            row.Delete()
            Struktur.AcceptChanges()
            Return True
        End Function

        ''' <summary>The path of folder ids from the top down to the folder of an entry, separated by ";".</summary>
        Friend Shared Function GetLastOberOrdner(ByVal sID As String) As String
            Dim lst As New List(Of String)
            Dim iMutter As Integer = GetMutterID(sID)
            Do While iMutter > 0 AndAlso Not lst.Contains(iMutter.ToString)
                lst.Insert(0, iMutter.ToString)
                iMutter = GetMutterID(iMutter.ToString)
            Loop
            lst.Insert(0, "0")
            Return String.Join(";", lst)
        End Function

        ''' <summary>An emptied folder gets an info entry again; True when one was added.</summary>
        Friend Shared Function GibOrdnerMindestensEinenEintrag(ByVal sID As String, ByVal oTree As TreeView) As Boolean
            If Not IsNumeric(sID) OrElse CInt(sID) <= 0 Then Return False
            If GetEntries(CInt(sID), Struktur).Length > 0 Then Return False
            InsertNewStruct(CInt(sID), 1, "Ordner ist leer", "info", 0, True)
            Return True
        End Function

        ''' <summary>Records the entry a user stood on last in tblT01LastPos.</summary>
        Friend Shared Sub WriteLastPosBenutzer(ByVal sID As String, ByVal iUser As Integer, ByVal oTabelle As DataTable)
            Dim dt As DataTable = If(oTabelle, clsBackendXML.Datenbank.Tables(TBL_LASTPOS))
            If dt Is Nothing Then Return
            If Not dt.Columns.Contains("iBenutzer") Then dt.Columns.Add("iBenutzer", GetType(Integer))
            If Not dt.Columns.Contains("StructurID") Then dt.Columns.Add("StructurID", GetType(Integer))
            Dim rows() As DataRow = dt.Select("iBenutzer = " & iUser.ToString)
            Dim row As DataRow = If(rows.Length > 0, rows(0), dt.NewRow())
            row("iBenutzer") = iUser
            row("StructurID") = GibItemWertInt(sID)
            If rows.Length = 0 Then dt.Rows.Add(row)
        End Sub

        Friend Shared Function FindTreeNode(ByVal oForm As ui.frmTextauswahl, ByVal iID As Integer) As TreeNode
            Dim found() As TreeNode = oForm.TreeView1.Nodes.Find(iID.ToString, True)
            Return If(found.Length > 0, found(0), Nothing)
        End Function

        ''' <summary>The names of the top level, each followed by "!".</summary>
        Friend Shared Function GetFirstTree() As String
            Dim sb As New StringBuilder
            If Struktur IsNot Nothing Then
                For Each row As DataRow In GetEntries(0, Struktur)
                    sb.Append(GibItemWertStr(row("sBezeichnung"), True)).Append("!")
                Next
            End If
            Return sb.ToString
        End Function
#End Region

#Region "Import"
        ''' <summary>
        ''' Imports a folder: every subfolder becomes a folder entry (recursively where bRekursiv), every file a text
        ''' entry. nDateien counts the files, sNeueOrdnerIDs collects the new folder ids (";").
        ''' </summary>
        Friend Shared Sub FillNextNext(ByVal sVerzeichnis As String, ByVal iMutterID As Integer, ByVal oKnoten As Object, ByVal bRekursiv As Boolean,
                                       ByVal sFilter As String, ByVal oFortschritt As Object, ByRef nDateien As Integer, ByRef sNeueOrdnerIDs As String)
            Dim iPos As Integer = GetEntries(iMutterID, Struktur).Length
            For Each sOrdner As String In Directory.GetDirectories(sVerzeichnis).OrderBy(Function(s) s)
                iPos += 1
                Dim iOrdner As Integer = InsertNewStruct(iMutterID, iPos, Path.GetFileName(sOrdner), "clos", 0, False)
                sNeueOrdnerIDs = If(String.IsNullOrEmpty(sNeueOrdnerIDs), "", sNeueOrdnerIDs & ";") & iOrdner.ToString
                If bRekursiv Then FillNextNext(sOrdner, iOrdner, oKnoten, bRekursiv, sFilter, oFortschritt, nDateien, sNeueOrdnerIDs)
            Next
            For Each sDatei As String In Directory.GetFiles(sVerzeichnis, If(String.IsNullOrEmpty(sFilter), "*.*", sFilter)).OrderBy(Function(s) s)
                iPos += 1
                InsertNewStruct(iMutterID, iPos, Path.GetFileNameWithoutExtension(sDatei), "leaf", InsertFile(sDatei, 0), False)
                nDateien += 1
            Next
            Struktur.AcceptChanges()
        End Sub

        ''' <summary>
        ''' Direct mode: counts in uds the texts of the tree whose file holds sKey (all texts when sKey is empty),
        ''' and shows the file name beside each such entry where bMitDateinamen.
        ''' </summary>
        Friend Shared Sub FillNextDirekt(ByVal sModus As String, ByVal sKey As String, ByRef uds As Integer, ByVal oTree As TreeView,
                                         ByVal bMitDateinamen As Boolean, ByVal sTitel As String)
            For Each row As DataRow In Struktur.Rows
                Dim iFileID As Integer = GibItemWertInt(row("FileID"))
                If iFileID <= 0 Then Continue For
                Dim sDatei As String = GetTextFilenameByID2(iFileID)
                If Not File.Exists(sDatei) Then Continue For
                If String.IsNullOrEmpty(sKey) OrElse File.ReadAllText(sDatei, Encoding.Default).Contains(sKey) Then
                    uds += 1
                    Dim found() As TreeNode = oTree.Nodes.Find(GibItemWertInt(row("StructurID")).ToString, True)
                    If bMitDateinamen AndAlso found.Length > 0 Then found(0).ToolTipText = sDatei
                End If
            Next
        End Sub

        ''' <summary>The structure as XML (the tables of the selection).</summary>
        Friend Shared Function rm8getFlexXML() As String
            If clsBackendXML.Datenbank Is Nothing Then Return String.Empty
            Using sw As New StringWriter
                clsBackendXML.Datenbank.WriteXml(sw, XmlWriteMode.IgnoreSchema)
                Return sw.ToString
            End Using
        End Function

        ''' <summary>Writes rm8getFlexXML beside the data file (pool or main data path).</summary>
        Friend Shared Sub rm8writeFlexXMLfile(ByVal bPool As Boolean)
            File.WriteAllText(GetPoolVerzeichnis(bPool) & "Benutzer" & Path.DirectorySeparatorChar & FLEX_XML, rm8getFlexXML(), Encoding.UTF8)
        End Sub

        ''' <summary>Starts the conversion of the Access database into clsBackendXML.Datenbank on a thread of its own.</summary>
        Friend Shared Function ImportTexte(ByVal bHauptpool As Boolean) As WorkerThread
            Return New WorkerThread(GetPfadDatenbank(False))
        End Function

        Friend Class WorkerThread
            Friend Event CenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)
            Friend ReadOnly WorkingThread As Thread
            Private ReadOnly msDatenbank As String

            Friend Sub New(ByVal sDatenbank As String)
                msDatenbank = sDatenbank
                KonvertResult = False
                WorkingThread = New Thread(AddressOf Konvertiere)
                WorkingThread.Start()
            End Sub

            Private Sub Konvertiere()
                Try
                    For Each sTabelle As String In {TBL_STRUKTUR, TBL_FILES, TBL_LASTPOS}
                        Dim dtZiel As DataTable = clsBackendXML.Datenbank.Tables(sTabelle)
                        If dtZiel Is Nothing Then Continue For
                        dtZiel.Merge(GetTabelle(msDatenbank, sTabelle, "System.Data.OleDb", True), False, MissingSchemaAction.Ignore)
                        dtZiel.AcceptChanges()
                    Next
                    KonvertResult = True
                Catch ex As Exception
                    KonvertResult = False
                End Try
            End Sub
        End Class
#End Region

    End Class
End Namespace
