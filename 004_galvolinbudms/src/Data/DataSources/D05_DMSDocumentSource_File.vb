' Defines database-backed document sources in MDB and SQL variants for the file-in and file-out
' directions, plus two further MDB sources. Each is a thin subclass that keeps the base query and
' load logic but changes how it writes. The ArchivLW-based sources point at the archive path from
' Main.Settings, and the MDB ones also at aarchiv.mdb. Their file-in variants turn record deletes
' and saves into stubs. The active variants wrap the default sources: the file-in ones clear
' outsourcing bits before saving and route filenames through ArchivLWHelper, while the file-out
' ones hide every document ArchivLWHelper places in ArchivLW, both in lists and in single loads,
' and turn writes into logged no-ops.
Option Explicit On

Imports System
Imports System.IO

Imports galvolin.common.ramain
Imports galvolin.common.out.Logging
Imports Selvolio.EAkte.Data
Imports System.Data.Common

Namespace Data.DataSources

#Region "File In Datasources"

    ''' <summary>
    ''' MDB source on the ArchivLW base with FilterQueryResult switched on. Reads are inherited, but
    ''' record deletion, field saving and persisting notes and Verfuegung objects are stubbed, so
    ''' nothing is written back through this class.
    ''' </summary>
    Friend Class MDBDataSource4FileInSource

        Inherits DMSDocumentSource_MDB_ArchivLW

#Region "Constructor"

        Friend Sub New()
            MyBase.New()

            ' The database name and archive path are fixed at construction. The path string is
            ' copied into the base field, so a later change to Main.Settings.sDMSArchivPath does
            ' not reach an existing instance.
            Me.DatabaseName = "aarchiv.mdb"
            MyBase._sDMSArchivPath = Main.Settings.sDMSArchivPath

            ' FilterQueryResult is the only setting in which this constructor differs from the one
            ' in MDBDataSource4FileOutSource.
            Me.FilterQueryResult = True

        End Sub

#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New MDBDataSource4FileInSource()
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Return MyBase.GetSomeExistingARFilename(doc, forMainFile)
        End Function

        ''' <summary>
        ''' Reports success without touching the database, so callers see a completed delete while
        ''' the record stays in place.
        ''' </summary>
        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        ''' <summary>
        ''' Returning False here and from SaveDMSFieldValues tells callers that no save took place;
        ''' field changes never go through this source.
        ''' </summary>
        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveDMSFieldValues(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Echoes the existing RecordID so the caller's id stays valid although nothing is stored.
        ''' DeleteNotiz and DeleteVerfuegung below are likewise empty.
        ''' </summary>
        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
        End Sub

        Friend Overrides ReadOnly Property SupportsWebAkte As Boolean
            Get
                Return False
            End Get
        End Property

#End Region 'Public Methods

    End Class

    ''' <summary>
    ''' MDB source for the file-out direction. It uses the same database and settings path as the
    ''' file-in variant but turns FilterQueryResult off, and it keeps the inherited delete and save
    ''' behaviour of the ArchivLW base.
    ''' </summary>
    Friend Class MDBDataSource4FileOutSource

        Inherits DMSDocumentSource_MDB_ArchivLW

#Region "Constructor"

        Friend Sub New()
            MyBase.New()

            Me.DatabaseName = "aarchiv.mdb"
            MyBase._sDMSArchivPath = Main.Settings.sDMSArchivPath
            Me.FilterQueryResult = False
        End Sub

#End Region 'Constructor

#Region "Public properties"

        ''' <summary>
        ''' The setter discards every assignment, so DMSArchivPath always returns the value taken
        ''' from Main.Settings in the constructor.
        ''' </summary>
        Public Overrides Property DMSArchivPath As String
            Get
                Return _sDMSArchivPath
            End Get
            Set
            End Set
        End Property


#End Region 'Public properties

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New MDBDataSource4FileOutSource()
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Return MyBase.GetSomeExistingARFilename(doc, forMainFile)
        End Function

