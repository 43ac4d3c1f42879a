' Windows dialog for an electronic message (EGVP or GBK) with attachments, built around the Egvp1
' control. The OK and cancel buttons, and their keyboard shortcuts, only close the form. The
' write, send and zip helpers close it only when Egvp1 reports success. Egvp1 is disposed once the
' form has closed.
Imports talrevik.central.user.interface.components
Imports galvolin.common.ramain
Imports System
Imports Selvolio.Central.EVersand
Imports System.IO
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports SELVOLIO.Central.UI.EAFileBrowser.BusinessLogic

Public Class frmDocumentsEx
    ''' <summary>
    ''' The mode field below starts as GBK.
    ''' </summary>
    Public Enum eEGVPorGBK
        EGVP = 0
        GBK = 1
    End Enum
    Private ReadOnly raPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
    ''' <summary>
    ''' Same data folder as raPath, with the "GBK_INI\" subfolder added. Both paths are read once,
    ''' when the form is constructed.
    ''' </summary>
    Private ReadOnly iniPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "GBK_INI\"
    ''' <summary>
    ''' Filled by AddAttachments. Nothing here clears it, so each call appends every file again.
    ''' </summary>
    Private attachments As New List(Of FileInfo)
    Private m_GBKMessage As New GBKMessageInfo
    Private m_EGVPorGBK As eEGVPorGBK = eEGVPorGBK.GBK


    Private Sub frmDocuments_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData carries modifier flags above bit 16. For example, Ctrl+Enter is &H2000D, and
        ' &H2000D \ &H10000 gives 2.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Dim clsKeys As New RAclsRAKeys
        Dim bHandled As Boolean = True
        ' A result of 1 acts as OK and 2 acts as cancel. Any other value does nothing.
        Select Case clsKeys.RA_Keys(bHandled, KeyCode, Shift)
            Case 1
                XPSAbschluss1_ButtonOKClick(eventSender, eventArgs)
            Case 2
                XPSAbschluss1_ButtonAbbruchClick(eventSender, eventArgs)
        End Select
    End Sub

    Private Sub frmDocuments_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim xpb As galvolin.ui.XPSAbschluss = XPSAbschluss1
        RARuntime.Instance.RACenterForm(Me, True)
    End Sub

    Private Sub frmDocuments_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Egvp1 must not be used after this point.
        Egvp1.Dispose()
    End Sub

    Private Sub XPSAbschluss1_ButtonOKClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles XPSAbschluss1.ButtonOKClick
        Me.Close()
    End Sub

    Private Sub XPSAbschluss1_ButtonAbbruchClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles XPSAbschluss1.ButtonAbbruchClick
        Me.Close()
    End Sub

    Private Sub WriteAndSendMessageForEGVP()
        ' When DoAction returns False, the form stays open so the user can act again. The three
        ' helpers differ only in the action they pass.
        If Egvp1.DoAction(MessageActions.writeAndSend, "") Then
            Me.Close()
        End If
    End Sub

    Private Sub WriteNotSendMessageForEGVP()
        If Egvp1.DoAction(MessageActions.writeNoSend, "") Then
            Me.Close()
        End If
    End Sub

    Private Sub ZipMessageForEGVP()
        If Egvp1.DoAction(MessageActions.writeZIPNoSend, "") Then
            Me.Close()
        End If
    End Sub


    Private Sub AddAttachments()
        For Each file As KeyValuePair(Of String, EGVPFileInfo) In FileInfoList
            ' Creating a FileInfo does not require the file to exist yet.
            Dim fi As New IO.FileInfo(file.Value.FilePath)
            attachments.Add(fi)
        Next
    End Sub

    ''' <summary>
    ''' The getter returns the initial instance unless a caller replaces it, possibly with Nothing.
    ''' </summary>
    Public Property GBKMessage As GBKMessageInfo
        Get
            Return Me.m_GBKMessage
        End Get
        Set(value As GBKMessageInfo)
            Me.m_GBKMessage = value
        End Set
    End Property
End Class
