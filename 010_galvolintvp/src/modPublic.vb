' Module-level state shared by the whole program: two string-keyed dictionaries for file
' information and EGVP documents, plus the current file, original name, path, date, two visibility
' flags and a command string. The properties only store and return their backing fields and do no
' validation.
#Region "Imports"

Imports galvolin.bu.dms
Imports Microsoft.Win32
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms.Data
Imports galvolin.stm

#End Region
Module modPublic

    ''' <summary>
    ''' Initialized once, so readers get Nothing only if a caller assigns it through the setter.
    ''' </summary>
    Public Property FileInfoList As Dictionary(Of String, EGVPFileInfo) = New Dictionary(Of String, EGVPFileInfo)
    Public Property clsEGVPDocumentList As Dictionary(Of String, clsEGVPDocument) = New Dictionary(Of String, clsEGVPDocument)

    Private mFileEGVP As String = String.Empty
    Public Property FileEGVP As String
        Get
            Return mFileEGVP
        End Get
        Set(ByVal value As String)
            mFileEGVP = value
        End Set
    End Property

    Private mOrgFileName As String = String.Empty
    Public Property OrgFileName As String
        Get
            Return mOrgFileName
        End Get
        Set(ByVal value As String)
            mOrgFileName = value
        End Set
    End Property

    Private mFilePath As String = String.Empty
    Public Property FilePath As String
        Get
            Return mFilePath
        End Get
        Set(ByVal value As String)
            mFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing for a DateTime gives its default value, DateTime.MinValue.
    ''' </summary>
    Private mDatum As DateTime = Nothing
    Public Property Datum As DateTime
        Get
            Return mDatum
        End Get
        Set(ByVal value As DateTime)
            mDatum = value
        End Set
    End Property
    ''' <summary>
    ''' Backing field for DatumFrmEAktenVisible, even though its name differs from the property's.
    ''' </summary>
    Private mDatumVisible As Boolean = False
    Public Property DatumFrmEAktenVisible As Boolean
        Get
            Return mDatumVisible
        End Get
        Set(ByVal value As Boolean)
            mDatumVisible = value
        End Set
    End Property
    Private mOrgFileNameVisible As Boolean = False
    Public Property OrgFileNameVisible As Boolean
        Get
            Return mOrgFileNameVisible
        End Get
        Set(ByVal value As Boolean)
            mOrgFileNameVisible = value
        End Set
    End Property
    Private mCommandString As String = String.Empty
    Public Property CommandString As String
        Get
            Return mCommandString
        End Get
        Set(ByVal value As String)
            mCommandString = value
        End Set
    End Property
End Module