#End Region 'Public Methods

    End Class

    ''' <summary>
    ''' Active-database MDB source for the file-in direction. It saves through the default MDB logic
    ''' but strips outsourcing bits, resolves file paths against its own archive path and maps
    ''' filenames through ArchivLWHelper.
    ''' </summary>
    Friend Class MDBDataSourceActive4FileInSource

        Inherits DMSDocumentSource_Default_MDB

        ''' <summary>
        ''' A static tracer shared by all instances of this class. DeleteRecord in this class logs
        ''' through it.
        ''' </summary>
        Protected Shared _tracer As New clsTraceNet("MDB_Source4FileInSource")

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New MDBDataSourceActive4FileInSource()
        End Function

        ''' <summary>
        ''' The caller's sAlternativeDMSArchivePath is ignored. The instance's DMSArchivPath fills
        ''' both the archive-path argument and the alternative-path argument of the base overload,
        ''' so a lookup cannot be pointed at another archive.
        ''' </summary>
        Friend Overrides Function GetFilePath(sFilename As String,
                                              Optional sPoolPath As String = "",
                                              Optional bAbsolutPath As Boolean = False,
                                              Optional sAlternativeDMSArchivePath As String = "") As String
            Dim sDMSArchivPath = Me.DMSArchivPath
            Return MyBase.GetFilePath(sFilename, sDMSArchivPath, sPoolPath, bAbsolutPath, sDMSArchivPath)
        End Function

        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            ' Base preparation runs first and its result is returned unchanged. The adjustments
            ' below are applied even when the base returns False.
            Dim fRet As Boolean = MyBase.PrepareForSaving(DMSDocumentFields)

            ' Marks the document as not outsourced before it is written to the active database.
            DMSDocumentFields.Ausgelagert = galvolin.bu.dms.Data.DMSDocumentFields.Auslagerungstyp.Keine

            Dim lArchivId As Long = CLng(DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID))

            ' Clears only the bit whose position equals the integer value of Auslagerungstyp.Keine
            ' and leaves all other ArchivID bits intact; for example, clearing bit 2 turns 7
            ' (binary 111) into 3 (binary 011).
            lArchivId = (lArchivId And Not (1 << CInt(DMSDocumentFields.Auslagerungstyp.Keine)))

            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = CLng(lArchivId)

            Return fRet
        End Function

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
        End Sub

#End Region 'Public Methods

#Region "Protected Methods"

        ''' <summary>
        ''' Every filename the base passes in is mapped through
        ''' ArchivLWHelper.renameFileFromArchivLW; the doc argument is not used.
        ''' </summary>
        Protected Overrides Function correctFilenameIfNecessary(doc As DMSDocumentFields, sFile As String) As String
            Return ArchivLWHelper.renameFileFromArchivLW(sFile)
        End Function

#End Region 'Protected Methods

    End Class

    ''' <summary>
    ''' Active-database MDB source for the file-out direction. It hides documents that
    ''' ArchivLWHelper reports as being in ArchivLW and turns every record, note, Verfuegung and
    ''' folder change into a logged no-op.
    ''' </summary>
    Friend Class MDBDataSourceActive4FileOutSource
        Inherits DMSDocumentSource_Default_MDB

        Protected Shared _tracer As New clsTraceNet("MDB_Source4FileOutSource")

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New MDBDataSourceActive4FileOutSource()
        End Function

        ''' <summary>
        ''' Wraps the base query so each document is checked before RetList accepts it. The handler
        ''' lives only for this call and is detached in Finally, so later additions to RetList are
        ''' not filtered even when the query fails. The exception is logged and rethrown.
        ''' </summary>
        Protected Friend Overrides Function tblElo_Aktenarchiv_GetData(Cmd As DbCommand, filter As ISearchFilter(Of DMSDocumentFields), RetList As DMSDocumentListBase) As Integer

            Dim iCount As Integer = 0
            Try
                AddHandler RetList.BeforeDMSDocumentAdded, AddressOf Me._checkIfDocumentInActiveDB
                iCount = MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)
            Catch ex As Exception
                Tracer.logErr(ex)
                Throw
            Finally
                RemoveHandler RetList.BeforeDMSDocumentAdded, AddressOf Me._checkIfDocumentInActiveDB
            End Try

            Return iCount
        End Function

        ''' <summary>
        ''' Setting Cancel keeps the document out of the result list. This handler does not touch
        ''' the count that the base returns.
        ''' </summary>
        Private Sub _checkIfDocumentInActiveDB(sender As Object, e As DMSDocumentChangedEventArgs)
            Dim doc As DMSDocumentFields = e.Document
            e.Cancel = ArchivLWHelper.isDocInArchivLW(doc)
        End Sub


        ''' <summary>
        ''' Applies the same rule to single loads: a document found in ArchivLW has its fields reset
        ''' and 0 is returned, so callers see it as not loaded.
        ''' </summary>
        Friend Overrides Function Load(iRecordID As Integer, DMSDocumentFields As DMSDocumentFields) As Integer
            Dim iRet As Integer = MyBase.Load(iRecordID, DMSDocumentFields)
            If ArchivLWHelper.isDocInArchivLW(DMSDocumentFields) Then
                DMSDocumentFields.Reset()
                iRet = 0
            End If

            Return iRet
        End Function

        ''' <summary>
        ''' This and the following write and delete overrides only log. DeleteRecord, DeleteFolder
        ''' and ChangeFolder still report True, and the note and Verfuegung saves return the
        ''' unchanged RecordID, so calling code proceeds as if the change had succeeded.
        ''' </summary>
        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        ''' <summary>
        ''' False from this method and from SaveDMSFieldValues signals that nothing is prepared or
        ''' saved.
        ''' </summary>
        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveDMSFieldValues(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            _tracer.logInfo("Notiz wird nicht wirklich gespeichert.")
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            _tracer.logInfo("Verfuegung wird nicht wirklich gespeichert.")
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
            _tracer.logInfo("Notiz wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
            _tracer.logInfo("Verfuegung wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Function DeleteFolder(ByVal folderID As String) As Boolean
            _tracer.logInfo("Folder wird nicht wirklich entfernt.")
            Return True
        End Function

        Protected Overrides Sub DeleteSubFolders(ByVal folder As DMSDocumentFolder)
            _tracer.logInfo("SubFolder wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Function ChangeFolder(ByVal folder As DMSDocumentFolder) As Boolean
            _tracer.logInfo("Folder wird nicht wirklich aktualisiert.")
            Return True
        End Function


        Friend Overrides ReadOnly Property SupportsWebAkte As Boolean
            Get
                Return False
            End Get
        End Property


#End Region 'Public Methods

#Region "Protected Methods"

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub


#End Region 'Protected Methods

    End Class

    ''' <summary>
    ''' SQL counterpart of MDBDataSource4FileInSource. It has FilterQueryResult on, the archive path
    ''' from settings, and the same stubbed delete and save operations.
    ''' </summary>
    Friend Class SQLDataSource4FileInSource

        Inherits DMSDocumentSource_SQL_ArchivLW

#Region "Constructor"
        Friend Sub New()
            MyBase.New()

            MyBase.FilterQueryResult = True
            MyBase._sDMSArchivPath = Main.Settings.sDMSArchivPath
        End Sub

#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New SQLDataSource4FileInSource()
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Return MyBase.GetSomeExistingARFilename(doc, forMainFile)
        End Function

        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveDMSFieldValues(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
        End Sub

        Friend Overrides ReadOnly Property SupportsWebAkte As Boolean
            Get
                Return False
            End Get
        End Property

#End Region 'Public Methods

    End Class

    ''' <summary>
    ''' SQL counterpart of MDBDataSource4FileOutSource with FilterQueryResult off. Notes and
    ''' Verfuegung objects are neither stored nor deleted. DMSArchivPath is not overridden here, so
    ''' assignments follow the base property.
    ''' </summary>
    Friend Class SQLDataSource4FileOutSource

        Inherits DMSDocumentSource_SQL_ArchivLW

#Region "Constructor"
        Friend Sub New()
            MyBase.New()

            MyBase.FilterQueryResult = False
            MyBase._sDMSArchivPath = Main.Settings.sDMSArchivPath
            Me.FilterQueryResult = False

        End Sub

#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Return MyBase.GetSomeExistingARFilename(doc, forMainFile)
        End Function

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New SQLDataSource4FileOutSource()
        End Function

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
        End Sub

#End Region 'Public Methods

    End Class

    ''' <summary>
    ''' SQL counterpart of MDBDataSourceActive4FileInSource, with the same path pinning, bit
    ''' clearing and filename mapping. It declares no tracer, so DeleteRecord logs through the
    ''' inherited _tracer.
    ''' </summary>
    Friend Class SQLDataSourceActive4FileInSource

        Inherits DMSDocumentSource_Default_SQL

#Region "Constructor"

        Friend Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

#Region "Public Methods"

        ''' <summary>
        ''' As in the MDB variant, sAlternativeDMSArchivePath is ignored and DMSArchivPath fills
        ''' both archive-path arguments of the base overload.
        ''' </summary>
        Friend Overrides Function GetFilePath(sFilename As String, Optional sPoolPath As String = "", Optional bAbsolutPath As Boolean = False, Optional sAlternativeDMSArchivePath As String = "") As String
            Return MyBase.GetFilePath(sFilename, DMSArchivPath, sPoolPath, bAbsolutPath, DMSArchivPath)

        End Function

        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True

        End Function

        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean

            Dim fRet As Boolean = MyBase.PrepareForSaving(DMSDocumentFields)

            DMSDocumentFields.Ausgelagert = galvolin.bu.dms.Data.DMSDocumentFields.Auslagerungstyp.Keine
            Dim lArchivId As Long = CLng(DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID))
            ' Removes only the Keine bit from ArchivID after Ausgelagert has been set to Keine.
            ' The base result fRet is returned whatever it was.
            lArchivId = (lArchivId And Not (1 << CInt(DMSDocumentFields.Auslagerungstyp.Keine)))
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = CLng(lArchivId)


            Return fRet
        End Function

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)

        End Sub

        ''' <summary>
        ''' The doc argument is unused; only the filename is passed to ArchivLWHelper.
        ''' </summary>
        Protected Overrides Function correctFilenameIfNecessary(doc As DMSDocumentFields, sFile As String) As String
            Return ArchivLWHelper.renameFileFromArchivLW(sFile)
        End Function

