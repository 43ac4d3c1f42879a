' Finds DMS documents by record ID inside the LXB container for an Aktennummer and hands out
' temporary copies of their files. clsLXBAktenMan opens the container in init and asks
' DMSGoContainerFile.GetRoot for the root DMSGoFolder. It then searches that folder tree depth
' first, and each DMSGoFolder calls Unpack before its own lookup and indexes the documents it
' receives by RecordID. clsLXBFuncTracer forwards trace calls to clsTraceNet for the folder,
' container and manager classes. Disposing clsLXBAktenMan disposes the whole folder tree through
' reset.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.out

Imports talrevik.bu.starttext.Data
Imports galvolin.bu.dms.Data.DataSources

Imports Selvolio.Data.Lxb.DMS.GoZips
Imports Selvolio.Data.Lxb.DMS.GoZips.Interfaces

Namespace Data.GoZips.DMS
    ''' <summary>
    ''' Owns the container and root folder for one Aktennummer. Both stay Nothing when no existing
    ''' root file is found or opening throws, and every lookup then yields Nothing or an empty
    ''' string.
    ''' </summary>
    Friend Class clsLXBAktenMan
        Implements IDisposable

        ''' <summary>
        ''' Shared by all instances, so trace output from every manager goes under the same trace
        ''' name.
        ''' </summary>
        Protected Shared _tracer As New clsLXBFuncTracer("clsLXBAktenMan")
        Private _aktennr As Aktennummer
        Private _dmsGoContainer As DMSGoContainerFile
        Private _rootFolder As DMSGoFolder

#Region "CTOR's"
        ''' <summary>
        ''' Setup runs through the Overridable init, so a subclass override already executes from
        ''' inside this constructor.
        ''' </summary>
        Public Sub New(ByVal aktennr As Aktennummer)
            init(aktennr)
        End Sub

#End Region

#Region "Properties"
        Public ReadOnly Property TheAktenNr() As Aktennummer
            Get
                Return _aktennr
            End Get
        End Property


        Public ReadOnly Property LXBGoContainer() As DMSGoContainerFile
            Get
                Return _dmsGoContainer
            End Get
        End Property

        Public ReadOnly Property LXBRootFolder() As DMSGoFolder
            Get
                Return _rootFolder
            End Get
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Looks the record up with getDMSDocument and copies its Dateiname to a fresh temp file,
        ''' so the caller gets a copy it may change or delete without touching the unpacked
        ''' original. Returns an empty string when the record is unknown or its file does not exist.
        ''' </summary>
        Public Overridable Function getDMSFile(recid As Integer) As String
            _tracer.funcIn("recid: {0}:", recid)
            Dim doc As DMSDocumentFields = Nothing
            Dim sRes As String = String.Empty

            doc = Me.getDMSDocument(recid)

            If (doc IsNot Nothing) Then
                Try
                    If (System.IO.File.Exists(doc.Dateiname)) Then
                        ' The temp file keeps the lowercase extension of the source, so "X.PDF"
                        ' yields a temp name ending in ".pdf".
                        sRes = Tools.GetTempFile(galvolin.common.ramain.RAFileHelper.GetFileExtensionLCase(doc.Dateiname), "$ea")
                        System.IO.File.Copy(doc.Dateiname, sRes)
                    End If
                Catch ex As Exception
                    _tracer.logErr(ex)
                End Try
            End If
            _tracer.funcOut("recid: {0}, sFile: {1}", recid, sRes)

            Return sRes
        End Function

        Public Overridable Function getDMSDocument(ByVal recid As Integer) As DMSDocumentFields
            _tracer.funcIn("recid: {0}:", recid)
            Dim result As DMSDocumentFields = Nothing

            ' The search starts at the root; if init could not open the container, _rootFolder is
            ' Nothing and the result is Nothing.
            result = Me.getDMSDocumentRecursive(recid, _rootFolder)
            _tracer.funcOut("recid: {0}, found: {1}", recid, IIf(result IsNot Nothing, True, False))
            Return result
        End Function
#End Region

