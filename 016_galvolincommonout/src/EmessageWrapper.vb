' Wraps a mail message type from an external library, reached by reflection, so that a message can
' be exported as HTML with a header block, have its attachments extracted, be split from or merged
' with attachment files, and have its header fields written as an ISO-8859-1 XML envelope. An
' instance holds one loaded message for its instance methods and releases it on Dispose, while the
' shared methods load a message per call inside a Using block. To build the header,
' AddEMessageHeader calls GetEMessageHeaderHtml, which fills {tag} placeholders in a resource
' template through ReplaceItem. A tag without a value has its whole <!-- tag --> ... <!-- /tag -->
' region removed; otherwise only those two markers are dropped. extractToEPFConvention chains the
' steps into one folder, and the nested private classes forward each call by name through
' NetReflection.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Instance members work on the one message held in _emessage; the shared members take file paths
''' and never read that field.
''' </summary>
Public Class EMessageWrapper
    Implements IDisposable
    ' Fields
    Private _emessage As EMessage

    ''' <summary>
    ''' Lets Dispose release the wrapped message only on its first call.
    ''' </summary>
    Private disposedValue As Boolean = False

    ' Methods
    Public Sub New(ByVal sInputFile As String)
        ' False is passed as loadOnlyHeader, so the full message with body and attachments is
        ' loaded; extractIsoXMLFrom is the only caller that passes True.
        Me._emessage = EMessage.LoadEMessage(sInputFile, False)
    End Sub


    Public Sub New()
        ' Uses the library's parameterless constructor, so later extract calls act on an empty
        ' message.
        Me._emessage = New EMessage
    End Sub

    ''' <summary>
    ''' Passes straight through; the result is Nothing if the library returns anything other than a
    ''' List(Of String), because the nested wrapper uses TryCast.
    ''' </summary>
    Public Function ExtractHTML(ByVal htmlFile As String, ByVal imageSubDirectory As String, ByVal extractTextAsHtmlIfHtmlIsMissing As Boolean) As List(Of String)
        Return Me._emessage.ExtractHTML(htmlFile, imageSubDirectory, extractTextAsHtmlIfHtmlIsMissing)
    End Function

    ''' <summary>
    ''' Extracts the HTML first and then inserts the message header into the first file of the
    ''' returned list.
    ''' </summary>
    Public Function ExtractHTML(htmlFile As String, imageSubDirectory As String, extractTextAsHtmlIfHtmlIsMissing As Boolean, AddMessageHeader As Boolean) As List(Of String)
        'Extract Html File from EMessage
        Dim htmlFilesExtracted As List(Of String) = Me._emessage.ExtractHTML(htmlFile, imageSubDirectory, extractTextAsHtmlIfHtmlIsMissing)

        ' The header is added only when at least one file came back; a Nothing or empty list is
        ' returned unchanged. Because the list item is passed ByRef, a temp path chosen inside
        ' AddEMessageHeader is written back into the list's first entry.
        If htmlFilesExtracted IsNot Nothing AndAlso htmlFilesExtracted.Count > 0 Then
            'add emessage header
            AddEMessageHeader(Me._emessage, htmlFilesExtracted.Item(0))
        End If

        Return htmlFilesExtracted
    End Function


    ''' <summary>
    ''' Loads the target HTML, or a resource template when the file is missing. It inserts the
    ''' header right after the '&gt;' of the opening body tag, or, when no body tag is found, puts
    ''' the whole original HTML into the template's Message slot. The result is then written back.
    ''' </summary>
    Private Shared Sub AddEMessageHeader(emessage As EMessage, ByRef htmlFileToModify As String)
        'load data from input
        Dim html As String = Nothing
        ' Used only when the file is missing; an existing file's detected encoding replaces it.
        Dim encoding As Encoding = Encoding.Default

        If File.Exists(htmlFileToModify) Then
            ' The detected encoding is kept so the file is rewritten in the same encoding it was
            ' read in.
            encoding = Helper.GetFileTextEncoding(htmlFileToModify)
            html = File.ReadAllText(htmlFileToModify, encoding)
        Else
            'create empty file
            htmlFileToModify = General.FileSystem.GetTempFile(".html", "AH")
            html = My.Resources.EmptyHTML
        End If

        'identify <body>-tag. If body is yet present in file, we add the eMessage header at this position
        Dim i As Integer = html.IndexOf("<body", StringComparison.OrdinalIgnoreCase)

        ' A body tag found at index 0 fails this test and takes the wrapping branch below.
        ' Example: for "<html><body class=x>text", "<body" is at 6 and '>' at 19; i becomes 20, so
        ' the header goes directly before "text".
        If i > 0 Then
            ' Searching for '>' from the tag start skips over any attributes in the body tag.
            i = html.IndexOf(">", i, StringComparison.OrdinalIgnoreCase)

            If i > 0 Then
                Dim eMessageHeader As String = GetEMessageHeaderHtml(emessage, True)
                ' The inner-body header drops its Message slot entirely, because the original body
                ' content already follows the insertion point.
                eMessageHeader = ReplaceItem(eMessageHeader, "Message", Nothing)

                i += 1
                html = html.Insert(i, eMessageHeader)
            End If
        Else
            'html-file seems to be incomplete. just add header and append the original html
            html = ReplaceItem(GetEMessageHeaderHtml(emessage, False), "Message", html, True)
        End If

        'save output
        If encoding IsNot Nothing Then
            ' Without a detected encoding, the framework default of UTF-8 is used.
            File.WriteAllText(htmlFileToModify, html, encoding)
        Else
            File.WriteAllText(htmlFileToModify, html)
        End If
    End Sub

    ''' <summary>
    ''' Builds the header HTML from the resource template. When eMessageHeaderInnerBodyOnly is set,
    ''' the template is cut to the text between its first &lt;body&gt; and last &lt;/body&gt;. It
    ''' then fills receiving account, subject, sender, reference, date, recipient, cc and attachment
    ''' slots, and removes the section of any slot whose value is empty.
    ''' </summary>
    Private Shared Function GetEMessageHeaderHtml(emessage As EMessage, eMessageHeaderInnerBodyOnly As Boolean) As String
        clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "start")
        'load reference header as HTML-Template from resources
        Dim listSepararator As String = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator & " "
        Dim eMessageHeader As String = My.Resources.emessageHeader

        If eMessageHeaderInnerBodyOnly Then
            ' This is an exact, case-sensitive match for "<body>", so the template must contain
            ' that tag without attributes.
            Dim posOfFirstBody As Integer = eMessageHeader.IndexOf("<body>") + "<body>".Length
            Dim posOfLastBody As Integer = eMessageHeader.LastIndexOf("</body>")
            eMessageHeader = eMessageHeader.Substring(posOfFirstBody, posOfLastBody - posOfFirstBody)
        End If

        'gather data
        Dim fromAddress As String = emessage.GetFromAddress(False, True)
        ' By parameter order this asks for no cc, no bcc and no lowercasing, with display names
        ' included.
        Dim toAddresses As List(Of String) = emessage.GetRecipientAddresses(False, False, False, True)
        ' Passing True for cc makes the call return the to-recipients as well, which is why the
        ' Except below is needed. Example: to {a, b} and this result {a, b, c, c} leave {c}, since
        ' Except also drops duplicates.
        Dim ccAddresses As IEnumerable(Of String) = emessage.GetRecipientAddresses(True, False, False, True)

        If toAddresses IsNot Nothing AndAlso toAddresses.Count > 0 Then
            ' Except is deferred; the query runs only when ReplaceItem counts and joins it.
            ccAddresses = ccAddresses.Except(toAddresses)
        End If

        Dim attachmentNames As List(Of String) = emessage.GetAttachmentNames()
        ' Missing subjects fall back to a fixed placeholder text rather than removing the Subject
        ' section.
        Dim subject As String = emessage.Get("_Subject", "<Ohne Betreff>")
        Dim fromreference As String = emessage.Get("FromReference", "")
        Dim dateReceived As DateTime = Date.MinValue

        ' A runtime setting picks the date strategy. This branch takes the first date that is not
        ' MinValue, trying _Date, then DateReceived, then DateCreated, then DateSent.
        If galvolin.common.ramain.RARuntime.Instance.RADat(684).Contains("#-79723") Then
            Dim dateCreated As DateTime = emessage.Get("_Date", DateTime.MinValue)

            clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "init dateCreated: " & dateCreated.ToString())

            If dateCreated = Date.MinValue Then
                dateCreated = emessage.Get("DateReceived", DateTime.MinValue)

                clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "dateCreated from DateReceived-Property: " & dateCreated.ToString())

                If dateCreated = Date.MinValue Then
                    dateCreated = emessage.Get("DateCreated", DateTime.MinValue)
                    clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "dateCreated from DateCreated-Property: " & dateCreated.ToString())

                    If dateCreated = Date.MinValue Then
                        dateCreated = emessage.Get("DateSent", DateTime.MinValue)
                        clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "dateCreated from DateSent-Property: " & dateCreated.ToString())
                    End If
                End If
            End If

            'mit Timesychro
            dateCreated = emessage.GetDateReceivedOnServer(dateCreated)
            clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "dateCreated from GetDateReceivedOnServer: " & dateCreated.ToString())
            dateReceived = dateCreated
        Else
            ' The other branch reads all three dates up front and prefers the later of
            ' DateReceived and DateSent.
            Dim dateCreated As DateTime = emessage.Get("_Date", DateTime.MinValue)
            Dim dateSent As DateTime = emessage.Get("DateSent", DateTime.MinValue)
            Dim dateReceived1 As DateTime = emessage.Get("DateReceived", DateTime.MinValue)
            Dim date2use As DateTime

            clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "dateReceived from DateReceived-Property: " & dateReceived1.ToString())
            ' IIf evaluates both arguments and returns Object, hence the CDate. Example: sent at
            ' 10:00 and received at 10:02 gives 10:02.
            date2use = CDate(IIf(dateReceived1 > dateSent, dateReceived1, dateSent))

            'check if plausible
            date2use = emessage.GetDateReceivedOnServer(date2use)
            clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "date2Use-(GetDateReceivedOnServer): " & date2use.ToString())

            ' _Date is used only if the server lookup still yields MinValue.
            If date2use <= Date.MinValue Then
                date2use = dateCreated
            End If

            dateReceived = date2use
        End If

        ' Both branches pass through this same lookup again, with the chosen date as its argument.
        dateReceived = emessage.GetDateReceivedOnServer(dateReceived)
        clsDebug.Monitor("EMEssageWrapper.GetEMEssageHeaderHtml", NameOf(EMessageWrapper), "final date2Use: " & dateReceived.ToString())


        ' The receiving account falls back to the message's _To value when it is empty.
        Dim receivingAccount As String = emessage.Get("ReceivingAccount", "")

        If String.IsNullOrEmpty(receivingAccount) Then
            receivingAccount = emessage.Get("_To", "")
        End If

        ' The tag names must match the placeholders in the resource template exactly, for example
        ' {Titel} for the receiving account and {Akte} for the reference.
        eMessageHeader = ReplaceItem(eMessageHeader, "Titel", receivingAccount)
        eMessageHeader = ReplaceItem(eMessageHeader, "Subject", subject)
        eMessageHeader = ReplaceItem(eMessageHeader, "Sender", fromAddress)
        eMessageHeader = ReplaceItem(eMessageHeader, "Akte", fromreference)

        ' MinValue counts as "no date" and removes the Date section; otherwise the date is written
        ' as two-digit day and month, a four-digit year and 24-hour time, followed by " Uhr".
        eMessageHeader = ReplaceItem(eMessageHeader, "Date", If(dateReceived = Date.MinValue, Nothing, dateReceived.ToString("dd.MM.yyyy, HH:mm") & " Uhr"))
        ' The list overload removes the section when the list is Nothing or empty, so an
        ' all-cc-free message loses its cc block.
        eMessageHeader = ReplaceItem(eMessageHeader, listSepararator, "receipients", toAddresses)
        eMessageHeader = ReplaceItem(eMessageHeader, listSepararator, "receipientsCc", ccAddresses)
        eMessageHeader = ReplaceItem(eMessageHeader, listSepararator, "attachments", attachmentNames)
        Return eMessageHeader
    End Function

    ''' <summary>
    ''' Replaces every {tag} with the XML-escaped value and turns each "&amp;#13;&amp;#10;" pair in
    ''' the escaped text into "&lt;br /&gt;", so that line breaks survive in HTML. An empty or
    ''' Nothing value removes the tag's whole commented section instead.
    ''' </summary>
    Friend Shared Function ReplaceItem(emessageHeader As String, tag As String, value As String, Optional suppressEncodeValue As Boolean = False) As String
        Dim htmlModified As String = Nothing

        If String.IsNullOrEmpty(value) Then
            htmlModified = RemoveItemFromHeader(emessageHeader, tag)
        Else
            ' Escaping is skipped only for values that are already HTML, such as the original body
            ' wrapped into the Message slot.
            If Not suppressEncodeValue Then value = Helper.ToXML(value)

            htmlModified = emessageHeader.Replace("{" + tag + "}", value.Replace("&#13;&#10;", "<br />"))
            ' RemoveCommentTag takes its text ByRef, so htmlModified is updated in place; the
            ' section's content stays and only its markers go.
            RemoveCommentTag(htmlModified, tag)
        End If

        Return htmlModified
    End Function

    ''' <summary>
    ''' Joins the escaped entries with the separator and puts the result in place of {tag}. Example:
    ''' {"x", "y"} with "; " gives "x; y".
    ''' </summary>
    Friend Shared Function ReplaceItem(emessageHeader As String, separator As String, tag As String, value As IEnumerable(Of String)) As String
        Dim htmlModified As String = Nothing

        ' Count on the IEnumerable enumerates it, which is where a deferred Except query actually
        ' runs.
        If value Is Nothing OrElse value.Count = 0 Then
            htmlModified = RemoveItemFromHeader(emessageHeader, tag)
        Else
            htmlModified = emessageHeader.Replace("{" + tag + "}", String.Join(separator, ToHtml(value)))
            RemoveCommentTag(htmlModified, tag)
        End If

        Return htmlModified
    End Function

    ''' <summary>
    ''' Escapes each entry on its own, so the separator added by String.Join is never escaped.
    ''' </summary>
    Private Overloads Shared Function ToHtml(col As IEnumerable(Of String)) As String()
        Dim singleList As New List(Of String)

        For Each entry As String In col
            singleList.Add(Helper.ToXML(entry))
        Next

        Return singleList.ToArray()
    End Function


    ''' <summary>
    ''' Loads the full message from the file and delegates to the private overload. The path is
    ''' ByVal here, so a temp-file substitution is not passed back.
    ''' </summary>
    Public Shared Sub AddEMessageHeader(sourceEMessageFile As String, htmlFileToModify As String)
        AddEMessageHeader(EMessage.LoadEMessage(sourceEMessageFile, False), htmlFileToModify)
    End Sub

    ''' <summary>
    ''' The markers must have exactly one space on each side of the tag name, as in "&lt;!-- Date
    ''' --&gt;" and "&lt;!-- /Date --&gt;"; every occurrence of both is removed.
    ''' </summary>
    Private Overloads Shared Sub RemoveCommentTag(ByRef emessageHeader As String, tag As String)
        Dim openingTag As String = $"<!-- {tag} -->"
        Dim closingTag As String = $"<!-- /{tag} -->"

        emessageHeader = emessageHeader.Replace(openingTag, "")
        emessageHeader = emessageHeader.Replace(closingTag, "")
    End Sub

    ''' <summary>
    ''' Cuts from the first opening marker through the end of the next closing marker, removing the
    ''' labels and the placeholder in between. Text without the opening marker is returned
    ''' unchanged.
    ''' </summary>
    Private Overloads Shared Function RemoveItemFromHeader(ByRef emessageHeader As String, tag As String) As String
        Dim htmlModified As String = emessageHeader
        Dim closingTagString As String = $"<!-- /{tag} -->"
        Dim i As Integer = htmlModified.IndexOf($"<!-- {tag} -->")

        If i >= 0 Then
            Dim j As Integer = htmlModified.IndexOf(closingTagString, i)
            htmlModified = htmlModified.Remove(i, j - i + closingTagString.Length)
        End If

        Return htmlModified
    End Function

    ''' <summary>
    ''' Forwards to the wrapped message; the list returned is the library's own result.
    ''' </summary>
    Public Function ExtractAttachments(ByVal path As String) As List(Of String)
        Return Me._emessage.ExtractAttachments(path)
    End Function


    ''' <summary>
    ''' Writes the message to the destination with overwrite set and, by the parameter name, with
    ''' its attachments cleared, keeping only the main message.
    ''' </summary>
    Public Shared Sub ExtractMessageFromEMessage(ByVal emessageFileSource As String, ByVal mainMessageEmessageFileDestination As String)
        Using eMSG As EMessage = EMessage.LoadEMessage(emessageFileSource, False)
            eMSG.ToFile(mainMessageEmessageFileDestination, True, True)
        End Using
    End Sub
    ''' <summary>
    ''' Loads the main message, appends one attachment built from each file path, and saves the
    ''' result to the destination with overwrite set.
    ''' </summary>
    Public Shared Sub MergeEMessage(ByVal mainMessageEmessageFileSource As String, ByVal attachmentFiles() As String, ByVal destinationEMessageFile As String)
        Using eMSG As EMessage = EMessage.LoadEMessage(mainMessageEmessageFileSource, False)
            'integrate attachements
            For Each AttachmentFile In attachmentFiles
                ' Each path is turned into a library attachment object by the EMessageAttachment
                ' file constructor.
                eMSG.Attachments.Add(New EMessageAttachment(AttachmentFile))
            Next

            'save new emessage
            EMessage.SaveEMessage(eMSG, destinationEMessageFile, True)
        End Using
    End Sub

    ''' <summary>
    ''' Reads the value after the first "charset=" (any case) up to a double quote, space, semicolon
    ''' or end of text. Example: 'content="text/html; charset=utf-8"' gives "utf-8". A match at
    ''' index 0, an empty value or any exception leaves the default iso-8859-1.
    ''' </summary>
    Public Shared Function getCharSet(ByVal sHtmlText As String) As String
        Dim sCharSet As String = "iso-8859-1"

        Try
            Dim ichar As Integer
            Dim pos As Integer = sHtmlText.IndexOf("charset=", 0, StringComparison.OrdinalIgnoreCase)

            If pos > 0 Then
                Dim sCS As String = ""

                For ichar = pos + "charset=".Length To sHtmlText.Length - 1
                    Dim c As Char = sHtmlText.Chars(ichar)
                    If c = """"c OrElse c = " "c OrElse c = ";"c Then
                        'Charset geholt
                        Exit For
                    End If

                    sCS &= c
                Next

                'Wird in Outlook immer ISO-8859-1 oder Windows-1252 mitgegeben, was beides keine funktionierenden CHARSET Bezeichnungen sind
                'laut http://msdn.microsoft.com muss Windows-1252 aber bei csWindows-1252 stehen, welches nicht funktioniert - könnte alerdings gefixt sein
                If Not String.IsNullOrEmpty(sCS) Then
                    sCharSet = sCS
                End If
            End If
        Catch ex As Exception
        End Try

        Return sCharSet
    End Function

    ''' <summary>
    ''' Fills one folder, by default the message path plus "_FILES", with the body HTML including
    ''' its header, an attachments folder, a list of the attachment names and envelope_iso.xml. It
    ''' returns True only when every step finishes.
    ''' </summary>
    Public Shared Function extractToEPFConvention(ByVal sEMessageFile As String, Optional ByVal sTargetDir As String = "") As Boolean
        Dim bln_result As Boolean = False
        Dim s_targetDir As String = sEMessageFile & "_FILES"

        If Not String.IsNullOrEmpty(sTargetDir) Then
            s_targetDir = sTargetDir
        End If

        ' The list and envelope helpers swallow their own errors, so only failures in loading,
        ' folder creation, HTML extraction, header insertion or attachment extraction reach the
        ' Catch.
        Try
            Using m_msg As EMessage = EMessage.LoadEMessage(sEMessageFile, False)
                If Not System.IO.Directory.Exists(s_targetDir) Then
                    System.IO.Directory.CreateDirectory(s_targetDir)
                End If

                'preview~withheader~.html ablegen
                Dim sPreviewAndHeader As String = Path.Combine(s_targetDir, "preview~withheader~.html")
                ' The "images" argument is the sub-directory name for body images; the returned
                ' list is ignored and the header goes into the requested path.
                m_msg.ExtractHTML(sPreviewAndHeader, "images", True)

                AddEMessageHeader(m_msg, sPreviewAndHeader)

                'attachments.lst (vb6 fileformat, Dateinamen zeilenweise)
                Dim attDir As String = Path.Combine(s_targetDir, "attachments")
                ' Attachments must be extracted before the list file is built, because the list is
                ' read from this folder.
                m_msg.ExtractAttachments(attDir)

                createVB6AttachmentListFile(attDir, s_targetDir)

                'envelope_iso.xml: erstelle ISO-8859-1 configuration mit allen Feldnamen und werten, die im EMessage verfügbar sind 
                createIsoXmlEnvelope(m_msg, s_targetDir)

                ' Only set when no step threw; the Catch below leaves it False.
                bln_result = True
            End Using
        Catch ex As Exception

            Try
                ' Removes the whole target folder, including one that existed before the call; a
                ' failed delete is ignored.
                System.IO.Directory.Delete(s_targetDir, True)
            Catch
            End Try
        End Try

        Return bln_result
    End Function

    ''' <summary>
    ''' Writes one file name per line in the current culture's ANSI code page. Nothing is written if
    ''' the folder is missing, the list file already exists or the folder is empty, and errors are
    ''' swallowed.
    ''' </summary>
    Protected Shared Sub createVB6AttachmentListFile(ByVal sAttDir As String, ByVal sDestDir As String)
        Try
            Dim sListFile As String = Path.Combine(sDestDir, "attachments.lst")

            If System.IO.Directory.Exists(sAttDir) AndAlso Not System.IO.File.Exists(sListFile) Then
                Dim m_StrBuilder As New Text.StringBuilder

                For Each filename As String In System.IO.Directory.GetFiles(sAttDir, "*.*")
                    m_StrBuilder.AppendLine(Path.GetFileName(filename))
                Next

                If m_StrBuilder.Length > 0 Then
                    System.IO.File.WriteAllText(Path.Combine(sDestDir, "attachments.lst"), m_StrBuilder.ToString, System.Text.Encoding.GetEncoding(System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ANSICodePage))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub createIsoXmlEnvelope(ByVal emsg As EMessage, sTargetDir As String)
        Try
            Dim sUtf8Xml As String = Path.Combine(sTargetDir, "envelope_utf8.xml")
            Dim sIsoXml As String = Path.Combine(sTargetDir, "envelope_iso.xml")

            ' The intermediate UTF-8 file lives in the target folder and is deleted only after a
            ' successful save.
            emsg.ExtractHeaderFields2(sUtf8Xml)

            Dim sHeaderXml As New XmlDocument()
            sHeaderXml.Load(sUtf8Xml)

            Dim nDocument As XmlNode
            Dim nSection As XmlNode
            Dim nAttribute As XmlAttribute
            Dim m_xDoc As New XmlDocument()
            ' XmlDocument.Save takes the output encoding from this declaration, so the envelope is
            ' written as ISO-8859-1.
            Dim m_xdecl As XmlDeclaration = m_xDoc.CreateXmlDeclaration("1.0", "iso-8859-1", "yes")
            With m_xDoc
                .AppendChild(CType(m_xdecl, XmlNode))
                nDocument = .CreateNode(XmlNodeType.Element, "profile", Nothing)
                .AppendChild(nDocument)
                nSection = .CreateNode(XmlNodeType.Element, "section", Nothing)
                nAttribute = .CreateAttribute("name")
                nAttribute.Value = "Header"
                nSection.Attributes.Append(nAttribute)
                nDocument.AppendChild(nSection)
            End With

            Dim nHeaderNode As XmlNode = sHeaderXml.SelectSingleNode("Header")
            ' SelectSingleNode("Header") matches only a root element of that name; without one, no
            ' ISO file is written and the UTF-8 file stays behind.
            If nHeaderNode Is Nothing Then Exit Sub

            Dim sSubject As String = emsg.Get("_Subject", "")
            Dim sFromAddress As String = emsg.GetFromAddress(False, True)
            Dim arrToAddress As List(Of String) = emsg.GetRecipientAddresses(False, False, False, True)


            For Each nChildNode As XmlNode In nHeaderNode.ChildNodes
                Dim nNewNode As XmlNode = m_xDoc.CreateNode(XmlNodeType.Element, "entry", Nothing)
                nAttribute = m_xDoc.CreateAttribute("name")

                nAttribute.Value = nChildNode.Name
                nNewNode.Attributes.Append(nAttribute)

                Select Case nChildNode.Name
                    Case "Subject"
                        nNewNode.InnerText = sSubject
                    Case "From"
                        nNewNode.InnerText = sFromAddress
                    ' Recipients are joined with a bare comma. Example: {a, b, c} gives "a,b,c",
                    ' and an empty list leaves the entry empty.
                    Case "To"
                        If Not arrToAddress Is Nothing AndAlso arrToAddress.Count > 0 Then
                            nNewNode.InnerText = arrToAddress(0)
                            For i = 1 To arrToAddress.Count - 1
                                nNewNode.InnerText &= "," & arrToAddress(i)
                            Next
                        End If
                    Case Else
                        ' Trims whitespace at both ends, the same as Trim.
                        nNewNode.InnerText = nChildNode.InnerText.TrimStart().TrimEnd()
                End Select

                nSection.AppendChild(nNewNode)
            Next

            m_xDoc.Save(sIsoXml)
            General.FileSystem.KillFile(sUtf8Xml, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies each child of the root Header element of sInFile, untrimmed and unchanged, into entry
    ''' elements of two profile/section documents, and saves the ISO-8859-1 one to sXmlIso. Errors
    ''' are swallowed.
    ''' </summary>
    Protected Shared Sub convertToEnvelopeXML(ByVal sInFile As String, ByVal sXmlUtf8 As String, ByVal sXmlIso As String)
        Try
            Dim sHeaderXml As New XmlDocument()
            sHeaderXml.Load(sInFile)

            Dim m_xDocUTF8 As New XmlDocument()
            Dim m_xdeclUTF8 As XmlDeclaration = m_xDocUTF8.CreateXmlDeclaration("1.0", "utf-8", "yes")

            Dim m_xhUTF8 As XmlNode
            Dim m_xSUTF8 As XmlNode
            Dim m_xaUTF8 As XmlAttribute

            With m_xDocUTF8
                .AppendChild(CType(m_xdeclUTF8, XmlNode))

                m_xhUTF8 = .CreateNode(XmlNodeType.Element, "profile", Nothing)
                .AppendChild(m_xhUTF8)

                m_xSUTF8 = .CreateNode(XmlNodeType.Element, "section", Nothing)
                m_xaUTF8 = .CreateAttribute("name")
                m_xaUTF8.Value = "Header"
                m_xSUTF8.Attributes.Append(m_xaUTF8)

                m_xhUTF8.AppendChild(m_xSUTF8)
            End With

            'Symbolische Datei
            Dim m_xDocISO As New XmlDocument()
            Dim m_xdeclISO As XmlDeclaration = m_xDocISO.CreateXmlDeclaration("1.0", "iso-8859-1", "yes")

            Dim m_xhISO As XmlNode
            Dim m_xSISO As XmlNode
            Dim m_xaISO As XmlAttribute

            With m_xDocISO
                .AppendChild(CType(m_xdeclISO, XmlNode))

                m_xhISO = .CreateNode(XmlNodeType.Element, "profile", Nothing)
                .AppendChild(m_xhISO)

                m_xSISO = .CreateNode(XmlNodeType.Element, "section", Nothing)
                m_xaISO = .CreateAttribute("name")
                m_xaISO.Value = "Header"
                m_xSISO.Attributes.Append(m_xaISO)

                m_xhISO.AppendChild(m_xSISO)
            End With

            Dim nHeaderNode As XmlNode = sHeaderXml.SelectSingleNode("Header")
            If nHeaderNode Is Nothing Then Exit Sub

            For Each nChildNode As XmlNode In nHeaderNode.ChildNodes
                Dim nNewNodeUTF8 As XmlNode = m_xDocUTF8.CreateNode(XmlNodeType.Element, "entry", Nothing)
                m_xaUTF8 = m_xDocUTF8.CreateAttribute("name")
                m_xaUTF8.Value = nChildNode.Name
                nNewNodeUTF8.Attributes.Append(m_xaUTF8)
                nNewNodeUTF8.InnerText = nChildNode.InnerText
                m_xSUTF8.AppendChild(nNewNodeUTF8)

                Dim nNewNodeISO As XmlNode = m_xDocISO.CreateNode(XmlNodeType.Element, "entry", Nothing)
                m_xaISO = m_xDocISO.CreateAttribute("name")
                m_xaISO.Value = nChildNode.Name
                nNewNodeISO.Attributes.Append(m_xaISO)
                nNewNodeISO.InnerText = nChildNode.InnerText
                m_xSISO.AppendChild(nNewNodeISO)
            Next

            m_xDocISO.Save(sXmlIso)

        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub extractIsoXMLFrom(ByVal sEMsgFile As String, ByVal sTargetDir As String)
        ' Loads only the header (True), since the envelope needs header fields alone.
        Using m_msg As EMessage = EMessage.LoadEMessage(sEMsgFile, True)
            createIsoXmlEnvelope(m_msg, sTargetDir)
        End Using
    End Sub

    Public Shared Sub extractAttachmentsFrom(ByVal sEMsgFile As String, ByVal sTargetDir As String)
        Using m_msg As EMessage = EMessage.LoadEMessage(sEMsgFile, False)
            m_msg.ExtractAttachments(sTargetDir)
        End Using
    End Sub

    ''' <summary>
    ''' Does the same as the body step of extractToEPFConvention, but writes to any HTML path and
    ''' creates no folder.
    ''' </summary>
    Public Shared Sub extractBodyFrom(ByVal sEMsgFile As String, ByVal sTargetHTMLFile As String)
        Using m_msg As EMessage = EMessage.LoadEMessage(sEMsgFile, False)
            m_msg.ExtractHTML(sTargetHTMLFile, "images", True)

            AddEMessageHeader(m_msg, sTargetHTMLFile)
        End Using
    End Sub


