' Holds the name, status, version and settings of one OCR engine and decides at construction
' whether the current user may use it on this workstation. The constructor first marks the engine
' usable, then runs the access check, which may turn that off. Any engine not named omnipage is
' usable for everyone. For omnipage, the current user's number must appear in the OCR module's
' user list. Each decision is written to a shared tracer.
Imports System.Collections.Generic
Imports galvolin.common

Public Class OcrEngineInfo
    Implements IOcrEngineInfo
    ''' <summary>
    ''' One tracer shared by all instances, named after the class.
    ''' </summary>
    Private Shared _tracer As New Logging.Tracer(NameOf(OcrEngineInfo))

    Sub New(engineName As String, status As Boolean, version As String, settings As IEnumerable(Of OcrEngineSetting))
        _EngineName = engineName
        Me.Status = status
        _Version = version
        _Settings = settings
        ' Starts as usable so that the check below has a defined value to overwrite.
        Me.mayBeUsedOnAP = True
        Me.checkOCRUseableRightsOnCurrentAP()
    End Sub

    Private _Status As Boolean
    Private _EngineName As String
    Private _Version As String
    Private _Settings As IEnumerable(Of OcrEngineSetting)

    Private _mayBeUsedOnAP As Boolean

    Public ReadOnly Property EngineName As String Implements IOcrEngineInfo.EngineName
        Get
            Return _EngineName
        End Get
    End Property

    Public Property Status As Boolean Implements IOcrEngineInfo.Status
        Get
            Return _Status
        End Get
        Set(value As Boolean)
            _Status = value
        End Set
    End Property

    Public ReadOnly Property Version As String Implements IOcrEngineInfo.Version
        Get
            Return _Version
        End Get
    End Property

    Public ReadOnly Property Settings As IEnumerable(Of OcrEngineSetting) Implements IOcrEngineInfo.Settings
        Get
            Return _Settings
        End Get
    End Property

    Public Property mayBeUsedOnAP As Boolean Implements IOcrEngineInfo.mayBeUsedOnAP
        Get
            Return _mayBeUsedOnAP
        End Get
        Set(value As Boolean)
            _mayBeUsedOnAP = value
        End Set
    End Property

    'checks that ocr can be used on current AP
    Friend Sub checkOCRUseableRightsOnCurrentAP()
        With (Me)
            ' The comparison ignores case because the name is lowered first; every engine other
            ' than omnipage is usable by everyone.
            If Not .EngineName.ToLower.Equals("omnipage") Then
                .mayBeUsedOnAP = True
                _tracer.LogInfo("{0}, useable: {1}", .EngineName, .mayBeUsedOnAP)
                Exit Sub
            End If

            'User: indexOf(";User;") >= 0
            Dim currentUser As String = ramain.RARuntime.Instance.RABenutzer.lNummer.ToString
            ' The user number is turned into text so it can be searched for in the
            ' semicolon-separated list of users allowed for the OCR module.
            Dim usersWithAccess As String = ra.ewf.Common.GetModuleUsers(ra.ewf.Common.ServiceModules.OCR)
            _tracer.LogInfo("User: ;{0};", currentUser)
            _tracer.LogInfo("Settings: {0}", usersWithAccess)

            ' Wrapping the number in semicolons prevents partial matches: in ";12;34;", user 34
            ' matches ";34;" but user 3 does not find ";3;". An entry is only found if the list
            ' also has a semicolon before its first entry and after its last.
            .mayBeUsedOnAP = usersWithAccess.IndexOf(";" + currentUser + ";") >= 0

            _tracer.LogInfo("{0}, useable: {1}", .EngineName, .mayBeUsedOnAP)
        End With
    End Sub

End Class