#Region "Protected Methods"
        ''' <summary>
        ''' Opens the container for aktennr; errors are only logged, leaving the instance usable but
        ''' empty.
        ''' </summary>
        Protected Overridable Sub init(aktennr As Aktennummer)
            _tracer.funcIn("for {0}", aktennr.Akte)
            Try
                ' reset comes first so that calling init again releases the previous folder tree
                ' before the fields are overwritten.
                Me.reset()
                _aktennr = aktennr
                Dim sLXBFile As String = GoContainerFile.GetExistingRootZipFile(_aktennr)
                ' GetExistingRootZipFile can return an empty name; only a file that exists on disk
                ' is opened.
                If (Not String.IsNullOrEmpty(sLXBFile) AndAlso System.IO.File.Exists(sLXBFile)) Then
                    _dmsGoContainer = New DMSGoContainerFile(sLXBFile)

                    ' The data source is needed only while GetRoot builds the root folder and is
                    ' disposed right after.
                    Using currDS As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                        _rootFolder = _dmsGoContainer.GetRoot(currDS)
                    End Using

                End If
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Clears all state; Dispose and init both call this.
        ''' </summary>
        Protected Overridable Sub reset()
            _tracer.funcIn()
            Try
                If (_rootFolder IsNot Nothing) Then
                    ' DisposeWithChildren releases the entire folder tree, while the container is
                    ' only dereferenced.
                    _rootFolder.DisposeWithChildren()
                End If
                _dmsGoContainer = Nothing
                _rootFolder = Nothing

                _aktennr = Nothing
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
            _tracer.funcOut()
        End Sub

        ''' <summary>
        ''' Depth-first search: the folder's own index is checked first, then each subfolder in the
        ''' order GetFolders returns them, and the first match wins. A Nothing folder yields
        ''' Nothing.
        ''' </summary>
        Protected Overridable Function getDMSDocumentRecursive(ByVal recid As Integer, folder As DMSGoFolder) As DMSDocumentFields
            _tracer.funcIn("recid: {0}, folder: {1}", recid, If(folder IsNot Nothing, folder.Filename, String.Empty))
            Dim res As DMSDocumentFields = Nothing
            If (folder IsNot Nothing) Then
                res = folder.getDMSDocument(recid)
                If (res Is Nothing) Then
                    Dim subFolders As IEnumerable(Of IGoFolder) = folder.GetFolders()

                    ' Each subfolder is cast to DMSGoFolder; createNewInstance in DMSGoFolder
                    ' builds instances of that type.
                    For Each subFolder As DMSGoFolder In subFolders
                        res = getDMSDocumentRecursive(recid, subFolder)
                        ' Stops at the first subfolder that holds the record, so later subfolders
                        ' are never searched or unpacked.
                        If (res IsNot Nothing) Then
                            Exit For
                        End If
                    Next
                End If
            End If

            _tracer.funcOut("recid: {0}, found: {1}", recid, IIf(res IsNot Nothing, True, False))
            Return res
        End Function

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' disposedValue makes a second Dispose call a no-op, so reset runs at most once
            ' through this path.
            If Not Me.disposedValue Then
                If disposing Then
                    reset()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Thin adapter that forwards every ILXBFuncTracer call to one clsTraceNet created with the
    ''' given trace name.
    ''' </summary>
    Public Class clsLXBFuncTracer
        Implements ILXBFuncTracer

        Private _theTracer As clsTraceNet
        Private Shared _theDefaultInstance As ILXBFuncTracer

        ''' <summary>
        ''' The default instance is built once per process; DMSGoFolder.TheTracer returns it.
        ''' </summary>
        Shared Sub New()
            _theDefaultInstance = New clsLXBFuncTracer("DocManLXBUnpacker")
        End Sub

        Public Shared Function getDefaultInstance() As ILXBFuncTracer
            Return _theDefaultInstance
        End Function

        Public Sub New(ByVal sTraceName As String, ByVal dbgFlag As XPtraceAssemblyDebug)
            _theTracer = New clsTraceNet(sTraceName, dbgFlag)
        End Sub
        Public Sub New(ByVal sTraceName As String)
            _theTracer = New clsTraceNet(sTraceName)
        End Sub

        Public Sub funcIn() Implements ILXBFuncTracer.funcIn
            _theTracer.funcIn()
        End Sub

        Public Sub funcIn(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILXBFuncTracer.funcIn
            _theTracer.funcIn(strFormat, params)
        End Sub

        Public Sub funcOut() Implements ILXBFuncTracer.funcOut
            _theTracer.funcOut()
        End Sub

        Public Sub funcOut(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILXBFuncTracer.funcOut
            _theTracer.funcOut(strFormat, params)
        End Sub

        Public Sub logErr(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILXBFuncTracer.logErr
            _theTracer.logErr(strFormat, params)
        End Sub

        Public Sub logErr(ByVal ex As Exception) Implements ILXBFuncTracer.logErr
            _theTracer.logErr(ex)
        End Sub

        Public Sub logInfo(ByVal sInfo As String) Implements ILXBFuncTracer.logInfo
            _theTracer.logInfo(sInfo)
        End Sub

        Public Sub logInfo(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILXBFuncTracer.logInfo
            _theTracer.logInfo(strFormat, params)
        End Sub
    End Class

    ''' <summary>
    ''' Container file that builds DMSGoFolder instances and resolves the root file from which the
    ''' folder tree is read.
    ''' </summary>
    Public Class DMSGoContainerFile
        Inherits GoContainerFile
        Private Shared _tracer As New clsLXBFuncTracer("DMSGoContainerFile")

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal fromFile As String)
            MyBase.New(fromFile)
        End Sub

        ''' <summary>
        ''' Both overloads build a DMSGoFolder; this one reads an explicit file, the other reuses
        ''' the container's own FileName.
        ''' </summary>
        Public Overridable Function createFolder(fromFile As String, parentID As String, externSubDirectories As Boolean) As IGoFolder
            Return New DMSGoFolder(fromFile, parentID, externSubDirectories)
        End Function

        Public Overridable Function createFolder(parentID As String, externSubDirectories As Boolean) As IGoFolder
            Return New DMSGoFolder(MyBase.FileName, parentID, externSubDirectories)
        End Function


        ''' <summary>
        ''' With OrdnerID 0 the container file itself is the root. Otherwise the text before the
        ''' last "~" plus the original extension is used, so "akte~5.lxb" maps back to "akte.lxb".
        ''' </summary>
        Public Overridable Function getRootFilename() As String
            Dim result As String

            If (MyBase.OrdnerID = 0) Then
                result = MyBase.FileName
            Else
                Dim posOrdnerID As Integer = MyBase.FileName.LastIndexOf("~")
                Dim currExt As String = IO.Path.GetExtension(MyBase.FileName)
                result = RALeft(MyBase.FileName, posOrdnerID) & currExt
            End If

            Return result
        End Function
        ''' <summary>
        ''' Returns a DMSGoFolder for the root file, or Nothing when that file does not exist.
        ''' </summary>
        Public Overridable Overloads Function GetRoot(ds As DMSDocumentDataSourceBase) As IGoFolder
            Dim result As IGoFolder
            _tracer.funcIn("Pool-Akte: [{2}] {0}, lxb root: {1}", MyBase.Akte, MyBase.FileName, MyBase.Pool)
            Dim sRoot As String = "???"
            Try
                sRoot = getRootFilename()
                If (System.IO.File.Exists(sRoot)) Then
                    _tracer.logInfo("pool-Akte: [{2}] {0}, lxb root: {1}", MyBase.Akte, sRoot, MyBase.Pool)
                    result = createFolder(sRoot, Nothing, True)
                Else
                    _tracer.logInfo("no such file found: {0}", sRoot)
                    ' Jumps past "Return result" to return Nothing; the Finally block still writes
                    ' the funcOut trace on this path.
                    GoTo return_nothing
                End If
            Catch ex As Exception
                _tracer.logErr(ex)
                ' Exceptions are logged here and rethrown; clsLXBAktenMan.init catches and logs
                ' them again.
                Throw
            Finally
                _tracer.funcOut("Pool-Akte: [{2}] {0}, lxb root: {1}", MyBase.Akte, sRoot, MyBase.Pool)
            End Try
            Return result