#Region " IDisposable Support "
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the message only on an explicit Dispose call; a call with disposing False
        ' releases nothing.
        If Not Me.disposedValue Then
            If disposing Then
                _emessage.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Dispose(True)
        ' Follows the standard dispose pattern so that, once disposed, the object is not finalized
        ' again.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ' Nested Types
    Private Class EMessage
        Inherits NetReflection

        ' Fields
        Private Const _CLASSNAME_ As String = "talrevik.central.Mail.EMessage"
        Private Const _DLL_NAME_ As String = "talrevik.central.Mail.dll"

        ' Methods
        Public Sub New()
            ' Creates a new library instance from the assembly file name and full type name
            ' through NetReflection.
            MyBase.New("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessage")
        End Sub

        Public Sub New(objectInstance As Object)
            ' Wraps an existing library object, such as one returned by a static call, so instance
            ' calls reach that object.
            MyBase.New(objectInstance)
        End Sub

        Public Shared Function LoadEMessage(filename As String, loadOnlyHeader As Boolean) As EMessage
            ' The loadOnlyHeader flag goes straight to the library's static loader, and the
            ' returned object is wrapped.
            Return New EMessage(NetReflection.ExecuteStaticMethod("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessage", "LoadEMessage", New Object() {filename, loadOnlyHeader}))
        End Function

        Public Function ExtractHTML(htmlFile As String, imageSubDirectory As String, extractTextAsHtmlIfHtmlIsMissing As Boolean) As List(Of String)
            ' TryCast gives Nothing on a type mismatch, while GetRecipientAddresses and
            ' GetAttachmentNames use DirectCast and would throw instead.
            Return TryCast(ExecuteMethod("ExtractHTML", New Object() {htmlFile, imageSubDirectory, extractTextAsHtmlIfHtmlIsMissing}), List(Of String))
        End Function

        Public Function ExtractAttachments(path As String) As List(Of String)
            Return TryCast(ExecuteMethod("ExtractAttachments", New Object() {path}), List(Of String))
        End Function

        Public Function GetFromAddress(convertToLower As Boolean, includeDisplayName As Boolean) As String
            Return CType(ExecuteMethod("GetFromAddress", New Object() {convertToLower, includeDisplayName}), String)
        End Function

        Public Function GetRecipientAddresses(includeCCAddesses As Boolean, includeBCCAddesses As Boolean, convertToLower As Boolean, includeDisplayName As Boolean) As List(Of String)
            Return DirectCast(ExecuteMethod("GetRecipientAddresses", New Object() {includeCCAddesses, includeBCCAddesses, convertToLower, includeDisplayName}), List(Of String))
        End Function

        Overloads Function [Get](propertyName As String, defaultValue As DateTime) As DateTime
            ' The type of defaultValue picks the overload, and the library result is converted to
            ' that same type.
            Return CType(ExecuteMethod("Get", New Object() {propertyName, defaultValue}), DateTime)
        End Function

        Overloads Function [Get](propertyName As String, defaultValue As String) As String
            Return CStr(ExecuteMethod("Get", New Object() {propertyName, defaultValue}))
        End Function

        Public Function GetAttachmentNames() As List(Of String)
            Return DirectCast(ExecuteMethod("GetAttachmentNames", Nothing), List(Of String))
        End Function

        Function GetHeaderFieldNames() As List(Of String)
            Return DirectCast(ExecuteMethod("GetHeaderFieldNames", Nothing), List(Of String))
        End Function

        Function [Set](propertyName As String, value As String) As Boolean
            ExecuteMethod("Set", New Object() {propertyName, value})
        End Function


        Public Shared Function SaveEMessage(message As EMessage, file As String, overwrite As Boolean) As Boolean
            ' The library expects its own object, so the wrapper's BaseInstance is passed instead
            ' of the wrapper.
            Return CType(NetReflection.ExecuteStaticMethod("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessage", "SaveEMessage", New Object() {message.BaseInstance, file, overwrite}), Boolean)
        End Function

        ' Properties
        Public Property Attachments As EMessageAttachmentCollection
            Get
                ' Each get wraps the current library value in a new collection wrapper; the setter
                ' stores the unwrapped instance.
                Return New EMessageAttachmentCollection(Me.PropertyValue("Attachments"))
            End Get
            Set(value As EMessageAttachmentCollection)
                Me.PropertyValue("Attachments") = value.BaseInstance
            End Set
        End Property

        Public Function ToFile(file As String, overwrite As Boolean, clearAttachments As Boolean) As Boolean
            ' The three flags are passed in this order: target file, overwrite, then
            ' clearAttachments.
            Return CType(ExecuteMethod("ToFile", New Object() {file, overwrite, clearAttachments}), Boolean)
        End Function

        Public Function ExtractHeaderFields2(xmlTargetFile As String) As Boolean
            Return CType(ExecuteMethod("ExtractHeaderFields2", New Object() {xmlTargetFile}), Boolean)
        End Function


        Public Function GetDateReceivedOnServer(defaultReceived As DateTime) As DateTime
            ' The given date is passed through as the library's default value for the lookup.
            Return CType(ExecuteMethod("GetDateReceivedOnServer", New Object() {defaultReceived}), DateTime)
        End Function
    End Class

    Private Class EMessageAttachmentCollection
        Inherits NetReflection

        ' Fields
        Private Const _CLASSNAME_ As String = "talrevik.central.Mail.EMessageAttachmentCollection"
        Private Const _DLL_NAME_ As String = "talrevik.central.Mail.dll"

        ' Methods
        Public Sub New()
            MyBase.New("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessageAttachmentCollection")
        End Sub

        Public Sub New(objectInstance As Object)
            MyBase.New(objectInstance)
        End Sub

        Public Sub New(capacity As Integer)
            ' Passes the capacity to the matching library constructor.
            MyBase.New("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessageAttachmentCollection", New Object() {capacity})
        End Sub

        Public Function Add(item As EMessageAttachment) As EMessageAttachment
            ' Adds the unwrapped attachment and wraps whatever object the library returns.
            Return New EMessageAttachment(ExecuteMethod("Add", New Object() {item.BaseInstance}))
        End Function
    End Class

    Private Class EMessageAttachment
        Inherits NetReflection

        ' Fields
        Private Const _CLASSNAME_ As String = "talrevik.central.Mail.EMessageAttachment"
        Private Const _DLL_NAME_ As String = "talrevik.central.Mail.dll"

        ' Methods
        Public Sub New()
            MyBase.New("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessageAttachment")

        End Sub

        Public Sub New(objectInstance As Object)
            MyBase.New(objectInstance)
        End Sub

        Public Sub New(file As String)
            ' Builds a library attachment from a file path using the library's one-argument
            ' constructor.
            MyBase.New("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessageAttachment", New Object() {file})
        End Sub

        Public Shared Function CreateInlineAttachment(file As String, contentID As String) As EMessageAttachment
            ' Calls the library's static factory with the file and content id, then wraps the
            ' result.
            Return New EMessageAttachment(NetReflection.ExecuteStaticMethod("talrevik.central.Mail.dll", "talrevik.central.Mail.EMessageAttachment", "CreateInlineAttachment", New Object() {file, contentID}))
        End Function
    End Class

    Private Class Extensions
        ' Fields
        Private Const _CLASSNAME_ As String = "talrevik.central.Mail.MyExtensions"
        Private Const _DLL_NAME_ As String = "talrevik.central.Mail.dll"

        ' Methods
        Shared Function ToHtml(text As String) As String
            ' Forwards the text to the library's static ToHtml and returns the result as a String.
            Return CType(NetReflection.ExecuteStaticMethod("talrevik.central.Mail.dll", "talrevik.central.Mail.MyExtensions", "ToHtml", New Object() {text}), String)
        End Function
    End Class
End Class
