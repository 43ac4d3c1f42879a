' Converts workflow Verfuegung and Notiz objects to and from their DMS record types and saves them
' linked to a DMS document. The save functions copy the workflow values with
' takeOverForSavingFrom, point the record at the given document, save it and return the new record
' ID, or 0 when the document has no record ID yet. Every takeOverForSavingFrom overload marks the
' target as changed regardless of content. The conversion functions instead carry the link through
' the DMS object reference, and they take the changed flag from IsDirty.
Imports Selvolio.EAkte.Library.WF.Data
Imports galvolin.bu.dms.Data
Imports System.Runtime.CompilerServices

Public Module modDMSVerfNotizExtensions
    <Extension>
    Public Function saveVerfExt(wfVerf As Verfuegung, dmsdoc As DMSDocument) As Integer
        ' A document without a record ID (0 or less) saves nothing and makes the function return
        ' 0.
        If dmsdoc.RecordID > 0 Then
            Using dmsverf As New DMSDocumentVerfuegung(dmsdoc.DataSource)
                takeOverForSavingFrom(dmsverf, wfVerf)
                ' DocumentRecord Verlinkung
                dmsverf.DMSDocumentRecordID = dmsdoc.RecordID

                'Mark SofortNAchricht: für WebAkte
                dmsdoc.SendenAls_SofortNachricht = wfVerf.isAlsSofortnachricht
                'If the First Submission as SofortNachricht was succesful then set mark
                If wfVerf.isAlsSofortnachricht Then
                    ' The send flag follows isAlsSofortnachricht in both directions, but the sent
                    ' flag is only raised here and never cleared, so a later False keeps an
                    ' earlier True.
                    dmsdoc.GesendetAls_SofortNachricht = wfVerf.isAlsSofortnachricht
                End If

                ' Speichern
                dmsverf.Save(dmsdoc)

                DMSDocumentFields._theTrace.logInfo("Verfügung {0} wurde für Dokument {1} gespeichert.",
                                dmsverf.RecordID, dmsdoc.RecordID)

                ' The ID is read after Save and before Using disposes the record, so the caller
                ' gets the ID as it stands after saving.
                Return dmsverf.RecordID
            End Using
        End If
        Return 0
    End Function

    <Extension>
    Public Function saveNotizExt(wfNotiz As Notiz, dmsdoc As DMSDocument) As Integer
        If dmsdoc.RecordID > 0 Then
            Using dmsnotiz As New DMSDocumentNotiz(dmsdoc.DataSource)
                takeOverForSavingFrom(dmsnotiz, wfNotiz)

                ' DocumentRecord Verlinkung. Hier Zuweisung umsetzen
                dmsnotiz.DMSDocumentRecordID = dmsdoc.RecordID

                ' Speichern
                dmsnotiz.Save(dmsdoc)

                DMSDocumentFields._theTrace.logInfo("Notiz {0} wurde für Dokument {1} gespeichert.",
                                dmsnotiz.RecordID, dmsdoc.RecordID)

                Return dmsnotiz.RecordID
            End Using
        End If
        Return 0
    End Function



    ''' <summary>
    ''' Copies the Notiz onto the DMS record. The document link from DMSNotizObject is used only
    ''' when that object exists, and the save functions then overwrite it with the target document's
    ''' ID. Changed is forced to True so that Save treats the record as modified.
    ''' </summary>
    <Extension>
    Public Sub takeOverForSavingFrom(dmsNotiz As DMSDocumentNotiz, wfNotiz As Notiz)
        With dmsNotiz
            ' CType lets Nothing pass through, but it raises InvalidCastException if
            ' DMSNotizObject holds an object of a different type.
            Dim dmsLink = CType(wfNotiz.DMSNotizObject, DMSDocumentNotizFields)
            If dmsLink IsNot Nothing Then
                .DMSDocumentRecordID = dmsLink.DMSDocumentRecordID
            End If
            .RecordID = wfNotiz.DMSNotizRecordID
            .FromUserID = wfNotiz.FromUserId
            .RTFText = wfNotiz.RTFTextWithStampForSaving
            .Date = wfNotiz.Date

            'fix 46709:
            .Changed = True
        End With
    End Sub

    <Extension>
    Public Sub takeOverForSavingFrom(dmsVerf As DMSDocumentVerfuegung, wfVerf As Verfuegung)
        With dmsVerf
            Dim dmsLink = CType(wfVerf.DMSVerfuegungObject, DMSDocumentVefuegungFields)
            If dmsLink IsNot Nothing Then
                .DMSDocumentRecordID = dmsLink.DMSDocumentRecordID
            End If
            .Type = wfVerf.Type
            .RecordID = wfVerf.DMSVerfuegungRecordID
            .FromUserID = wfVerf.FromUserId
            .ToUserID = wfVerf.ToUserId
            .Erledigt = wfVerf.IsErledigt
            .Text = wfVerf.Text
            .Date = wfVerf.Date

            'fix 46709:
            .Changed = True
        End With
    End Sub

    ''' <summary>
    ''' Same copy as the DMSDocumentNotiz overload, applied to a plain fields object.
    ''' </summary>
    <Extension>
    Public Sub takeOverForSavingFrom(dmsNotiz As DMSDocumentNotizFields, wfNotiz As Notiz)
        With dmsNotiz
            Dim dmsLink = CType(wfNotiz.DMSNotizObject, DMSDocumentNotizFields)
            If dmsLink IsNot Nothing Then
                .DMSDocumentRecordID = dmsLink.DMSDocumentRecordID
            End If
            .RecordID = wfNotiz.DMSNotizRecordID
            .FromUserID = wfNotiz.FromUserId
            .RTFText = wfNotiz.RTFTextWithStampForSaving
            .Date = wfNotiz.Date

            'fix 46709:
            .Changed = True
        End With
    End Sub

    <Extension>
    Public Sub takeOverForSavingFrom(dmsVerf As DMSDocumentVefuegungFields, wfVerf As Verfuegung)
        With dmsVerf
            Dim dmsLink = CType(wfVerf.DMSVerfuegungObject, DMSDocumentVefuegungFields)
            If dmsLink IsNot Nothing Then
                .DMSDocumentRecordID = dmsLink.DMSDocumentRecordID
            End If
            .Type = wfVerf.Type
            .RecordID = wfVerf.DMSVerfuegungRecordID
            .FromUserID = wfVerf.FromUserId
            .ToUserID = wfVerf.ToUserId
            .Erledigt = wfVerf.IsErledigt
            .Text = wfVerf.Text
            .Date = wfVerf.Date

            'fix 46709:
            .Changed = True
        End With
    End Sub

    <Extension>
    Public Function convertToWFVerfuegung(dmsVerf As DMSDocumentVefuegungFields) As Verfuegung
        ' The source record is kept as DMSVerfuegungObject, so converting back with
        ' convertToDMSVerfuegung recovers its DMSDocumentRecordID.
        Dim wfverf As Verfuegung = New Verfuegung() With {
            .DMSVerfuegungObject = dmsVerf,
            .DMSVerfuegungRecordID = dmsVerf.RecordID,
            .Type = dmsVerf.Type,
            .FromUserId = dmsVerf.FromUserID,
            .ToUserId = dmsVerf.ToUserID,
            .Text = dmsVerf.Text,
            .Date = dmsVerf.Date}

        Return wfverf
    End Function

    ''' <summary>
    ''' Preserves the order of the list, and an empty list gives an empty result.
    ''' </summary>
    <Extension>
    Public Function convertToWFVerfuegung(inLstDMSVerf As List(Of DMSDocumentVefuegungFields)) As List(Of Verfuegung)
        Dim lstOutVer As New List(Of Verfuegung)
        For Each v In inLstDMSVerf
            Dim wfV As Verfuegung = v.convertToWFVerfuegung()
            lstOutVer.Add(wfV)
        Next
        Return lstOutVer
    End Function

    <Extension>
    Public Function convertToDMSVerfuegung(wfverf As Verfuegung) As DMSDocumentVefuegungFields
        Dim dmsVerf As DMSDocumentVefuegungFields = New DMSDocumentVefuegungFields
        With dmsVerf
            Dim dmsLink = CType(wfverf.DMSVerfuegungObject, DMSDocumentVefuegungFields)
            If dmsLink IsNot Nothing Then
                .DMSDocumentRecordID = dmsLink.DMSDocumentRecordID
            End If
            .Type = wfverf.Type
            .RecordID = wfverf.DMSVerfuegungRecordID
            .FromUserID = wfverf.FromUserId
            .ToUserID = wfverf.ToUserId
            .Erledigt = wfverf.IsErledigt
            .Text = wfverf.Text
            .Date = wfverf.Date
            ' Unlike takeOverForSavingFrom, the changed flag here follows the workflow object's
            ' IsDirty instead of being forced to True.
            .Changed = wfverf.IsDirty
        End With

        Return dmsVerf
    End Function

    <Extension>
    Public Function convertToDMSVerfuegung(inLstWFverf As List(Of Verfuegung)) As List(Of DMSDocumentVefuegungFields)
        Dim outLstDmsVerf As New List(Of DMSDocumentVefuegungFields)
        For Each v In inLstWFverf
            Dim out = v.convertToDMSVerfuegung
            outLstDmsVerf.Add(out)
        Next
        Return outLstDmsVerf
    End Function

End Module
