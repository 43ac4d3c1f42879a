' Sends documents from the electronic file to the online client account (OMK) through a
' clsEMandantenAkteInterf and records the result on each document. sendToEMandantenAkte drives the
' flow. For each document it gets a PDF or original copy, checks its size with canSendFileToOMK,
' sets parent parameters with ggfSetOMKExtParam, and sends it under an id from EAkteID2OMKID. On
' success, setOMKFlagToDocument stores the sent date, flag and ids as tagged values. The tag names
' are public shared properties, and temporary copies are deleted at the end.
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain
Imports galvolin.common.[out].General


''' <summary>
''' Helper Klasse, um das Senden ans OMK zu kapseln, damit die Klienten sich nicht um technischen Details kümmern muessen. 
''' Die Technik könnte man damit nachrüsten.
''' </summary>
''' <remarks></remarks>
Public Class clsOMKHelper


    ''' <summary>
    ''' Prefix that turns a record id into an OMK id and back, e.g. record 42 becomes "E-Akte-42".
    ''' </summary>
    Private Const C_ID_PREFIX As String = "E-Akte-"
    Private Const C_OMK_ID_TAG As String = "omkid"
    Private Const C_OMK_PARENT_ID_TAG As String = "omkparentid"
    Private Const C_SENT_TO_OMK_TAG As String = "senttoomk"
    Private Const C_OMK_LAST_SENT_DATE_TAG As String = "omklastsentdate"

    ''' <summary>
    ''' Tag names live in shared fields initialised from the constants and are exposed only through
    ''' read-only properties, so every caller reads and writes the same keys.
    ''' </summary>
    Private Shared _OMKIDTagName As String = C_OMK_ID_TAG
    Private Shared _OMKParentIDTagName As String = C_OMK_PARENT_ID_TAG
    Private Shared _SentToOMKTagName As String = C_SENT_TO_OMK_TAG
    Private Shared _OMKLastSentDateTagName As String = C_OMK_LAST_SENT_DATE_TAG

    Public Shared ReadOnly Property OMKIDTagName As String
        Get
            Return _OMKIDTagName
        End Get
    End Property

    Public Shared ReadOnly Property OMKParentIDTagName As String
        Get
            Return _OMKParentIDTagName
        End Get
    End Property

    Public Shared ReadOnly Property SentToOMKTagName As String
        Get
            Return _SentToOMKTagName
        End Get
    End Property

    Public Shared ReadOnly Property OMKLastSentDateTagName As String
        Get
            Return _OMKLastSentDateTagName
        End Get
    End Property

    Private Shared _tracer As clsTraceNet = New clsTraceNet("clsOMKHelper")

    Public Shared Function EAkteID2OMKID(iRecordID As Integer) As String
        Return String.Format("{0}{1}", C_ID_PREFIX, iRecordID)
    End Function

    Public Shared Function OMKID2EAkteID(sOMKID As String) As Integer
        ' Removes every occurrence of the prefix and parses the rest; anything that is not then a
        ' plain integer yields 0, e.g. "E-Akte-42" gives 42 but "X-42" gives 0.
        Dim sEAkteId As String = sOMKID.Replace(C_ID_PREFIX, String.Empty)
        Dim iRec As Integer = 0
        Integer.TryParse(sEAkteId, iRec)
        Return iRec
    End Function

    ''' <summary>
    ''' Prüff, ob eine Datei an das OMK gesendet werden kann.
    ''' </summary>
    ''' <param name="sFile">Dateiname</param>
    ''' <param name="sBemerkung">Bemerkung des Dokuments</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Der Sinn hinter der Anwendung ist eine Vorabfilterung. Da
    ''' die Funktion eh "bool" zurückgibt, kann man alles Checks damit 
    ''' abhandeln.
    ''' </remarks>
    Public Shared Function canSendFileToOMK(sFile As String, sBemerkung As String) As Boolean
        ' FileInfo.Length throws if the file does not exist; in sendToEMandantenAkte that
        ' exception is caught per document and reported there.
        Dim fi As New IO.FileInfo(sFile)
        ' The limit is 1024 * 1024 * 50 = 52,428,800 bytes; a file of exactly that size still
        ' passes because the test is strictly greater.
        If fi.Length > 1024 * 1024 * 50 Then
            Dim msg As String = "Senden an das Online Mandantenkonto (OMK) ist nicht möglich, da das zu übertragende Dokument """ + sBemerkung + """ die maximale Dateigröße von 50MB überschreitet."
            With RARuntime.Instance
                .RAMsgBoxEx(msg, MsgBoxStyle.OkOnly, "Senden an das Mandantenkonto (OMK)")
            End With
            _tracer.logErr("Datei größer als 50MB: {0}, File: {1}", sBemerkung, sFile)
            Return False
        End If


        Return True
    End Function

    Public Shared Sub ggfSetOMKExtParam(
                      omk As clsEMandantenAkteInterf,
                      doc As DMSDocumentFields, 
                      Optional parentDocList As List(Of DMSDocumentFields) = Nothing)
        Try
            ' Clears parameters left over from an earlier document before any are set, so a
            ' document without a parent is sent without parent data.
            omk.resetAllExtendedSendParam()
            If doc.ParentDocRecordID > 0 Then
                Dim parentDoc As DMSDocumentFields = Nothing
                If parentDocList IsNot Nothing Then
                    ' Looks in the caller's list first, so a parent shared by several documents is
                    ' loaded from the database only once.
                    For Each doc0 In parentDocList
                        If doc0.RecordID = doc.ParentDocRecordID Then
                            parentDoc = doc0
                            Exit For
                        End If
                    Next
                End If
                If parentDoc Is Nothing Then
                    Using dmsdoc As New DMSDocument()
                        ' A Load result above zero is taken as success; the loaded parent is
                        ' appended to the caller's list so later documents with the same parent
                        ' find it there.
                        If dmsdoc.Load(doc.ParentDocRecordID) > 0 Then
                            parentDoc = New DMSDocumentFields(dmsdoc)
                            If parentDocList IsNot Nothing Then
                                parentDocList.Add(parentDoc)
                            End If
                        End If
                    End Using
                End If
                If parentDoc IsNot Nothing Then
                    ' Uses the same "E-Akte-" form as EAkteID2OMKID, so ParentId matches the id
                    ' under which the parent itself is sent.
                    omk.setExtendedSendParam("ParentId", String.Format("E-Akte-{0}", parentDoc.RecordID))
                    omk.setExtendedSendParam("ParentDocumentName", parentDoc.Bemerkung)
                End If
            End If
        Catch ex As Exception
            ' Failures here are only logged and not rethrown, so the caller still sends the
            ' document with whatever parameters were set before the error.
            _tracer.logErr(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Setzt die Datenbank-Tags, die angeben, dass ein Dokument auf dem OMK per Cloud publiziert 
    ''' worden ist.
    ''' </summary>
    ''' <param name="doc">Das E-Akte.Dokument <see cref="DMSDocumentFields"/></param>
    ''' <param name="bClear">Löschen? oder Setzen?</param>
    Public Overloads Shared Sub setOMKFlagToDocument(
            ds As DataSources.DMSDocumentDataSourceBase,
            doc As DMSDocumentFields, 
            Optional bClear As Boolean = False)
        ' Records without a positive id have no database row to tag, so nothing is written.
        If doc.RecordID <= 0 Then
            Exit Sub
        End If
        Try
            Using theDoc As New DMSDocument(ds)
                Try
                    ' The timestamp uses Now in the current culture's default format and is taken
                    ' before the lock.
                    Dim sSendDate As String = Now.ToString
                    theDoc.RecordID = doc.RecordID
                    ' When the lock fails the method stops; the Exit Sub still passes through the
                    ' Finally below, so Unlock is called.
                    If Not theDoc.Lock(-1) Then
                        ' Fehler beim Sperren:
                        ' Wenn es gesperrt ist, dann kann man aufhören
                        Exit Sub
                    End If
                    ' Tags are written only when the record loads; with bClear each of the four
                    ' tags is set to an empty string instead.
                    If theDoc.Load(doc.RecordID) > 0 Then
                        With theDoc
                            ' IIf returns Object and evaluates both branches, hence the ToString
                            ' here and EAkteID2OMKID being computed even when clearing.
                            .taggedAppStringValue(OMKLastSentDateTagName) = IIf(bClear, String.Empty, sSendDate).ToString
                            .taggedAppStringValue(SentToOMKTagName) = IIf(bClear, String.Empty, "True").ToString
                            .taggedAppStringValue(OMKIDTagName) = IIf(bClear, String.Empty, EAkteID2OMKID(.RecordID)).ToString
                            ' For a document whose ParentDocRecordID is 0 this stores "E-Akte-0".
                            .taggedAppStringValue(OMKParentIDTagName) = IIf(bClear, String.Empty, EAkteID2OMKID(.ParentDocRecordID)).ToString
                            .Save()
                        End With
                    Else
                        theDoc.RecordID = doc.RecordID
                    End If
                Finally
                    ' Releases the lock in every case, including after a failed load or a save
                    ' that throws.
                    theDoc.Unlock()
                End Try
                With theDoc
                    ' Copies the four tag values back from the database copy into the caller's
                    ' object, so its in-memory fields match what was stored.
                    doc.taggedAppStringValue(OMKLastSentDateTagName) = .taggedAppStringValue(OMKLastSentDateTagName)
                    doc.taggedAppStringValue(SentToOMKTagName) = .taggedAppStringValue(SentToOMKTagName)
                    doc.taggedAppStringValue(OMKIDTagName) = .taggedAppStringValue(OMKIDTagName)
                    doc.taggedAppStringValue(OMKParentIDTagName) = .taggedAppStringValue(OMKParentIDTagName)
                End With
            End Using
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Setzt die Datenbank-Tags, die angeben, dass ein Dokument auf dem OMK per Cloud publiziert 
    ''' worden ist.
    ''' </summary>
    ''' <param name="doc">Das E-Akte.Dokument <see cref="DMSDocumentFields"/></param>
    ''' <param name="bClear">Löschen? oder Setzen?</param>
    Public Overloads Shared Sub setOMKFlagToDocument(doc As DMSDocumentFields, Optional bClear As Boolean = False)
        ' Creates a default data source for this one call and disposes it afterwards.
        Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()

            setOMKFlagToDocument(ds, doc, bClear)
        End Using
    End Sub

    Public Overloads Shared Function sendToEMandantenAkte(omk As clsEMandantenAkteInterf, doclst As IEnumerable(Of DMSDocumentFields)) As Integer
        Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            Return sendToEMandantenAkte(ds, omk, doclst)
        End Using
    End Function

    Public Overloads Shared Function sendToEMandantenAkte(
        ds As DataSources.DMSDocumentDataSourceBase, omk As clsEMandantenAkteInterf, doclst As IEnumerable(Of DMSDocumentFields)) As Integer
        Dim iCount As Integer = 0
        ' Collects every temporary file produced while sending, so the Finally block can delete
        ' them even after an error.
        Dim delList As New List(Of String)

        Try
            _tracer.funcIn()

            ' A null or empty list skips sending and all message boxes, and the function returns
            ' 0.
            If (Not doclst.IsNullOrEmpty) Then
                ' One DMSDocument is reused for all items, with Copy filling it from each item in
                ' turn.
                Using doc As New DMSDocument(ds)
                    For Each f In doclst

                        Try
                            doc.Copy(f)
                            ' Prefers a PDF copy and falls back to the original file when no path
                            ' comes back or the file is missing.
                            Dim sFile As String = doc.GetDMSFile(DMSDocument.FileCopyType.PDF_WithNoDommyPDF)
                            If String.IsNullOrEmpty(sFile) OrElse Not IO.File.Exists(sFile) Then

                                ' Doppelund geht nicht, auf WebAkte und oMK werden nur *.pdf's gesendet!

                                ' Kein PDF zu senden: original senden!
                                sFile = doc.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)

                            End If

                            ' Registered for deletion before the size check, so files that are too
                            ' large are removed as well.
                            delList.Add(sFile)

                            If canSendFileToOMK(sFile, f.Bemerkung) Then
                                ' No parent list is passed, so the parent is loaded from the
                                ' database again for every document.
                                ggfSetOMKExtParam(omk, doc)
                                Dim sId As String = EAkteID2OMKID(doc.RecordID)

                                ' Only a successful send raises the count and writes the sent
                                ' tags; setOMKFlagToDocument(f) opens its own default data source
                                ' rather than using ds.
                                If omk.sendFile(sFile, sId, doc.Bemerkung) Then
                                    iCount += 1
                                    ' Flag setzen:
                                    setOMKFlagToDocument(f)
                                Else
                                    RARuntime.Instance.RAMsgBoxEx(String.Format("Fehler beim Versenden des Dokuments '{0}' ({1}) an das Online Mandantenkonto (OMK)", f.RecordID, f.Bemerkung), "Senden an Online Mandantenkonto (OMK)", MessageBoxButtons.OK)
                                End If
                            End If

                        Catch ex As Exception
                            ' An exception for one document is reported, and the loop continues
                            ' with the next.
                            RARuntime.Instance.RAMsgBoxEx(String.Format("Fehler beim Versenden des Dokuments '{0}' ({1}) an das Online Mandantenkonto (OMK)", f.RecordID, f.Bemerkung), "Senden an Online Mandantenkonto (OMK)", MessageBoxButtons.OK)
                            ErrorMessageWithMessagebox(ex)
                        End Try

                    Next
                    ' The summary tells one, several and no sent documents apart, e.g. an iCount
                    ' of 3 gives the plural text.
                    If iCount > 0 Then
                        Dim msg As String

                        If iCount > 1 Then
                            msg = String.Format("Es wurden {0} Dokumente an das Online Mandantenkonto versandt.", iCount)
                        Else
                            msg = "Es wurde ein Dokument an das Online Mandantenkonto versandt."
                        End If
                        RARuntime.Instance.RAMsgBoxEx(msg, "Senden an Online Mandantenkonto (OMK)", MessageBoxButtons.OK)
                    Else
                        RARuntime.Instance.RAMsgBoxEx("Es wurden keine Dokumente an das Online Mandantenkonto (OMK) versandt.", "Senden an Online Mandantenkonto (OMK)", MessageBoxButtons.OK)
                    End If
                End Using
            End If

            _tracer.funcOut("Gesendet: {0} Dokument/e", iCount)
        Catch ex As Exception
            _tracer.logErr(ex)
            ErrorMessageWithMessagebox(ex)
        Finally
            ' Deletion runs after both success and failure.
            For Each delstr In delList
                FileSystem.KillFile(delstr, False)
            Next
        End Try
        ' The count covers only documents whose sendFile returned True.
        Return iCount
    End Function
End Class
