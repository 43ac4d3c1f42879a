' ReSharper disable InconsistentNaming
#Region "references"
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.IO
Imports System.Collections.Specialized
Imports galvolin.common.xptrace
Imports galvolin.common.ramain

#End Region

''' <summary>
''' Wraps a late-bound Outlook automation object, plus thin nested wrappers for mail items,
''' attachments, recipients, namespaces and folders, so callers never handle the raw COM objects.
''' The constructor attaches to a running Outlook instance or starts one, retrying for about a
''' minute. CreateItemFromTemplate opens a .msg file as a MailItem and retries once with a converted
''' copy when Outlook refuses the file. MailItem exports the message as RTF, HTML or text, either
''' through Outlook's SaveAs or by assembling its own header and body text, and it strips the
''' automatic signature according to a profile setting shared by all instances. Items(Of T) fills
''' itself by asking a throwaway wrapper instance whether it accepts each COM element, and Dispose
''' releases COM references and deletes any converted file.
''' </summary>
Public Class MSOutlookWrapper
    Implements IDisposable
#Region "Variables"
    ''' <summary>
    ''' Shared by every wrapper instance, so only one thread at a time can run CreateObject and
    ''' start a new Outlook process; the GetObject attach attempt is not locked.
    ''' </summary>
    Private Shared _AppLock As New Object
    ''' <summary>
    ''' Late-bound Outlook Application object; every member is resolved at run time. It is set to
    ''' Nothing by Dispose, and LoadMailItem checks for that state.
    ''' </summary>
    Private _oAPP As Object = Nothing
    Private disposedValue As Boolean = False
#End Region


#Region "Methods"
    ''' <summary>
    ''' Runs up to 61 rounds. Each round first tries to attach to a running instance with GetObject,
    ''' then tries to create one, and the loop ends as soon as either call yields an object. If all
    ''' rounds fail and an exception was seen, the last exception is reported and rethrown wrapped
    ''' in RAOutputException.
    ''' </summary>
    Sub New()
        If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.ProcedureStart) Then
            clsDebug.Monitor("MSOutlookWrapper.New")
        End If

        Try
            ' get an outlook-Object
            Dim ex As Exception = Nothing
            ' Worst case: 61 rounds, each ending in a one-second sleep, so the constructor can
            ' block for roughly a minute plus the time of the COM calls.
            For i = 0 To 60
                Try
                    _oAPP = GetObject(, "Outlook.Application")

                    If Not (_oAPP Is Nothing) Then Exit For
                Catch e As Exception
                    ' Only the first round logs or reports a failure, which avoids 61 identical
                    ' messages. Later rounds only overwrite ex, so the final throw carries the
                    ' most recent error.
                    If i = 0 AndAlso clsDebug.RADebugFlag() Then
                        clsDebug.Monitor("MSOutlookWrapper.New", $"GetObject ({i})", e.ToString())
                    End If
                    ex = e
                End Try

                If _oAPP Is Nothing Then
                    Try
                        ' no instance started - create a new one
                        SyncLock _AppLock
                            _oAPP = CreateObject("Outlook.Application")
                        End SyncLock

                        If Not (_oAPP Is Nothing) Then Exit For
                    Catch exp As Exception
                        If i = 0 Then ErrorMessage(exp, True)
                        ex = exp
                    End Try

                End If

                ' The sleep is reached only when both attempts in this round produced nothing,
                ' because any success leaves the loop through Exit For.
                System.Threading.Thread.Sleep(1000)
            Next

            ' If both calls keep returning Nothing without ever throwing, ex stays Nothing and
            ' construction completes with _oAPP still Nothing. LoadMailItem copes with that by
            ' returning Nothing.
            If _oAPP Is Nothing AndAlso ex IsNot Nothing Then
                ErrorMessage(ex, True)
                Throw New contracts.Exceptions.RAOutputException("MSOutlookWrapper.New", ex)
            End If
        Finally


            If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.ProcedureEnd) Then
                clsDebug.Monitor("MSOutlookWrapper.New")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing instead of throwing when no Outlook object is held. Otherwise it delegates
    ''' to CreateItemFromTemplate, whose RAOutputException propagates, and the closing trace in
    ''' Finally runs on both paths.
    ''' </summary>
    Function LoadMailItem(filename As String) As MailItem
        Extensions.Trace(clsDebug, contracts.XPtraceSysDebug.ProcedureStart, "MSOutlookWrapper.LoadMailItem", filename)
        Try
            If _oAPP IsNot Nothing Then
                Return CreateItemFromTemplate(filename)
            Else
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.LoadMailItem", "No Outlook Object")
                End If
            End If

            Return Nothing
        Finally
            Extensions.Trace(clsDebug, contracts.XPtraceSysDebug.ProcedureEnd, "MSOutlookWrapper.LoadMailItem", filename)
        End Try
    End Function

    ''' <summary>
    ''' Wraps an Application object that already exists, as MailItem.Application does. There is no
    ''' retry or null check, so a Nothing argument leaves a wrapper without an application.
    ''' </summary>
    Friend Sub New(oApp As Object)
        If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.ProcedureStart) Then
            clsDebug.Monitor("MSOutlookWrapper.New", "With oApp")
        End If

        _oAPP = oApp

        If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.ProcedureEnd) Then
            clsDebug.Monitor("MSOutlookWrapper.New", "With oApp")
        End If

    End Sub

    ''' <summary>
    ''' Makes at most two attempts. If Outlook rejects the file, MsgHelper.msgCrackToMsg is asked
    ''' for a converted file; when it returns a path, the second attempt opens that file and the
    ''' MailItem remembers the path so Dispose can delete it. A second failure is reported and
    ''' thrown as RAOutputException, and a 500 ms pause separates the attempts.
    ''' </summary>
    Function CreateItemFromTemplate(TemplatePath As String) As MailItem
        Dim bCracked As Boolean = False
        For i As Integer = 0 To 1
            Try
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.LoadMailItem", "trying to load")
                End If
                ' Late-bound call on Outlook: it returns the item built from the file, or throws,
                ' which leads to the conversion path in the catch block.
                Dim m = _oAPP.CreateItemFromTemplate(TemplatePath)
                ' bCracked is only True on the second round after a successful conversion, so only
                ' items loaded from a converted file carry a path that Dispose deletes.
                If bCracked Then
                    Return New MailItem(m, TemplatePath)
                Else
                    Return New MailItem(m)
                End If
            Catch ex As Exception
                If i < 2 Then
                    clsDebug.Monitor("MSOutlookWrapper.CreateItemFromTemplate", "Versuch, die Msg mit MsgReader zu konvertieren.")
                    Dim sCracked As String = MsgHelper.msgCrackToMsg(TemplatePath)
                    If Not String.IsNullOrEmpty(sCracked) Then
                        ' Replacing the parameter makes the next round, and the MailItem it
                        ' creates, use the converted file. If the converter returns nothing, the
                        ' retry reuses the original path.
                        TemplatePath = sCracked
                        bCracked = True
                    End If
                End If
                ' On the second failure the method throws, so the Return Nothing after the loop is
                ' not reached through a failed load.
                If i = 1 Then
                    ErrorMessage(ex, True)
                    Throw New contracts.Exceptions.RAOutputException("MSOutlookWrapper.LoadMailItem", ex)
                Else
                    System.Threading.Thread.Sleep(500)
                End If
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps Outlook's GetNamespace; the usual argument is "MAPI". On any error it reports, logs
    ''' and returns Nothing instead of throwing, so callers must test the result.
    ''' </summary>
    Public Function GetNamespace(sType As String) As [NameSpace]
        Try
            Dim ns = _oAPP.GetNamespace(sType)
            Return New [NameSpace](ns)
        Catch ex As Exception
            ErrorMessage(ex, True)
            If clsDebug.RADebugFlag() Then
                clsDebug.Monitor("MSOutlookWrapper.GetNamespace", "No Outlook Object")
            End If
        End Try

        Return Nothing
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes a second Dispose skip the release. ReleaseComObject lowers the
        ' runtime wrapper's reference count on the COM object; it does not itself end the Outlook
        ' process.
        If Not Me.disposedValue Then
            If _oAPP IsNot Nothing Then
                Marshal.ReleaseComObject(_oAPP)
                _oAPP = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "inner class MailItem"
    ''' <summary>
    ''' Wraps one Outlook item that passes willHandle, usually a mail. Besides the COM item it keeps
    ''' the inspector and Word editor opened for signature stripping, lazily built attachment and
    ''' recipient lists, and the path of a converted file that it owns and deletes on Dispose.
    ''' </summary>
    Public Class MailItem
        Implements IDisposable, IItemClass
        ''' <summary>
        ''' Mode for removing the automatic signature, shared by all MailItems. 0 means the setting
        ''' has not been read yet, and the profile read uses 1 as its default. Value 1 strips the
        ''' signature from saved RTF and HTML files; 2 deletes the signature bookmark in the item's
        ''' Word editor; 3 also displays the item first and closes it with save on Dispose.
        ''' </summary>
        Private Shared _iStripAutoSig As Integer = 0

        ''' <summary>
        ''' Word editor document of the inspector, cached by stripAutoSignatureFromMailItem and
        ''' released in Dispose before the inspector is released.
        ''' </summary>
        Private _olWordDoc As Object = Nothing
        Private _olInspector As Object = Nothing
        Private _olMailItem As Object
        Private _Attachments As Items(Of Attachment) = Nothing
        Private _Recipients As Items(Of Recipient) = Nothing
        Private _sCrackedFile As String = Nothing
        Private disposedValue As Boolean

        Sub New()
        End Sub

        ''' <summary>
        ''' Setter used by Items(Of T) after willHandle accepts an element; the late-bound COM
        ''' object is stored unchanged.
        ''' </summary>
        Property Obj() As Object Implements IItemClass.Obj
            Get
                Return _olMailItem
            End Get

            Set(value As Object)
                Try
                    _olMailItem = value
                Catch ex As Exception
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Check whether a object representing a object of the class can be used.
        ''' </summary>
        ''' <param name="theObj">The object to check</param>
        ''' <returns>need a better name for the method</returns>
        ''' <remarks>Follows the 'Duck-Typing' Paradigma</remarks>
        Friend Function willHandle(theObj As Object) As Boolean Implements IItemClass.willHandle
            ' Duck-typing test: the object is accepted when AutoForwarded can be read, or, failing
            ' that, when Actions can be read. The values are discarded; only whether the property
            ' access throws matters.
            Try
                Dim v = theObj.AutoForwarded
            Catch ex As Exception
                Try
                    Dim v = theObj.Actions
                Catch exa As Exception
                    Return False
                End Try
            End Try
            Return True
        End Function

        Friend Sub setEncryptedFlag(Optional bSet As Boolean = True)
        End Sub

        ''' <summary>
        ''' Reads the strip mode from the profile on first use, then applies it at once, so in modes
        ''' 2 and 3 the inspector and Word editor are opened during construction. Items(Of T) uses
        ''' the parameterless constructor instead, which skips both steps.
        ''' </summary>
        Sub New(MailObj As Object)
            _olMailItem = MailObj
            If _iStripAutoSig = 0 Then
                ' Reads key StripAutoSignature in section Outlook-Schnittstelle of
                ' benutzer\global.ini under the data path, with 1 as the default value.
                _iStripAutoSig = RARuntime.Instance.RAGetProfileInteger("Outlook-Schnittstelle", "StripAutoSignature", 1, (RARuntime.Instance.RAPlatz.sDatPath).combinePath("benutzer\global.ini"))
            End If
            stripAutoSignatureFromMailItem()
        End Sub

        ''' <summary>
        ''' Same as the single-argument constructor, but also takes ownership of a converted file
        ''' path, which Dispose deletes.
        ''' </summary>
        Sub New(MailObj As Object, sCrackedFile As String)
            _olMailItem = MailObj
            _sCrackedFile = sCrackedFile
            If _iStripAutoSig = 0 Then
                _iStripAutoSig = RARuntime.Instance.RAGetProfileInteger("Outlook-Schnittstelle", "StripAutoSignature",
                                                                        1, (RARuntime.Instance.RAPlatz.sDatPath).combinePath("benutzer\global.ini"))
            End If
            stripAutoSignatureFromMailItem()
        End Sub


        ''' <summary>
        ''' Saves in Outlook's RTF format, then rewrites the same file without the signature block
        ''' when the mode is 1. It returns Outlook's Saved property of the item rather than checking
        ''' the file. Without an item it logs and returns False; COM and file errors are logged and
        ''' rethrown.
        ''' </summary>
        Function SaveAsRTF(sNewRTFFile As String) As Boolean
            If _olMailItem IsNot Nothing Then
                Try
                    setEncryptedFlag(False)
                    _olMailItem.SaveAs(sNewRTFFile, 1) ' olRTF
                    stripAutoSignatureFromRtf(sNewRTFFile, sNewRTFFile)

                    Return _olMailItem.Saved
                Catch ex As Exception
                    If clsDebug.RADebugFlag() Then
                        clsDebug.Monitor("MSOutlookWrapper.SaveMailItemAsRTF", ex.Message)
                    End If
                    Throw
                End Try
            Else
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.SaveMailItemAsRTF", "No Outlook Object")
                End If
            End If

            SaveAsRTF = False
        End Function

        ''' <summary>
        ''' Saves through Outlook in plain-text format and returns True; errors are reported and
        ''' rethrown. GetMailBodyAsTextAsHTML also calls this method to obtain the body text.
        ''' </summary>
        Function SaveAsTxt(path As String) As Boolean
            If _olMailItem IsNot Nothing Then
                Try
                    setEncryptedFlag(False)
                    _olMailItem.SaveAs(path, 0) ' olTXT
                    Return True
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    Throw
                End Try
            Else
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.SaveAsTxt", "MSOutlookWrapper", "No Outlook Object")
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Writes the header-and-body text built by GetMailBodyAsText instead of Outlook's own text
        ''' export. File.WriteAllText without an encoding argument writes UTF-8 without a byte-order
        ''' mark.
        ''' </summary>
        Function SaveAsAlternativeTxt(path As String) As Boolean
            If _olMailItem IsNot Nothing Then
                Try
                    File.WriteAllText(path, GetMailBodyAsText())
                    Return True
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    Throw
                End Try
            Else
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.SaveAsAlternativeTxt", "MSOutlookWrapper", "No Outlook Object")
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds a text block with a title, date, sender, To, an optional CC line, subject, the
        ''' body between start and end rulers, and a numbered list of attachments. A failure to read
        ''' the body is only reported and replaced by placeholder text; any other failure is wrapped
        ''' in RAOutputException.
        ''' </summary>
        Private Function GetMailBodyAsText() As String
            Dim body As String
            Dim olApp = _olMailItem.Application
            Dim o = _olMailItem
            Dim iAnzahlReceipients As Integer
            Dim strTo As String = Nothing
            Dim datenObj As Object
            Dim strFROM As String
            Dim sSentOn As String
            Dim strCC As String = Nothing

            Try
                Try
                    ' Body comes from the late-bound item with empty lines removed; an empty
                    ' result is replaced by placeholder text, so the body section is never blank.
                    body = Helper.RemoveEmptyLines(o.Body.ToString())
                    If String.IsNullOrEmpty(body) Then body = "(ohne Nachrichtentext)"
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    body = "(Fehler beim Einlesen des Nachrichtentextes!)"
                End Try

                ' TypeName returns the COM class name, and only items named MailItem are asked for
                ' sender, received time and recipients. Any other item type gets the fixed sender
                ' Systemnachricht, its creation time and no recipient lines.
                If TypeName(_olMailItem) = "MailItem" Then
                    strFROM = _olMailItem.SenderName
                    datenObj = _olMailItem.ReceivedTime
                    iAnzahlReceipients = _olMailItem.Recipients.Count
                Else
                    strFROM = "Systemnachricht"
                    datenObj = _olMailItem.CreationTime
                    iAnzahlReceipients = 0
                End If

                ' A non-date falls back to the current time. A date whose year is above 3000 is
                ' treated as unusable and replaced by today's date at 00:00:00.
                If IsDate(datenObj) Then
                    sSentOn = CType(datenObj, Date).ToString("dd.MM.yyyy HH:mm:ss")
                    If datenObj.Year > 3000 Then
                        sSentOn = DateTime.Now.ToString("dd.MM.yyyy") & " 00:00:00"
                    End If
                Else
                    sSentOn = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss")
                End If

                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("SaveEMailBody", sSentOn)
                End If

                ' Outlook recipient collections are 1-based. Type 1 goes to the To list and 2 to
                ' the CC list; any other type is skipped. The separator test compares i against
                ' the total recipient count, not against the count of the same type.
                If iAnzahlReceipients > 0 Then
                    For i As Integer = 1 To iAnzahlReceipients
                        If _olMailItem.Recipients(i).Type = 1 Then '1 TO, 2 CC
                            strTo = strTo & _olMailItem.Recipients(i).Name
                            If i <> iAnzahlReceipients Then strTo = strTo & ", "
                        Else
                            If _olMailItem.Recipients(i).Type = 2 Then '1 TO, 2 CC
                                strCC = strCC & _olMailItem.Recipients(i).Name
                                If i <> iAnzahlReceipients Then strCC = strCC & ", "
                            End If
                        End If
                    Next
                End If

                Dim sb = New Text.StringBuilder()
                sb.AppendLine("               Outlook-MAIL")
                sb.AppendLine("Nachricht vom: " & sSentOn)
                sb.AppendLine("Nachricht von: " & strFROM)
                sb.AppendLine("AN: " & strTo)
                If Not String.IsNullOrEmpty(strCC) Then sb.AppendLine("CC: " & strCC)
                sb.AppendLine("Betreff der Nachricht: " & _olMailItem.Subject)
                sb.AppendLine("--------------------------- Nachrichteninhalt (Beginn) ---------------------------")
                sb.AppendLine(body)
                sb.AppendLine("--------------------------- Nachrichteninhalt (Ende) ---------------------------")

                ' iAnzahlReceipients is reused here as the counter of listed attachments.
                ' Attachments of type 6 are skipped, and every listed one is followed by a blank
                ' line. Example: three attachments whose second has type 6 give "Dateianhang 1:"
                ' for the first and "Dateianhang 2:" for the third.
                iAnzahlReceipients = 0
                Dim iAttachCount As Integer = _olMailItem.Attachments.Count
                If iAttachCount > 0 Then
                    For i As Integer = 1 To iAttachCount
                        If _olMailItem.Attachments.Item(i).Type <> 6 Then    ' olOLE
                            iAnzahlReceipients = iAnzahlReceipients + 1
                            If iAnzahlReceipients > 1 Then sb.AppendLine()
                            sb.AppendLine(String.Format("Dateianhang {0}: {1}", iAnzahlReceipients, _olMailItem.Attachments.Item(i).FileName))
                        End If
                    Next

                End If
                If iAnzahlReceipients > 0 Then
                    sb.AppendLine()
                End If

                Return sb.ToString()
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Throw New contracts.Exceptions.RAOutputException(
                    "Fehler beim ermitteln des Nachrichtentextes einer Outlook-Mail",
                    ex)
            End Try
        End Function

        ''' <summary>
        ''' Fills the HTML template from the emessageHeader resource through
        ''' emessageWrapper.ReplaceItem. The body is taken from Outlook's own text export, trimmed
        ''' by Helper.findBodyFromOutlookTxt, and the Body property is used when that fails.
        ''' Recipient and date handling match GetMailBodyAsText.
        ''' </summary>
        Private Function GetMailBodyAsTextAsHTML() As String
            Dim body As String
            Dim olApp = _olMailItem.Application
            Dim o = _olMailItem
            Dim iAnzahlReceipients As Integer
            Dim datenObj As Object
            Dim strFROM As String
            Dim sSentOn As String
            Dim sToList As New Collections.Generic.List(Of String)
            Dim sCcList As New Collections.Generic.List(Of String)

            Dim sMessageStr As String = My.Resources.emessageHeader

            Try
                ' Den Text der Nachricht erhalten - ohne Fußzeilen oder dergleichen.
                Dim TextFile = System.IO.Path.GetTempFileName
                SaveAsTxt(TextFile)
                Try
                    ' Any failure while detecting the encoding, reading the file or extracting the
                    ' body falls back to the Body property. The outer catch only handles a failure
                    ' of that fallback as well.
                    Try
                        Dim se = Helper.GetFileTextEncoding(TextFile)
                        body = System.IO.File.ReadAllText(TextFile, se)
                        body = Helper.findBodyFromOutlookTxt(body)
                    Catch ex As Exception
                        body = Helper.RemoveEmptyLines(o.Body.ToString())
                    End Try

                    If String.IsNullOrEmpty(body) Then body = "(ohne Nachrichtentext)"
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    body = "(Fehler beim Einlesen des Nachrichtentextes!)"
                Finally
                    General.FileSystem.KillFile(TextFile, False)
                End Try

                If TypeName(_olMailItem) = "MailItem" Then
                    strFROM = _olMailItem.SenderName
                    datenObj = _olMailItem.ReceivedTime
                    iAnzahlReceipients = _olMailItem.Recipients.Count
                Else
                    strFROM = "Systemnachricht"
                    datenObj = _olMailItem.CreationTime
                    iAnzahlReceipients = 0
                End If

                If IsDate(datenObj) Then
                    sSentOn = CType(datenObj, Date).ToString("dd.MM.yyyy HH:mm:ss")
                    If datenObj.Year > 3000 Then
                        sSentOn = DateTime.Now.ToString("dd.MM.yyyy") & " 00:00:00"
                    End If
                Else
                    sSentOn = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss")
                End If

                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("SaveEMailBody", sSentOn)
                End If

                If iAnzahlReceipients > 0 Then
                    For i As Integer = 1 To iAnzahlReceipients
                        If _olMailItem.Recipients(i).Type = 1 Then '1 TO, 2 CC
                            sToList.Add(_olMailItem.Recipients(i).Name)
                        Else
                            If _olMailItem.Recipients(i).Type = 2 Then '1 TO, 2 CC
                                sCcList.Add(_olMailItem.Recipients(i).Name)
                            End If
                        End If
                    Next
                End If

                ' Uses the cached Attachments wrapper list, which includes attachments of type 6,
                ' unlike the text version. The query is lazy and is evaluated when ReplaceItem
                ' enumerates it.
                Dim itms = From item In Attachments Select item.FileName

                Dim text1 = "Outlook-Mail"
                ' Uses the current culture's list separator followed by a space, for example ", "
                ' under en-US, to join the recipient, CC and attachment names.
                Dim sListSeperator = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator & " "

                ' Each ReplaceItem call returns a new string that feeds the next one. Scalar
                ' placeholders use the four-argument overload with False; the three list
                ' placeholders use the overload that takes the separator and a sequence. Akte is
                ' filled with Nothing.
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, "Titel", text1, False)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, "Subject", Subject, False)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, "Sender", strFROM, False)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, "Akte", Nothing, False)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, "Date", sSentOn, False)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, sListSeperator, "receipients", sToList)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, sListSeperator, "receipientsCc", sCcList)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, sListSeperator, "attachments", itms)
                sMessageStr = emessageWrapper.ReplaceItem(sMessageStr, "Message", body, False)

                Return sMessageStr
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Throw New contracts.Exceptions.RAOutputException(
                        "Fehler beim ermitteln des Nachrichtentextes einer Outlook-Mail",
                        ex)
            End Try
        End Function

        ''' <summary>
        ''' Writes the template-based HTML as UTF-16 (Encoding.Unicode) and returns Outlook's Saved
        ''' property of the item. Without an item it logs and returns False; errors are logged and
        ''' rethrown.
        ''' </summary>
        Function SaveAsAlternativeHTML(newHTMLFile As String) As Boolean
            If _olMailItem IsNot Nothing Then
                Try
                    File.WriteAllText(newHTMLFile, GetMailBodyAsTextAsHTML(), System.Text.Encoding.Unicode)
                    Return _olMailItem.Saved
                Catch ex As Exception
                    If clsDebug.RADebugFlag() Then
                        clsDebug.Monitor("MSOutlookWrapper.SaveAsAlternativeHTML", ex.Message)
                    End If
                    Throw
                End Try
            Else
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.SaveAsAlternativeHTML", "No Outlook Object")
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Saves through Outlook in HTML format, then removes the signature from the written file
        ''' in place when the mode is 1; the method returns True once both steps complete.
        ''' </summary>
        Function SaveAsHTML(newHTMLFile As String) As Boolean
            If _olMailItem IsNot Nothing Then
                Try
                    setEncryptedFlag(False)
                    _olMailItem.SaveAs(newHTMLFile, 5) ' olHTML
                    stripAutoSignatureFromHTML(newHTMLFile, newHTMLFile)
                    Return True
                Catch ex As Exception
                    If clsDebug.RADebugFlag() Then
                        clsDebug.Monitor("MSOutlookWrapper.SaveAsHTML", ex.Message)
                    End If
                    Throw
                End Try
            Else
                If clsDebug.RADebugFlag() Then
                    clsDebug.Monitor("MSOutlookWrapper.SaveAsHTML", "No Outlook Object")
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Saves every attachment into destPath under its file name; GetFileName drops any
        ''' directory part Outlook reports. The result is Nothing, not an empty collection, when the
        ''' item has no attachments. Errors are reported and rethrown.
        ''' </summary>
        Function GetAttachments(destPath As String) As StringCollection
            Dim ils As StringCollection = Nothing

            Try
                For Each a In _olMailItem.Attachments
                    Dim name = Path.Combine(destPath, Path.GetFileName(CStr(a.FileName)))
                    a.SaveAsFile(name)
                    If ils Is Nothing Then ils = New StringCollection
                    ils.Add(name)
                Next
                Return ils
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Splits on ';' without trimming or dropping empties: "a; b" gives "a" and " b", and an
        ''' empty string gives one empty entry.
        ''' </summary>
        Private Shared Function SplitReceipients(text As String) As StringCollection
            Dim l As String() = text.Split(";"c)
            Dim sc As New StringCollection
            For Each s As String In l
                sc.Add(s)
            Next
            Return sc
        End Function

        ''' <summary>
        ''' If To cannot be read, the item's first action is executed, which creates a new item; its
        ''' To is read and the new item deleted. If that also fails, the empty string yields a
        ''' collection with one empty entry.
        ''' </summary>
        Function [To]() As StringCollection
            Try
                Return SplitReceipients(_olMailItem.[To])
            Catch ex As Exception
                'wenn es zu einem Fehler bei Abfrage der Empfänger kommt, dann versucht es hier,
                'aus einem anderen Objekt heraus die Adresse des Empfängers zu ermitteln.
                Dim strTo As String = String.Empty
                Try
                    With _olMailItem.Actions.Item(1).Execute()
                        strTo = .To
                        .Delete()
                    End With
                Catch
                End Try
                Return SplitReceipients(strTo)
            End Try
        End Function

        ''' <summary>
        ''' Unlike To, a failure here yields an empty collection; the same applies to BCC.
        ''' </summary>
        Function CC() As StringCollection
            Try
                Return SplitReceipients(_olMailItem.CC)
            Catch ex As Exception
                Return New StringCollection
            End Try
        End Function

        Function BCC() As StringCollection
            Try
                Return SplitReceipients(_olMailItem.BCC)
            Catch ex As Exception
                Return New StringCollection
            End Try
        End Function


        Public ReadOnly Property Subject() As String
            Get
                Try
                    Return _olMailItem.Subject
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
        End Property


        ''' <summary>
        ''' Falls back to SenderName, which itself falls back to the first-action workaround and
        ''' finally to an empty string.
        ''' </summary>
        Public ReadOnly Property SenderEmailAddress() As String
            Get
                Try
                    Return _olMailItem.SenderEmailAddress
                Catch ex As Exception
                    Return SenderName
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Same first-action workaround as To: a temporary item is created from the first action,
        ''' its SenderName read and the item deleted; any failure leaves an empty string.
        ''' </summary>
        Public ReadOnly Property SenderName() As String
            Get
                Try
                    Return _olMailItem.SenderName
                Catch ex As Exception
                    Dim strFROM As String = String.Empty
                    Try
                        With _olMailItem.Actions.Item(1).Execute()
                            strFROM = .SenderName
                            .Delete()
                        End With
                    Catch
                    End Try
                    Return strFROM
                End Try
            End Get
        End Property

        Public ReadOnly Property EntryID() As String
            Get
                Try
                    Return _olMailItem.EntryID
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
        End Property

        Public ReadOnly Property TheObject() As Object
            Get
                Return _olMailItem
            End Get
        End Property

        ''' <summary>
        ''' Each read creates a new wrapper around the item's PropertyAccessor; nothing is cached.
        ''' </summary>
        Public ReadOnly Property PropertyAccessor() As PropertyAccessor
            Get
                Return New PropertyAccessor(_olMailItem.PropertyAccessor)
            End Get
        End Property

        ''' <summary>
        ''' The getter uses the same fallback as To, but returns the raw string instead of a split
        ''' list. The setter ignores any COM error, so a failed assignment goes unnoticed.
        ''' </summary>
        Public Property TheTo() As String
            Get
                Try
                    Return _olMailItem.[To]
                Catch ex As Exception
                    Dim strTo As String = String.Empty
                    Try
                        With _olMailItem.Actions.Item(1).Execute()
                            strTo = .To
                            .Delete()
                        End With
                    Catch
                    End Try
                    Return strTo
                End Try
            End Get
            Set(value As String)
                Try
                    _olMailItem.[To] = value
                Catch ex As Exception
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Items without HTMLBody fall back to the plain Body: the getter returns the plain text
        ''' and the setter writes the value, markup included, into Body.
        ''' </summary>
        Property HTMLBody() As String
            Get
                Try
                    Return _olMailItem.HTMLBody
                Catch ex As Exception
                    Return _olMailItem.Body
                End Try
            End Get
            Set(value As String)
                Try
                    _olMailItem.HTMLBody = value
                Catch ex As Exception
                    _olMailItem.Body = value
                End Try
            End Set
        End Property

        Public Sub Delete()
            _olMailItem.Delete()
        End Sub
        ''' <summary>
        ''' This and the two following date properties fall back to LastModificationTime; if that
        ''' also fails, the exception reaches the caller.
        ''' </summary>
        Public ReadOnly Property DeferredDeliveryTime() As Date
            Get
                Try
                    Return _olMailItem.DeferredDeliveryTime
                Catch ex As Exception
                    Return CType(_olMailItem.LastModificationTime, DateTime)
                End Try
            End Get
        End Property
        Public ReadOnly Property SentOn() As Date
            Get
                Try
                    Return _olMailItem.SentOn
                Catch ex As Exception
                    Return CType(_olMailItem.LastModificationTime, DateTime)
                End Try
            End Get
        End Property

        Public ReadOnly Property ReceivedTime() As Date
            Get
                Try
                    Return _olMailItem.ReceivedTime
                Catch ex As Exception
                    Return CType(_olMailItem.LastModificationTime, DateTime)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' When the format cannot be read, it is reported as plain text.
        ''' </summary>
        Public ReadOnly Property BodyFormat() As OlBodyFormat
            Get
                Try
                    Return _olMailItem.BodyFormat
                Catch ex As Exception
                    Return OlBodyFormat.olFormatPlain
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Built once from the COM collection on first access and cached, so attachments added or
        ''' removed in Outlook later are not reflected.
        ''' </summary>
        Public ReadOnly Property Attachments() As Items(Of Attachment)
            Get
                If _Attachments Is Nothing Then _Attachments = New Items(Of Attachment)(_olMailItem.Attachments)

                Return _Attachments
            End Get
        End Property

        ''' <summary>
        ''' Returns "EX" whenever the item has no readable SenderEmailType.
        ''' </summary>
        Public ReadOnly Property SenderEmailType() As String
            Get
                Try
                    Return _olMailItem.SenderEmailType
                Catch ex As Exception
                    Try
                        Return "EX"
                    Catch exa As Exception
                    End Try
                    Return String.Empty
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Each read wraps the item's Application in a new MSOutlookWrapper through the Friend
        ''' constructor, without the attach-or-create retry.
        ''' </summary>
        Public ReadOnly Property [Application]() As MSOutlookWrapper
            Get
                Return New MSOutlookWrapper(_olMailItem.[Application])
            End Get
        End Property

        ''' <summary>
        ''' Cached on first access. When reading the collection fails, an empty list is cached, so
        ''' later reads do not try the COM collection again.
        ''' </summary>
        Public ReadOnly Property Recipients() As Items(Of Recipient)
            Get
                Try
                    If _Recipients Is Nothing Then
                        _Recipients = New Items(Of Recipient)(_olMailItem.Recipients)
                    End If
                Catch ex As Exception
                    _Recipients = New Items(Of Recipient)
                End Try
                Return _Recipients
            End Get
        End Property


        Public Sub SaveAs(sTargetFile As String)
            _olMailItem.SaveAs(sTargetFile)
        End Sub

        ''' <summary>
        ''' Runs only in mode 1. It removes everything from the last signature-bookmark start group
        ''' through the closing brace of the end group, then rewrites the file in its detected
        ''' encoding. Example: "x{\*\bkmkstart _MailAutoSig}SIG{\*\bkmkend _MailAutoSig}y" becomes
        ''' "xy". Errors propagate to SaveAsRTF.
        ''' </summary>
        Friend Shared Sub stripAutoSignatureFromRtf(sInRTFFile As String, sOutRTFFile As String)
            If _iStripAutoSig <> 1 Then Return

            Dim ecEnc As System.Text.Encoding = System.Text.Encoding.Default
            ecEnc = Helper.GetFileTextEncoding(sInRTFFile)

            Dim sText = System.IO.File.ReadAllText(sInRTFFile, ecEnc)
            Dim iStart As Integer
            Dim iEnd As Integer
            iStart = sText.LastIndexOf("{\*\bkmkstart _MailAutoSig}", StringComparison.OrdinalIgnoreCase)
            If iStart > -1 Then
                iEnd = sText.LastIndexOf("{\*\bkmkend _MailAutoSig}", StringComparison.OrdinalIgnoreCase)
                ' Searching for "}" from the start of the end marker finds the brace that closes
                ' the end-marker group, so the whole group is included in the removal.
                iEnd = sText.IndexOf("}", iEnd, StringComparison.OrdinalIgnoreCase)
                sText = sText.Remove(iStart, iEnd - iStart + 1)
            End If

            System.IO.File.WriteAllText(sOutRTFFile, sText, ecEnc)
        End Sub

        ''' <summary>
        ''' Runs only in mode 1. The last span styled with the signature bookmark marks the end of
        ''' the removal, just after its "&lt;/span&gt;", and findAutoSigStart supplies the start.
        ''' Any error is swallowed, leaving the file as Outlook wrote it.
        ''' </summary>
        Friend Shared Sub stripAutoSignatureFromHTML(sInHTMLFile As String, sOutHTMLFile As String)
            If _iStripAutoSig <> 1 Then Return

            Try
                Dim ecEnc As System.Text.Encoding = System.Text.Encoding.Default
                ecEnc = Helper.GetFileTextEncoding(sInHTMLFile)

                Dim sText = System.IO.File.ReadAllText(sInHTMLFile, ecEnc)
                Dim iStart As Integer
                Dim iEnd As Integer
                iStart = sText.LastIndexOf("mso-bookmark:_MailAutoSig")
                If iStart > -1 Then
                    iEnd = sText.IndexOf("</span>", iStart)
                    ' Len("</span>") is 7, so both the scan end and the removal end lie just past
                    ' the closing span tag.
                    Dim iTagStart = findAutoSigStart(sText, iEnd + Len("</span>"))
                    sText = sText.Remove(iTagStart, iEnd + Len("</span>") - iTagStart)
                End If

                System.IO.File.WriteAllText(sOutHTMLFile, sText, ecEnc)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Scans from just after the last name="_MailAutoSig"&gt; anchor up to iEnd, counting
        ''' "&lt;" followed by any other character as +1 and "&lt;/" or "/&gt;" as -1. It then
        ''' starts at the "&lt;" of the anchor tag and steps back one more "&lt;" for each positive
        ''' count. Example: "&lt;p&gt;&lt;span&gt;SIG&lt;/span&gt;" counts +1, +1, -1 = 1, so the
        ''' start moves back one tag.
        ''' </summary>
        Private Shared Function findAutoSigStart(htmlText As String, iEnd As Integer) As Object
            Dim iStart = htmlText.LastIndexOf("name=""_MailAutoSig"">") + Len("name=""_MailAutoSig"">")

            Dim iInTag As Integer = 0
            Dim chLast As Char = "X"c
            For i As Integer = iStart To iEnd
                Dim ch = htmlText(i)
                If ch = "/"c Then
                    If chLast = "<"c Then
                        iInTag -= 1
                    End If
                ElseIf ch = ">"c Then
                    If chLast = "/"c Then
                        iInTag -= 1
                    End If
                Else
                    If chLast = "<"c Then
                        iInTag += 1
                    End If
                End If

                chLast = ch
            Next

            logInfo(clsDebug, "findAutoSigStart", $"go back {iInTag} tags")

            ' The search starts before the anchor text, so i1 is the "<" that opens the anchor's
            ' own tag; with a count of zero or less the removal starts there.
            Dim i1 = htmlText.LastIndexOf("<", iStart - 1)
            If iInTag > 0 Then
                For i As Integer = 0 To iInTag - 1
                    i1 = htmlText.LastIndexOf("<", i1 - 1)
                Next
            End If
            Return i1
        End Function

        ''' <summary>
        ''' Shared variant taking any item: opens its inspector and Word editor, selects the
        ''' _MailAutoSig bookmark and deletes the selection. All errors are swallowed, and the
        ''' inspector is not cached or released here.
        ''' </summary>
        Friend Shared Sub stripAutoSignatureFromMailItem(mt As Object)
            Try
                Dim objInspector = mt.GetInspector
                Dim objWordDoc = objInspector.WordEditor
                Dim bkmarks = objWordDoc.Bookmarks("_MailAutoSig")
                If bkmarks IsNot Nothing Then
                    bkmarks.Select()
                    objWordDoc.Windows(1).Selection.Delete()
                End If

                objInspector = Nothing
                objWordDoc = Nothing
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' On Error Resume Next makes any failing statement fall through to the next one. The
        ''' method acts only in modes 2 and 3, and mode 3 displays the item first so it has an
        ''' inspector. Inspector and editor are kept in fields for Dispose.
        ''' </summary>
        Private Sub stripAutoSignatureFromMailItem()
            On Error Resume Next
            If _iStripAutoSig <> 2 AndAlso _iStripAutoSig <> 3 Then Exit Sub
            If _iStripAutoSig = 3 Then
                _olMailItem.Display() 'Wenn eine Nachricht noch nicht angezeigt wird, dann erstellt
                '"Display" auch den dazugehörigen Inspector
            End If

            If _olInspector Is Nothing Then _olInspector = _olMailItem.GetInspector
            If _olWordDoc Is Nothing Then _olWordDoc = _olInspector.WordEditor

            ' Under Resume Next a missing editor is only logged; the bookmark lookup that follows
            ' then fails and is skipped.
            If _olWordDoc Is Nothing Then
                clsDebug.Monitor("MSOutlookWrapper.tripAutoSignature", "WordEditor cannot be retrieved.")
            End If

            Dim bkmarks = _olWordDoc.Bookmarks("_MailAutoSig")
            If bkmarks IsNot Nothing Then
                bkmarks.Select()
                _olWordDoc.Windows(1).Selection.Delete()
            End If
            bkmarks = Nothing
        End Sub

