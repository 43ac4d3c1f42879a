' Recipients and attachment paths collect in lists until Send copies them into unmanaged
' MapiRecipDesc and MapiFileDesc arrays. Send then points a MapiMessage at those arrays and hands
' it to MAPISendMail, and the arrays live only for that call. SendMailPopup and SendMailDirect
' differ only in the flags they pass. Logon only stores the window handle that parents MAPI's
' windows, and Logoff clears it. The lists keep growing across several sends until Reset or
' Dispose clears them.
Imports System.Runtime.InteropServices

''' <summary>
''' Mail back end over Simple MAPI (mapi32.dll MAPISendMail): the default mail program of the
''' machine sends the message, with a dialog (SendMailPopup) or without (SendMailDirect). The result
''' is the MAPI code (0 = success).
''' </summary>
Friend Class EMailMAPI
    Implements IEMail, IDisposable

    ''' <summary>
    ''' Flag values of Simple MAPI: MAPI_LOGON_UI lets MAPI show a logon dialog when one is needed,
    ''' and MAPI_DIALOG shows the compose window. The three recipient classes mark To, Cc and Bcc.
    ''' </summary>
    Private Const MAPI_LOGON_UI As Integer = &H1
    Private Const MAPI_DIALOG As Integer = &H8
    Private Const MAPI_TO As Integer = 1
    Private Const MAPI_CC As Integer = 2
    Private Const MAPI_BCC As Integer = 3

    ''' <summary>
    ''' The marshaler copies fields in declaration order with Ansi strings, so order and types must
    ''' match the native MapiMessage layout; reordering or adding a field breaks the call. As a
    ''' class passed ByVal, it reaches MAPISendMail as a pointer to the record.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiMessage
        Public reserved As Integer
        Public subject As String
        Public noteText As String
        Public messageType As String
        Public dateReceived As String
        Public conversationID As String
        Public flags As Integer
        Public originator As IntPtr
        Public recipCount As Integer
        Public recips As IntPtr
        Public fileCount As Integer
        Public files As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiRecipDesc
        Public reserved As Integer
        Public recipClass As Integer
        Public name As String
        Public address As String
        Public eIDSize As Integer
        Public entryID As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiFileDesc
        Public reserved As Integer
        Public flags As Integer
        Public position As Integer
        Public path As String
        Public name As String
        Public type As IntPtr
    End Class

    <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)>
    Private Shared Function MAPISendMail(ByVal sess As IntPtr, ByVal hwnd As IntPtr, ByVal message As MapiMessage, ByVal flg As Integer, ByVal rsv As Integer) As Integer
    End Function

    ''' <summary>
    ''' _recipients holds finished MapiRecipDesc records, while _attachments holds only paths, which
    ''' become MapiFileDesc records at send time.
    ''' </summary>
    Private ReadOnly _recipients As New List(Of MapiRecipDesc)
    Private ReadOnly _attachments As New List(Of String)
    Private _hwnd As IntPtr = IntPtr.Zero

    Public Property Importance As Importance = Importance.Normal Implements IEMail.Importance
    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
    Public Property OptBodyAfterSignature As Boolean Implements IEMail.OptBodyAfterSignature
    Public Property OptForcePlainTextBodyToHtml As Boolean Implements IEMail.OptForcePlainTextBodyToHtml

    Public ReadOnly Property Mailkomponente As Object Implements IEMail.Mailkomponente
        Get
            Return Me
        End Get
    End Property

    ''' <summary>Simple MAPI sends plain text only.</summary>
    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            Return False
        End Get
    End Property

    Private Function AddRecipient(ByVal address As String, ByVal recipClass As Integer) As Boolean
        If String.IsNullOrWhiteSpace(address) Then Return False
        ' The address is also used as the display name, and the "SMTP:" prefix marks its address
        ' type for MAPI. Blank input adds nothing and returns False.
        _recipients.Add(New MapiRecipDesc With {.recipClass = recipClass, .name = address, .address = "SMTP:" & address})
        Return True
    End Function

    Public Function AddRecipientTo(ByVal EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        Return AddRecipient(EMailAddress, MAPI_TO)
    End Function

    Public Function AddRecipientCC(ByVal EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        Return AddRecipient(EMailAddress, MAPI_CC)
    End Function

    Public Function AddRecipientBCC(ByVal EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        Return AddRecipient(EMailAddress, MAPI_BCC)
    End Function

    Public Sub AddAttachment(ByVal strAttachmentFileName As String) Implements IEMail.AddAttachment
        ' Null or empty paths are dropped without notice; whether the file exists is not checked
        ' here.
        If Not String.IsNullOrEmpty(strAttachmentFileName) Then _attachments.Add(strAttachmentFileName)
    End Sub

    Public Function SendMailPopup(ByVal strSubject As String, ByVal strBody As String) As Integer Implements IEMail.SendMailPopup
        ' With both flags the user sees the message in the mail program and may edit it before it
        ' is sent.
        Return Send(strSubject, strBody, MAPI_DIALOG Or MAPI_LOGON_UI)
    End Function

    Public Function SendMailDirect(ByVal strSubject As String, ByVal strBody As String) As Integer Implements IEMail.SendMailDirect
        ' Without MAPI_DIALOG no compose window opens, though a logon dialog may still appear.
        Return Send(strSubject, strBody, MAPI_LOGON_UI)
    End Function

    ''' <summary>Builds the unmanaged recipient and file arrays, calls MAPISendMail and frees them again.</summary>
    Private Function Send(ByVal subject As String, ByVal body As String, ByVal flags As Integer) As Integer
        Dim msg As New MapiMessage With {.subject = subject, .noteText = body}
        ' Every AllocHGlobal block of this call is recorded here, so the Finally frees all of them
        ' even when MAPISendMail throws.
        Dim allocated As New List(Of IntPtr)
        Try
            msg.recipCount = _recipients.Count
            msg.recips = ToArray(_recipients, allocated)
            ' Position -1 tells MAPI not to place the attachment inside the body text; the file
            ' name without its folder is what the recipient sees.
            Dim files = _attachments.Select(Function(f) New MapiFileDesc With {.position = -1, .path = f, .name = IO.Path.GetFileName(f)}).ToList()
            msg.fileCount = files.Count
            msg.files = ToArray(files, allocated)
            ' A zero session handle makes MAPI log on for this one call only; _hwnd from Logon
            ' becomes the parent of its windows.
            Dim result = MAPISendMail(IntPtr.Zero, _hwnd, msg, flags, 0)
            ' Attachment files are deleted only on success (0) and stay on disk on failure or
            ' cancel. The lists are not cleared here.
            If result = 0 AndAlso DeleteAttachments Then
                For Each f In _attachments
                    General.FileSystem.KillFile(f, False)
                Next
            End If
            Return result
        Finally
            For Each p In allocated
                Marshal.FreeHGlobal(p)
            Next
        End Try
    End Function

    Private Shared Function ToArray(Of T)(ByVal items As List(Of T), ByVal allocated As List(Of IntPtr)) As IntPtr
        ' An empty list gives a null pointer, which matches the zero count stored beside it.
        If items.Count = 0 Then Return IntPtr.Zero
        Dim size = Marshal.SizeOf(GetType(T))
        ' All records go into one contiguous block, for example three records of size s at offsets
        ' 0, s and 2s.
        Dim block = Marshal.AllocHGlobal(size * items.Count)
        allocated.Add(block)
        For i = 0 To items.Count - 1
            Marshal.StructureToPtr(items(i), block + i * size, False)
        Next
        Return block
    End Function

    Public Function Logon(ByVal hwnd As IntPtr, Optional ByVal sUser As String = Nothing, Optional ByVal sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        ' Only the window handle is kept, and the result is always True.
        _hwnd = hwnd
        Return True
    End Function

    Public Sub Logoff() Implements IEMail.Logoff
        _hwnd = IntPtr.Zero
    End Sub

    Public Sub Reset() Implements IEMail.Reset
        _recipients.Clear()
        _attachments.Clear()
    End Sub

    Public Sub Dispose() Implements IEMail.Dispose, IDisposable.Dispose
        Reset()
    End Sub
End Class
