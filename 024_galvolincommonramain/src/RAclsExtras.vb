' Supplies the location of the banken.mdb database under the data directory and keeps a local help
' file in step with a copy on the network path. Path helpers come from the shared RAclsPublic
' instance bound in the constructor. RACopyHelpFile reports failures through its return value and
' the ErrorText property, and in DebugModus it also shows them in message boxes.
Option Explicit On

Public Class RAclsExtras

    Private modPublicInstance As RAclsPublic

    ''' <summary>
    ''' Return codes of RACopyHelpFile; a runtime error returns Err.Number instead.
    ''' </summary>
    Private Const RACOPY_SUCCESS As Short = 0
    Private Const RACOPY_NO_HELPFILE As Short = -1
    Private Const RACOPY_NO_SOURCE As Short = -2

    Private Const csClassName As String = "RAclsExtras."

    Private Const M_CSEMPTY As String = ""
    Private Const M_CSFILENAME_DBBANKEN As String = "banken.mdb"

    'Local variable(s) to hold property value(s)
    Private m_sErrorText As String
    ''' <summary>
    ''' When True, RACopyHelpFile shows a system-modal box before each copy and on each error.
    ''' </summary>
    Private m_bDebug As Boolean

    ' Property: Error text
    Public ReadOnly Property ErrorText() As String
        Get
            ErrorText = m_sErrorText
        End Get
    End Property

    ' Property: Debug modus
    Public Property DebugModus() As Boolean
        Get
            DebugModus = m_bDebug
        End Get
        Set(ByVal bValue As Boolean)
            m_bDebug = bValue
        End Set
    End Property

    ' Property: dbbanken.mdb Filename
    Public ReadOnly Property RAGetFileNameDBBanken(Optional ByVal bWithoutPath As Boolean = False) As String
        Get
            Dim sDBName As String

            sDBName = M_CSFILENAME_DBBANKEN
            ' With bWithoutPath True only the bare file name is returned; otherwise the folder
            ' chosen by RAGetPathDBBanken is prefixed.
            If Not bWithoutPath Then
                sDBName = modPublicInstance.AddBackSlash(RAGetPathDBBanken) & sDBName
            End If

            RAGetFileNameDBBanken = sDBName
        End Get
    End Property

    ' Property: daten\MDB-path in daten directory
    Public ReadOnly Property RAGetPathDBBanken() As String
        Get
            Dim sDBBankenPfad As String
            sDBBankenPfad = modPublicInstance.AddBackSlash(mvarsDatPath) & "mdb"
            ' Prefers the mdb subfolder of the data path and falls back to adr whenever banken.mdb
            ' is not found there, without checking that adr holds it.
            If Not modPublicInstance.FileExist(modPublicInstance.AddBackSlash(sDBBankenPfad) & M_CSFILENAME_DBBANKEN) Then
                sDBBankenPfad = modPublicInstance.AddBackSlash(mvarsDatPath) & "adr"
            End If
            Return sDBBankenPfad
        End Get
    End Property

    ' Function: Copies help file to help directory
    Public Function RACopyHelpFile(ByVal sDestinationFile As String) As Integer

' Any runtime error below jumps to NO_ERROR, which records the message and returns the error
' number.
On Error GoTo NO_ERROR

        Err.Clear()
        Dim iReturnValue As Integer
        Dim lSourceFileSize As Integer
        Dim lDestinationFileSize As Integer
        Dim sSourceFile As String
        Dim dtSourceDateTime As Date
        Dim dtDestinationDateTime As Date
        Dim sMessage As String
        Dim sRoutineName As String
        Dim bCopyNeeded As Boolean


        sRoutineName = "RAMainNet.RAclsExtras.RACopyHelpFile"
        ' Cleared on each call so ErrorText reflects only the latest one.
        m_sErrorText = M_CSEMPTY

        If Len(sDestinationFile) > 0 Then
            ' The source is the destination's file name, via StripPath, placed in winexe\hilfenet
            ' under the network program path.
            sSourceFile = modPublicInstance.AddBackSlash(mvarsNetRAPath) & "winexe\hilfenet\" & modPublicInstance.StripPath(sDestinationFile)
            If modPublicInstance.FileExist(sSourceFile) Then
                '------------------------------------------------------------------------------------------------
                ' Compare the source file with the destination file
                ' Copy the source to destination if they are different
                '------------------------------------------------------------------------------------------------
                lSourceFileSize = FileLen(sSourceFile)
                dtSourceDateTime = FileDateTime(sSourceFile)
                If modPublicInstance.FileExist(sDestinationFile) Then
                    lDestinationFileSize = FileLen(sDestinationFile)
                    dtDestinationDateTime = FileDateTime(sDestinationFile)
                    ' A difference in either size or timestamp triggers a copy; equal size and
                    ' time count as up to date and still return success.
                    If (lSourceFileSize <> lDestinationFileSize) Or (dtSourceDateTime <> dtDestinationDateTime) Then
                        bCopyNeeded = True
                    Else
                        bCopyNeeded = False
                    End If
                Else
                    'Destination file does not exist
                    bCopyNeeded = True
                End If
                If bCopyNeeded Then
                    If m_bDebug Then
                        sMessage = "Quelle: " & sSourceFile & Chr(13) & "Ziel: " & sDestinationFile
                        MsgBox(sMessage, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, sRoutineName)
                    End If
                    FileCopy(sSourceFile, sDestinationFile)
                End If
                iReturnValue = RACOPY_SUCCESS
            Else
                iReturnValue = RACOPY_NO_SOURCE
            End If
        Else
            iReturnValue = RACOPY_NO_HELPFILE
        End If

    RACopyHelpFile = iReturnValue
    Exit Function

NO_ERROR:
    sMessage = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl() & Chr(13) & _
        "Datei: " & sDestinationFile
    m_sErrorText = sMessage
    If m_bDebug Then MsgBox(sMessage, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, sRoutineName)
    ' Returns the runtime error number rather than one of the RACOPY codes.
    RACopyHelpFile = Err.Number
    Exit Function

    End Function

    ' associate with default instance of RAclsPublic
    Sub New()
        ' Must run before any property is read, since the path helpers all go through
        ' modPublicInstance.
        modPublicInstance = RAclsPublic.Instance
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Initialize_Renamed()
        m_sErrorText = M_CSEMPTY
        m_bDebug = False
    End Sub

End Class
