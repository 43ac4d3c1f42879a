' Collects scanned page files one at a time and merges the collected pages into a single target
' document whenever a page separator, a format change or an explicit request ends the current set.
' addPageFile is the entry point: it first checks for a dummy separator file by name, then
' dispatchAddPageFile sorts each page by the marker in its file name, or by black/white detectors
' run on a thumbnail. The page goes into the merge list, starts a merge, or is dropped.
' finalizeIntern builds and saves the target file, and postMergeActions then disposes the
' collected documents and deletes the queued page files. The two lists, of documents to merge and
' of paths to delete, are the state shared by every method and can be saved and restored through
' XML.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports System.Xml.Serialization
Imports System.Drawing
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.out.General
Imports galvolin.common.out.bitmapTools

Namespace SplitAndMerge
Public Class AutoPageFileMerger
    Implements IDisposable

    ''' <summary>
    ''' Result of addPageFile; Finalized and PageSeparatorDetected share the value 2, so a caller
    ''' cannot tell them apart by value.
    ''' </summary>
    Public Enum TAddPageFileReturn As Integer
        [Error] = -1
        Collected = 1
        Finalized = 2
        PageSeparatorDetected = 2
        EmptyPageDetected = 3
    End Enum


    Public Property DefaultPageSeparatorDetector() As IPageSeparator
        Get
            Return _DefaultPageSeparatorDetector
        End Get
        Set(value As IPageSeparator)
            _DefaultPageSeparatorDetector = value
        End Set
    End Property
    Private _DefaultPageSeparatorDetector As IPageSeparator

    Public Property DefaultEmptyPageDetector() As IPageSeparator
        Get
            Return _DefaultEmptyPageDetector
        End Get
        Set(value As IPageSeparator)
            _DefaultEmptyPageDetector = value
        End Set
    End Property
    Private _DefaultEmptyPageDetector As IPageSeparator


    Public Property ShouldDetectPageSeparator() As Boolean
        Get
            Return _ShouldDetectPageSeparator
        End Get
        Set(value As Boolean)
            _ShouldDetectPageSeparator = value
        End Set
    End Property
    Private _ShouldDetectPageSeparator As Boolean

    Public Property ShouldDetectEmptyPages() As Boolean
        Get
            Return _ShouldDetectEmptyPages
        End Get
        Set(value As Boolean)
            _ShouldDetectEmptyPages = value
        End Set
    End Property
    Private _ShouldDetectEmptyPages As Boolean

    Public Property AllowMergeHeterogeneFormat() As Boolean
        Get
            Return _AllowMergeHeterogeneFormat
        End Get
        Set(value As Boolean)
            _AllowMergeHeterogeneFormat = value
        End Set
    End Property
    Private _AllowMergeHeterogeneFormat As Boolean


    Public Property TheTargetFileType() As PreviewType
        Get
            Return _TheTargetFileType
        End Get
        Set(value As PreviewType)
            _TheTargetFileType = value
        End Set
    End Property
    Private _TheTargetFileType As PreviewType

    Public Property TheDestinationPath() As String
        Get
            Return _TheDestinationPath
        End Get
        Set(value As String)
            _TheDestinationPath = value
        End Set
    End Property
    Private _TheDestinationPath As String

    Public Property TheBaseFilename() As String
        Get
            Return _TheBaseFilename
        End Get
        Set(value As String)
            _TheBaseFilename = value
        End Set
    End Property
    Private _TheBaseFilename As String

    Public Property TheFileNamePrefix() As String
        Get
            Return _TheFileNamePrefix
        End Get
        Set(value As String)
            _TheFileNamePrefix = value
        End Set
    End Property
    Private _TheFileNamePrefix As String

    Public Property TheFileNameSuffix() As String
        Get
            Return _TheFileNameSuffix
        End Get
        Set(value As String)
            _TheFileNameSuffix = value
        End Set
    End Property
    Private _TheFileNameSuffix As String


    Public Property ShouldDeleteAfterMerge() As Boolean
        Get
            Return _ShouldDeleteAfterMerge
        End Get
        Set(value As Boolean)
            _ShouldDeleteAfterMerge = value
        End Set
    End Property
    Private _ShouldDeleteAfterMerge As Boolean


    ''' <summary>
    ''' Number of collected documents waiting for the next merge, not a count of pages inside them.
    ''' </summary>
    Public ReadOnly Property ThePageCount() As Integer
        Get
            Return _theListOfPageFileToMerge.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each read, so changing it does not affect the merge list.
    ''' </summary>
    Public ReadOnly Property TheRemainingFilesToMerge() As List(Of String)
        Get
            Return createRemainingFileList()
        End Get
    End Property

    Public ReadOnly Property TheLastFinalizedFilename() As String
        Get
            Return _theLastFinalizedFilename
        End Get
    End Property

    ''' <summary>
    ''' Full path of the file written by the last successful finalizeIntern; it stays unchanged when
    ''' a merge fails or the merge list is empty.
    ''' </summary>
    Protected _theLastFinalizedFilename As String = String.Empty

    Private Const C_STATE_FILETOMERGE_SUFFIX = "FileToMerge.xml"
    Private Const C_STATE_FILETODELETE_SIFFIX = "FileToDelete.xml"
    ''' <summary>
    ''' Marker searched anywhere in a short file name by isDummyPageSeparator;
    ''' createDummyPageSeparatorFile appends a GUID to it.
    ''' </summary>
    Protected Const __DUMMY_PAGE_SEPARATOR_FILENAME__ As String = "__xxx_DUMMY_SEPARATOR_xxx__"


    Public Sub New()
        initDefault()
    End Sub


    ''' <summary>
    ''' Returns Finalized when sFilename is a dummy separator and the merge succeeded. If that merge
    ''' fails, dummyFinalize returns False and the dummy file goes through the normal dispatch.
    ''' Exceptions are logged and give Error.
    ''' </summary>
    Public Overridable Function addPageFile(sFilename As String) As TAddPageFileReturn
        Dim iResult As TAddPageFileReturn = TAddPageFileReturn.Error
        Helper.funcIn(_xpTracer, Me, "addPageFile: " & sFilename)
        Try
            If dummyFinalize(sFilename) Then
                iResult = TAddPageFileReturn.Finalized
                Return iResult
            End If

            iResult = dispatchAddPageFile(sFilename)
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        Finally
            Helper.logInfo(_xpTracer, Me, "Result: " & iResult.ToString)
            Helper.funcOut(_xpTracer, Me, "addPageFile")
        End Try

        Return iResult
    End Function

    ''' <summary>
    ''' postMergeActions runs only when finalizeIntern reports success, which includes the case of
    ''' an empty merge list, so a failed merge keeps its pages and delete list for a later retry.
    ''' </summary>
    Public Overridable Function finalizeFileNow() As Boolean
        Helper.funcIn(_xpTracer, Me, "finalizeFileNow")
        Dim iReturn As Boolean = False
        Try
            iReturn = finalizeIntern()
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        Finally
            If (iReturn) Then
                postMergeActions()
            End If
            Helper.funcOut(_xpTracer, Me, "finalizeFileNow")
        End Try

        Return iReturn
    End Function

    ''' <summary>
    ''' Disposes and forgets the collected documents and forgets the delete list, but deletes no
    ''' file on disk.
    ''' </summary>
    Public Overridable Sub cancelAll()
        Helper.funcIn(_xpTracer, Me, "cancelAll()")

        Try
            For Each doc In _theListOfPageFileToMerge
                doc.Dispose()
            Next
            _theListOfPageFileToMerge.Clear()
            _theListOfFileToDelete.Clear()
            _theLastAppendedDoc = Nothing
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        End Try
        Helper.funcOut(_xpTracer, Me, "cancelAll()")

    End Sub

    ''' <summary>
    ''' Writes a small file whose name alone marks it as a separator. Dropping it into the scanned
    ''' folder ends the current set when it reaches addPageFile.
    ''' </summary>
    Public Shared Sub createDummyPageSeparatorFile(sDestDir As String)
        Static sSeparatorContent As String = "AutoPageFileMerger::DummyPageSeparatorFile"
        Dim sUFilename As String = __DUMMY_PAGE_SEPARATOR_FILENAME__ & Guid.NewGuid().ToString()
        IO.File.WriteAllText(IO.Path.Combine(sDestDir, sUFilename), sSeparatorContent)
    End Sub
    Public Shared Function isDummyPageSeparator(sFilename As String) As Boolean
        Dim sShortName As String = IO.Path.GetFileName(sFilename)
        Return sShortName.IndexOf(__DUMMY_PAGE_SEPARATOR_FILENAME__) >= 0
    End Function

    ''' <summary>
    ''' FileMode.CreateNew makes this throw if either state file already exists. The exception is
    ''' only logged and cancelAll is then skipped, so the current state stays in memory.
    ''' </summary>
    Public Overridable Sub cancelAllAndSaveState(sFilenameBase As String)
        Try
            Using bookmarkFile As Stream = New FileStream(sFilenameBase & C_STATE_FILETOMERGE_SUFFIX, FileMode.CreateNew)
                XMLFileSerialization.SerializeType(_theListOfPageFileToMerge, bookmarkFile)
            End Using

            Using fileToDeleteFile As Stream = New FileStream(sFilenameBase & C_STATE_FILETODELETE_SIFFIX, FileMode.CreateNew)
                XMLFileSerialization.SerializeType(_theListOfFileToDelete, fileToDeleteFile)
            End Using

            cancelAll()
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Clears the current state first, then loads both lists. Any failure is swallowed, so after a
    ''' failed second read the merge list is restored while the delete list stays empty.
    ''' _theLastAppendedDoc stays Nothing, so the next page skips the format change check.
    ''' </summary>
    Public Overridable Sub continueAtState(sFilenameBase As String)
        Try
            cancelAll()
            Using bookmarkFile As Stream = New FileStream(sFilenameBase & C_STATE_FILETOMERGE_SUFFIX, FileMode.Open)
                _theListOfPageFileToMerge = XMLFileSerialization.DeserializeType(Of List(Of FileDocument))(bookmarkFile)
            End Using

            Using fileToDeleteFile As Stream = New FileStream(sFilenameBase & C_STATE_FILETODELETE_SIFFIX, FileMode.Open)
                _theListOfFileToDelete = XMLFileSerialization.DeserializeType(Of List(Of String))(fileToDeleteFile)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' TheBaseFilename defaults to a new GUID. Because that is never empty, finalizeIntern names
    ''' output after it unless a caller sets it to empty, in which case the first page's own base
    ''' name is used.
    ''' </summary>
    Protected Sub initDefault()
        DefaultPageSeparatorDetector = _theDefPageSeparatorDetector
        DefaultEmptyPageDetector = _theDefEmptyPageDetector
        ShouldDetectPageSeparator = True
        ShouldDetectEmptyPages = True
        AllowMergeHeterogeneFormat = False
        TheTargetFileType = PreviewType.None
        TheDestinationPath = "."
        TheBaseFilename = Guid.NewGuid().ToString()
        TheFileNamePrefix = ""
        TheFileNameSuffix = ""
        ShouldDeleteAfterMerge = True
    End Sub

    ''' <summary>
    ''' An explicit TheTargetFileType wins. With None, the loop stops at the first PDF page,
    ''' otherwise it keeps the type of the last page. An empty list returns None.
    ''' </summary>
    Protected Function detectTargetType() As PreviewType
        Dim rType As PreviewType = Me.TheTargetFileType
        If Me.TheTargetFileType = PreviewType.None Then
            For Each fDoc In _theListOfPageFileToMerge
                rType = fDoc.FileType
                If rType = PreviewType.PDF Then
                    Exit For
                End If
            Next
        End If
        Return rType
    End Function

    ''' <summary>
    ''' With prefix P, base B and suffix S the first try is P B S plus the document's default
    ''' extension. If that file exists, it tries P B S(1), P B S(2) and so on until a free name is
    ''' found; there is no upper bound.
    ''' </summary>
    Protected Overridable Function createTargetFilename(theTargetFDoc As FileDocument, sAlternativBasename As String) As String
        Dim sBaseFilename As String = sAlternativBasename
        Dim sTargetFname As String = String.Format("{0}{1}{2}{3}", _
           Me.TheFileNamePrefix, sBaseFilename, Me.TheFileNameSuffix, theTargetFDoc.DefaultExt)
        Dim iCount As Integer = 1
        Dim sTargetFullname As String = Nothing
        Do
            sTargetFullname = System.IO.Path.Combine(Me.TheDestinationPath, sTargetFname)
            If Not System.IO.File.Exists(sTargetFullname) Then
                Exit Do
            End If

            sTargetFname = String.Format("{0}{1}{2}({3}){4}", _
            TheFileNamePrefix, sBaseFilename, Me.TheFileNameSuffix, iCount.ToString(), theTargetFDoc.DefaultExt)
            iCount += 1
        Loop

        Return sTargetFullname
    End Function

    ''' <summary>
    ''' Returns True without writing anything when nothing is collected. Otherwise it saves one file
    ''' built from the first page of every collected document, in collection order.
    ''' </summary>
    Protected Overridable Function finalizeIntern() As Boolean
        Helper.funcIn(_xpTracer, Me, "finalizeIntern")
        Dim iReturn As Boolean = False
        Try
            If _theListOfPageFileToMerge.Count = 0 Then
                Return True
            End If
            '  1st: create target TranZDoc
            Dim theTargetFDoc As FileDocument = FileDocument.create(detectTargetType())
            '   2nd: create dest filename, based on filename of first page
            Dim tFileInfo As PageToFileSplitter.TFileInfo = PageToFileSplitter.extractFileInfo(_theListOfPageFileToMerge(0).Filename)
            ' The name is the base name plus the first page's number, e.g. base "abc" with first
            ' page number 4 gives "abc4" before prefix, suffix and extension are added.
            Dim sBaseFilename As String = TheBaseFilename
            If String.IsNullOrEmpty(sBaseFilename) Then
                sBaseFilename = tFileInfo.sBaseFilename
            End If
            sBaseFilename &= tFileInfo.iPageNr.ToString()
            '   3.   for each existing Page: merge doc with page
            For Each pgfile In _theListOfPageFileToMerge
                ' Only page 0 of each collected document is appended.
                theTargetFDoc.appendPage(pgfile(0))
            Next
            '   4.   save targetdoc as file with assigned name
            Dim sTargetFullname = createTargetFilename(theTargetFDoc, sBaseFilename)
            theTargetFDoc.saveToFile(sTargetFullname)
            ' Set before Dispose, so a failing Dispose still reports success but leaves
            ' _theLastFinalizedFilename at its previous value.
            iReturn = True
            '   5.   dispose targetDoc
            theTargetFDoc.Dispose()
            _theLastFinalizedFilename = sTargetFullname
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        Finally
            Helper.funcOut(_xpTracer, Me, "finalizeIntern")
        End Try
        Return iReturn
    End Function

  

    ''' <summary>
    ''' The dummy file is queued for deletion only after a successful merge. postMergeActions then
    ''' removes it together with the merged pages when ShouldDeleteAfterMerge is set.
    ''' </summary>
    Protected Overridable Function dummyFinalize(sNewFile As String) As Boolean
        Dim bResult As Boolean = False
        Try
            If isDummyPageSeparator(sNewFile) Then
                If finalizeIntern() Then
                    _theListOfFileToDelete.Add(sNewFile)
                    postMergeActions()
                    bResult = True
                End If
                Return bResult
            End If
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' The delete list is cleared even when ShouldDeleteAfterMerge is False, so those files stay on
    ''' disk and are no longer tracked.
    ''' </summary>
    Protected Overridable Sub postMergeActions()
        Try
            For Each doc In _theListOfPageFileToMerge
                doc.Dispose()
            Next
            _theListOfPageFileToMerge.Clear()
            If ShouldDeleteAfterMerge Then
                For Each sFilename In _theListOfFileToDelete
                    General.FileSystem.KillFile(sFilename, False)
                Next
            End If
            _theListOfFileToDelete.Clear()
            _theLastAppendedDoc = Nothing
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Records the document as the reference for the format change check and hands ownership to the
    ''' merge list. Callers ignore the returned value.
    ''' </summary>
    Protected Overridable Function appendNewPageFile(fNewDoc As FileDocument) As Boolean
        Helper.funcIn(_xpTracer, Me, "appendNewPageFile")
        Dim bResult As Boolean = False
        Try
            _theLastAppendedDoc = fNewDoc
            _theListOfPageFileToMerge.Add(fNewDoc)
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        Finally
            Helper.funcOut(_xpTracer, Me, "appendNewPageFile")
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Every branch that hands fDoc to the merge list sets fDoc to Nothing, so the Finally block
    ''' disposes only documents that were not kept.
    ''' </summary>
    Protected Overridable Function dispatchAddPageFile(sFilename As String) As TAddPageFileReturn
        Helper.funcIn(_xpTracer, Me, "dispatchAddPageFile")
        Dim iResult As TAddPageFileReturn = TAddPageFileReturn.Error
        Dim fDoc As FileDocument = Nothing
        Dim theBW As Image = Nothing
        Try
            fDoc = FileDocument.create(sFilename)
            '1. Prüfung auf Wechsel des FileTypes in bei ReVa immer wichtig 
            If (Not AllowMergeHeterogeneFormat AndAlso Not _theLastAppendedDoc Is Nothing AndAlso _theLastAppendedDoc.FileType <> fDoc.FileType) Then
                ' The format changed: the current set is merged first, then the new page starts
                ' the next set. postMergeActions has just reset _theLastAppendedDoc, and
                ' appendNewPageFile sets it again.
                finalizeFileNow()
                appendNewPageFile(fDoc)
                _theListOfFileToDelete.Add(sFilename)
                fDoc = Nothing
                iResult = TAddPageFileReturn.Finalized
                Return iResult
            End If
            Dim sNewFile As String = sFilename
            '2. Prüfung auf Normalseite
            If sFilename.IndexOf("$0$).") <= 0 Then
                If sFilename.IndexOf("$2$).") > 0 Then
                    ' The empty page is not collected; fDoc is left set so the Finally block
                    ' disposes it.
                    iResult = TAddPageFileReturn.EmptyPageDetected
                    _theListOfFileToDelete.Add(sNewFile)
                ElseIf sFilename.IndexOf("$3$).") > 0 Then
                    ' this is the page separator file, or add this also to Normal pages (for manual sort out
                    fDoc.Dispose()
                    fDoc = Nothing
                    _theListOfFileToDelete.Add(sNewFile)
                    ' The separator file is queued before the merge so postMergeActions deletes it
                    ' along with the merged pages.
                    finalizeFileNow()
                    iResult = TAddPageFileReturn.Finalized
                Else
                    appendNewPageFile(fDoc)
                    fDoc = Nothing
                    iResult = TAddPageFileReturn.Collected
                    _theListOfFileToDelete.Add(sNewFile)
                End If
                Return iResult
            End If
            '3.   Prüfung auf EmptyPage oder PageSeparator 
            theBW = fDoc(0).getThumbnailBW(50)
            Dim bmpResult As New BlackAndWhitePart
            bmpResult.bitmapObj = theBW
            If ShouldDetectEmptyPages AndAlso DefaultEmptyPageDetector.isSeperator(bmpResult) Then
                iResult = TAddPageFileReturn.EmptyPageDetected
                fDoc.Dispose()
                fDoc = Nothing
                ' An empty page is renamed to the "$2$)." marker and queued for deletion, but
                ' never merged.
                sNewFile = renameToWhitePageFile(sFilename)
                _theListOfFileToDelete.Add(sNewFile)
            ElseIf ShouldDetectPageSeparator AndAlso DefaultPageSeparatorDetector.isSeperator(bmpResult) Then
                fDoc.Dispose()
                fDoc = Nothing
                sNewFile = renameToBlackPageFile(sFilename)
                _theListOfFileToDelete.Add(sNewFile)
                finalizeFileNow()
                iResult = TAddPageFileReturn.Finalized
            Else
                ' Normal Page
                fDoc.Dispose()
                fDoc = Nothing
                sNewFile = renameToNormalPageFile(sFilename)
                fDoc = FileDocument.create(sNewFile)
                _theListOfFileToDelete.Add(sNewFile)
                appendNewPageFile(fDoc)
                fDoc = Nothing
                iResult = TAddPageFileReturn.Collected
            End If
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
        Finally
            If Not theBW Is Nothing Then
                theBW.Dispose()
            End If
            If Not fDoc Is Nothing Then
                fDoc.Dispose()
            End If
            Helper.funcOut(_xpTracer, Me, "dispatchAddPageFile")
        End Try
        Return iResult
    End Function

    ''' <summary>
    ''' The three rename helpers replace every "$0$)." in the whole path, e.g. page$0$).tif becomes
    ''' page$2$).tif. A name without the marker is returned unchanged without a move. A failed move
    ''' is logged and the original name is returned.
    ''' </summary>
    Protected Function renameToWhitePageFile(sFilename As String) As String
        Dim sResult As String = sFilename.Replace("$0$).", "$2$).")
        Try
            If Not sResult.Equals(sFilename) Then
                System.IO.File.Move(sFilename, sResult)
            End If
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
            Return sFilename
        End Try
        Return sResult
    End Function
    Protected Function renameToBlackPageFile(sFilename As String) As String
        Dim sResult As String = sFilename.Replace("$0$).", "$3$).")
        Try
            If Not sResult.Equals(sFilename) Then
                System.IO.File.Move(sFilename, sResult)
            End If
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
            Return sFilename
        End Try
        Return sResult
    End Function
    Protected Function renameToNormalPageFile(sFilename As String) As String
        Dim sResult As String = sFilename.Replace("$0$).", "$1$).")
        Try
            If Not sResult.Equals(sFilename) Then
                System.IO.File.Move(sFilename, sResult)
            End If
        Catch ex As Exception
            Helper.logErr(_xpTracer, Me, ex)
            Return sFilename
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' An exception is swallowed and returns the names gathered so far.
    ''' </summary>
    Protected Overridable Function createRemainingFileList() As List(Of String)
        Dim theResult As New List(Of String)
        Try
            For Each fDoc In _theListOfPageFileToMerge
                theResult.Add(fDoc.Filename)
            Next
        Catch ex As Exception

        End Try
        Return theResult
    End Function

#Region "Member"

    Protected _xpTracer As xptrace.XPTrace = New xptrace.XPTrace("AutoPageFileMerger", XPtraceAssemblyDebug.GenericOutput)
    Protected _theDefPageSeparatorDetector As BlackPageSeparator = New BlackPageSeparator()
    Protected _theDefEmptyPageDetector As WhitePageSeparator = New WhitePageSeparator()
    ''' <summary>
    ''' Owns the collected documents; cancelAll and postMergeActions dispose them.
    ''' </summary>
    Protected _theListOfPageFileToMerge As New List(Of FileDocument)
    Protected _theLastAppendedDoc As FileDocument = Nothing
    ''' <summary>
    ''' Paths to remove after a merge, including the renamed names of classified pages.
    ''' </summary>
    Protected _theListOfFileToDelete As New List(Of String)
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                cancelAll()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
End Namespace