#Region "IDisposable Support"
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Closes the inspector with save, releases the Word editor before the inspector,
            ' closes the item with save in mode 3, then releases the item. The converted file is
            ' deleted last, after the item loaded from it has been released.
            If Not Me.disposedValue Then
                If _olMailItem IsNot Nothing Then
                    If _olInspector IsNot Nothing Then
                        _olInspector.Close(1) ' olInspectorSave
                        If _olWordDoc IsNot Nothing Then
                            Marshal.ReleaseComObject(_olWordDoc)
                        End If
                        Marshal.ReleaseComObject(_olInspector)
                    End If
                    _olWordDoc = Nothing
                    _olInspector = Nothing
                    If _iStripAutoSig = 3 Then
                        _olMailItem.Close(1) ' olInspectorSave
                    End If
                    Marshal.ReleaseComObject(_olMailItem)
                    _olMailItem = Nothing
                End If
                If _sCrackedFile IsNot Nothing Then
                    General.FileSystem.KillFile(_sCrackedFile, False)
                    _sCrackedFile = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
#End Region


    ''' <summary>
    ''' Contract used by Items(Of T): a parameterless instance is first asked willHandle for each
    ''' COM element, and Obj is then set on that same instance.
    ''' </summary>
    Public Interface IItemClass
        Property Obj() As Object
        ''' <summary>
        ''' Check whether a object representing a object of the class can be used.
        ''' </summary>
        ''' <param name="theObj">The object to check</param>
        ''' <returns>need a better name for the method</returns>
        ''' <remarks>Follows the 'Duck-Typing' Paradigma</remarks>
        Function willHandle(theObj As Object) As Boolean
    End Interface

    ''' <summary>
    ''' Values match Outlook's importance constants; ImportanceHigh is an alias with the same value,
    ''' 2, as olImportanceHigh.
    ''' </summary>
    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
        ImportanceHigh = olImportanceHigh
    End Enum

    ''' <summary>
    ''' Wraps any Outlook item that exposes Actions. Unlike MailItem, it has no Dispose and builds a
    ''' new attachment list on every read.
    ''' </summary>
    Public Class DocumentItem
        Implements IItemClass


        Private _olDocumentItem As Object

        Sub New()
        End Sub

        Sub New(olDocumentItem As Object)
            _olDocumentItem = olDocumentItem
        End Sub

        Public Property Obj() As Object Implements IItemClass.Obj
            Get
                Return _olDocumentItem
            End Get
            Set(value As Object)
                _olDocumentItem = value
            End Set
        End Property

        ''' <summary>
        ''' Check whether a object representing a object of the class can be used.
        ''' </summary>
        ''' <param name="theObj">The object to check</param>
        ''' <returns>need a better name for the method</returns>
        ''' <remarks>Follows the 'Duck-Typing' Paradigma</remarks>
        Friend Function willHandle(theObj As Object) As Boolean Implements IItemClass.willHandle
            ' Accepts any object whose Actions property can be read; mail items pass this test as
            ' well.
            Try
                Dim v = theObj.Actions
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public ReadOnly Property Attachments() As Items(Of Attachment)
            Get
                Return New Items(Of Attachment)(_olDocumentItem.Attachments)
            End Get
        End Property

        Public Property Subject() As String
            Get
                Return _olDocumentItem.Subject
            End Get
            Set(value As String)
                _olDocumentItem.Subject = value
            End Set
        End Property

        Property Importance() As OlImportance
            Get
                Return _olDocumentItem.Importance
            End Get
            Set(value As OlImportance)
                _olDocumentItem.Importance = value
            End Set
        End Property

        Sub Save()
            _olDocumentItem.Save()
        End Sub
    End Class

    ''' <summary>
    ''' Wraps one attachment; willHandle accepts an element whose FileName can be read and converted
    ''' to String.
    ''' </summary>
    Class Attachment
        Implements IItemClass

        Private _olAttachment As Object

        Sub New()
        End Sub

        Friend Sub New(olAttachment As Object)
            _olAttachment = olAttachment
        End Sub

        Public Property Obj() As Object Implements IItemClass.Obj
            Get
                Return _olAttachment
            End Get
            Set(value As Object)
                _olAttachment = value
            End Set
        End Property

        ''' <summary>
        ''' Check whether a object representing a object of the class can be used.
        ''' </summary>
        ''' <param name="theObj">The object to check</param>
        ''' <returns>need a better name for the method</returns>
        ''' <remarks>Follows the 'Duck-Typing' Paradigma</remarks>
        Friend Function willHandle(theObj As Object) As Boolean Implements IItemClass.willHandle
            Try
                Dim v As String = theObj.FileName
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public ReadOnly Property FileName() As String
            Get
                Return _olAttachment.FileName
            End Get
        End Property

        Public Sub SaveAsFile(sPath As String)
            _olAttachment.SaveAsFile(sPath)
        End Sub

    End Class

    ''' <summary>
    ''' Wraps one recipient; willHandle accepts an element whose Type can be read. Each property
    ''' read creates a new wrapper.
    ''' </summary>
    Class Recipient
        Implements IItemClass
        Private _olRecipient As Object

        Sub New()
        End Sub

        Friend Sub New(olRecipient As Object)
            _olRecipient = olRecipient
        End Sub

        Public Property Obj() As Object Implements IItemClass.Obj
            Get
                Return _olRecipient
            End Get
            Set(value As Object)
                _olRecipient = value
            End Set
        End Property

        ''' <summary>
        ''' Check whether a object representing a object of the class can be used.
        ''' </summary>
        ''' <param name="theObj">The object to check</param>
        ''' <returns>need a better name for the method</returns>
        ''' <remarks>Follows the 'Duck-Typing' Paradigma</remarks>
        Friend Function willHandle(theObj As Object) As Boolean Implements IItemClass.willHandle
            Try
                Dim v = theObj.Type
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public ReadOnly Property AddressEntry() As AddressEntry
            Get
                Return New AddressEntry(_olRecipient.AddressEntry)
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor() As PropertyAccessor
            Get
                Return New PropertyAccessor(_olRecipient.PropertyAccessor)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Pass-through wrapper; property names and the binary value are handed to Outlook's
    ''' PropertyAccessor unchanged.
    ''' </summary>
    Class PropertyAccessor
        Private _olPropertyAccessor As Object

        Friend Sub New(olPropertyAccessor As Object)
            _olPropertyAccessor = olPropertyAccessor
        End Sub

        Function GetProperty(propName As String) As Object
            Return _olPropertyAccessor.GetProperty(propName)
        End Function

        Public Function BinaryToString(prop As Object) As String
            Return _olPropertyAccessor.BinaryToString(prop)
        End Function
    End Class


    Class AddressEntry
        Private _olAddressEntry As Object

        Friend Sub New(olAddressEntry As Object)
            _olAddressEntry = olAddressEntry
        End Sub

        Function GetExchangeUser() As ExchangeUser
            Return New ExchangeUser(_olAddressEntry.GetExchangeUser())
        End Function
    End Class

    Class ExchangeUser
        Private _olExchangeUser As Object

        Friend Sub New(olExchangeUser As Object)
            _olExchangeUser = olExchangeUser
        End Sub

        Public ReadOnly Property PrimarySmtpAddress() As String
            Get
                Return _olExchangeUser.PrimarySmtpAddress
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Wraps an Outlook namespace. Session and Folders are wrapped once on first access and reused
    ''' afterwards.
    ''' </summary>
    Class [NameSpace]
        Private _olNameSpace As Object

        Friend Sub New(olNS As Object)
            _olNameSpace = olNS
        End Sub

        Private _Session As [NameSpace]
        Public ReadOnly Property Session() As [NameSpace]
            Get
                If _Session Is Nothing Then _Session = New [NameSpace](_olNameSpace.Session)
                Return _Session
            End Get
        End Property

        Private _Folders As Folders
        Public ReadOnly Property Folders() As Folders
            Get
                If _Folders Is Nothing Then _Folders = New Folders(_olNameSpace.Folders)
                Return _Folders
            End Get
        End Property

        ''' <summary>
        ''' Arguments are passed by position to Outlook's Logon as profile name, password,
        ''' show-dialog and new-session, so the defaults request no dialog and a new session.
        ''' </summary>
        Public Sub Logon(Optional sName As String = "outlook",
                         Optional sPassword As String = "",
                         Optional bVal1 As Boolean = False,
                         Optional bVal2 As Boolean = True)
            _olNameSpace.Logon(sName, sPassword, bVal1, bVal2)
        End Sub


        Public Sub Logoff()
            _olNameSpace.Logoff()
        End Sub

        ''' <summary>
        ''' Returns Nothing when Outlook's folder picker yields nothing, for example when the dialog
        ''' is cancelled; otherwise the folder is wrapped.
        ''' </summary>
        Public Function PickFolder() As MAPIFolder
            Dim oMF = _olNameSpace.PickFolder

            If oMF Is Nothing Then
                Return Nothing
            Else
                Return New MAPIFolder(oMF)
            End If
        End Function

        Public Function CreateRecipient(RecipientName As String) As Recipient
            Dim objRecipient As Object = _olNameSpace.CreateRecipient(RecipientName)
            If objRecipient Is Nothing Then
                Return Nothing
            Else
                Return New Recipient(objRecipient)
            End If

        End Function
    End Class

    Class Folders
        Private _olFolders As Object

        Friend Sub New(olFolders As Object)
            _olFolders = olFolders
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _olFolders.Count
            End Get
        End Property

        ''' <summary>
        ''' The index is passed straight to the COM collection, which in Outlook is 1-based; each
        ''' read returns a new wrapper.
        ''' </summary>
        Default Public ReadOnly Property Item(idx As Integer) As MAPIFolder
            Get
                Return New MAPIFolder(_olFolders(idx))
            End Get
        End Property


        Private _Session As [NameSpace]
        Public ReadOnly Property Session() As [NameSpace]
            Get
                If _Session Is Nothing Then _Session = New [NameSpace](_olFolders.Session)
                Return _Session
            End Get
        End Property
    End Class

    Class MAPIFolder
        Private _olMAPIFolder As Object

        Friend Sub New(olFolder As Object)
            _olMAPIFolder = olFolder
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _olMAPIFolder.Name
            End Get
        End Property

        Public ReadOnly Property FolderPath() As String
            Get
                Return _olMAPIFolder.FolderPath
            End Get
        End Property


        ''' <summary>
        ''' MailItems and DocumentItems both wrap the same Outlook Items collection and keep only
        ''' the elements their willHandle accepts, so an item with Actions can appear in both.
        ''' Elements built this way use the parameterless constructor, so no signature stripping
        ''' happens.
        ''' </summary>
        Public ReadOnly Property MailItems() As Items(Of MailItem)
            Get
                Return New Items(Of MailItem)(_olMAPIFolder.Items)
            End Get
        End Property

        Public ReadOnly Property DocumentItems() As Items(Of DocumentItem)
            Get
                Return New Items(Of DocumentItem)(_olMAPIFolder.Items)
            End Get
        End Property


        ''' <summary>
        ''' Returns Nothing when Outlook reports no parent; otherwise Parent is read a second time
        ''' and wrapped in a new wrapper.
        ''' </summary>
        Public ReadOnly Property Parent() As MAPIFolder
            Get
                If _olMAPIFolder.Parent Is Nothing Then
                    Return Nothing
                Else
                    Return New MAPIFolder(_olMAPIFolder.Parent)
                End If
            End Get
        End Property

        Private _Folders As Folders
        Public ReadOnly Property Folders() As Folders
            Get
                If _Folders Is Nothing Then _Folders = New Folders(_olMAPIFolder.Folders)
                Return _Folders
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A list snapshot built once from an Outlook collection. Each COM element is tested by a fresh
    ''' TClass instance, and rejected elements are skipped silently. The COM collection is kept so
    ''' that Add(String) can add to Outlook as well.
    ''' </summary>
    Class Items(Of TClass As {Class, New, IItemClass})
        Inherits System.Collections.Generic.List(Of TClass)

        Private _olItems As Object

        Friend Sub New(olItems As Object)
            _olItems = olItems

            Dim itm As TClass
            Dim objItm As Object
            ' Late-bound For Each enumerates the COM collection; later changes in Outlook do not
            ' change this list.
            For Each objItm In _olItems
                itm = New TClass
                If itm.willHandle(objItm) Then
                    itm.Obj = objItm
                    Add(itm)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates an empty list with no COM collection behind it; Recipients uses it as a fallback
        ''' when the item's collection cannot be read.
        ''' </summary>
        Friend Sub New()
        End Sub

        ''' <summary>Adds to the Outlook collection (an item of the message class, or a file as attachment) and its wrapper to the list.</summary>
        Public Overloads Function Add(value As String) As TClass
            ' Outlook's Add result is wrapped directly without a willHandle check, and the wrapper
            ' is appended through MyBase.Add to reach the List overload.
            Dim itm As New TClass
            itm.Obj = _olItems.Add(value)
            MyBase.Add(itm)
            Return itm
        End Function

    End Class

    ''' <summary>
    ''' Values match Outlook's body-format constants; MailItem.BodyFormat falls back to
    ''' olFormatPlain.
    ''' </summary>
    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1 ' text format
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

End Class
' ReSharper restore InconsistentNaming
