' Loads dispositions (Verfügungen) and notes (Notizen) for a batch of DMS documents from one SQL
' table and attaches them to the documents. The Query methods collect the documents' record IDs
' and read the matching rows with tblElo_Verfuegt_Select. Each row goes through
' VerfuegungFieldsFromDatarow or NotizFieldsFromDatarow, which use the ART column to decide
' whether the row belongs to them and return Nothing otherwise. The results are grouped by parent
' document ID. Every document in the input then gets its group, or an empty array when nothing
' matched. Text can be replaced by the content of a file under TheVerfFileDir, and a file starting
' with an RTF header fills RTFText instead.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports galvolin.common
Imports galvolin.common.ramain
Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase

        ''' <summary>
        ''' Fills VerfuegungCollection on every document in doclist. Documents with no matching rows
        ''' get an empty array rather than Nothing, so later code can enumerate the collection
        ''' without a null check. An empty doclist returns at once and leaves every collection
        ''' untouched.
        ''' </summary>
        Friend Overrides Sub QueryVerfuegungen(ByVal doclist As System.Collections.Generic.IEnumerable(Of DMSDocumentFields))
            Dim docRecordIDs = doclist.Select(Function(item) item.RecordID)
            If docRecordIDs Is Nothing OrElse docRecordIDs.Count = 0 Then Exit Sub
            ' The deleted-rows switch comes from Modeflags. Rows whose absolute ART is 1000 or
            ' more are still dropped by the projection, which returns Nothing for them.
            Using dt = tblElo_Verfuegt_Select(docRecordIDs, (Modeflags.Contains(DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedVerf)), Nothing, Nothing, False)
                ' One reader instance is re-attached to each row in turn. This works because each
                ' row is projected completely before the next row is attached.
                Dim dataRowReader As DataRowReaderForDataRow = New DataRowReaderForDataRow()
                Dim doclist1 = From dataRow As System.Data.DataRow In dt.Rows
                               Select Me.VerfuegungFieldsFromDatarow(CType(dataRowReader.AttachToRecord(dataRow), IDataRowReader))
                If Not doclist1.IsNullOrEmpty() Then
                    ' Removes the Nothing results that VerfuegungFieldsFromDatarow returns for
                    ' note rows, so only dispositions are grouped.
                    doclist1 = doclist1.
                               Where(Function(item) item IsNot Nothing).
                               Select(Function(item) item)
                    If Not doclist1.IsNullOrEmpty() Then
                        ' The key is the document ID already made positive by the projection, so
                        ' rows stored with a negated DokumentID still land on their document.
                        Dim docid2VerfugungenMap = doclist1.GroupBy(Function(item) item.DMSDocumentRecordID).ToDictionary(Function(group) group.Key)
                        Dim verf As IGrouping(Of Integer, DMSDocumentVefuegungFields)
                        For Each doc In doclist
                            ' The cancellation check runs once per document. If it throws, earlier
                            ' documents keep their new collections and later ones keep their old
                            ' values.
                            ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                            verf = Nothing
                            If docid2VerfugungenMap.TryGetValue(doc.RecordID, verf) Then
                                doc.VerfuegungCollection = verf.Select(Function(vitem) vitem)
                            Else
                                doc.VerfuegungCollection = New DMSDocumentVefuegungFields() {}
                            End If
                        Next
                    Else
                        For Each doc In doclist
                            ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                            doc.VerfuegungCollection = New DMSDocumentVefuegungFields() {}
                        Next
                    End If
                Else
                    For Each doc In doclist
                        ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                        doc.VerfuegungCollection = New DMSDocumentVefuegungFields() {}
                    Next
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Works like the first overload but keeps only the listed types and, when isCompleted has
        ''' a value, only rows with that completion state. Passing Nothing for either argument
        ''' leaves that filter off.
        ''' </summary>
        Friend Overrides Sub QueryVerfuegungen(ByVal doclist As IEnumerable(Of DMSDocumentFields), ByVal vTypes() As DMSDocumentVefuegungFields.EnumType, ByVal isCompleted As Boolean?)
            Dim docRecordIDs = doclist.Select(Function(item) item.RecordID)
            ' Duplicate types are removed and the list becomes a hash set, so the Contains check
            ' below stays cheap.
            Dim DistinctvTypes = If(vTypes IsNot Nothing, vTypes.Distinct().ToHashSet(), Nothing)
            If docRecordIDs Is Nothing OrElse docRecordIDs.Count = 0 Then Exit Sub
            ' The type and completion filters go to the query and are applied again to the
            ' projected items. Type and Erledigt are derived in VerfuegungFieldsFromDatarow, not
            ' read directly from a column.
            Using dt = tblElo_Verfuegt_Select(docRecordIDs, (Modeflags.Contains(DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedVerf)), vTypes, isCompleted, False)
                Dim dataRowReader As DataRowReaderForDataRow = New DataRowReaderForDataRow()
                Dim doclist1 = (From dataRow As System.Data.DataRow In dt.Rows
                               Where (dataRow IsNot Nothing)
                               Select Me.VerfuegungFieldsFromDatarow(CType(dataRowReader.AttachToRecord(dataRow), IDataRowReader))). _
                              Where(Function(item) item IsNot Nothing)
                If DistinctvTypes IsNot Nothing Then
                    ' Type comes from the text prefix or is Postkorb. For example, a row whose
                    ' text starts with "210" passes only if Frist is in vTypes.
                    doclist1 = From item In doclist1 Where DistinctvTypes.Contains(item.Type)
                End If
                ' Erledigt reflects a negative raw ART, so True keeps the rows stored with a
                ' negated ART and False keeps the rest.
                If isCompleted.HasValue Then
                    If isCompleted.Value = True Then
                        doclist1 = doclist1.Where(Function(item) item.Erledigt = True)
                    Else
                        doclist1 = doclist1.Where(Function(item) item.Erledigt = False)
                    End If
                End If
                If Not doclist1.IsNullOrEmpty() Then
                    If Not doclist1.IsNullOrEmpty() Then
                        Dim docid2VerfugungenMap = doclist1.GroupBy(Function(item) item.DMSDocumentRecordID).ToDictionary(Function(group) group.Key)
                        Dim verf As IGrouping(Of Integer, DMSDocumentVefuegungFields)
                        For Each doc In doclist
                            ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                            verf = Nothing
                            If docid2VerfugungenMap.TryGetValue(doc.RecordID, verf) Then
                                doc.VerfuegungCollection = verf.Select(Function(vitem) vitem)
                            Else
                                doc.VerfuegungCollection = New DMSDocumentVefuegungFields() {}
                            End If
                        Next
                    Else
                        For Each doc In doclist
                            ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                            doc.VerfuegungCollection = New DMSDocumentVefuegungFields() {}
                        Next
                    End If
                Else
                    For Each doc In doclist
                        ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                        doc.VerfuegungCollection = New DMSDocumentVefuegungFields() {}
                    Next
                End If
            End Using

        End Sub

        ''' <summary>
        ''' Same pattern as the first QueryVerfuegungen, but it fills NotizenCollection and passes
        ''' True as the last query argument. Unlike the disposition methods, it never checks for
        ''' cancellation.
        ''' </summary>
        Friend Overrides Sub QueryNotizen(ByVal doclist As System.Collections.Generic.IEnumerable(Of DMSDocumentFields))

            Dim docRecordIDs = doclist.Select(Function(item) item.RecordID)

            If docRecordIDs Is Nothing OrElse docRecordIDs.Count = 0 Then Exit Sub
            Using dt = tblElo_Verfuegt_Select(docRecordIDs, (Modeflags.Contains(DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedVerf)), Nothing, Nothing, True)
                ' The projection returns Nothing for any row whose ART is outside 1000 to 1255, so
                ' only notes survive the null filter below.
                Dim doclist1 = From dataRow In dt.Rows
                               Select Me.NotizFieldsFromDatarow(dataRow)
                If Not doclist1.IsNullOrEmpty() Then
                    doclist1 = doclist1.
                               Where(Function(item) item IsNot Nothing).
                               Select(Function(item) item)
                    If Not doclist1.IsNullOrEmpty() Then
                        Dim docid2NotizenMap = doclist1.GroupBy(Function(item) item.DMSDocumentRecordID).ToDictionary(Function(group) group.Key)
                        Dim verf As IGrouping(Of Integer, DMSDocumentNotizFields)
                        For Each doc In doclist
                            verf = Nothing
                            If docid2NotizenMap.TryGetValue(doc.RecordID, verf) Then
                                doc.NotizenCollection = verf.Select(Function(vitem) vitem)
                            Else
                                doc.NotizenCollection = New DMSDocumentNotizFields() {}
                            End If
                        Next
                    Else
                        For Each doc In doclist
                            doc.NotizenCollection = New DMSDocumentNotizFields() {}
                        Next
                    End If
                Else
                    For Each doc In doclist
                        doc.NotizenCollection = New DMSDocumentNotizFields() {}
                    Next
                End If
            End Using

        End Sub

        ''' <summary>
        ''' Builds one disposition from a row, or returns Nothing when the absolute ART is 1000 or
        ''' more. The sign of ART carries the completion flag, and its magnitude carries the target
        ''' user. Text may be replaced by a file under TheVerfFileDir.
        ''' </summary>
        Friend Function VerfuegungFieldsFromDatarow(ByVal row As IDataRowReader) As DMSDocumentVefuegungFields
            Dim theVerfFileDir = Me.TheVerfFileDir
            Dim doc = New DMSDocumentVefuegungFields()
            ' The raw value is kept in _art because the completion flag further down depends on
            ' its sign.
            Dim _art As Short = row.GetValue("ART", CShort(0))
            Dim art As Short = Math.Abs(_art)
            If art = 499 Then
                art = 0
            End If
            ' Bisher wurde vom eloweb ART '0' hart definiert um PK-Terminate
            ' auszufiltern. Nun aber ist '0' auch ein regulärer Block.
            ' Deshalb wird ART 499 als alter PK-Terminate Eintrag definiert.
            Dim dateiname As String = row.GetValue("Dateiname", "")
            ' The stored file name is recorded as read, before it is combined with the directory
            ' path.
            doc.DataSourceDependentProperties = New SerializableDictionary(Of String, String)
            doc.DataSourceDependentProperties.Add("Dateiname", dateiname)

            If art >= 1000 Then
                Return Nothing
            Else
                doc.Text = row.GetValue("Text", "")
                doc.TextChanged = False
                doc.Date = row.GetValue("Erstellt", Date.Now)
                ' Only magnitudes up to 250 count as a user ID. ART -120 gives ToUserID 120 and
                ' Erledigt True, ART 300 gives 0, and ART 499 becomes 0 above and so gives 0.
                doc.ToUserID = If(art <= 250, CShort(art), CShort(0))
                doc.RecordID = row.GetValue("Nr", 0)
                Dim docid As Int32 = row.GetValue("DokumentID", 0)
                ' A negative DokumentID is turned positive for grouping, and IsDeleted ends up
                ' False on both branches.
                If docid < 0 Then
                    doc.DMSDocumentRecordID = -docid
                    doc.IsDeleted = False
                Else
                    doc.DMSDocumentRecordID = docid
                    doc.IsDeleted = False
                End If
                ' This uses the sign of the raw ART, so -499 yields Erledigt True even though the
                ' magnitude was mapped to 0.
                doc._Erledigt.Initialize(_art < 0)
                doc.FromUserID = row.GetValue("vonBenutzer", CShort(0))

                ' A file name starting with "?", or an empty text, marks a protocol entry that is
                ' typed Postkorb and gets no file lookup.
                If dateiname.StartsWith("?") = False AndAlso (Not String.IsNullOrEmpty(doc.Text)) Then
                    ' The type comes from the database text before any file content replaces it,
                    ' so the file's first characters never affect it.
                    doc.Type = getVerfTypeFromText(doc.Text)
                    If Not String.IsNullOrEmpty(dateiname) Then
                        dateiname = theVerfFileDir.CombinePath(dateiname)

                        If IO.File.Exists(dateiname) Then
                            Dim rtfcode = Tools.ReadPlainAnsiText(dateiname)
                            ' Content starting with an RTF header goes into RTFText and keeps the
                            ' database text in Text. Any other content replaces Text.
                            If rtfcode.StartsWith("{\rtf") Then
                                doc.RTFText = rtfcode
                            Else
                                doc.Text = rtfcode
                            End If
                        End If
                    End If
                Else
                    doc.Type = DMSDocumentVefuegungFields.EnumType.Postkorb 'Für Protokollobjekte!
                End If
                Return doc
            End If


        End Function

        ''' <summary>
        ''' Maps the numeric prefix in the first three characters of the text to a disposition type.
        ''' Text shorter than three characters, or a prefix outside 1 to 399, keeps the default
        ''' Zusatz.
        ''' </summary>
        Private Function getVerfTypeFromText(text As String) As DMSDocumentVefuegungFields.EnumType
            Dim type = DMSDocumentVefuegungFields.EnumType.Zusatz
            If Not String.IsNullOrEmpty(text) AndAlso text.Length >= 3 Then

                ' For example, "105 Rückruf" gives 105 and maps to Verfügung, "042..." gives 42
                ' and maps to Kurzbrief, and "450..." stays Zusatz.
                Dim typInt As Integer = RANoNothing(text).Substring(0, 3).RAToInteger(0)
                If typInt >= 1 AndAlso typInt <= 99 Then
                    type = DMSDocumentVefuegungFields.EnumType.Kurzbrief
                ElseIf typInt >= 100 AndAlso typInt <= 199 Then
                    type = DMSDocumentVefuegungFields.EnumType.Verfügung
                ElseIf typInt >= 200 AndAlso typInt <= 299 Then
                    type = DMSDocumentVefuegungFields.EnumType.Frist
                ElseIf typInt >= 300 AndAlso typInt <= 399 Then
                    type = DMSDocumentVefuegungFields.EnumType.Wiedervorlage
                End If
            End If
            Return type
        End Function

        ''' <summary>
        ''' Same threshold as VerfuegungFieldsFromDatarow: any ART whose absolute value is below
        ''' 1000 counts as a disposition, whatever its sign.
        ''' </summary>
        Friend Function IsVerfuegung(ByVal row As System.Data.DataRow) As Boolean
            Dim result As Boolean
            Dim art As Short = row.GetValue(Of Short)("ART", 0)
            If Math.Abs(art) < 1000 Then
                result = True
            End If
            Return result
        End Function

        ''' <summary>
        ''' Checks the single-ID overload of the table query and returns True when at least one row
        ''' comes back.
        ''' </summary>
        Protected Friend Function VerfNotizExists(ByVal id As Integer) As Boolean
            Dim exists As Boolean
            Using dt = tblElo_Verfuegt_Select(id)
                exists = dt.Rows.Count > 0
            End Using
            Return exists
        End Function

        ''' <summary>
        ''' Builds a note only when ART is between 1000 and 1255 inclusive, and returns Nothing
        ''' otherwise. The raw value is compared without Math.Abs, so a negative ART never counts as
        ''' a note.
        ''' </summary>
        Friend Function NotizFieldsFromDatarow(ByVal row As System.Data.DataRow) As DMSDocumentNotizFields
            Dim art As Short = row.GetValue(Of Short)("ART", 0)
            If art >= 1000 And art <= 1255 Then
                Dim data = New DMSDocumentNotizFields()
                Dim docid = row.GetValue("DokumentID", 0)
                If docid < 0 Then
                    data.DMSDocumentRecordID = -docid
                    data.IsDeleted = False
                Else
                    data.DMSDocumentRecordID = docid
                    data.IsDeleted = False
                End If
                data.Text = row.GetValue("Text", "")
                data.Date = row.GetValue("Erstellt", Date.Now)
                data.FromUserID = row.GetValue("vonBenutzer", CShort(0))
                data.RecordID = row.GetValue("Nr", 0)
                Dim dateiname As String = row.GetValue("Dateiname", "")
                data.DataSourceDependentProperties = New SerializableDictionary(Of String, String)
                data.DataSourceDependentProperties.Add("Dateiname", dateiname)
                ' A "?" prefix or an empty name skips the file lookup, and the database text stays
                ' in place.
                If Not String.IsNullOrEmpty(dateiname) AndAlso dateiname.StartsWith("?") = False Then
                    dateiname = TheVerfFileDir.CombinePath(dateiname)

                    If IO.File.Exists(dateiname) Then
                        'Smartfilehandler hat einen bug, bei 0 byte Dateien!
                        'Zur einfachhei reicht Ansi  rein, und raus!
                        Dim rtfcode = Tools.ReadPlainAnsiText(dateiname)
                        If rtfcode.StartsWith("{\rtf") Then
                            data.RTFText = rtfcode
                        Else
                            data.Text = rtfcode
                        End If

                        ' TextChanged is reset only on this path where a file was found. Otherwise
                        ' it keeps the value the new object started with.
                        data.TextChanged = False
                    End If
                End If
                Return data
            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace
