' Holds three kinds of helpers. Typed inserters write DMS records through stored functions on a
' SQL document source. An import-file descriptor reads a container file and derives a case number,
' a compact integer form of it and a packed pool value. Two default document sources, one MDB and
' one SQL with identical bodies, keep each file name in either regular or ArchivLW form to match
' the document's Ausgelagert setting. They also tie their file operations to the outermost
' database transaction. MySysLock holds a multi-instance lock for the lifetime of a Using block.
Option Strict Off
Option Explicit On

Imports Newtonsoft.Json
Imports System.IO
Imports galvolin.bu.dms.Data
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel
Imports talrevik.central.routines
Imports galvolin.bu.dms.Data.FileSystem
Imports galvolin.bu.dms.Data.DataSources.MobileBox
Imports galvolin.bu.dms.Data.DataSources.FileSystem
Imports galvolin.common.ramain
Imports ADODB
Imports talrevik.common.business.global
Imports talrevik.central.generic.output
Imports talrevik.business.datenvorbereitung
Imports Selvolio.Central.Audio

Namespace Data.DataSources.MobileBox
    ''' <summary>
    ''' Writes archive rows keyed by an Integer record ID. InsertRecord must run first, because both
    ''' parameter builders read _InsertParameters and RecordID, which it fills in.
    ''' </summary>
    Friend Class AktenArchiv_Inserter(Of TDS As DMSDocumentSource_SQL)
        Inherits Inserter(Of TDS, Integer)
        Public Sub New()
            ' The insert function expects the record ID as its first argument and the update
            ' function expects it as its last, as the two builders below arrange.
            InsertFunctionName = "tblElo_AktenArchiv_InsertWithRecordID"
            UpdateFunctionName = "tblElo_AktenArchiv_UpdateOfMyBase"
        End Sub

        ''' <summary>
        ''' Holds the 29 field values, in the exact order both stored functions expect them. It is
        ''' Nothing until InsertRecord is called.
        ''' </summary>
        Private _InsertParameters() As Object

        ''' <summary>
        ''' Returns whatever the inherited Insert returns. The argument order of this method is not
        ''' important, but the order of the array built below is.
        ''' </summary>
        Public Function InsertRecord(
            ByVal ds As TDS,
            ByVal recordID As Integer,
            ByVal cAkte As Aktennummer,
            ByVal Empfaenger As String,
            ByVal Bemerkung As String,
            ByVal Sachbearb As String,
            ByVal Diktat As String,
            ByVal Dateiname As String,
            ByVal OrgDatei As String,
            ByVal Rubrik As String,
            ByVal Schlagwort As String,
            ByVal Pool As String,
            ByVal Benutzer As Short,
            ByVal Quelle As Short,
            ByVal Status As Short,
            ByVal BetreffNr As Integer,
            ByVal Version As Date,
            ByVal Geaendert As Date,
            ByVal DateiDruck As String,
            ByVal NotizBenutzer As String,
            ByVal BenPostfach As Short,
            ByVal ArchivID As Integer,
            ByVal VerfuegID As Integer,
            ByVal WDM_XML As String,
            ByVal WebAkte As Integer,
            ByVal EinfDatum As Date,
            ByVal IDNode As Integer,
            UrQuell As Integer,
            ByVal DDNr As Integer,
            ByVal VolltextStatus As Integer,
            ByVal ParentDoc As Integer
        ) As Integer
            ' Set before Insert so that the parameter builders and _ItemExists_ all see the same
            ' record ID.
            Me.RecordID = recordID

            _InsertParameters = {cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik, Schlagwort,
            Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer, BenPostfach, ArchivID,
            VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr, VolltextStatus, ParentDoc}
            Return Insert(ds)
        End Function
        ''' <summary>
        ''' Builds the insert arguments as the record ID followed by the fields. For example,
        ''' RecordID 7 gives {7, cAkte, Empfaenger, …, ParentDoc}, which is 30 elements.
        ''' </summary>
        Protected Overrides Function _BuildInsertParameter() As Object()
            Return {CObj(RecordID)}.Concat(_InsertParameters).ToArray()
        End Function

        ''' <summary>
        ''' Builds the update arguments with the record ID at the end instead, for example {cAkte,
        ''' …, ParentDoc, 7}.
        ''' </summary>
        Protected Overrides Function _BuildUpdateParameter() As Object()
            Return _InsertParameters.Concat({RecordID}).ToArray()
        End Function

        ''' <summary>
        ''' Treats the record as present when a DMSDocument loaded by RecordID reports a result
        ''' greater than zero. The document is disposed before the method returns.
        ''' </summary>
        Protected Overrides Function _ItemExists_(ByVal ds As TDS) As Boolean
            Using doc As New DMSDocument(ds)
                Return doc.Load(RecordID) > 0
            End Using
        End Function
    End Class
    ''' <summary>
    ''' Writes note rows keyed by an Integer ID. Unlike the archive inserter, it puts the record ID
    ''' first for both insert and update.
    ''' </summary>
    Friend Class Verfuegt_Inserter(Of TDS As DMSDocumentSource_SQL)
        Inherits Inserter(Of TDS, Integer)
        Public Sub New()
            InsertFunctionName = "tblElo_Verfuegt_Insert_By_RecordId"
            UpdateFunctionName = "tblElo_Verfuegt_Update"
        End Sub


        ''' <summary>
        ''' Holds six values in the order Art, Dateiname, Text, erstellt, documentID, user. It is
        ''' Nothing until InsertRecord runs.
        ''' </summary>
        Private _InsertParameters() As Object
        ''' <summary>
        ''' Builds the same list as the insert builder, for example {12, Art, Dateiname, Text,
        ''' erstellt, documentID, user} for ID 12.
        ''' </summary>
        Protected Overrides Function _BuildUpdateParameter() As Object()
            Return {CObj(RecordID)}.Concat(_InsertParameters).ToArray()
        End Function

        Protected Overrides Function _BuildInsertParameter() As Object()
            Return {CObj(RecordID)}.Concat(_InsertParameters).ToArray()
        End Function

        ''' <summary>
        ''' Leaves the existence check to the data source's VerfNotizExists for the current
        ''' RecordID.
        ''' </summary>
        Protected Overrides Function _ItemExists_(ByVal ds As TDS) As Boolean
            Return ds.VerfNotizExists(RecordID)

        End Function

        Public Function InsertRecord(
            ByVal ds As TDS,
            ByVal IdNr As Integer,
            ByVal Art As Short,
            ByVal Dateiname As String,
            ByVal Text As String,
            ByVal erstellt As Date,
            ByVal documentID As Integer,
            ByVal user As Integer
        ) As Integer
            ' IdNr becomes the record key used by both builders and by the existence check.
            RecordID = IdNr
            _InsertParameters = {Art, Dateiname, Text, erstellt, documentID, user}
            Return Insert(ds)
        End Function
    End Class

    ''' <summary>
    ''' Inserts a folder keyed by a String ID. Only an insert function name is configured, and the
    ''' whole folder object is passed as the single argument.
    ''' </summary>
    Friend Class Folder_Inserter(Of TDS As DMSDocumentSource_SQL)
        Inherits Inserter(Of TDS, String)
        Public Sub New()
            InsertFunctionName = "InsertFolder"
        End Sub

        ''' <summary>
        ''' Holds the folder given to InsertRecord. Its ID is overwritten with RecordID just before
        ''' the insert call.
        ''' </summary>
        Private _folder As DMSDocumentFolder
        Protected Overrides Function _BuildInsertParameter() As Object()
            ' Keeps the folder's ID equal to RecordID, so the object passed on carries the key
            ' that the existence check used.
            _folder.ID = RecordID
            Return {_folder}
        End Function
        Protected Overrides Function _ItemExists_(ByVal ds As TDS) As Boolean
            Return ds.SubFolderExists(RecordID)
        End Function

        ''' <summary>
        ''' Finds InsertFunctionName by reflection on the concrete TDS type, public or not. If no
        ''' method matches, method is Nothing and Invoke fails. Any exception thrown by the target
        ''' arrives wrapped in a TargetInvocationException.
        ''' </summary>
        Protected Overrides Function _Insert(ByVal ds As TDS) As String
            ' Call receive insert statement
            Dim method = GetType(TDS).GetMethod(InsertFunctionName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
            method.Invoke(ds, _BuildInsertParameter())
            ' Returns the folder's ID as read after the invoked method has run.
            Return _folder.ID
        End Function


        ''' <summary>
        ''' Takes the key from folder.ID and keeps the folder itself for the builder and for
        ''' _Insert.
        ''' </summary>
        Public Function InsertRecord(ByVal ds As TDS, ByVal folder As DMSDocumentFolder) As String
            RecordID = folder.ID
            _folder = folder
            Return Insert(ds)
        End Function

    End Class
End Namespace

Namespace Data.DataSources
    ''' <summary>
    ''' Opens a container file and derives its case number, a compact integer key, and the first
    ''' eight bytes of the pool name packed into a DWord.
    ''' </summary>
    Public Class _ImportFile
        Public CompactAktennummer As Integer
        ''' <summary>
        ''' Receives bytes 0–3 of the UTF-8 pool name in LowWord and bytes 4–7 in HiWord, using
        ''' BitConverter's machine byte order.
        ''' </summary>
        Public PoolValue As DWord
        Public Aktennummer As Aktennummer

        ''' <summary>
        ''' Trims leading whitespace from the container's pool value and drops one leading directory
        ''' separator. An empty pool yields a case number built from Akte alone; otherwise the pool
        ''' is placed under the data path.
        ''' </summary>
        Public Sub New(path As String)
            Dim zip = New GoZips.GoContainerFile(path)
            Dim pool = RANoNothing(zip.Pool).TrimStart
            If pool.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                pool = pool.Substring(1)
            End If
            If String.IsNullOrEmpty(pool) Then
                Aktennummer = New Aktennummer(zip.Akte)
            Else
                Aktennummer = New Aktennummer(CombinePath(RARuntime.Instance.RAPlatz.sDatPath, pool), zip.Akte)
            End If
            ' The format indexes put UnterAkte as five digits first, then Jahrgang2, then Nummer
            ' as two digits each. For example, Nummer 12, Jahrgang2 24 and UnterAkte 3 give
            ' "000032412", which RAToInteger then converts.
            CompactAktennummer = String.Format("{2:00000}{1:00}{0:00}", Aktennummer.Nummer, Aktennummer.Jahrgang2, Aktennummer.UnterAkte).RAToInteger

            ' Appends eight NUL characters before RALeft with a length of 8, so a short pool such
            ' as "AB" still reaches eight characters.
            pool = RALeft(pool + New String(Convert.ToChar(0), 8), 8)


            Dim ar = Text.Encoding.UTF8.GetBytes(pool)

            ' Reads the first four bytes into LowWord, then the next four into HiWord when the
            ' length test allows it.
            If ar.IsNullOrEmpty = False Then
                PoolValue.LowWord.IntValue = BitConverter.ToInt32(ar, 0)
                PoolValue.HiWord.IntValue = If(ar.Length >= 4, BitConverter.ToInt32(ar, 4), 0)
            End If

        End Sub

        ''' <summary>
        ''' Stores the 64-bit value of Date.ToBinary as a DWord. ToDate rebuilds the Date from the
        ''' low and high halves through DWord.ToLong.
        ''' </summary>
        Public Overloads Shared Function FromDate(d As Date) As DWord
            Return DWord.FromLong(d.ToBinary)
        End Function

        Public Overloads Shared Function ToDate(low As Integer, hi As Integer) As Date
            Return Date.FromBinary(DWord.ToLong(low, hi))
        End Function

    End Class

    ' default handling of Archiv-LW and LDL
    Friend Class DMSDocumentSource_Default_MDB
        Inherits DMSDocumentSource_MDB

        ''' <summary>
        ''' Cleared whenever the outermost transaction commits or rolls back.
        ''' </summary>
        Private _DocumentIDsNotCommitedYet As New HashSet(Of Integer)
        Protected hw As New clsTraceNet("MDB_Default")
        Friend Sub New()

        End Sub
        ''' <summary>
        ''' Exposed as IoFile, so file operations made through this source begin, commit and roll
        ''' back together with the database transaction.
        ''' </summary>
        Private _transBasedFile As New TransactionBasedFileOP
        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_Default_MDB
        End Function

        ''' <summary>
        ''' Returns None unless the case is filed and its e-archiving date is on or after its filing
        ''' date. In that case it returns LXB if a container zip exists for the case, otherwise
        ''' ArchivLW. The check uses a fresh default source that is disposed right after.
        ''' </summary>
        Public Overrides Function IstAkteArchiviert(AktenNr As Aktennummer) As DMSDocumentDataSourceBase.eAktenArchivierungsArt
            IstAkteArchiviert = eAktenArchivierungsArt.None
            If AktenNr.IstAbgelegt = True AndAlso AktenNr.clsAkte.dtEAkteArchivierung >= AktenNr.clsAkte.dtAblagedatum Then
                Using ds = CreateNewDefaultDataSource()
                    If GoZips.GoContainerFile.HasZip(ds, aktennummer:=AktenNr) Then
                        IstAkteArchiviert = eAktenArchivierungsArt.LXB
                    Else
                        IstAkteArchiviert = eAktenArchivierungsArt.ArchivLW
                    End If
                End Using
            End If

        End Function

        Friend Overrides ReadOnly Property IoFile As IFile
            Get
                Return _transBasedFile
            End Get
        End Property

        Friend Overrides ReadOnly Property IoDirectory As IDirectory
            Get
                Return MyBase.IoDirectory

            End Get
        End Property


        ''' <summary>
        ''' Chooses DMSArchivLWPath for file names already in ArchivLW form and DMSArchivPath for
        ''' all others. It passes that choice as both the base path and the alternative path, so the
        ''' caller's sAlternativeDMSArchivePath is not used.
        ''' </summary>
        Friend Overrides Function GetFilePath(sFilename As String, Optional sPoolPath As String = "", Optional bAbsolutPath As Boolean = False, Optional sAlternativeDMSArchivePath As String = "") As String
            Dim emptyArchivePath As String = DMSArchivPath
            If ArchivLWHelper.istAusgelagerteDatei(sFilename) Then
                emptyArchivePath = DMSArchivLWPath
            End If
            Return MyBase.GetFilePath(sFilename, emptyArchivePath, sPoolPath, bAbsolutPath, emptyArchivePath)
        End Function
        ''' <summary>
        ''' Passes the name produced by the base class through correctFilenameIfNecessary, so its
        ''' form matches doc.Ausgelagert.
        ''' </summary>
        Friend Overrides Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String, forDate As Date) As String
            Return correctFilenameIfNecessary(doc, MyBase.GetNewArchivFile(doc, sDateiname, forDate))
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Return correctFilenameIfNecessary(doc, MyBase.GetSomeExistingARFilename(doc, forMainFile))
        End Function

        ''' <summary>
        ''' Resolves the absolute destination, brings it into the document's naming form, and
        ''' creates the directory through IoDirectory when it is missing. The base class then does
        ''' the replacement.
        ''' </summary>
        Protected Overrides Function ReplaceARFile(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            Dim zFullPath As String = correctFilenameIfNecessary(doc, GetFilePath(sDestARFile, "", True))
            Dim dirname As String = System.IO.Path.GetDirectoryName(zFullPath)
            If (Not IoDirectory.Exists(dirname)) Then 'Create Top folder 
                IoDirectory.CreateDirectory(dirname)
            End If
            Return MyBase.ReplaceARFile(doc, sFilename, zFullPath)
        End Function

        Friend Overrides Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String
            Return MyBase.CopyFileFromArchiv(sARFile, sDestinationFile)
        End Function

        Friend Overrides Function FileExists(sFilename As String) As Boolean
            Return MyBase.FileExists(sFilename)
        End Function

        ''' <summary>
        ''' Refuses a name if any file with that name plus any extension already exists. For a name
        ''' in regular form, it also refuses when the ArchivLW counterpart exists, so one document
        ''' cannot occupy both forms. Only when both checks pass does it reserve the name.
        ''' </summary>
        Protected Overrides Function CheckAndReserveFileName(doc As DMSDocumentFields, newArchiveFileAbsolutePath As String) As Boolean

            ' Check if filename is reserved
            If FileExists(newArchiveFileAbsolutePath & ".*") Then
                Return False
            End If

            ' check if file exists in ArchiveLW (and other way)


            If ArchivLWHelper.istAusgelagerteDatei(newArchiveFileAbsolutePath) = False Then
                ' Turns the candidate into its ArchivLW form as an absolute path, so the same
                ' wildcard check can run against the other archive location.
                Dim lwFile As String = GetFilePath(newArchiveFileAbsolutePath)
                lwFile = ArchivLWHelper.renameFileToArchivLW(lwFile)
                lwFile = GetFilePath(lwFile, , True)
                If FileExists(lwFile & ".*") Then
                    Return False
                End If
            End If

            Return ReserveFileName(doc, newArchiveFileAbsolutePath)

        End Function


        ''' <summary>
        ''' Brings the file name back to regular form and joins the result with the original file's
        ''' directory before the base class builds the trash name.
        ''' </summary>
        Public Overrides Function GetTrashFile(doc As DMSDocumentFields, filename As String) As String
            Dim newFilename As String
            newFilename = ArchivLWHelper.renameFileFromArchivLW(filename)
            newFilename = CombinePath(System.IO.Path.GetDirectoryName(filename), newFilename)

            Return MyBase.GetTrashFile(doc, newFilename)
        End Function

        ''' <summary>
        ''' After the base preparation, sets Ausgelagert from shouldBeOutsourced and mirrors that
        ''' choice in bit 15 of the archive ID. For example, ID 5 becomes 32773 when the case is
        ''' outsourced, and 32773 becomes 5 when it is not. No other bits change.
        ''' </summary>
        Friend Overrides Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim ret = MyBase.PrepareForSaving(DMSDocumentFields)
            Dim archiveId As Int64 = DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)
            If shouldBeOutsourced(DMSDocumentFields.Akte) Then
                DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW
                ' 2 ^ 15 is the Double 32768, which Option Strict Off converts back to a Long for
                ' the Or.
                archiveId = (archiveId Or 2 ^ 15)
            Else
                DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Keine
                archiveId = (archiveId And Not (1L << 15))
            End If
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = archiveId
            Return ret
        End Function
        ''' <summary>
        ''' The counter is checked after the base call, so a value of 1 marks the outermost begin.
        ''' Nested begins reuse the file transaction that is already open.
        ''' </summary>
        Public Overrides Sub BeginTransaction()
            MyBase.BeginTransaction()
            If TrasactionCounter = 1 Then       ' erste tran: begin trans ioOp
                _transBasedFile.BeginTransaction()
            End If
        End Sub

        ''' <summary>
        ''' The database is committed first. File operations are committed only when the counter is
        ''' back at zero, so inner commits leave them pending.
        ''' </summary>
        Public Overrides Sub Commit()
            MyBase.Commit()

            If TrasactionCounter = 0 Then       ' letzte tran: commit trans ioOp
                _transBasedFile.Commit()
                _DocumentIDsNotCommitedYet.Clear()
            End If

        End Sub

        ''' <summary>
        ''' Rolls back the database first. File operations are undone only when the outermost level
        ''' ends.
        ''' </summary>
        Public Overrides Sub Rollback()
            MyBase.Rollback()

            If TrasactionCounter = 0 Then       ' letzte tran: rollback trans ioOp
                _transBasedFile.Rollback()
                _DocumentIDsNotCommitedYet.Clear()
            End If

        End Sub

        ''' <summary>
        ''' Converts to ArchivLW form for ArchivLW documents and to regular form for all others.
        ''' Every archive file name in this class passes through here.
        ''' </summary>
        Protected Overridable Function correctFilenameIfNecessary(doc As DMSDocumentFields, sFile As String) As String
            If doc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW Then
                Return ArchivLWHelper.renameFileToArchivLW(sFile)

            Else
                Return ArchivLWHelper.renameFileFromArchivLW(sFile)

            End If
        End Function

        ''' <summary>
        ''' Only forwards to the base class. The file transaction object is not disposed here.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ' default handling of Archiv-LW and LDL
    Friend Class DMSDocumentSource_Default_SQL
        Inherits DMSDocumentSource_SQL

        ''' <summary>
        ''' Shared by every instance of this source.
        ''' </summary>
        Protected Shared _tracer As New clsTraceNet("SQL_Default")
        Private _DocumentIDsNotCommitedYet As New HashSet(Of Integer)

        Public Sub New()

        End Sub
        Private _transBasedFile As New TransactionBasedFileOP
        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_Default_SQL
        End Function

        ''' <summary>
        ''' Applies the same filing-date and container-zip rule as the MDB source.
        ''' </summary>
        Public Overrides Function IstAkteArchiviert(AktenNr As Aktennummer) As DMSDocumentDataSourceBase.eAktenArchivierungsArt
            IstAkteArchiviert = eAktenArchivierungsArt.None
            If AktenNr.IstAbgelegt = True AndAlso AktenNr.clsAkte.dtEAkteArchivierung >= AktenNr.clsAkte.dtAblagedatum Then
                Using ds = CreateNewDefaultDataSource()
                    If GoZips.GoContainerFile.HasZip(ds, aktennummer:=AktenNr) Then
                        IstAkteArchiviert = eAktenArchivierungsArt.LXB
                    Else
                        IstAkteArchiviert = eAktenArchivierungsArt.ArchivLW
                    End If
                End Using
            End If

        End Function

        Friend Overrides ReadOnly Property IoFile As IFile
            Get
                Return _transBasedFile
            End Get
        End Property

        Friend Overrides ReadOnly Property IoDirectory As IDirectory
            Get
                Return MyBase.IoDirectory

            End Get
        End Property


        ''' <summary>
        ''' Chooses the archive root from the file name's form, the same way the MDB source does.
        ''' </summary>
        Friend Overrides Function GetFilePath(sFilename As String, Optional sPoolPath As String = "", Optional bAbsolutPath As Boolean = False, Optional sAlternativeDMSArchivePath As String = "") As String
            Dim emptyArchivePath As String = DMSArchivPath
            If ArchivLWHelper.istAusgelagerteDatei(sFilename) Then
                emptyArchivePath = DMSArchivLWPath
            End If
            Return MyBase.GetFilePath(sFilename, emptyArchivePath, sPoolPath, bAbsolutPath, emptyArchivePath)
        End Function
        Friend Overrides Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String, forDate As Date) As String
            Return correctFilenameIfNecessary(doc, MyBase.GetNewArchivFile(doc, sDateiname, forDate))
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            Return correctFilenameIfNecessary(doc, MyBase.GetSomeExistingARFilename(doc, forMainFile))
        End Function

        Protected Overrides Function ReplaceARFile(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            Dim zFullPath As String = correctFilenameIfNecessary(doc, GetFilePath(sDestARFile, "", True))
            Dim dirname As String = System.IO.Path.GetDirectoryName(zFullPath)
            If (Not IoDirectory.Exists(dirname)) Then 'Create Top folder 
                IoDirectory.CreateDirectory(dirname)
            End If
            Return MyBase.ReplaceARFile(doc, sFilename, zFullPath)
        End Function

        Friend Overrides Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String
            Return MyBase.CopyFileFromArchiv(sARFile, sDestinationFile)
        End Function

        Friend Overrides Function FileExists(sFilename As String) As Boolean
            Return MyBase.FileExists(sFilename)
        End Function

        ''' <summary>
        ''' Applies the same two wildcard checks as the MDB source before reserving the name.
        ''' </summary>
        Protected Overrides Function CheckAndReserveFileName(doc As DMSDocumentFields, newArchiveFileAbsolutePath As String) As Boolean

            ' Check if filename is reserved
            If FileExists(newArchiveFileAbsolutePath & ".*") Then
                Return False
            End If

            ' check if file exists in ArchiveLW (and other way)


            If ArchivLWHelper.istAusgelagerteDatei(newArchiveFileAbsolutePath) = False Then
                Dim lwFile As String = GetFilePath(newArchiveFileAbsolutePath)
                lwFile = ArchivLWHelper.renameFileToArchivLW(lwFile)
                lwFile = GetFilePath(lwFile, , True)
                If FileExists(lwFile & ".*") Then
                    Return False
                End If
            End If

            Return ReserveFileName(doc, newArchiveFileAbsolutePath)

        End Function

        Public Overrides Function GetTrashFile(doc As DMSDocumentFields, filename As String) As String
            Dim newFilename As String
            newFilename = ArchivLWHelper.renameFileFromArchivLW(filename)
            newFilename = CombinePath(System.IO.Path.GetDirectoryName(filename), newFilename)

            Return MyBase.GetTrashFile(doc, newFilename)
        End Function

        ''' <summary>
        ''' Sets bit 15 of the archive ID, value 32768, exactly when the document goes to ArchivLW.
        ''' </summary>
        Friend Overrides Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim ret = MyBase.PrepareForSaving(DMSDocumentFields)
            Dim archiveId As Int64 = DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)
            If shouldBeOutsourced(DMSDocumentFields.Akte) Then
                DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW
                archiveId = (archiveId Or 2 ^ 15)
            Else
                DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Keine
                archiveId = (archiveId And Not (1L << 15))
            End If
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = archiveId
            Return ret
        End Function
        ''' <summary>
        ''' Starts the file transaction only at the outermost level, just as the MDB source does.
        ''' </summary>
        Public Overrides Sub BeginTransaction()
            MyBase.BeginTransaction()
            If TrasactionCounter = 1 Then       ' erste tran: begin trans ioOp
                _transBasedFile.BeginTransaction()
            End If
        End Sub

        Public Overrides Sub Commit()
            MyBase.Commit()

            If TrasactionCounter = 0 Then       ' letzte tran: commit trans ioOp
                _transBasedFile.Commit()
                _DocumentIDsNotCommitedYet.Clear()
            End If

        End Sub

        ''' <summary>
        ''' Ends the file transaction only when the counter returns to zero.
        ''' </summary>
        Public Overrides Sub Rollback()
            MyBase.Rollback()

            If TrasactionCounter = 0 Then       ' letzte tran: rollback trans ioOp
                _transBasedFile.Rollback()
                _DocumentIDsNotCommitedYet.Clear()
            End If

        End Sub

        Protected Overridable Function correctFilenameIfNecessary(doc As DMSDocumentFields, sFile As String) As String
            If doc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW Then
                Return ArchivLWHelper.renameFileToArchivLW(sFile)

            Else
                Return ArchivLWHelper.renameFileFromArchivLW(sFile)

            End If
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>
    ''' Holds the data source's multi-instance lock for the lifetime of a Using block. If SystemLock
    ''' is Nothing, nothing is locked.
    ''' </summary>
    Friend Class MySysLock
        Implements IDisposable
        Private _dataSource As DMSDocumentDataSourceBase
        Public Sub New(ds As DMSDocumentDataSourceBase)
            _dataSource = ds
            If _dataSource.SystemLock IsNot Nothing Then
                ' Retries with an argument of 500 until the lock is obtained or a stop is
                ' requested. When stopped, the constructor returns without the lock.
                Do While ExternCalls._ShouldStopCurrentOperation_() = False  ' schleifenabbruchbedingung fuer abbrechen gesetzt: keine endlos schleife bei mehrfacher ausloesung des abbruchevents
                    If _dataSource.SystemLock.SetMultiInstanceLock(500) Then Exit Do
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Releases the lock whenever SystemLock exists, whether or not it was obtained. Any error
        ''' from the release is ignored.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _dataSource.SystemLock IsNot Nothing Then
                Try
                    _dataSource.SystemLock.ReleaseMultiInstanceLock()

                Catch
                End Try
            End If
        End Sub
    End Class

End Namespace
