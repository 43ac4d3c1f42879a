' Manages a DMS document's attachments and its attribute files, the side files that hold
' signatures and XFDF annotations for a document. Every AddAttachment overload ends in
' addAttachmentEX, which gives the file a DMSDocumentFields record and then runs
' attachmentAutoCorrection; that pass takes signature files out of the attachment list and hangs
' them on the document or attachment they belong to. SaveAttachmentEx later saves each remaining
' attachment as its own DMSDocument, linked to this one as parent and filling its empty metadata
' from this one. Attribute file names follow base, original extension, .#type.attr and an optional
' .v#version; getAttrFileInfo parses them and makeAttrFilenameFor builds them. The shared
' dictionaries _dicAttrFileDefExt and _dicAttrFileExt2Type are read by all of these name
' functions, so they must be populated before any of them is called.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports galvolin.common.out
Imports galvolin.common.out.Annotations
Imports galvolin.common.ramain
Imports galvolin.common.xptrace

Namespace Data
Partial Public Class DMSDocument
    Inherits DMSDocumentFields
    Implements IDisposable

#Region " Konstanten"
    Private Shared _tAttrFileMigrationSpan As TimeSpan
    Private Shared _tAttrFileStartDate As DateTime

    ''' <summary>
    ''' Placeholders are the path without its extension, the original extension with its dot, and
    ''' the numeric type; for example "C:\x\report", ".pdf" and 3 give "C:\x\report.pdf.#3.attr".
    ''' </summary>
    Private Const C_DEFAULT_ATTR_FILEFORMAT As String = "{0}{1}.#{2}.attr"
    ''' <summary>
    ''' Three alternatives, tried left to right: an attribute file (base, extension, .#type.attr,
    ''' optional .v#version suffix), a versioned plain file (base, extension, .v#version) and a
    ''' plain file (base, extension). Basename is greedy, so for "my.file.pdf.#3.attr" it captures
    ''' "my.file" and Ext captures ".pdf".
    ''' </summary>
    Private Const _sRegexPattern As String = "((?'Basename'.{1,})(?'Ext'\..{1,})\.#(?'eType'[0-9]{1,3})\.attr(?(\.v#(?'Version'[0-9]{1,}))))|((?'Basename'.{1,})(?'Ext'\..{1,})\.v#(?'Version'[0-9]{1,}))|((?'Basename'.{1,})(?'Ext'\..{1,}))"
    ''' <summary>
    ''' Maps each attribute type to the extension used in generated names when the caller does not
    ''' supply one; the indexer throws for a type that has no entry.
    ''' </summary>
    Protected Shared _dicAttrFileDefExt As Dictionary(Of TAttributeFileType, String)
    ''' <summary>
    ''' Keys are lower-cased extensions including the dot, because getAttributeFileType and
    ''' getAttrFileInfo lower-case before they look a key up.
    ''' </summary>
    Protected Shared _dicAttrFileExt2Type As Dictionary(Of String, TAttributeFileType)
    Private Shared _tracer As clsTraceNet
    Private Const C_FILE_PREFIX As String = "$FSMitSB_"
    Private __sARMainFile As String
    Private __sARPrevFile As String
    Private __sDestARMainFile As String
    Private __sDestARPrevFile As String
    Private __ePrevAuslagerungArt As Auslagerungstyp

#End Region

#Region " RADocManagement"

    Private Const AnnotationsExtension As String = ".xfdf"

#End Region

#Region "Fields"

    Private Shared _actualizeFilePropertyCounter As Long

    Public Event DMSDocumentAdded As EventHandler(Of DMSDocumentEventArgs)
    Public Event DMSDocumentDeleted As EventHandler(Of DMSDocumentEventArgs)
    Public Event PreviewFileGenerated As EventHandler(Of DMSDocumentChangedEventArgs)

    Private Const _BROADCAST_MESSAGE_PREVIEWUPDATED_ As String = "_RADMS_BROADCAST_MESSAGE_PREVIEWUPDATED_"
    ''' <summary>
    ''' The standard Windows handle value that sends a message to all top-level windows.
    ''' </summary>
    Private Const HWND_BROADCAST As Integer = &HFFFF

    Private m_DataSource As DataSources.DMSDocumentDataSourceBase
    Private m_bLoadingData As Boolean
    Private m_ColAttachments As List(Of Attachment)
    Private m_SaveFormatEAkte As EAkteDocumentType
    Private m_DeletedChanged As Boolean
    Private m_Fulltext As String

    Private Shared oTrace As XPTrace
    ''' <summary>
    ''' Holds the id that RegisterWindowMessage returns for the preview-updated message string;
    ''' windows that register the same string get the same id.
    ''' </summary>
    Private Shared __BROADCAST_MESSAGE_PREVIEWUPDATED__Id As UInteger
    Private Const WM_SETTEXT As UInteger = &HC
    Private Const _ReceiptStampIniValueNotSaved As String = "2532D993-2EBE-417B-A89E-7F15ADA2FF37"

#End Region

#Region "IDisposable Support"
    Private Shared _SaveLogger As Logger

    Private Shared _SaveCounter As Long

#End Region

#Region "Fields"

    Private _IsInAddToPostkorb As Boolean
    Private _InSaveFunction As Boolean

#End Region

#Region "WinAPI"

    ''' <summary>
    ''' This overload and the next differ only in how lParam is marshalled: a string here, for
    ''' messages such as WM_SETTEXT, and an integer in the next.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="PostMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="RegisterWindowMessage", CharSet:=CharSet.Auto)>
    Private Shared Function RegisterWindowMessage(ByVal lpString As String) As UInteger
    End Function

    Private Declare Function IsWindow Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Integer

#End Region

    ''' <summary>
    ''' True while the data source carries the Export mode flag; m_DataSource must already be set,
    ''' or the property throws.
    ''' </summary>
    Friend ReadOnly Property isExporting As Boolean
        Get
            Return m_DataSource.Modeflags.Contains(DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.Export)
        End Get
    End Property

    ''' <summary>
    ''' Decides whether an attachment goes to ArchivLW storage. Only child documents
    ''' (ParentDocRecordID &gt; 0) can qualify, and the sources listed in the first Case are
    ''' excluded. The decision is returned whether or not the flag is written.
    ''' </summary>
    Private Function checkArchivLWConvention(Optional ByVal bAutoSetFlag As Boolean = True) As Boolean
        Dim bArchivLW As Boolean = False
        If ParentDocRecordID > 0 Then
            Select Case Quelle
                Case EnumQuelle.EMail_oder_EMailAnlage,
                     CType(41, EnumQuelle) To CType(43, EnumQuelle),
                     CType(50, EnumQuelle), CType(51, EnumQuelle),
                     EnumQuelle.RAE_Post_Anlage,
                     EnumQuelle.Empfangsbestaetigung,
                     EnumQuelle.Empfangsbekenntnis
                Case Else
                    bArchivLW = True
            End Select
        End If
        ' With bAutoSetFlag False the method only reports the decision, so a caller can test it
        ' without changing Ausgelagert.
        If bAutoSetFlag Then
            If bArchivLW Then
                _tracer.logInfo("{0}: wird auf ArchivLW ausgelagert.")
                Ausgelagert = Auslagerungstyp.ArchivLW
            End If
        End If
        Return bArchivLW
    End Function

#Region "Attachments"

    ''' <summary>
    ''' Unlike AddAttachment, this reports the result: it returns the new attachment, or Nothing
    ''' when attachmentAutoCorrection has moved the file off the list as a signature attribute file.
    ''' sFileName must not be Nothing, because Trim is called on it.
    ''' </summary>
    Public Function AddAttachmentF(ByVal sFileName As String, ByVal sBemerkung As String, ByVal Fulltext As String) As Attachment
        Dim attResult As Attachment
        Dim att As New Attachment()
        att.FileName = sFileName.Trim()
        att.Bemerkung = sBemerkung
        att.Fulltext = Fulltext
        addAttachmentEX(att)
        If m_ColAttachments.Contains(att) Then
            attResult = att
        Else
            attResult = Nothing
        End If
        Return attResult
    End Function

    Public Sub AddAttachment(ByVal sFileName As String, ByVal sBemerkung As String)
        If m_ColAttachments Is Nothing Then
            m_ColAttachments = New List(Of Attachment)
        End If
        Dim att As New Attachment()
        att.FileName = sFileName.Trim()
        att.Bemerkung = sBemerkung
        addAttachmentEX(att)
        att = Nothing
    End Sub

    Public Sub AddAttachment(ByVal sFileName As String, ByVal sBemerkung As String, ByVal Fulltext As String)
        If m_ColAttachments Is Nothing Then
            m_ColAttachments = New List(Of Attachment)
        End If
        Dim att As New Attachment()
        att.FileName = sFileName.Trim()
        att.Bemerkung = sBemerkung
        att.Fulltext = Fulltext
        addAttachmentEX(att)
        att = Nothing
    End Sub

    ''' <summary>
    ''' The supplied fields record becomes the attachment's own DMSDocFields, so addAttachmentEX
    ''' keeps it instead of creating a fresh one, and later changes to the attachment write back
    ''' into doc.
    ''' </summary>
    Public Sub AddAttachment(ByVal doc As DMSDocumentFields)
        If m_ColAttachments Is Nothing Then
            m_ColAttachments = New List(Of Attachment)
        End If
        Dim att As New Attachment()
        att.DMSDocFields = doc
        att.FileName = doc.Dateiname
        att.Bemerkung = doc.Bemerkung
        addAttachmentEX(att)
        att = Nothing
    End Sub

    ''' <summary>
    ''' Adds a prepared attachment as it is; its file name is not trimmed here.
    ''' </summary>
    Friend Sub AddAttachment(ByVal att As Attachment)
        If m_ColAttachments Is Nothing Then
            m_ColAttachments = New List(Of Attachment)
        End If
        addAttachmentEX(att)
    End Sub

    ''' <summary>
    ''' Created lazily, so callers never get Nothing; the live list is returned, so changes made by
    ''' callers bypass addAttachmentEX and the signature correction.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Attachments As List(Of Attachment)
        Get
            If m_ColAttachments Is Nothing Then
                m_ColAttachments = New List(Of Attachment)
            End If
            Return m_ColAttachments
        End Get
    End Property

    ''' <summary>
    ''' Reads the already stored attachment documents through a new DMSDocumentList query, not the
    ''' in-memory Attachments list.
    ''' </summary>
    Public Function getAttachmentDocs() As DMSDocumentListBase
        Dim lstDocs As New DMSDocumentList()
        lstDocs.QueryDocumentsAttachmentOf(Me)
        Return lstDocs
    End Function

    ''' <summary>
    ''' Saves one attachment as a separate child DMSDocument. Empty file names and signer files are
    ''' skipped, since those are not stored as documents of their own.
    ''' </summary>
    Private Sub SaveAttachmentEx(ByVal bInElo As Boolean, ByVal att As Attachment)
        If att.FileName.IsNotEmpty() AndAlso att.FileType <> Attachment.eAttachments.eAttSignierDatei Then
            Using docAttachment As New DMSDocument(m_DataSource, att.DMSDocFields)
                ' The wrapper's Added/Deleted events are routed into this document's handlers
                ' while it saves, so listeners see attachment saves too; the handlers are removed
                ' again before the wrapper is disposed.
                AddHandler docAttachment.DMSDocumentAdded, AddressOf OnDocumentAdded
                AddHandler docAttachment.DMSDocumentDeleted, AddressOf OnDocumentDeleted
                With docAttachment
                    ' The record id is cleared so that the save creates a new record instead of
                    ' updating the one the fields may have come from.
                    ._RecordID.Initialize(0)
                    If att.Bemerkung.IsNotEmpty() Then
                        .Bemerkung = att.Bemerkung
                    End If
                    ' Parent links use this document's ids and GUID, so this document must already
                    ' be saved for the links to point at a real record.
                    .ParentDocRecordID = RecordID
                    .PseudoParentDocRecordID = PseudoRecordID
                    .ParentRecordGuid = RecordGuid
                    If String.IsNullOrEmpty(.DateinameOrg) Then
                        ._objDateinameOrg.Initialize(.Dateiname)
                    End If
                    .Akte = Akte
                    .OrdnerID = OrdnerID
                    .Fulltext = att.Fulltext
                    .Order = att.Order
                    ' A missing source (zero or negative) falls back to the default attachment
                    ' source.
                    If .Quelle <= 0 Then
                        .Quelle = CType(DefaultQuelle4Attachment, EnumQuelle)
                    End If
                    ' The parent's postbox is inherited only when the attachment has none
                    ' (negative) and neither document has the new Verfuegung extension.
                    If .BenPostfach < 0 AndAlso Not .hasNewVerfuegungExt() AndAlso Not Me.hasNewVerfuegungExt() Then
                        ._BenPostfach.Initialize(-1S)
                        .BenPostfach = BenPostfach
                    End If
                    ' The next fields are inherited only where the attachment's own value is
                    ' empty, so values already on the attachment are kept.
                    If String.IsNullOrEmpty(.Bemerkung) Then
                        .Bemerkung = Bemerkung
                    End If
                    If String.IsNullOrEmpty(.AbsenderEmpfaenger) Then
                        .AbsenderEmpfaenger = AbsenderEmpfaenger
                    End If
                    If String.IsNullOrEmpty(.Rubrik) Then
                        .Rubrik = Rubrik
                    End If
                    If String.IsNullOrEmpty(.Schlagwort) Then
                        .Schlagwort = Schlagwort
                    End If
                    If String.IsNullOrEmpty(.DKSVonAn) Then
                        .DKSVonAn = DKSVonAn
                    End If
                    ' Processing status is taken from the parent unless it was set explicitly on
                    ' the attachment.
                    If Not att.DMSDocFields._DokumentBearbeitungStatus.DataChanged Then
                        .BearbeitungStatus = BearbeitungStatus
                    End If
                    .SendenAls_SofortNachricht = SendenAls_SofortNachricht
                    .SourceModule = Me.SourceModule
                    .Dokumentdatum = Dokumentdatum
                    ._SaveLoggerIndentation = _SaveLoggerIndentation
                    .Save(bInElo)
                End With
                RemoveHandler docAttachment.DMSDocumentAdded, AddressOf OnDocumentAdded
                RemoveHandler docAttachment.DMSDocumentDeleted, AddressOf OnDocumentDeleted
                ' Copies the saved state, including the new record id, back into the attachment's
                ' fields before the wrapper is disposed, so the caller can read it.
                att.DMSDocFields.Copy(docAttachment)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Fills in DMSDocFields from the attachment's file name and remark when none was given, adds
    ''' the attachment and runs the signature correction. The return value is False when the
    ''' correction moved the new entry off the list as a signature file.
    ''' </summary>
    Private Function addAttachmentEX(ByVal att2Add As Attachment) As Boolean
        If m_ColAttachments Is Nothing Then
            m_ColAttachments = New List(Of Attachment)
        End If
        If att2Add.DMSDocFields Is Nothing Then
            att2Add.DMSDocFields = New DMSDocumentFields()
            With att2Add.DMSDocFields
                .Dateiname = att2Add.FileName
                .Bemerkung = att2Add.Bemerkung
            End With
        End If
        m_ColAttachments.Add(att2Add)
        ' False keeps signature files that match nothing in the list, so a document added later
        ' can still pick them up.
        attachmentAutoCorrection(False)
        Return m_ColAttachments.Contains(att2Add)
    End Function

    ''' <summary>
    ''' Pairs signature attachments with the files they sign and moves them from the attachment list
    ''' into attribute files. bRemoveUnsignedAttrFile also drops signature files that match nothing.
    ''' </summary>
    Friend Sub attachmentAutoCorrection(Optional ByVal bRemoveUnsignedAttrFile As Boolean = False)
        If Not m_ColAttachments.IsNullOrEmpty() Then
            ' Only the eSignature type goes into this list; p7m containers stay among the others
            ' and are handled by the loop further down.
            Dim lstSignatures As List(Of Attachment) = (From attSig In m_ColAttachments
                                                       Where getAttributeFileType(attSig?.FileName) = TAttributeFileType.eSignature
                                                       Select attSig).ToList()
            Dim lstOthers As List(Of Attachment) = m_ColAttachments.Except(lstSignatures).ToList()

            If lstSignatures.Count > 0 Then
                For Each attSignature As Attachment In lstSignatures
                    Dim sSigFileWithoutExt As String = Path.GetFileNameWithoutExtension(attSignature.FileName)
                    Dim sDocFile As String = Path.GetFileName(Dateiname)
                    ' The document itself is paired first, and only while it is unsigned. Example:
                    ' with Dateiname "brief.pdf" and signature "brief.pdf.xyz", the stripped name
                    ' "brief.pdf" matches, so the signature becomes this document's attribute
                    ' file.
                    If Not Signiert AndAlso matchSigAssignment(sDocFile, sSigFileWithoutExt) Then
                        addAttributeFileTmp(attSignature.FileName, TAttributeFileType.eSignature, False)
                        Signiert = True
                        IsContainerOfSignedDocs = True
                        m_ColAttachments.Remove(attSignature)
                    Else
                        ' Otherwise the signature goes to the first other attachment whose name
                        ' matches it.
                        For Each attOther As Attachment In lstOthers
                            Dim sAttFile As String = Path.GetFileName(attOther.FileName)
                            If matchSigAssignment(sAttFile, sSigFileWithoutExt) Then
                                attOther.DMSDocFields.addAttributeFileTmp(attSignature.FileName, TAttributeFileType.eSignature, False)
                                attOther.DMSDocFields.Signiert = True
                                IsContainerOfSignedDocs = True
                                m_ColAttachments.Remove(attSignature)
                                ' The matched attachment leaves lstOthers, so one pass gives each
                                ' attachment at most one signature. Exit For must follow at once,
                                ' because continuing to enumerate a List after Remove throws.
                                lstOthers.Remove(attOther)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            ' A p7m attachment carries its signature inside the file, so it is marked signed
            ' without a separate signature file. Attachments whose fields are Nothing fail the
            ' condition and are skipped.
            For Each attOther As Attachment In lstOthers
                If Not attOther.DMSDocFields?.Signiert AndAlso getAttrFileInfo(attOther.FileName).eType = TAttributeFileType.eSignature_p7m Then
                    attOther.DMSDocFields.Signiert = True
                    IsContainerOfSignedDocs = True
                End If
            Next

            If bRemoveUnsignedAttrFile Then
                For Each attSignature As Attachment In lstSignatures
                    If m_ColAttachments.Contains(attSignature) Then
                        m_ColAttachments.Remove(attSignature)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' First compares the full attachment name with the signature name minus its extension,
    ''' ignoring case. In extension-less mode it also strips the attachment's extension, so
    ''' "brief.pdf" matches signature "brief.xyz" through "brief" = "brief".
    ''' </summary>
    Private Function matchSigAssignment(ByVal sAttFile As String, ByVal sSigFileWithoutExt As String) As Boolean
        Dim bMatch As Boolean = False
        ' A Static local in an instance method is computed once per DMSDocument instance:
        ' extension-less matching is used unless the runtime setting contains "#SIG#".
        Static bCompareWithoutExt As Boolean = Not RARuntime.Instance.RADat(684).Contains("#SIG#")
        If sAttFile.Equals(sSigFileWithoutExt, StringComparison.CurrentCultureIgnoreCase) Then
            bMatch = True
        ElseIf bCompareWithoutExt Then
            sAttFile = Path.GetFileNameWithoutExtension(sAttFile)
            If sAttFile.Equals(sSigFileWithoutExt, StringComparison.CurrentCultureIgnoreCase) Then
                bMatch = True
            End If
        End If
        Return bMatch
    End Function

    ''' <summary>
    ''' Sets the signed flags before a save and then runs the signature correction. True is passed
    ''' so that signature files still unmatched at that point are dropped from the attachment list.
    ''' </summary>
    Private Sub prepareAttachmentsAndSignatures()
        If IsANewRecord Then
            ' Only new records are checked: if the main, print or original file is a p7m
            ' container, the document counts as signed.
            For Each sFile As String In {Dateiname, DateinameDruck, DateinameOrg}
                If getAttributeFileType(sFile) = TAttributeFileType.eSignature_p7m Then
                    Signiert = True
                    IsContainerOfSignedDocs = True
                    Exit For
                End If
            Next
        End If
        ' A signature attribute file added earlier, for example by attachmentAutoCorrection, also
        ' marks the document as signed.
        If Not Signiert AndAlso Not IsContainerOfSignedDocs AndAlso Not String.IsNullOrEmpty(getAttributeFileTmp(TAttributeFileType.eSignature)) Then
            Signiert = True
            IsContainerOfSignedDocs = True
        End If
        attachmentAutoCorrection(True)
    End Sub

#End Region

#Region "Attributfiles"

    ''' <summary>
    ''' Built on first use and cached in a Static local that all callers share: public, private and
    ''' receipt-stamp XFDF.
    ''' </summary>
    Public Shared ReadOnly Property AllSupportedXFDFAttributeTypes As IEnumerable(Of TAttributeFileType)
        Get
            Static lstTypes As List(Of TAttributeFileType) = Nothing
            If lstTypes Is Nothing Then
                lstTypes = New List(Of TAttributeFileType) From {TAttributeFileType.eXFDF, TAttributeFileType.eXFDF_Private, TAttributeFileType.eXFDF_ReceiptStamp}
            End If
            Return lstTypes
        End Get
    End Property

    Public Shared ReadOnly Property AllPublicXFDFAttributeTypes As IEnumerable(Of TAttributeFileType)
        Get
            Static lstPublicTypes As IEnumerable(Of TAttributeFileType) = Nothing
            If lstPublicTypes Is Nothing Then
                ' Except runs lazily, so the cached sequence applies the filter each time it is
                ' enumerated; the result is always the supported list minus the private type.
                lstPublicTypes = AllSupportedXFDFAttributeTypes.Except({TAttributeFileType.eXFDF_Private})
            End If
            Return lstPublicTypes
        End Get
    End Property

    Public Shared Function isValidXFDFAttrFileType(ByVal eType As TAttributeFileType) As Boolean
        Return AllSupportedXFDFAttributeTypes.Contains(eType)
    End Function

    ''' <summary>
    ''' Tries a cheap lookup on the lower-cased extension first and uses the regex parse only when
    ''' that fails. Example: "report.pdf.#3.attr" has extension ".attr"; if that is not a key, the
    ''' parse returns type 3. Nothing or empty input gives eUnknown.
    ''' </summary>
    Public Shared Function getAttributeFileType(ByVal sFile As String) As TAttributeFileType
        Dim eType As TAttributeFileType = TAttributeFileType.eUnknown
        If Not String.IsNullOrEmpty(sFile) Then
            Dim sExt As String = Path.GetExtension(sFile).ToLower()
            If _dicAttrFileExt2Type.ContainsKey(sExt) Then
                eType = _dicAttrFileExt2Type(sExt)
            Else
                eType = getAttrFileInfo(sFile).eType
            End If
        End If
        Return eType
    End Function

    ''' <summary>
    ''' Returns a default info (type 0) when the name does not match or parsing throws, for example
    ''' on Nothing input; errors are logged and never passed to the caller.
    ''' </summary>
    Public Shared Function getAttrFileInfo(ByVal sInARAttrFile As String) As TAttributeFileInfo
        Dim info As New TAttributeFileInfo()
        Try
            Dim oRegex As New Regex(_sRegexPattern)
            ' The name is lower-cased before matching, so every part it returns is lower case.
            Dim oMatch As Match = oRegex.Match(sInARAttrFile.ToLower())
            If oMatch.Success Then
                With info
                    .sARBaseName = oMatch.GetValue("Basename", "").ToLower()
                    .sOrgExt = oMatch.GetValue("Ext", "").ToLower()
                    .eType = CType(oMatch.GetValue("eType", "0").RAToInteger(0), TAttributeFileType)
                    ' For names without a #type part (the second and third alternatives) the type
                    ' comes from the original extension when that extension is a key; for
                    ' "report.pdf.v#2" the version is 2.
                    If .eType = 0 AndAlso _dicAttrFileExt2Type.ContainsKey(.sOrgExt) Then
                        .eType = _dicAttrFileExt2Type(.sOrgExt)
                    End If
                    .iVersion = oMatch.GetValue("Version", "0").RAToInteger(0)
                End With
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        Return info
    End Function

    Public Shared Function makeAttrFilenameFor(ByVal sAttrFile As String) As String
        Dim info As TAttributeFileInfo = getAttrFileInfo(sAttrFile)
        Return makeAttrFilenameFor(sAttrFile, info)
    End Function

    ''' <summary>
    ''' The extension always comes from the type's default, not from sAttrFile; a type with no
    ''' dictionary entry throws here, outside the Try of the overload it calls.
    ''' </summary>
    Public Shared Function makeAttrFilenameFor(ByVal sAttrFile As String, ByVal eType As TAttributeFileType) As String
        Dim info As New TAttributeFileInfo()
        info.sARBaseName = Path.ChangeExtension(sAttrFile, Nothing)
        info.sOrgExt = _dicAttrFileDefExt(eType)
        info.eType = eType
        Return makeAttrFilenameFor(sAttrFile, info)
    End Function

    ''' <summary>
    ''' Returns Nothing for type 0. When sAttrFile is given, its own path without extension is the
    ''' base; otherwise info.sARBaseName is. An exception, such as a type missing from
    ''' _dicAttrFileDefExt, is logged and also ends in Nothing.
    ''' </summary>
    Public Shared Function makeAttrFilenameFor(ByVal sAttrFile As String, ByVal info As TAttributeFileInfo) As String
        Dim sAttrFilename As String = Nothing
        Try
            If info.eType = 0 Then
                _tracer.logInfo("Kein Attributfile: {0}", sAttrFile.RANoNothing())
                Return Nothing
            End If
            If String.IsNullOrEmpty(info.sOrgExt) Then
                info.sOrgExt = _dicAttrFileDefExt(info.eType)
            End If
            If Not String.IsNullOrEmpty(sAttrFile) Then
                sAttrFilename = String.Format(C_DEFAULT_ATTR_FILEFORMAT, Path.ChangeExtension(sAttrFile, Nothing), info.sOrgExt, CInt(info.eType))
            Else
                sAttrFilename = String.Format(C_DEFAULT_ATTR_FILEFORMAT, info.sARBaseName, info.sOrgExt, CInt(info.eType))
            End If
            _tracer.logInfo("AttrFilename: {0}", sAttrFilename)
        Catch ex As Exception
            _tracer.logErr(sAttrFile)
        End Try
        Return sAttrFilename
    End Function

    ''' <summary>
    ''' The trailing asterisk also matches a .v#version suffix; type 0 matches every attribute file,
    ''' and type 3 gives "*.#3.attr*".
    ''' </summary>
    Public Shared Function getAttrFileSearchPattern(ByVal eType As TAttributeFileType) As String
        Dim sPattern As String
        If eType = 0 Then
            sPattern = "*.attr*"
        Else
            sPattern = String.Format("*.#{0}.attr*", CInt(eType))
        End If
        Return sPattern
    End Function

    ''' <summary>
    ''' Merges each XFDF file into the PDF one at a time: after the first successful save the temp
    ''' file becomes the source, so each later file adds to the annotations already merged. Returns
    ''' the destination path, or Nothing if no save succeeded.
    ''' </summary>
    Public Shared Function mergeXFDFAttrFilesTo(ByVal sOrgPDFFile As String, ByVal lstAttrFiles As IEnumerable(Of String), ByVal sDestXFDFFile As String) As String
        Dim sResult As String = Nothing
        Dim sTempFile As String = Global.galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "annot")
        ' Deleted up front so that its existence after the loop shows that at least one merge was
        ' saved.
        Global.galvolin.common.out.General.FileSystem.KillFile(sTempFile, False)
        Dim sSourceFile As String = sOrgPDFFile
        Using pdfDoc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
            Dim pdfAnnotations As IPdfAnnotations = TryCast(pdfDoc, IPdfAnnotations)
            If pdfAnnotations IsNot Nothing Then
                For Each sAttrFile As String In lstAttrFiles
                    ' A failing XFDF file is logged and skipped; the source stays as it was, so
                    ' the merges made before it are kept.
                    Try
                        pdfDoc.Open(sSourceFile)
                        pdfAnnotations.MergeAnnotations(File.ReadAllText(sAttrFile))
                        pdfDoc.Save(sTempFile)
                        pdfDoc.Close()
                        sSourceFile = sTempFile
                    Catch ex As Exception
                        _tracer.logErr(ex)
                    End Try
                Next
            End If
        End Using
        If File.Exists(sTempFile) Then
            ' The old destination is deleted first because File.Move throws when the target file
            ' already exists.
            Global.galvolin.common.out.General.FileSystem.KillFile(sDestXFDFFile, False)
            File.Move(sTempFile, sDestXFDFFile)
            sResult = sDestXFDFFile
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Gathers the requested XFDF types and merges those that exist into sDestXFDFFile. For a full
    ''' DMSDocument the files come from getAttributeFile and are deleted in Finally once merged; for
    ''' a plain fields record the temporary attribute files are used and left in place.
    ''' </summary>
    Public Shared Function mergeXFDFAttrFilesTo(ByVal docContext As DMSDocumentFields, ByVal sOrgPDFFile As String, ByVal arrXFDFTypes As TAttributeFileType(), ByVal sDestXFDFFile As String) As String
        Dim lstXFDFFiles As New List(Of String)
        Dim lstTempFiles As New List(Of String)
        Dim sResult As String = Nothing
        Try
            Dim doc As DMSDocument = Nothing
            If TypeOf docContext Is DMSDocument Then
                doc = DirectCast(docContext, DMSDocument)
            End If
            For Each eType As TAttributeFileType In arrXFDFTypes
                Dim sXFDFFile As String
                If doc IsNot Nothing Then
                    sXFDFFile = doc.getAttributeFile(eType)
                    lstTempFiles.Add(sXFDFFile)
                Else
                    sXFDFFile = docContext.getAttributeFileTmp(eType)
                End If
                If Not String.IsNullOrEmpty(sXFDFFile) Then
                    _tracer.logInfo("Type: {0}, XFDF-File: {1}", eType, sXFDFFile)
                    lstXFDFFiles.Add(sXFDFFile)
                End If
            Next
            ' With no XFDF file for any of the requested types, no merge is attempted and the
            ' result stays Nothing.
            If lstXFDFFiles.Count > 0 Then
                sResult = mergeXFDFAttrFilesTo(sOrgPDFFile, lstXFDFFiles, sDestXFDFFile)
            End If
        Finally
            lstXFDFFiles.Clear()
            lstXFDFFiles = Nothing
            For Each sTempFile As String In lstTempFiles
                Global.galvolin.common.out.General.FileSystem.KillFile(sTempFile, False)
            Next
        End Try
        _tracer.logInfo("Result: {0}", sResult.RANoNothing())
        Return sResult
    End Function

    ''' <summary>
    ''' Public entry point for the temporary attribute file store; it always passes False as the
    ''' third argument.
    ''' </summary>
    Public Sub addAttributeFile(ByVal sAttrFile As String, ByVal eType As TAttributeFileType)
        addAttributeFileTmp(sAttrFile, eType, False)
    End Sub

#End Region

End Class

End Namespace