#End Region 'Public Methods

    End Class

    ''' <summary>
    ''' SQL counterpart of MDBDataSourceActive4FileOutSource. The same list filter and load check
    ''' hide ArchivLW documents, and writes are no-ops, though the note and Verfuegung overrides
    ''' here do not log.
    ''' </summary>
    Friend Class SQLDataSourceActive4FileOutSource

        Inherits DMSDocumentSource_Default_SQL

        Protected Shared _tracer As New clsTraceNet("SQL_Source4FileOutSource")

        Public Sub New()
            MyBase.New()
        End Sub


#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function


        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New SQLDataSourceActive4FileOutSource
        End Function


        ''' <summary>
        ''' The handler is bounded by Try/Finally exactly as in the MDB variant, so it is removed
        ''' even when the base query throws.
        ''' </summary>
        Protected Friend Overrides Function tblElo_Aktenarchiv_GetData(Cmd As DbCommand, filter As ISearchFilter(Of DMSDocumentFields), RetList As DMSDocumentListBase) As Integer

            Dim iCount As Integer = 0
            Try
                AddHandler RetList.BeforeDMSDocumentAdded, AddressOf Me._checkIfDocumentInActiveDB
                iCount = MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)
            Catch ex As Exception
                Tracer.logErr(ex)
                Throw
            Finally
                RemoveHandler RetList.BeforeDMSDocumentAdded, AddressOf Me._checkIfDocumentInActiveDB
            End Try

            Return iCount
        End Function

        Private Sub _checkIfDocumentInActiveDB(sender As Object, e As DMSDocumentChangedEventArgs)
            Dim doc As DMSDocumentFields = e.Document
            e.Cancel = ArchivLWHelper.isDocInArchivLW(doc)
        End Sub

        ''' <summary>
        ''' A reset plus a return value of 0 makes a document that lives in ArchivLW look absent to
        ''' callers loading by record id.
        ''' </summary>
        Friend Overrides Function Load(iRecordID As Integer, DMSDocumentFields As DMSDocumentFields) As Integer
            Dim iRet As Integer = MyBase.Load(iRecordID, DMSDocumentFields)
            If ArchivLWHelper.isDocInArchivLW(DMSDocumentFields) Then
                DMSDocumentFields.Reset()
                iRet = 0
            End If

            Return iRet
        End Function

        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            _tracer.logInfo("Datensatz wird nicht wirklich entfernt.")
            Return True
        End Function

        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveDMSFieldValues(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return False
        End Function

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return notiz.RecordID
        End Function

        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return verfuegung.RecordID
        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, doc As DMSDocument)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
        End Sub

        ''' <summary>
        ''' Folder deletion and folder changes report success without acting, in line with the
        ''' no-write rule of this source.
        ''' </summary>
        Friend Overrides Function DeleteFolder(ByVal folderID As String) As Boolean
            _tracer.logInfo("Folder wird nicht wirklich entfernt.")
            Return True
        End Function

        Protected Overrides Sub DeleteSubFolders(ByVal folder As DMSDocumentFolder)
            _tracer.logInfo("SubFolder wird nicht wirklich entfernt.")
        End Sub

        Friend Overrides Function ChangeFolder(ByVal folder As DMSDocumentFolder) As Boolean
            _tracer.logInfo("Folder wird nicht wirklich aktualisiert.")
            Return True
        End Function

        Friend Overrides ReadOnly Property SupportsWebAkte As Boolean
            Get
                Return False
            End Get
        End Property


#End Region 'Public Methods

    End Class


#End Region  'File In Datasources

    'DSN OL
    Friend Class MDBActiveDefaultDataSourceWithArchivLW
        Inherits DMSDocumentSource_MDB

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        ''' <summary>
        ''' Produces a DMSDocumentSource_Default_MDB instance. The PrepareForSaving override below
        ''' belongs to this class alone and does not apply to that object.
        ''' </summary>
        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_Default_MDB()
        End Function

        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim fRet As Boolean = MyBase.PrepareForSaving(DMSDocumentFields)

            DMSDocumentFields.Ausgelagert = galvolin.bu.dms.Data.DMSDocumentFields.Auslagerungstyp.Keine

            Dim lArchivId As Long = CLng(DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID))

            ' Clears two bits at once: those at the positions of LocalWorkDir and Keine. If those
            ' positions were 1 and 2, an ArchivID of 7 (binary 111) would become 1.
            lArchivId = (lArchivId And Not ((1 << CInt(DMSDocumentFields.Auslagerungstyp.LocalWorkDir)) Or (1 << CInt(DMSDocumentFields.Auslagerungstyp.Keine))))

            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = CLng(lArchivId)

            Return fRet
        End Function

#End Region 'Public Methods

    End Class

    Friend Class MDBDataSource4Ablage
        Inherits DMSDocumentSource_MDB_ArchivLW

#Region "Constructor"
        ''' <summary>
        ''' ArchivLW MDB source on aarchiv.mdb with the settings archive path. FilterQueryResult
        ''' keeps its base default and every operation is inherited.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
            MyBase.DatabaseName = "aarchiv.mdb"
            MyBase._sDMSArchivPath = Main.Settings.sDMSArchivPath
        End Sub


#End Region 'Constructor

#Region "Public Methods"

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New MDBDataSource4Ablage()
        End Function

#End Region 'Public Methods

    End Class

End Namespace
