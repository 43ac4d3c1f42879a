' Sends e-mail through a COM mail server, created by ProgID and used late-bound, behind the IEMail
' interface. Logon builds a chain of COM objects in a fixed order: the application object, an
' account logged on with the "AUTH" command, the personal outbox archive, and finally a new e-mail
' item in that archive. AddRecipientTo and AddAttachment then fill that item, and Send sets
' subject and body and saves it, with or without the server's dialog. Reset and Dispose drop every
' COM reference, so a new Logon is needed before another message can be built.
Imports Microsoft.Win32
Friend Class EMailTOBIT
    Implements IEMail, IDisposable

    ''' <summary>
    ''' Archive numbers handed to GetSpecialArchive; Logon opens only mDvArchivePersonalOut.
    ''' </summary>
    Private Enum mDVArchiveTypes
        mDvArchiveAddress = 4
        mDvArchiveAutomationState = 14
        mDvArchiveCommon = 2
        mDvArchiveCommonSpam = 17
        mDvArchiveErrorLog = 15
        mDvArchiveFaxBox = 3
        mDvArchiveForms = 8
        mDvArchiveFormsInclude = 11
        mDvArchiveGeneralDelivery = 18
        mDvArchiveGroups = 7
        mDvArchiveJobs = 1000
        mDvArchiveMedia = 16
        mDvArchiveNews = 9
        mDvArchivePersonal = 100
        mDvArchivePersonalAccessLog = 115
        mDvArchivePersonalAddress = 106
        mDvArchivePersonalCalendar = 107
        mDvArchivePersonalContacts = 104
        mDvArchivePersonalDrafts = 105
        mDvArchivePersonalIn = 101
        mDvArchivePersonalLinks = 110
        mDvArchivePersonalOut = 102
        mDvArchivePersonalPortal = 113
        mDvArchivePersonalReminder = 108
        mDvArchivePersonalSpam = 116
        mDvArchivePersonalTemplate = 111
        mDvArchivePersonalTextModules = 103
        mDvArchivePersonalToDo = 109
        mDvArchivePersonalTrash = 112
        mDvArchivePersonalTV = 114
        mDvArchiveRoot = 0
        mDvArchiveStyles = 13
        mDvArchiveTemplate = 10
        mDvArchiveTextModules = 5
        mDvArchiveTVIndex = 12
        mDvArchiveUserRoot = 1
        mDvArchiveWeb = 6
    End Enum

    ''' <summary>
    ''' Address kind passed as the third argument of Recipients.Add; AddRecipientTo always uses
    ''' mDvAddressEMail.
    ''' </summary>
    Private Enum mDvAddressTypes
        mDvAddressEMail = 0
        mDvAddressFax = 1
        mDvAddressVoice = 2
        mDvAddressSMS = 3
    End Enum

    ''' <summary>
    ''' Item kinds for NewItem; Logon requests mDvEMailItem.
    ''' </summary>
    Private Enum mDvItemTypes
        mDvAddressItem = 1
        mDvAudioItem = 10
        mDvCalendarItem = 7
        mDvEMailItem = 2
        mDvFaxItem = 3
        mDvLinkItem = 8
        mDvSMSItem = 4
        mDvTaskItem = 12
        mDvTMailItem = 6
        mDvTVProgrammItem = 11
        mDvUnknownItem = 0
        mDvVideoItem = 9
        mDvVoiceItem = 5
    End Enum


    ''' <summary>
    ''' Late-bound COM objects, each obtained from the one above it; Logon sets all four and Reset
    ''' clears them together.
    ''' </summary>
    Private oTOBITApplication As Object
    Private oTOBITAccount As Object
    Private oTobitArchive As Object
    Private oEMail As Object
    ''' <summary>
    ''' Set by AddAttachment so Send knows to save the attachment collection before the item; only
    ''' Reset clears it again.
    ''' </summary>
    Private _HasAttachments As Boolean
    Public Property OptBodyAfterSignature As Boolean = False Implements IEMail.OptBodyAfterSignature
    Public Property OptForcePlainTextBodyToHtml As Boolean = False Implements IEMail.OptForcePlainTextBodyToHtml

    ''' <summary>
    ''' Stellt fest, ob der OS TOBIT als Standardmailclient eingestellt ist.
    ''' </summary>
    ''' <returns>True, wenn TOBIT der Standardmailclient ist, sonst false</returns>
    Public Shared Function IsTobitStandardEMailClient() As Boolean
        ' RAclsRegistry is queried with Company "Clients" and ProductName "Mail", machine-wide
        ' first, and per-user only when the machine value is empty.
        Dim value As String = String.Empty
        Dim reg As New ramain.RAclsRegistry With {.Company = "Clients", .ProductName = "Mail"}
        reg.QueryMachineInformationString("", "", value)
        If String.IsNullOrEmpty(value) Then
            reg.QueryUserInformationString("", "", value)
        End If
        reg = Nothing
        ' String.Contains is case-sensitive, so a value containing only "Tobit" does not match;
        ' just the lowercase "tobit" counts.
        Return ramain.RANoNothing(value).Trim.Contains("tobit")
    End Function

    Public ReadOnly Property Mailkomponente() As Object Implements IEMail.Mailkomponente
        Get
            ' Nothing until Logon has created the account, and Nothing again after Reset.
            Return oTOBITAccount
        End Get
    End Property

    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            Return True
        End Get
    End Property

    Public Sub AddAttachment(ByVal strAttachmentFileName As String) Implements IEMail.AddAttachment
        ' Ignored without an error when Logon has not created an item.
        If Not oEMail Is Nothing Then
            oEMail.Attachments.Add(strAttachmentFileName)
            _HasAttachments = True
        End If
    End Sub

    Public Function AddRecipientBCC(ByVal EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        Return Nothing
    End Function
    Public Function AddRecipientCC(ByVal EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        Return Nothing
    End Function

    Public Function AddRecipientTo(ByVal EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        ' Adds the address as both display name and address and returns True. Returns False after
        ' reporting when the COM call throws, and also False (Nothing as Boolean) when there is no
        ' item or the address is null or empty.
        If Not oEMail Is Nothing Then
            If Not String.IsNullOrEmpty(EMailAddress) Then
                Try
                    oEMail.Recipients.Add(EMailAddress, EMailAddress, mDvAddressTypes.mDvAddressEMail)
                    Return True
                Catch ex As Exception
                    ex.ErrorMessage(True)
                    Return False
                End Try
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' erhält die "Wichtigkeit" der E-Mail 
    ''' </summary>
    ''' <value>Eine Aufzählung welche die Wichtigkeit festlegt</value>
    ''' <returns>vom Typ <see cref="Importance" /> welches die Wichtigkeit anzeigt</returns>
    Public Property Importance As Importance Implements IEMail.Importance
        Get
            Return Importance.Normal
        End Get
        Set(value As Importance)
            'keine Implementierung vorhanden
        End Set
    End Property

    Public Sub Logoff() Implements IEMail.Logoff
        If Not oTOBITAccount Is Nothing Then
            ' Ends the COM session but keeps all references; Reset is what clears them.
            oTOBITAccount.Logoff()
        End If
    End Sub

    Public Function Logon(ByVal hwnd As IntPtr, Optional ByVal sUser As String = Nothing, Optional ByVal sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        ' Each helper reports and rethrows, so a failure anywhere in the chain lands here, and
        ' Reset discards the partly built objects.
        Try
            Create_TOBIT_Application_Object()
            Create_TOBIT_Account_Object_AND_Logon(, , , , , "AUTH")
            open_TOBIT_Archive(mDVArchiveTypes.mDvArchivePersonalOut)
        Catch ex As Exception
            Reset()
            Return False
        End Try
        ' Creates the e-mail item in the opened outbox archive; Send later fills and saves this
        ' object.
        oEMail = oTobitArchive.NewItem(mDvItemTypes.mDvEMailItem)
        Return True
    End Function

    Private Sub Create_TOBIT_Application_Object()
        Try
            ' An existing application object is reused, so repeating Logon without Reset does not
            ' create another one.
            If oTOBITApplication Is Nothing Then
                oTOBITApplication = CreateObject("DVOBJAPILib.DvISEAPI")
            End If
        Catch ex As Exception
            ex.ErrorMessage(False)
            Throw
        End Try
    End Sub

    Private Sub Create_TOBIT_Account_Object_AND_Logon(Optional ByVal sServer As String = "", Optional ByVal sUser As String = "", Optional ByVal sPassword As String = "", Optional ByVal sProfile As String = "", Optional ByVal sDCtl As String = "", Optional ByVal sCmd As String = "")
        Try
            If Not oTOBITApplication Is Nothing Then
                ' An existing account is kept. Of the parameters, only sServer and sCmd reach the
                ' COM Logon call, and Logon passes "AUTH" as sCmd.
                If oTOBITAccount Is Nothing Then
                    oTOBITAccount = oTOBITApplication.Logon(sServer, , , , , sCmd)
                End If
            End If
        Catch ex As Exception
            ex.ErrorMessage(False)
            Throw
        End Try
    End Sub

    Private Sub open_TOBIT_Archive(ByVal lArchiveType As mDVArchiveTypes)
        Try
            If Not oTOBITApplication Is Nothing Then
                If Not oTOBITAccount Is Nothing Then
                    ' The old archive is dropped first, so if the lookup throws, the field is left
                    ' as Nothing rather than as the previous archive.
                    oTobitArchive = Nothing
                    oTobitArchive = oTOBITAccount.GetSpecialArchive(lArchiveType)
                End If
            End If
        Catch ex As Exception
            ex.ErrorMessage(False)
            Throw
        End Try
    End Sub

    Public Sub Reset() Implements IEMail.Reset
        ' Only releases references and clears the attachment flag; it does not call Logoff.
        oTobitArchive = Nothing
        oTOBITAccount = Nothing
        oTOBITApplication = Nothing
        oEMail = Nothing
        _HasAttachments = False
    End Sub

    Public Function SendMailDirect(ByVal strSubject As String, ByVal strBody As String) As Integer Implements IEMail.SendMailDirect
        Return Send(strSubject, strBody, False)
    End Function

    Public Function SendMailPopup(ByVal strSubject As String, ByVal strBody As String) As Integer Implements IEMail.SendMailPopup
        Return Send(strSubject, strBody, True)
    End Function

    ''' <summary>
    ''' Fills the item created by Logon and saves it, passing 1 as the second Save argument when
    ''' withdialog is True and 0 otherwise. No value is returned explicitly, so the Integer result
    ''' is 0. Exceptions are reported and then rethrown to the caller.
    ''' </summary>
    Public Function Send(ByVal strSubject As String, ByVal strBody As String, ByVal withdialog As Boolean) As Integer
        Try
            If Not oEMail Is Nothing Then
                With oEMail
                    .Subject = strSubject

                    ' A null body leaves the item's body as it was; otherwise exactly one of the
                    ' three branches sets it.
                    If strBody IsNot Nothing Then

                        ' HTML is stored trimmed. Text that starts with "{\rtf" after trimming is
                        ' converted to HTML by Helper.ConvertTextTo, so "  {\rtf1 x}" takes the
                        ' conversion branch. Anything else is stored as untrimmed plain text.
                        If Helper.IsHTML(strBody) Then
                            .BodyText.HTMLText = strBody.Trim
                        ElseIf strBody.Trim.StartsWith("{\rtf") Then
                            .BodyText.HTMLText = Helper.ConvertTextTo(strBody, StreamType.HTML)
                        Else
                            .BodyText.PlainText = strBody
                        End If
                    End If

                    ' The attachment collection is saved before the item itself, and only when
                    ' AddAttachment has added at least one file.
                    If _HasAttachments Then
                        .Attachments.Save()
                    End If
                    .Save(, If(withdialog, 1, 0))
                End With
                ' Shown after Save, and only when an item existed to be saved.
                RARuntime.Instance.RAMsgBoxEx("Ihre E-Mail wurde im Ausgangsordner des David InfoCenters gespeichert.", MsgBoxStyle.Information, "", "", 0)
            End If
        Catch ex As Exception
            ex.ErrorMessage(True)
            Throw
        End Try
    End Function

    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return Nothing
        End Get
        Set(value As Boolean)
            'da der ostobit keinen "closed" Event triggerd können wir schlecht aufräumen
        End Set
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' So erkennen Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue turns repeated Dispose calls into no-ops; Reset runs only on the explicit
        ' Dispose path.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Reset()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose, IEMail.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