return_nothing:
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' DMSDocumentFields record that carries a reference to its ILXBDocument; the PDFFile property
    ''' starts as an empty string.
    ''' </summary>
    <Serializable()>
    Friend Class DMSGoDocument
        Inherits DMSDocumentFields
        Implements IGoDocument

        Private _PDFFile As String
        Private _theLXBDoc As ILXBDocument = Nothing

        Public Sub New(lxbDoc As ILXBDocument)
            MyBase.New()
            _theLXBDoc = lxbDoc
            Me.PDFFile = String.Empty
        End Sub

        <Xml.Serialization.XmlIgnore>
        Private Property PDFFile As String Implements IGoDocument.PDFFile
            Get
                Return _PDFFile
            End Get
            Set(value As String)
                _PDFFile = value
            End Set
        End Property

        Private Function ToPDF(ByRef filename As String) As Integer Implements IGoDocument.ToPDF
            Return 0
        End Function

        ''' <summary>
        ''' the underlying LXB doc
        ''' </summary>
        Public ReadOnly Property LXBDocument As ILXBDocument Implements IGoDocument.LXBDocument
            Get
                Return _theLXBDoc
            End Get
        End Property

        ''' <summary>
        ''' Replaces the referenced LXB document, so LXBDocument then reports the new one.
        ''' </summary>
        Friend Sub setAssociatedLXBDoc(lxbDoc As ILXBDocument)
            _theLXBDoc = lxbDoc
        End Sub

    End Class

    ''' <summary>
    ''' Folder of an LXB container that indexes its DMS documents by RecordID as they are added and
    ''' answers lookups from that index.
    ''' </summary>
    Public Class DMSGoFolder
        Inherits GoFolderBase
        Protected Shared _tracer As New clsLXBFuncTracer("DMSGoFolder")
        ''' <summary>
        ''' RecordID to LXB document. It is filled only in OnAddingGoDocument, and the first
        ''' document per RecordID is kept.
        ''' </summary>
        Private _dicLXBGoDocuments As Dictionary(Of Integer, ILXBDocument)

