' Contracts and enums shared by the document layer: encryption of document files and their header,
' listeners for document changes, protocol events, the outcome codes of full-text reading and the
' folder operations of the DMS file system. Nothing here holds state or behaviour. The data source
' is passed into each cryption and change call, so one implementation can serve several sources.
Imports galvolin.bu.dms.Data.DataSources

Namespace Data

    ''' <summary>Encrypts and decrypts the files of DMS documents.</summary>
    Public Interface IDMSDocumentCryption
        ''' <summary>
        ''' Decrypt yields, and Encrypt takes, the same DMSCryptFileInfo type that
        ''' IEncryptionFileHeader carries in its Info property.
        ''' </summary>
        Function Decrypt(ds As DMSDocumentDataSourceBase, sFileName As String) As DMSCryptFileInfo
        Function Encrypt(ds As DMSDocumentDataSourceBase, sFileName As String, Info As DMSCryptFileInfo) As Boolean
        Function IsEncrypted(ds As DMSDocumentDataSourceBase, sFileName As String) As Boolean
    End Interface

    ''' <summary>The header in front of an encrypted file.</summary>
    Public Interface IEncryptionFileHeader
        Property Info As DMSCryptFileInfo
        ''' <summary>
        ''' IsEncrypted has no setter, so callers can only read it, unlike Info and Password.
        ''' </summary>
        ReadOnly Property IsEncrypted As Boolean
        Property Password As String
        Sub Read(stream As System.IO.Stream)
        Sub Write(stream As System.IO.Stream)
    End Interface

    ''' <summary>
    ''' The values are fixed at 0 and 1; DoNotAsk is what an unassigned field of this type holds.
    ''' </summary>
    Public Enum AskForDeleteMode
        DoNotAsk = 0
        AskForEveryFile = 1
    End Enum

End Namespace

Namespace Data.DMSDocumentChanged

    ''' <summary>A listener that the data source tells about changed documents, Verfügungen and Notizen.</summary>
    Public Interface IDMSDocumentChanged
        ''' <summary>
        ''' Both the state before and the state after the change are passed, so a listener can
        ''' compare the two records itself.
        ''' </summary>
        Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes)
        Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung)
        Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz)
    End Interface

End Namespace

Namespace Data.Protocol

    Friend Interface IProtocolEvents
        ''' <summary>
        ''' The interface is Friend, so only code in this assembly can implement it or subscribe
        ''' through it.
        ''' </summary>
        Event WriteProtocol As EventHandler(Of ProtocolEventArgs)
    End Interface

End Namespace

Namespace Data.Fulltext

    ''' <summary>Result of reading the full text of a document's file.</summary>
    Public Enum QueryFullTextFromFileFound
        ''' <summary>
        ''' Exists is 0 and so is the default of an unassigned variable; the explicit numbers stay
        ''' stable if members are reordered.
        ''' </summary>
        Exists = 0
        ExistsAndRequiresOCR = 1
        FileDoesNotExist = 2
        RecordDoesNotExist = 3
        NotReady = 4
        NotSupportedYet = 5
        EncryptedFileNotSupported = 6
        CannotSaveRecord = 7
    End Enum

End Namespace

Namespace Data.FileSystem

    ''' <summary>Folder operations of the DMS file system.</summary>
    Public Interface IDirectory
        Sub Delete(path As String, recursive As Boolean)
        Sub Delete(path As String)
        Sub SetCreationTimeUtc(path As String, creationTime As Date)
        Sub SetLastAccessTimeUtc(path As String, lastAccessTimeUtc As Date)
        Sub SetLastWriteTimeUtc(path As String, lastWriteTime As Date)
        Sub SetFileSystemInfo(path As String, infos As IFileSystemInfo)
        Sub Rename(path As String, newDirectoryName As String)
        Sub SetAttributes(path As String, fileAttributes As System.IO.FileAttributes)
        Function CreateDirectory(path As String) As IFileSystemInfo
        Function GetFiles(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As String()
        Function GetDirectories(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As String()
        Function Exists(path As String) As Boolean
        ''' <summary>
        ''' This overload adds a searchPattern beside the path, unlike the one-argument Exists
        ''' above.
        ''' </summary>
        Function Exists(path As String, searchPattern As String) As Boolean
        Function GetCreationTimeUtc(path As String) As Date
        Function GetLastAccessTimeUtc(path As String) As Date
        Function GetLastWriteTimeUtc(path As String) As Date
        Function GetAttributes(path As String) As System.IO.FileAttributes
        ''' <summary>
        ''' GetFileSystemInfo and SetFileSystemInfo move a folder's data as one IFileSystemInfo,
        ''' while the Get/Set…TimeUtc members above handle each time on its own.
        ''' </summary>
        Function GetFileSystemInfo(path As String) As IFileSystemInfo
        Function GetFilesInfos(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As IFileSystemInfo()
        Function GetDirectoriesInfos(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As IFileSystemInfo()
    End Interface

End Namespace
