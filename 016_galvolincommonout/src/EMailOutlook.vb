Imports System.IO

Imports galvolin.common.out.Exceptions
Imports galvolin.common.ramain

Public Class clsOutlookEMailData
    Public sTo As String
    Public sCC As String
    Public sBCC As String
    Public sFrom As String
    Public sBetreff As String
    Public bDirekt As Boolean
    Public bDeleteAtts As Boolean
    Public arrAtt() As String = Nothing
    Public sBodyFile As String
    Public iHandle As Integer
End Class

Friend Class EMailOutlook
    Implements IEMail
    Implements IDisposable

#Region "Declarations"

    Private oOutlook As Object = Nothing
    Private _MyObject As Boolean = False
    Private oMail As Object = Nothing

    Private Const ERR_NO_MAILITEM As String = "Kein Message-Objekt vorhanden"

    Const olFormatHTML As Integer = 2

    Private _DeleteAttachments As Boolean = False
#End Region

#Region "Integrated in DCOM"
    Property OptBodyAfterSignature As Boolean = False Implements IEMail.OptBodyAfterSignature
    Property OptForcePlainTextBodyToHtml As Boolean = False Implements IEMail.OptForcePlainTextBodyToHtml
#End Region

#Region "IEMail"

#Region "Constructor"

    Public Sub New(OutlookApp As Object)
        MyBase.New()

        ' An injected instance is never marked as ours, so Dispose never quits it.
        If OutlookApp Is Nothing Then Throw New Exception("Es steht kein Outlook-Objekt zur Verfügung")

        oOutlook = OutlookApp

        '27th of march 2011: Somehow creating a new Object will immediately start Outlook! We do not want to start Outlook unless we really want to send an eMail
        'Possible problem later is SendMail(), if the user cancels the send without cleanup then we will end up with a dangling object in an invalid state
        Reset()

    End Sub

    Public Sub New()
        MyBase.New()

        Try
            Try
                ' First attach to a running Outlook. A failure is reported and then falls back
                ' to starting a new one.
                oOutlook = GetObject(, "Outlook.Application")
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
            If oOutlook Is Nothing Then
                Try
                    oOutlook = CreateObject("Outlook.Application")
                    ' Only an instance started here is marked as ours, so Dispose quits
                    ' Outlook only in that case.
                    If oOutlook IsNot Nothing Then _MyObject = True
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                End Try
            End If
        Catch
        End Try

        If oOutlook Is Nothing Then Throw New NoEMailClientAvailableException("Es steht kein Outlook-Objekt zur Verfügung")

        Reset()

        ' This constructor guarantees a mail item exists when it returns.
        If oMail Is Nothing Then Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
    End Sub

#End Region

    Public ReadOnly Property Mailkomponente() As Object Implements IEMail.Mailkomponente
        Get
            Return oOutlook
        End Get
    End Property

    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            Dim bSupport As Boolean = Not String.IsNullOrEmpty(GetOutlookVersion())
            Return bSupport
        End Get
    End Property

    Private Function GetOutlookVersion() As String
        Dim Version As String = String.Empty

        Dim strPath As String = String.Empty

        ' Checks the newest install key first, and the first one found decides the result.
        ' SupportHtmlBody is true only if one of these keys has a Path value.
        If Not RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\16.0\\Outlook\\InstallRoot", "Path", strPath) Then
            If Not RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\15.0\\Outlook\\InstallRoot", "Path", strPath) Then
                If Not RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\14.0\\Outlook\\InstallRoot", "Path", strPath) Then
                    If RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\12.0\\Outlook\\InstallRoot", "Path", strPath) Then Version = "2007"
                Else
                    Version = "2010"
                End If
            Else
                Version = "2013"
            End If
        Else
            Version = "2016"
        End If

        Return Version
    End Function

    Public Sub AddAttachment(strAttachmentFileName As String) Implements IEMail.AddAttachment
        If oMail IsNot Nothing Then
            oMail.Attachments.Add(strAttachmentFileName)

            ' With DeleteAttachments set, the source file is removed right after it is added,
            ' not after sending.
            If _DeleteAttachments Then General.FileSystem.KillFile(strAttachmentFileName, False)
        Else
            Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
        End If
    End Sub

    Public Function AddRecipientBCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        Dim bReturn As Boolean = False
        If oMail IsNot Nothing Then
            ' The first address is assigned as it is, and later ones are joined with "; ", so
            ' the field never starts with a separator.
            If oMail.BCC.ToString() <> String.Empty Then
                oMail.BCC += "; " & EMailAddress
            Else
                oMail.BCC = EMailAddress
            End If
            bReturn = True
        Else
            Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
        End If

        Return bReturn
    End Function

    Public Function AddRecipientCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        Dim bReturn As Boolean = False
        If oMail IsNot Nothing Then
            If oMail.CC.ToString() <> String.Empty Then
                oMail.CC += "; " & EMailAddress
            Else
                oMail.CC = EMailAddress
            End If
            bReturn = True
        Else
            Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
        End If

        Return bReturn
    End Function

    Public Function AddRecipientTo(EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        Dim bReturn As Boolean = False
        If oMail IsNot Nothing Then
            If oMail.To.ToString() <> String.Empty Then
                oMail.To += "; " & EMailAddress
            Else
                oMail.To = EMailAddress
            End If
            bReturn = True
        Else
            Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
        End If

        Return bReturn
    End Function

    Public Sub Logoff() Implements IEMail.Logoff
        'Do nothing for an Outlook session ... no real options for us to control Outlook from this end
    End Sub

    Public Function Logon(hwnd As IntPtr, Optional sUser As String = Nothing, Optional sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        'After creating our Outlook instance there is nothing further we need to do, so return - no error
        Return True
    End Function

    Public Function SendMailDirect(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailDirect
        Return SendMail(strSubject, strBody, False)
    End Function

    Public Function SendMailPopup(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailPopup
        Return SendMail(strSubject, strBody, True)
    End Function

    ''' <summary>
    ''' Drops the current item and creates a new one. If creation fails, oMail stays Nothing and
    ''' every later call throws NoEMailClientAvailableException.
    ''' </summary>
    Sub Reset() Implements IEMail.Reset
        Try
            If oMail IsNot Nothing Then oMail = Nothing
            If oOutlook IsNot Nothing Then
                oMail = oOutlook.CreateItem(0) 'Creates an mail item of type 0: MailItem
            End If
        Catch ex As Exception
            oMail = Nothing
        End Try
    End Sub

    Public Property Importance As Importance Implements IEMail.Importance
        Get
            If oMail IsNot Nothing Then
                Return CType(oMail.Importance, Importance)
            Else
                Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
            End If

        End Get
        Set(value As Importance)
            If oMail IsNot Nothing Then
                oMail.Importance = value
            Else
                Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
            End If
        End Set
    End Property

    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return _DeleteAttachments
        End Get
        Set(value As Boolean)
            _DeleteAttachments = value
        End Set
    End Property

#End Region

    Private Function SendMail(strSubject As String, strBody As String, withdialog As Boolean) As Integer
        Dim iReturn As Integer = 0
        If oMail IsNot Nothing Then
            Try

                Dim bodyfile As String = String.Empty

                'Make sure that Outlook can actually render HTML ...

                If (OptForcePlainTextBodyToHtml OrElse Helper.IsHTML(strBody)) Or strBody.TrimStart().StartsWith("{\rtf") Then
                    oMail.BodyFormat = olFormatHTML
                Else
                    oMail.BodyFormat = 1   'oPlain ist leider nicht strict genug ...Then Digits as 1 as Value of OPlain eingeschrieben
                End If
                ' Getting the inspector makes Outlook add the default signature in the body
                ' format chosen above, so the Body and HTMLBody read further down already hold
                ' it; the before/after signature insertions depend on this order.
                oMail.GetInspector()

                oMail.Subject = strSubject

                'Here we need to check if we aktually have a body or just an attachment ...
                If Not String.IsNullOrEmpty(strBody) Then
                    Help.EA_DeBug("SendMail", "Checking body format", strBody)
                    'If body if HTML string, check if we can use it, or have to work around {Outlook 2000, 2002, 2003 not HTML capable}
                    If Helper.IsHTML(strBody) Then
                        Dim OutlookVersion As String = CStr(oOutlook.Version)
                        'Less than Outlook 2002 (2000 is 9.0) or CDO as mail provider
                        Dim p As Integer = OutlookVersion.IndexOf(".")
                        If p >= 0 Then
                            OutlookVersion = OutlookVersion.RALeft(p)
                        Else
                            OutlookVersion = "0"
                        End If
                        Help.EA_DeBug("SendMail", "Main version = " & OutlookVersion)
                        If OutlookVersion.RAToInteger(0) < 9 Then
                            'Then make an html-file and set the body to a message ^^
                            bodyfile = General.FileSystem.GetTempFile(".htm", "E1")
                            File.WriteAllText(bodyfile, strBody.Trim)
                            '18.4.2005: Add the trimming here because we want to be sure
                            'that the mailbody does not start with a space or a line break as this
                            'results in an empty 1. line in the display although there is an empty line
                            'in the code after <body>
                            'as a link to the complete HTML text.
                            '22.2.2006: add minimal message to body 
                            oMail.Body = "Information wurde als Datei angefügt."
                            ' The position is one past the body text's length, so the
                            ' attachment is placed after the short notice.
                            oMail.Attachments.Add(bodyfile, , CStr(oMail.Body).Length + 1)
                        Else
                            Try
                                oMail.BodyFormat = olFormatHTML
                                Help.EA_DeBug("SendMail", "olFormatHTML")
                                ' The whole HTMLBody is replaced, so the signature added by
                                ' GetInspector is dropped and OptBodyAfterSignature has no
                                ' effect for HTML bodies.
                                oMail.HTMLBody = strBody.Trim()
                            Catch ex As Exception
                                ' If Outlook rejects the HTML body, the same attachment route
                                ' as for old versions is used.
                                bodyfile = General.FileSystem.GetTempFile(".htm", "E2")
                                File.WriteAllText(bodyfile, strBody.Trim)
                                oMail.Body = "Information wurde als Datei angefügt."
                                oMail.Attachments.Add(bodyfile, , CStr(oMail.Body).Length + 1)
                            End Try
                        End If
                    ElseIf strBody.TrimStart().StartsWith("{\rtf") Then
                        oMail.BodyFormat = olFormatHTML
                        ' The converted RTF replaces the whole HTMLBody, signature included.
                        oMail.HTMLBody = Helper.ConvertTextTo(strBody.Trim(), StreamType.HTML)
                        Help.EA_DeBug("SendMail", "olFormatRichText")
                    Else
                        If OptForcePlainTextBodyToHtml Then
                            Help.EA_DeBug("SendMail", "olFormatPlain --> HTML")
                            EMailOutlook.insertTextToOutlookMailItem(oMail, strBody, OptBodyAfterSignature)
                        Else
                            Help.EA_DeBug("SendMail", "olFormatPlain")
                            ' A plain body always starts with at least one space.
                            If strBody.StartsWith(" ") = False Then strBody = " " & strBody
                            If OptBodyAfterSignature Then
                                oMail.Body = oMail.Body + System.Environment.NewLine + strBody
                            Else
                                oMail.Body = strBody + System.Environment.NewLine + oMail.Body
                            End If
                        End If
                    End If
                End If

                If withdialog Then
                    ' Display(False) shows the window without blocking. Reset then drops this
                    ' class's reference while the window stays open for editing.
                    oMail.Display(False)
                Else
                    oMail.Send()
                End If

                ' The temporary body file is deleted only after Send or Display has returned.
                If Not String.IsNullOrEmpty(bodyfile) Then General.FileSystem.KillFile(bodyfile, False)

                'iReturn Stays 0 because we have no way of knowing the result of an Outlook SendMail action ...
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                ' The error is shown and then rethrown, so callers still see the failure.
                Throw
            Finally
                ' Every send, whether it succeeds or fails, leaves a fresh empty item.
                ' Recipients, attachments and importance must therefore be set again for each
                ' message.
                Reset()
            End Try
        Else
            Throw New NoEMailClientAvailableException(ERR_NO_MAILITEM)
        End If

        ' The result is always 0, because Outlook reports no send result.
        Return iReturn
    End Function

    'Fügt  in das im übergebenen HTML-Code sText an der letzten Stelle an die Punkte
    'einfügt, die keine Formatierung besitzen, und die vor dem Bodyende-Tag ("</BODY>")
    'stehen.
    Public Shared Sub insertTextToOutlookMailItem(OlMailItem As Object, sText As String, bAppend As Boolean)
        Try
            ' The values 1, 2 and 3 are plain text, HTML and RTF. Any other format is treated
            ' as plain text.
            Select Case OlMailItem.BodyFormat
                Case 1
                    AddTextToOutlookMailItemPlain(OlMailItem, sText, bAppend)
                Case 2
                    AddTextToOutlookMailItemHTML(OlMailItem, sText, bAppend)
                Case 3
                    AddTextToOutlookMailItemRTF(OlMailItem, sText, bAppend)
                Case Else
                    AddTextToOutlookMailItemPlain(OlMailItem, sText, bAppend)
            End Select
        Catch ex As Exception
            Helper.ErrorMessage(ex)
            ' If insertion fails, the whole body is replaced by the text, which loses the
            ' signature.
            Try
                OlMailItem.Body = sText
            Catch ex2 As Exception
                Helper.ErrorMessage(ex2)
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' bAppend puts the text after the existing body; otherwise it goes before it, separated by
    ''' CRLF.
    ''' </summary>
    Public Shared Sub AddTextToOutlookMailItemPlain(OlMailItem As Object, sText As String, bAppend As Boolean)
        If bAppend Then
            OlMailItem.Body = OlMailItem.Body & vbCrLf & sText
        Else
            OlMailItem.Body = sText & vbCrLf & OlMailItem.Body
        End If
    End Sub

    Public Shared Sub AddTextToOutlookMailItemHTML(OlMailItem As Object, sText As String, bAppend As Boolean)
        Dim iposvbcrlf As Integer = sText.IndexOf(vbCrLf)
        Dim iposvbcr As Integer = sText.IndexOf(vbCr)
        Dim iposvblf As Integer = sText.IndexOf(vbLf)
        Dim iPosTabu As Integer = sText.IndexOf(vbTab)

        Const sBrHTML As String = "<br>"


        Dim lPos As Long, lPos2 As Long
        Dim sTemp As String        'Enthält  den gesamten bereits vorhandenen html-Text.

        '1. das Ende des Bodies (</Body> suchen und Stick davor  einschieben.
        'dafür muss der text HTML-geignet sein

        Dim s As String = Replace(sText, vbCrLf, sBrHTML)
        s = Replace(s, vbCrLf, sBrHTML)
        s = Replace(s, vbCr, sBrHTML)
        s = Replace(s, vbLf, sBrHTML)
        s = Replace(s, vbTab, "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' Tabs become eight non-breaking spaces, and the text is wrapped in a single MsoNormal
        ' paragraph.
        s = "<p class=MsoNormal>" & s & "<o:p></o:p></p>"

        sTemp = OlMailItem.HTMLBody
        If bAppend = True Then
            ' InStrRev compares case-sensitively here, so only a lower-case "</body>" matches.
            ' With sTemp = "ab</body>", lPos is 3 and the result is "ab" & s & "</body>". If
            ' there is no match, the text goes after everything.
            lPos = InStrRev(sTemp, "</body>")
            If lPos > 0 Then
                OlMailItem.HTMLBody = Left$(sTemp, lPos - 1) & s & Right$(sTemp, Len(sTemp) - lPos + 1)
            Else
                OlMailItem.HTMLBody = sTemp & s
            End If
        Else
            ' Inserting before the signature means after the first "</p>". With sTemp =
            ' "<p>a</p>x", lPos is 5, lPos2 is 5 + 4 - 1 = 8, so the result is "<p>a</p>" & s
            ' & "x".
            lPos = InStr(sTemp, "</p>")
            lPos2 = lPos + Len("</p>") - 1

            If lPos > 0 Then
                OlMailItem.HTMLBody = Left$(sTemp, lPos2) & s & Right$(sTemp, Len(sTemp) - lPos2)
            Else
                OlMailItem.HTMLBody = sTemp & s
            End If
        End If
    End Sub

    Public Shared Sub AddTextToOutlookMailItemRTF(OlMailItem As Object, sText As String, bAppend As Boolean)
        Dim lPos As Long, lPos2 As Long
        Dim sTemp As String        'Enthält  den gesamten bereits vorhandenen html-Text.
        Dim s As String

        s = Replace(sText, vbCrLf, "<BR>")
        s = Replace(s, vbCrLf, "<BR>")
        s = "<P DIR=LTR><SPAN LANG=""de"">" & s & "</SPAN></P>"


        ' The item is switched to HTML first, so HTMLBody can be edited.
        OlMailItem.BodyFormat = olFormatHTML
        '1. das Ende des Bodies (</Body> suchen und Stick davor  einschieben.
        'dafür muss der text HTML-geignet sein

        sTemp = OlMailItem.HTMLBody
        If bAppend = True Then
            ' This path looks only for the upper-case tags "</BODY>" and "</P>". If they are
            ' missing, the text is appended at the very end of HTMLBody.
            lPos = InStrRev(sTemp, "</BODY>")
            If lPos > 0 Then
                OlMailItem.HTMLBody = Left(sTemp, lPos - 1) & s & Right(sTemp, Len(sTemp) - lPos + 1)
            Else
                OlMailItem.HTMLBody = sTemp & s
            End If

        Else
            lPos = InStr(sTemp, "</P>")
            lPos2 = lPos + Len("</P>") - 1

            If lPos > 0 Then
                OlMailItem.HTMLBody = Left(sTemp, lPos2) & s & Right(sTemp, Len(sTemp) - lPos2)
            Else
                OlMailItem.HTMLBody = sTemp & s
            End If
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If oMail IsNot Nothing Then oMail = Nothing
                If oOutlook IsNot Nothing Then
                    If _MyObject Then oOutlook.Quit()
                    _MyObject = False
                    oOutlook = Nothing
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose()
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        Me.Dispose()
    End Sub

    Private Sub IEMail_Dispose() Implements IEMail.Dispose
        Me.Dispose()
    End Sub
#End Region
End Class
