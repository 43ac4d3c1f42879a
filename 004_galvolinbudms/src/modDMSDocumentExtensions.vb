Imports galvolin.bu.dms.Data
Imports Selvolio.EAkte.Library
Imports Selvolio.EAkte.Library.WF
Imports Selvolio.EAkte.Library.WF.Data
Imports Selvolio.EAkte.Library.WF.UI
Imports galvolin.common
Imports galvolin.common.ramain


Public Module modDMSDocumentExtensions

#Region "Verfügung und evtl. vorhandene Notiz"
    <System.Runtime.CompilerServices.Extension()>
    Public Function createWFDocument(doc As Data.DMSDocumentFields) As WF.Data.Document
        ' This builds a new document on each call and does not store it in _eAkteDocumentWF,
        ' unlike prepareDocumentWF.
        Return New WF.Data.Document(CType(doc.Akte, DMSData.Aktennummer)) With {
                                                          .oDMSDocumentObject = doc,
                                                          .lRecordID = doc.RecordID,
                                                          .sBemerkung = doc.Bemerkung.RANoNothing,
                                                          .dtDatum = doc.Dokumentdatum
                                                         }
    End Function


    ''' <summary>
    ''' Bestimmte Verfügungen zu dem Dokument editieren.
    ''' </summary>
    ''' <param name="inVerfLst">Eine Liste mit gültigen, noch nicht quittierten Verfügungen. Zu einem Dokument</param>
    ''' <returns>Eine Liste mit gültigen, noch nicht quittierten Verfügungen. Zu einem Dokument</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function editExistingValidVerfugungen(doc As Data.DMSDocumentFields, inVerfLst As List(Of Data.DMSDocumentVefuegungFields)) As List(Of Data.DMSDocumentVefuegungFields)

        ' Returns Nothing both for empty input and for a cancelled dialog, so callers cannot tell
        ' the two apart.
        If (inVerfLst.IsNullOrEmpty()) Then
            DMSDocumentFields._theTrace.logInfo("Die übergebene Verfügungsliste ist leer!")
            Return Nothing
        End If

        Dim attDoc = createWFDocument(doc)
        Dim lstOldVerf = inVerfLst.convertToWFVerfuegung()

        DMSDocumentFields._theTrace.funcIn("Verfügungsdialog wird mit {0} Verfügungen aufgerufen...", inVerfLst.Count)

        Dim dlgLstVerf = (New CVerfuegungForm).editExistingVerfuegungenClassicForm(attDoc, lstOldVerf)

        Dim retLst As List(Of Data.DMSDocumentVefuegungFields) = Nothing


        ' Nothing means the dialog was cancelled and nothing is touched. An empty list is not
        ' Nothing: it marks every existing entry as removed, and all of them are deleted below.
        If (dlgLstVerf IsNot Nothing) Then   '' Es wurden Verfügungen geändert und/oder neue erzeugt. Ansonsten wurde der Dialog "abortet".
            Try
                DMSDocumentFields._theTrace.logInfo("Verfügungsdialog: {0} Verfügungen zurückgeliefert", dlgLstVerf.Count)

                Using dataSource As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource
                    Using dmsdoc = New Data.DMSDocument(dataSource, doc)

                        Using dmsverfdoc = New Data.DMSDocumentVerfuegung(dataSource)

                            ' The lock is held across all deletions and saves and is released in
                            ' the Finally below, also when an error is rethrown.
                            doc.Lock(-1)

                            '' Verfügungen, die nicht mehr in der Liste sind als gelöscht ansehen.
                            Dim cntDel As Integer = 0
                            ' An input entry is deleted when no dialog entry carries its RecordID
                            ' in DMSVerfuegungRecordID. This comparison is the only link between
                            ' the old list and the dialog result.
                            For Each exWfVerf In inVerfLst

                                Dim bFound As Boolean = False

                                For Each dlgVerf In dlgLstVerf

                                    If (exWfVerf.RecordID = dlgVerf.DMSVerfuegungRecordID) Then
                                        bFound = True
                                        Exit For
                                    End If

                                Next

                                If (Not bFound) Then

                                    DMSDocumentFields._theTrace.logInfo("Verfügung löschen... ID: {0}, Von: {1}, An: {2}, Erl.: {3}, {4}",
                                                                        exWfVerf.RecordID, exWfVerf.FromUserID, exWfVerf.ToUserID, exWfVerf.Erledigt, exWfVerf.Text)
                                    ' Copy loads the entry into the reused object so that Delete
                                    ' removes that record.
                                    dmsverfdoc.Copy(exWfVerf)
                                    dmsverfdoc.Delete()
                                    cntDel += 1
                                    DMSDocumentFields._theTrace.logInfo("ID: {0} wurde gelöscht", exWfVerf.RecordID)

                                End If

                            Next

                            retLst = New List(Of DMSDocumentVefuegungFields)

                            For Each dlgVerf In dlgLstVerf
                                DMSDocumentFields._theTrace.logInfo("Speichern: {5} Sofortn.: {6}, ID: {0}, Von: {1}, An: {2}, Erl.: {3}, {4}",
                                                                    dlgVerf.DMSVerfuegungRecordID, dlgVerf.FromUserId, dlgVerf.ToUserId, dlgVerf.IsErledigt, dlgVerf.Text, dlgVerf.IsDirty, dlgVerf.isAlsSofortnachricht)

                                ' Only changed entries are saved and returned, so the returned
                                ' list can be shorter than the dialog list. For example, 3
                                ' returned entries with 1 changed gives a list of 1. Unchanged
                                ' entries are neither saved nor reported.
                                If (Not dlgVerf.IsDirty) Then Continue For

                                dlgVerf.saveVerfExt(dmsdoc)
                                DMSDocumentFields._theTrace.logInfo("ID: {0} wurde gepseichert.", dlgVerf.DMSVerfuegungRecordID)

                                Dim retVerf = dlgVerf.convertToDMSVerfuegung()
                                retLst.Add(retVerf)

                            Next

                            DMSDocumentFields._theTrace.funcOut("Input: {0}, Aktualisiert: {1}, gelöscht: {2}", inVerfLst.Count, retLst.Count, cntDel)

                        End Using

                    End Using

                End Using

            Catch ex As Exception
                DMSDocumentFields._theTrace.logErr(ex)

                Throw
            Finally
                doc.Unlock()
            End Try

        Else
            DMSDocumentFields._theTrace.funcOut("Verfügungsdialog: Keine Änderungen vorgenommen.")
        End If

        Return retLst

    End Function

    ''' <summary>
    ''' Bestimmte Verfügungen zu dem Dokument editieren.
    ''' </summary>
    ''' <returns>Eine Liste mit gültigen, noch nicht quittierten Verfügungen. Zu einem Dokument</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function editExistingValidVerfugungen(doc As Data.DMSDocumentFields) As List(Of Data.DMSDocumentVefuegungFields)

        Dim retLst As List(Of Data.DMSDocumentVefuegungFields) = Nothing

        Try

            Using dmsDoc = New Data.DMSDocument(doc)
                '' Nur die gültigen, noch nicht quittierte Verfügungen
                Dim oldlist = dmsDoc.QueryVerfuegungen()

                If (Not oldlist.IsNullOrEmpty()) Then
                    ' The query result is copied into a new list because the other overload takes
                    ' a List. No entries means no dialog and a Nothing result.
                    Dim inVerfLst = New List(Of Data.DMSDocumentVefuegungFields)
                    For Each ov In oldlist
                        inVerfLst.Add(ov)
                    Next

                    retLst = doc.editExistingValidVerfugungen(inVerfLst)

                End If

            End Using

        Catch ex As Exception
            DMSDocumentFields._theTrace.logErr(ex)

            Throw

        End Try

        Return retLst

    End Function

#End Region

#Region "Verfügung"

    <Runtime.CompilerServices.Extension()>
    Public Function hasNewVerfuegungExt(doc As Data.DMSDocumentFields) As Boolean
        Dim attDoc = doc._eAkteDocumentWF
        ' True for any non-empty list, so the count is not checked.
        If (attDoc Is Nothing) Then Return False
        If (attDoc.Verfuegungen.IsNullOrEmpty()) Then Return False
        Return True   '' Im DMS Dokument gibt es nur eine Verfügung. Es darf auch nicht mehr als eine PRO Dokument abgelegt werden.
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function hasNewNotizExt(doc As Data.DMSDocumentFields) As Boolean
        If (doc._eAkteDocumentWF Is Nothing) Then Return False
        If (doc._eAkteDocumentWF.Notizen.IsNullOrEmpty()) Then Return False
        Return True         '' Es gibt nur eine Notiz im DMS Dokument.
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function addOrEditNewVerfuegungenExt(doc As Data.DMSDocumentFields, Optional lstAttachments As List(Of Data.DMSDocument.Attachment) = Nothing) As Boolean
        ' Without a valid case file, a message is shown and the dialog is never opened.
        If (Not doc.Akte.IsValid) Then
            WF.CSliderMeldungen.showAkteNeededForMsg("Verfügung", "Verfügung")
            Return False
        End If

        Dim verfDlgUDX = New CVerfuegungForm


        '' Ein Dokument aufbauen wenn nichts vorhanden ist
        prepareDocumentWF(doc, lstAttachments)

        Dim attDoc As WF.Data.Document = doc._eAkteDocumentWF

        Dim retIsOK = verfDlgUDX.editVerfuegungenClassicForm(attDoc)
        ' Selection is synced back only when the dialog returns True. On cancel the attachments
        ' stay as they were.
        If (retIsOK) Then
            '' Die Eigenschaften der Attachments müssen angepasst werden. Eine Rückleitung muss hier gemacht werden, da die aktualisierungen im externen Dialog gemacht wurde.
            syncAttachments(doc, lstAttachments)
        End If

        Return retIsOK
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function addOrEditNewVerfuegungenExt(contextdoc As Data.DMSDocumentFields,
                                                dtDatum As Date, sBemerkung As String,
                                                Optional lstAttachments As List(Of Data.DMSDocument.Attachment) = Nothing) As Boolean

        If (Not contextdoc.Akte.IsValid) Then
            WF.CSliderMeldungen.showAkteNeededForMsg("Verfügung", "Verfügung")
            Return False
        End If

        Dim verfDlgUDX = New CVerfuegungForm

        '' Ein Dokument aufbauen wenn nichts vorhanden ist
        '' In dieser Methode wird auch das Datum und die Bemerkung ausgetauscht.
        prepareDocumentWF(contextdoc, dtDatum, sBemerkung, lstAttachments)

        Dim attDoc As WF.Data.Document = contextdoc._eAkteDocumentWF

        Dim retIsOK = verfDlgUDX.editVerfuegungenClassicForm(attDoc)
        If (retIsOK) Then
            '' Die Eigenschaften der Attachments müssen angepasst werden. Eine Rückleitung muss hier gemacht werden, da die aktualisierungen im externen Dialog gemacht wurde.
            syncAttachments(contextdoc, lstAttachments)
        End If

        Return retIsOK

    End Function

#End Region

#Region "Notiz"
    <Runtime.CompilerServices.Extension()>
    Public Function addOrEditNewNotizExt(doc As DMSDocumentFields) As Boolean

        Dim notDlgUDX = New CNotizForm

        '' Ein Dokument aufbauen wenn nichts vorhanden ist
        prepareDocumentWF(doc)

        Dim attDoc As WF.Data.Document = doc._eAkteDocumentWF

        Return notDlgUDX.editNotizClassicForm(attDoc)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function addOrEditNewNotizExt(contextdoc As DMSDocumentFields, dtDatum As Date, sBemerkung As String) As Boolean

        Dim notDlgUDX = New CNotizForm

        '' Ein Dokument aufbauen wenn nichts vorhanden ist
        '' In dieser Methode wird auch das Datum und die Bemerkung ausgetauscht.
        prepareDocumentWF(contextdoc, dtDatum, sBemerkung)

        Dim attDoc As WF.Data.Document = contextdoc._eAkteDocumentWF

        Return notDlgUDX.editNotizClassicForm(attDoc)

    End Function

#End Region

#Region "GGF Speich."
    <System.Runtime.CompilerServices.Extension()>
    Public Function ggfSaveNewVerfAndNotizExt(doc As Data.DMSDocumentFields) As Boolean

        Using dataSource As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            ' Nothing for the attachments means the attachment documents stored in the WF document
            ' decide which documents get the entries.
            Return doc.ggfSaveNewVerfAndNotizExt(Nothing, dataSource)
        End Using

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ggfSaveNewVerfAndNotizExt(doc As Data.DMSDocumentFields, lstAttachments As List(Of Data.DMSDocument.Attachment)) As Boolean

        Using dataSource As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            Return doc.ggfSaveNewVerfAndNotizExt(lstAttachments, dataSource)
        End Using


    End Function

    ''' <param name="lstAttachments">Eine Liste von Attachments bei neuen Verfügungen etc.</param>
    ''' <param name="ds">Datasource</param>
    <Runtime.CompilerServices.Extension()>
    Public Function ggfSaveNewVerfAndNotizExt(doc As Data.DMSDocumentFields, lstAttachments As List(Of Data.DMSDocument.Attachment), ds As DataSources.DMSDocumentDataSourceBase) As Boolean
        '' NOTE: Wir gehen davon aus, dass die Quittierung erst nach dem Speichern der Verfügungen und Notizen kommt!

        Dim ret = True

        Dim attDoc As WF.Data.Document = doc._eAkteDocumentWF

        ' This starts as the context document, so the error log names it when the failure happens
        ' before any attachment is processed.
        Dim voidDmsDoc = doc

        Try
            '' Sofern das aktuelle Dokument eine neue Verfügung oder Notiz hat, diese aktuelle speichern.
            '' Wenn vorhandenes Dokument selbst erst erzeugt wird, noch kein Recordid vorhanden
            If (doc.RecordID > 0) Then
                ' Only a document with a RecordID above 0 gets its own notes and entries saved. A
                ' document that is still being created is skipped here, but its attachments are
                ' still handled below.
                Using dmsdoc = New DMSDocument(ds, doc)
                    Try

                        doc.Lock(-1)

                        '' Hier im Kontext Document treten keine Attachments auf. Es ist eben das contextdokument selbst
                        If (doc.hasNewNotizExt()) Then
                            ' And (not AndAlso) keeps every save running after one fails. The
                            ' result is False if any save failed.
                            ret = _saveNewNotizen(dmsdoc, attDoc.Notizen) And ret
                        End If

                        '' Hier im Kontext Document treten keine Attachments auf. Es ist eben das contextdokument selbst
                        If (doc.hasNewVerfuegungExt()) Then
                            ret = _saveNewVerfuegungen(dmsdoc, attDoc.Verfuegungen) And ret
                        End If

                    Finally
                        ' The copy back after the unlock refreshes doc with the values of dmsdoc
                        ' even when a save threw.
                        doc.Unlock()

                        '' Aktualisieren
                        doc.Copy(dmsdoc)
                    End Try
                End Using

            End If

            If (doc.hasNewVerfuegungExt()) Then
                Using attdmsdoc = New DMSDocument(ds)
                    Try

                        ' A non-empty caller list drives the loop. Otherwise the attachment
                        ' documents built in prepareDocumentWF are used, and they need both
                        ' bSelected and the Selected flag of the attachment.
                        If (Not lstAttachments.IsNullOrEmpty()) Then
                            '' Die neue Verfügung gehört zu den ausgewählten Dokumenten in der Attachment Liste. Die neuen Verfuegungen anfügen.
                            For Each att In lstAttachments
                                If (att Is Nothing) Then Continue For
                                If (Not att.Selected) Then Continue For
                                If (att.DMSDocFields Is Nothing) Then Continue For

                                If (att.DMSDocFields.RecordID <= 0) Then Continue For   '' Als Vorsorge. Eigtl. dürfte es auch nicht sein.

                                '' Die Context id ist dieselbe. Bei Fehler die anzeigen.
                                voidDmsDoc = att.DMSDocFields

                                '' Dokumentmanager mit den aktuellen Werten füllen
                                attdmsdoc.Copy(att.DMSDocFields)
                                attdmsdoc.Lock(-1)

                                ' The same list of new entries is saved to every selected
                                ' attachment, so each selected document gets its own copy of each
                                ' entry.
                                ret = _saveNewVerfuegungen(attdmsdoc, attDoc.Verfuegungen) And ret

                                attdmsdoc.Unlock()
                            Next

                        Else

                            '' Die neue Verfügung gehört zu den ausgewählten Dokumenten in der Attachment Liste. Die neuen Verfuegungen anfügen.
                            '' Ohne Attachmens geht es nicht.
                            '' Mit den ausgewälten immer Verfügungen speichern.
                            For Each att In attDoc.Attachment

                                ' CType throws if oDMSDocumentObject holds another type.
                                ' prepareDocumentWF stores DMSDocument.Attachment here.
                                Dim attDms = CType(att.oDMSDocumentObject, DMSDocument.Attachment)

                                If (Not att.bSelected) Then Continue For
                                If (attDms Is Nothing) Then Continue For
                                If (Not attDms.Selected) Then Continue For
                                If (attDms.DMSDocFields Is Nothing) Then Continue For

                                If (attDms.DMSDocFields.RecordID <= 0) Then Continue For   '' Als Vorsorge. Eigtl. dürfte es auch nicht sein.

                                '' Die Context id ist dieselbe. Bei Fehler die anzeigen.
                                voidDmsDoc = attDms.DMSDocFields

                                '' Dokumentmanager mit den aktuellen Werten füllen
                                attdmsdoc.Copy(attDms.DMSDocFields)
                                attdmsdoc.Lock(-1)

                                ret = _saveNewVerfuegungen(attdmsdoc, attDoc.Verfuegungen) And ret

                                attdmsdoc.Unlock()

                            Next


                        End If

                    Finally
                        attdmsdoc.Unlock()
                    End Try
                End Using

            End If

        Catch ex As Exception
            DMSDocumentFields._theTrace.logErr(ex)
            DMSDocumentFields._theTrace.logErr("Fehler! RecID:{0}, Bemerkung: {1}", voidDmsDoc.RecordID, voidDmsDoc.Bemerkung)

            Throw
        Finally
            doc.Unlock()
        End Try

        Return ret

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ggfSaveNewVerfAndNotizExt(doc As Data.DMSDocumentFields, ds As DataSources.DMSDocumentDataSourceBase) As Boolean
        '' NOTE: Wir gehen davon aus, dass die Quittierung erst nach dem Speichern der Verfügungen und Notizen kommt!

        Dim ret = True

        Dim attDoc As WF.Data.Document = doc._eAkteDocumentWF

        Dim voidDmsDoc = doc

        Try
            '' Sofern das aktuelle Dokument eine neue Verfügung oder Notiz hat, diese aktuelle speichern.
            '' Wenn vorhandenes Dokument selbst erst erzeugt wird, noch kein Recordid vorhanden
            If (doc.RecordID > 0) Then
                Using dmsdoc = New DMSDocument(ds, doc)
                    Try
                        doc.Lock(-1)
                        If (doc.hasNewNotizExt()) Then
                            ret = _saveNewNotizen(dmsdoc, attDoc.Notizen) And ret
                        End If

                        '' Ist im Kontext Document selbst.
                        If (doc.hasNewVerfuegungExt()) Then
                            ret = _saveNewVerfuegungen(dmsdoc, attDoc.Verfuegungen) And ret
                        End If

                    Finally
                        doc.Unlock()
                        '' Aktualisieren
                        doc.Copy(dmsdoc)
                    End Try
                End Using
            End If

            If (doc.hasNewVerfuegungExt()) Then
                Using attdmsdoc = New DMSDocument(ds)
                    Try
                        ''  Alle Attachments durchlaufen und die ausgewählten speichern.

                        '' Die neue Verfügung gehört zu den ausgewählten Dokumenten in der Attachment Liste. Die neuen Verfuegungen anfügen.
                        '' Ohne Attachmens geht es nicht.
                        '' Mit den ausgewälten immer Verfügungen speichern.
                        For Each att In attDoc.Attachment

                            ' This overload expects DMSDocumentFields in oDMSDocumentObject. CType
                            ' throws if an attachment object of another type is stored there.
                            Dim attDms = CType(att.oDMSDocumentObject, DMSDocumentFields)

                            If (Not att.bSelected) Then Continue For
                            If (attDms Is Nothing) Then Continue For

                            If (attDms.RecordID <= 0) Then Continue For   '' Als Vorsorge. Eigtl. dürfte es auch nicht sein.

                            '' Die Context id ist dieselbe. Bei Fehler die anzeigen.
                            voidDmsDoc = attDms

                            '' Dokumentmanager mit den aktuellen Werten füllen
                            attdmsdoc.Copy(attDms)
                            attdmsdoc.Lock(-1)

                            ret = _saveNewVerfuegungen(attdmsdoc, attDoc.Verfuegungen) And ret

                            attdmsdoc.Unlock()

                        Next

                    Finally
                        attdmsdoc.Unlock()
                    End Try
                End Using

            End If

        Catch ex As Exception
            DMSDocumentFields._theTrace.logErr(ex)
            DMSDocumentFields._theTrace.logErr("Fehler! RecID:{0}, Bemerkung: {1}", voidDmsDoc.RecordID, voidDmsDoc.Bemerkung)

            Throw
        Finally
            doc.Unlock()
        End Try

        Return ret

    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function _saveNewNotizen(dmsdoc As Data.DMSDocument, lstWFNotiz As List(Of WF.Data.Notiz)) As Boolean
        Dim ret = True
        ' An empty list returns True. A Nothing list throws, so callers check hasNewNotizExt
        ' first.
        For Each notiz In lstWFNotiz
            ret = (notiz.saveNotizExt(dmsdoc) > 0) And ret
        Next
        Return ret
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function _saveNewVerfuegungen(dmsdoc As Data.DMSDocument, lstWFVerf As List(Of WF.Data.Verfuegung)) As Boolean

        Dim ret = True

        For Each verfg In lstWFVerf
            Dim objType As String = Nothing
            ' Entries with any non-empty Tag are skipped. validateWFDocOnAktenummerChanged sets
            ' "Invalid" for recipients without rights, so those entries never reach the database.
            If (verfg.Tag IsNot Nothing) Then
                objType = CStr(verfg.Tag)
            End If

            '' Nur neue oder aktualisierte noch nicht gespeicherte Verfügungen speichern.
            If (String.IsNullOrEmpty(objType)) Then
                ret = (verfg.saveVerfExt(dmsdoc) > 0) And ret
            End If
        Next

        Return ret

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub _resetNewVerfuegungenAndNotiz(doc As Data.DMSDocumentFields)

        '' Um alles zu löschen.
        Dim attDoc = doc._eAkteDocumentWF
        If (attDoc Is Nothing) Then Return

        With attDoc
            ' Clear empties the list itself, so every other holder of the same list instance also
            ' sees it empty.
            If Not .Verfuegungen.IsNullOrEmpty Then
                .Verfuegungen.Clear()
            End If

            If Not .Notizen.IsNullOrEmpty Then
                .Notizen.Clear()
            End If

            If Not .Attachment.IsNullOrEmpty Then
                .Attachment.Clear()
            End If

            .Notizen = Nothing
            .Verfuegungen = Nothing
            .Attachment = Nothing
            .oAktennummer = Nothing
        End With

        ' Detaching makes hasNewVerfuegungExt and hasNewNotizExt return False until
        ' prepareDocumentWF builds a new document.
        doc._eAkteDocumentWF = Nothing

    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub _resetNewVerfuegungen(doc As Data.DMSDocumentFields)
        Dim attDoc = doc._eAkteDocumentWF
        If (attDoc Is Nothing) Then Return

        With attDoc
            If Not .Verfuegungen.IsNullOrEmpty Then
                .Verfuegungen.Clear()
            End If
            If Not .Attachment.IsNullOrEmpty Then
                .Attachment.Clear()
            End If
            .Verfuegungen = Nothing
            .Attachment = Nothing
            .oAktennummer = Nothing
        End With

        ' The document is only dropped when no notes remain. Otherwise it stays so that unsaved
        ' notes are kept.
        If (attDoc.Notizen.IsNullOrEmpty) Then
            doc._eAkteDocumentWF = Nothing
        End If

    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub _resetNewNotizen(doc As Data.DMSDocumentFields)

        Dim attDoc = doc._eAkteDocumentWF
        If (attDoc Is Nothing) Then Return

        With attDoc
            If Not .Notizen.IsNullOrEmpty Then
                .Notizen.Clear()
            End If
            .Notizen = Nothing
        End With
        ' The attachments are left untouched here, and the document stays while entries remain.
        If (attDoc.Verfuegungen.IsNullOrEmpty) Then
            doc._eAkteDocumentWF = Nothing
        End If

    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function _getWFDocObject(doc As Data.DMSDocumentFields) As WF.Data.Document
        Return doc._eAkteDocumentWF
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub _setWFDocObject(doc As Data.DMSDocumentFields, wfdoc As WF.Data.Document)
        doc._eAkteDocumentWF = wfdoc
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function getNewVerfuegungCounter(doc As Data.DMSDocumentFields) As Integer
        ' Returns 0 when no WF document exists or the list is Nothing or empty.
        Dim attDoc = doc._eAkteDocumentWF
        Dim cnt = 0
        If (attDoc IsNot Nothing) Then
            With attDoc
                If Not .Verfuegungen.IsNullOrEmpty Then
                    cnt = .Verfuegungen.Count
                End If
            End With
        End If

        Return cnt
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function getNewNotizCounter(doc As Data.DMSDocumentFields) As Integer
        Dim attDoc = doc._eAkteDocumentWF
        Dim cnt = 0
        If (attDoc IsNot Nothing) Then
            With attDoc
                If Not .Notizen.IsNullOrEmpty Then
                    cnt = .Notizen.Count
                End If
            End With
        End If

        Return cnt
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function validateWFDocOnAktenummerChanged(doc As DMSDocumentFields) As Integer

        Dim ret As Integer = 0

        Dim wfdoc = doc._eAkteDocumentWF

        ' Without new entries the method returns 0 and never reads wfdoc. Every path returns 0.
        If (Not doc.hasNewVerfuegungExt) Then Return ret

        '' Die Aktennummer übertragen
        wfdoc.oAktennummer = CType(doc.Akte, DMSData.Aktennummer)

        With wfdoc
            Dim NoGoodReceiverIDLst As New HashSet(Of Int32)
            Dim noReferatOrAktenSBLst As New List(Of Verfuegung)
            For Each verf In .Verfuegungen
                '' Empfänger hat kein Referatsrechte
                If Not verf.hatEmpfaengerReferatRechte(.oAktennummer) Then
                    noReferatOrAktenSBLst.Add(verf)
                    verf.Tag = "Invalid"
                    ' The HashSet limits the message to one per recipient per call. For example,
                    ' three entries to user 7 without rights are all tagged, but only one message
                    ' appears.
                    If Not NoGoodReceiverIDLst.Contains(verf.ToUserId) Then
                        NoGoodReceiverIDLst.Add(verf.ToUserId)
                        '' Eingabemeldung ausgeben.
                        CSliderMeldungen.showVerfNoReferatRight(.oAktennummer, verf.ToUserId, "Verfügung")
                    End If
                    Continue For
                End If

                '' Empfänger hat keine Aktenrechte
                If Not verf.hatEmpfaengerSBRechte(.oAktennummer) Then
                    noReferatOrAktenSBLst.Add(verf)
                    verf.Tag = "Invalid"
                    If Not NoGoodReceiverIDLst.Contains(verf.ToUserId) Then
                        NoGoodReceiverIDLst.Add(verf.ToUserId)
                        '' Eingabemeldung ausgeben.
                        CSliderMeldungen.showVerfNoAktenSBRightMsg(.oAktennummer, verf.ToUserId, "Verfügung")
                    End If
                    Continue For
                End If

                ' Clearing the Tag re-enables an entry that an earlier validation against another
                ' case file had marked as invalid.
                verf.Tag = Nothing
            Next

            NoGoodReceiverIDLst.Clear()
            NoGoodReceiverIDLst = Nothing

            noReferatOrAktenSBLst.Clear()
            noReferatOrAktenSBLst = Nothing

        End With

        Return ret
    End Function
#End Region

    Friend Property TheWFDoc(doc As Data.DMSDocumentFields) As WF.Data.Document
        Get
            Return doc._eAkteDocumentWF
        End Get
        Set(value As WF.Data.Document)
            doc._eAkteDocumentWF = value
        End Set
    End Property

#Region "Privates zur Verfügung und Notiz Erstellung"
    Private Sub prepareDocumentWF(doc As Data.DMSDocumentFields,
                                  Optional attLst As List(Of DMSDocument.Attachment) = Nothing)

        ' This uses the date and remark of the document itself. The other overload lets callers
        ' pass values that differ from the ones shown.
        prepareDocumentWF(doc, doc.Dokumentdatum, doc.Bemerkung, attLst)

    End Sub

    ''' <param name="dtDatum">Kann anders sein als der aktuell angezeigte Datum des Dokuments. Zwei Funktionen. Ausrechnung oder verfügung</param>
    ''' <param name="sBemerkung">Kann anders sein als die aktuell angezeigte Bemerkung des Dokuments. Zwei Funktionen. Ausrechnung oder verfügung</param>
    <System.Runtime.CompilerServices.Extension()>
    Private Sub prepareDocumentWF(doc As Data.DMSDocumentFields,
                                  dtDatum As Date, sBemerkung As String,
                                  Optional attLst As List(Of DMSDocument.Attachment) = Nothing)

        If (doc._eAkteDocumentWF Is Nothing) Then
            ' An existing document keeps its lists. Only the case file, record id, remark and date
            ' are overwritten on every call.
            doc._eAkteDocumentWF = New Selvolio.EAkte.Library.WF.Data.Document(CType(doc.Akte, DMSData.Aktennummer))
        Else
            ' Es kann sein dass die Aktennummer in der Zwischenzeit noch gemappt wurde.
            doc._eAkteDocumentWF.oAktennummer = CType(doc.Akte, DMSData.Aktennummer)
        End If

        With doc._eAkteDocumentWF
            .oDMSDocumentObject = doc
            .lRecordID = doc.RecordID
            .sBemerkung = sBemerkung.RANoNothing
            .dtDatum = dtDatum

        End With

        If (Not attLst.IsNullOrEmpty) Then

            ' Attachment documents are built only while the list is empty. A later call with other
            ' attachments does not add them; it only syncs the ones that exist.
            If (doc._eAkteDocumentWF.Attachment.IsNullOrEmpty) Then

                If (doc._eAkteDocumentWF.Attachment Is Nothing) Then
                    doc._eAkteDocumentWF.Attachment = New List(Of Selvolio.EAkte.Library.WF.Data.Document)
                End If

                For Each att As DMSDocument.Attachment In attLst
                    If (att Is Nothing) Then Continue For
                    ' Attachment documents share the case file of the context document. Nothing
                    ' entries in the list are skipped.
                    Dim attWFDoc = New WF.Data.Document(doc._eAkteDocumentWF.oAktennummer) With {
                                        .oDMSDocumentObject = att
                                    }
                    doc._eAkteDocumentWF.Attachment.Add(attWFDoc)

                Next

            End If

            '' Sync Attachments
            For Each selatt As WF.Data.Document In doc._eAkteDocumentWF.Attachment
                Dim selDmsAtt = CType(selatt.oDMSDocumentObject, DMSDocument.Attachment)
                selatt.sBemerkung = selDmsAtt.Bemerkung
                ' Every attachment gets the date of the context document, not its own date.
                selatt.dtDatum = doc._eAkteDocumentWF.dtDatum
                ' Selection is only ever turned off here. A deselected attachment stays deselected
                ' even if its Selected flag is later set again.
                If Not selDmsAtt.Selected Then
                    '' Nur die ausgewählten übertragen
                    selatt.bSelected = False
                End If

            Next

        End If

    End Sub

    ''' <param name="doc">Das Dokument</param>
    ''' <param name="attLst">Die Liste der originalen aktuellen Attachments. Nur aktuelle also die ausgewählten. Die Flag Selected ist dann gesetzt.</param>
    <System.Runtime.CompilerServices.Extension()>
    Private Sub syncAttachments(doc As Data.DMSDocumentFields,
                                Optional attLst As List(Of DMSDocument.Attachment) = Nothing)

        Try
            If (attLst.IsNullOrEmpty OrElse doc._eAkteDocumentWF Is Nothing OrElse doc._eAkteDocumentWF.Attachment.IsNullOrEmpty) Then Return

            For Each selatt As WF.Data.Document In doc._eAkteDocumentWF.Attachment
                ' Only a True selection is passed back. An attachment deselected in the dialog
                ' keeps its old Selected value.
                If (selatt.bSelected) Then
                    CType(selatt.oDMSDocumentObject, DMSDocument.Attachment).Selected = True
                End If
            Next

        Catch ex As Exception
            ' Errors are logged and swallowed, so a failed sync does not change the True result of
            ' the dialog call.
            DMSDocumentFields._theTrace.logErr(ex)
            '' Katastrofenfall eingetreten.
            '' nichts machen
        End Try

    End Sub

#End Region

End Module