#Region "CTOR's"

        Public Sub New(fromFile As String, parentID As String, externSubDirectories As Boolean)
            MyBase.New(fromFile, parentID, externSubDirectories)
            _dicLXBGoDocuments = New Dictionary(Of Integer, ILXBDocument)()
            ShouldUnpackAllFile = False
        End Sub
#End Region

        Public Overrides Function deserializeLXBFrom(sFilename As String) As LXBDocumentBase
            Return DMSLXBDocument.Deserialize(sFilename)
        End Function

        Public Overrides Function createNewInstance(fromFile As String, parentID As String, externSubDirectories As Boolean) As IGoFolder
            Return New DMSGoFolder(fromFile, parentID, externSubDirectories)
        End Function

        Public Overrides Function createNewGoDocument(lxbDoc As ILXBDocument) As IGoDocument
            Return New GoDocumentBase(lxbDoc)
        End Function

        ''' <summary>
        ''' Resets change flags on the DMS record behind doc; if that cast throws, the error is
        ''' logged and nothing is reset.
        ''' </summary>
        Public Overrides Sub SetDocAsUnchanged(doc As ILXBDocument)
            Dim dmsDoc As DMSDocumentFields = Nothing
            Try
                dmsDoc = CType(doc.TheGoDocument, DMSDocumentFields)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            If (dmsDoc IsNot Nothing) Then
                SetDMSDocPropertiesAsUnchanged(dmsDoc)
            End If

        End Sub

        Public Overrides ReadOnly Property TheDecryptionPasswords() As IEnumerable(Of String)
            Get
                Return GoContainerFile.DecryptionPasswords
            End Get
        End Property

        Public Overrides ReadOnly Property TheDescriptionFilename() As String
            Get
                Return GoContainerFile.TheDescriptionFilename
            End Get
        End Property

        Public Overrides ReadOnly Property TheTracer() As ILXBFuncTracer
            Get
                Return clsLXBFuncTracer.getDefaultInstance()
            End Get
        End Property

        Public Overrides Sub KillFile(sFile As String)
            MyFile.KillFile(sFile, False)
        End Sub

        Public Overrides Sub KillDirectoryOnProcessEnd(sDir As String)
            MyFile.KillDirectoryOnProcessEnd(sDir)
        End Sub

        ''' <summary>
        ''' Runs the base handling first, then registers the document under its RecordID when
        ''' TheGoDocument is a DMSDocumentFields.
        ''' </summary>
        Protected Overrides Sub OnAddingGoDocument(godoc As IGoDocument)
            _tracer.funcIn(godoc.LXBDocument.DocumentFilename)
            MyBase.OnAddingGoDocument(godoc)
            Dim dmsDoc As DMSDocumentFields = Nothing
            Try
                dmsDoc = CType(godoc.LXBDocument.TheGoDocument, DMSDocumentFields)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            If (dmsDoc IsNot Nothing) Then
                Dim iRecID As Integer = dmsDoc.RecordID
                _tracer.logInfo("RecID: {0}, LXBDoc: {1}", iRecID, godoc.LXBDocument.DocumentFilename)
                ' A later document with an already known RecordID is not indexed, so lookups
                ' return the first one added.
                If (Not _dicLXBGoDocuments.ContainsKey(iRecID)) Then
                    _dicLXBGoDocuments.Add(iRecID, godoc.LXBDocument)
                End If
            End If
            _tracer.funcOut(godoc.LXBDocument.DocumentFilename)
        End Sub

        ''' <summary>
        ''' Clears the changed state of the record and of each Verfuegung and Notiz entry; null or
        ''' empty collections are skipped.
        ''' </summary>
        Public Sub SetDMSDocPropertiesAsUnchanged(ByVal doc As DMSDocumentFields)
            doc.SetPropertiesAsUnchanged()
            If (Not doc.VerfuegungCollection.IsNullOrEmpty()) Then
                For Each nVef As DMSDocumentVefuegungFields In doc.VerfuegungCollection
                    nVef.Changed = False
                Next
            End If

            If (Not doc.NotizenCollection.IsNullOrEmpty()) Then
                For Each notiz As DMSDocumentNotizFields In doc.NotizenCollection
                    notiz.Changed = False
                Next
            End If

        End Sub

        ''' <summary>
        ''' gibt den uspürnglich verzeichneten (in der DB eingetragenen) datei namen für ein bestimmten record zurück
        ''' </summary>
        Public Function getDMSFile(ByVal recordID As Integer) As String
            ' Returns the Dateiname that getDMSDocument has just set to the LXB document's
            ' DocumentFilename, or an empty string when the record is not in this folder.
            _tracer.funcIn("RecID: {0}", recordID)
            Dim sRes As String = String.Empty
            Try
                Dim doc As DMSDocumentFields
                doc = Me.getDMSDocument(recordID)
                If (doc IsNot Nothing) Then
                    sRes = doc.Dateiname
                End If
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
            _tracer.funcOut("RecID: {0}, File: {1}", recordID, sRes)
            Return sRes
        End Function

        Public Function getDMSDocument(ByVal recordID As Integer) As DMSDocumentFields
            _tracer.funcIn("RecID: {0}", recordID)
            Dim result As DMSDocumentFields = Nothing

            Try
                ' Unpack runs before the index is read; the index is filled only through
                ' OnAddingGoDocument.
                Unpack(Nothing)

                If (_dicLXBGoDocuments.ContainsKey(recordID)) Then
                    Dim theLXBDoc As ILXBDocument = _dicLXBGoDocuments(recordID)
                    result = CType(theLXBDoc.TheGoDocument, DMSDocumentFields)
                    ' Overwrites Dateiname on the record object itself, so every holder of that
                    ' object sees the unpacked file name afterwards.
                    result.Dateiname = theLXBDoc.DocumentFilename
                End If
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("RecID: {0}, found: {1}", recordID, result IsNot Nothing)
            Return result
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean

        ''' <summary>
        ''' Holds nothing of its own to release; the base Dispose is called on every call, including
        ''' repeated ones.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True

            MyBase.Dispose(disposing)
        End Sub
#End Region

    End Class

End Namespace
