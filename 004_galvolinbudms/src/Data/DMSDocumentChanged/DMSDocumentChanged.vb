' Reacts to changes of a DMS document, its dispositions and its notes by updating data that
' depends on them. Each class implements the three callbacks of IDMSDocumentChanged and leaves
' empty the ones it has no use for. DataChangedListener holds the registered listeners and passes
' every event to each of them in list order. Most listeners do nothing while the data source has
' an "LXBCreator" property set. UpdateEPostkorbZip is marked obsolete.
Imports galvolin.bu.dms.Data.DataSources


Namespace Data.DMSDocumentChanged
    ''' <summary>
    ''' Keeps the file-related data of an Akte current, either through the Auslagerung path (when
    ''' DMSSettings enables it) or through hu.
    ''' </summary>
    Friend Class UpdateAktenZip
        Implements IDMSDocumentChanged

        ''' <summary>
        ''' Without Auslagerung, a change caused only by preview creation still counts when it
        ''' altered Dateiname or DateinameDruck; e.g. a preview run that sets DateinameDruck from
        ''' Nothing to a file name gives update = True.
        ''' </summary>
        Public Sub DMSDocumentChanged(ds As DataSources.DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
            If DMSSettings.IsAuslagerungArchivLWActive Then
                updateAuslagerung(ds, docAfterChange)
            Else
                Dim update As Boolean = Not attributes.ChangedDueToCreatePreview
                If Not update AndAlso docBeforeChange IsNot Nothing AndAlso docAfterChange IsNot Nothing Then
                    If Not String.Equals(docBeforeChange.Dateiname, docAfterChange.Dateiname) OrElse
                    Not String.Equals(docBeforeChange.DateinameDruck, docAfterChange.DateinameDruck) Then
                        update = True
                    End If
                End If
                If update Then
                    ' The Akte before the change is always refreshed; the Akte after it only when
                    ' it differs, so a document moved to another Akte updates both Akten, and an
                    ' unchanged Akte is handled once.
                    If docBeforeChange IsNot Nothing Then
                        hu(ds, docBeforeChange.Akte)
                        If docAfterChange IsNot Nothing AndAlso Not docAfterChange.Akte.Equals(DirectCast(docBeforeChange.Akte, Aktennummer)) Then
                            hu(ds, docAfterChange.Akte)
                        End If
                    ElseIf docAfterChange IsNot Nothing Then
                        hu(ds, docAfterChange.Akte)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Disposition changes only go through hu; with Auslagerung active nothing is done here.
        ''' </summary>
        Public Sub VerfuegungChanged(ds As DataSources.DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
            If Not DMSSettings.IsAuslagerungArchivLWActive Then
                hu(ds, doc.Akte)
            End If
        End Sub

        ''' <summary>
        ''' Refreshes the Akte first so that IstAbgelegt reflects its current state. A filed Akte
        ''' gets its Ablage rebuilt when it is archived or has an open request; an Akte that is not
        ''' filed gets its zip serialized instead. Errors are shown and not rethrown, so the caller
        ''' continues.
        ''' </summary>
        Private Sub hu(ds As DataSources.DMSDocumentDataSourceBase, aktennummer As Aktennummer)
            If ds.GetProperty("LXBCreator") Is Nothing Then

                Try
                    aktennummer.Refresh()
                    If aktennummer.IstAbgelegt Then

                        If ds.IstAkteArchiviert(aktennummer) Then
                            AktenAblageCallbackBase.actualizeAktenAblage(ds, aktennummer, True)
                        Else
                            If AktenAblageCallbackBase.ExistsAnyRequest(ds, aktennummer) Then
                                AktenAblageCallbackBase.actualizeAktenAblage(ds, aktennummer, True)
                            End If

                        End If

                    Else
                        AktenZipCallback.Serialize(aktennummer)
                    End If
                Catch ex As Exception
                    ErrorMessage(ex, True)
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Same rule as VerfuegungChanged: note changes go through hu only when Auslagerung is off.
        ''' </summary>
        Public Sub NotizChanged(ds As DataSources.DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
            If Not DMSSettings.IsAuslagerungArchivLWActive Then
                hu(ds, doc.Akte)
            End If
        End Sub

        ''' <summary>
        ''' Each guard ends the method without work: the property is set, the document is missing or
        ''' deleted, a request for the Akte is already open, or the data source says the Akte should
        ''' not be outsourced. The cast needs ds to implement IAkteChangeInfo.
        ''' </summary>
        Private Sub updateAuslagerung(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields)
            If ds.GetProperty("LXBCreator") IsNot Nothing Then Return
            If doc Is Nothing OrElse doc.Deleted Then Return
            If AktenAblageCallbackBase.ExistsAnyRequest(ds, doc.Akte) Then Return
            If Not DirectCast(ds, IAkteChangeInfo).shouldBeOutsourced(doc.Akte) Then Return
            Dim update As Boolean = False
            ' The Ablage is rebuilt when the document is not marked as outsourced to ArchivLW, or
            ' when either of its files is in the archive but is not yet an outsourced file.
            If doc.Ausgelagert <> DMSDocumentFields.Auslagerungstyp.ArchivLW Then
                update = True
            ElseIf Not String.IsNullOrEmpty(doc.Dateiname) AndAlso
                ds.IstImArchiv(doc.Dateiname) AndAlso
                Not ArchivLWHelper.istAusgelagerteDatei(doc.Dateiname) Then
                update = True
            ElseIf Not String.IsNullOrEmpty(doc.DateinameDruck) AndAlso
                ds.IstImArchiv(doc.DateinameDruck) AndAlso
                Not ArchivLWHelper.istAusgelagerteDatei(doc.DateinameDruck) Then
                update = True
            End If
            If update Then AktenAblageCallbackBase.actualizeAktenAblage(ds, doc.Akte, True)
        End Sub
    End Class

    ''' <summary>
    ''' Updates the Akte book for new documents and the Postkorb book of a disposition's recipient;
    ''' notes are ignored.
    ''' </summary>
    Friend Class UpdateEABuch
        Implements IDMSDocumentChanged

        Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
            ' A before-state with RecordID zero or less is taken as a document that had no record
            ' yet, so only newly created documents update the Akte book.
            If docBeforeChange.RecordID <= 0 Then
                EABuch.clsEAkteBuch.updateBuch(docAfterChange.PoolPath, docAfterChange.Aktennummer, False)
            End If
        End Sub

        Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
            EABuch.clsEPostkorbBuch.updateBuch(doc.PoolPath, v.ToUserID, False)
        End Sub

        Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged

        End Sub
    End Class

    ''' <summary>
    ''' Keeps the unread list of the recipient's Postkorb in step with the document's dispositions.
    ''' </summary>
    Friend Class UpdateEPKCounter
        Implements IDMSDocumentChanged

        Public Sub DMSDocumentChanged(ds As DataSources.DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
        End Sub

        Public Sub VerfuegungChanged(ds As DataSources.DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
            If ds.GetProperty("LXBCreator") Is Nothing Then
                Dim info As Postkorb.PostkrobInfo
                Dim oldEPKInfo As String = Nothing
                Try
                    ' EPKInfo is set to "NoCheck" while the Postkorb info is read and changed, and
                    ' the old value is put back in Finally so the data source keeps its setting
                    ' even when the query fails.
                    oldEPKInfo = CStr(ds.GetProperty("EPKInfo"))
                    ds.SetProperty("EPKInfo", "NoCheck")
                    info = Postkorb.PostkrobInfo.QueryPostkorbInfo(ds, v.ToUserID)
                    ' A completed disposition marks the document as read for the recipient; an
                    ' open one adds it as unread.
                    If v.Erledigt Then
                        info.markAsRead(doc.RecordID)
                    Else
                        info.addAsUnread(doc.RecordID)
                    End If
                Catch ex As Exception
                    ' When reading fails, a new info is built holding only this document as
                    ' unread, and it is still saved below, which replaces the recipient's stored
                    ' info.
                    ErrorMessage(ex)
                    info = New Postkorb.PostkrobInfo
                    info.UserID = v.ToUserID
                    info.NewDocumentsRecordIDs = New List(Of Integer)
                    info.addAsUnread(doc.RecordID)
                Finally
                    ds.SetProperty("EPKInfo", oldEPKInfo)
                End Try
                ' Saving has its own handler so a save error is reported without leaving the
                ' method with an exception.
                Try
                    Postkorb.PostkrobInfo.SavePostkorbInfo(ds, info)
                Catch ex As Exception
                    ErrorMessage(ex)
                End Try
            End If
        End Sub

        Public Sub NotizChanged(ds As DataSources.DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
        End Sub
    End Class

    ''' <summary>
    ''' <para>
    ''' Nicht mehr aktive aufgrund des "Task 18262: ar-Verzeichnis löschen bei Ablage"
    ''' </para>
    ''' </summary>
    <Obsolete("Nicht mehr aktive aufgrund des ""Task 18262: ar-Verzeichnis löschen bei Ablage""")> _
    Friend Class UpdateEPostkorbZip
        Implements IDMSDocumentChanged



        ''' <summary>
        ''' The RADat check picks between the overload that also passes the Akte and the one that
        ''' passes only the user IDs.
        ''' </summary>
        Public Sub VerfuegungChanged(ds As DataSources.DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
            If RARuntime.Instance.RADat(657).Contains("#13441#") Then
                UpdateEPKZip(ds, doc.Akte, doc.Akte, v.ToUserID, v.ToUserID)
            Else
                UpdateEPKZip(ds, v.ToUserID, v.ToUserID)
            End If
        End Sub

        ''' <summary>
        ''' The zip is only written when the data path and the pool path are the same after both get
        ''' a trailing backslash and are compared ignoring case; e.g. "X:\Dat" and "x:\dat\" match.
        ''' </summary>
        Private Sub UpdateEPKZip(ds As DataSources.DMSDocumentDataSourceBase, benutzerKorb As Short, pointOfViewOfUserID As Short)
            Try
                Dim R As RARuntime = RARuntime.Instance
                If String.Equals(R.RAAddBackSlash(R.RAPlatz.sDatPath),
                             R.RAAddBackSlash(R.RAPlatz.sPoolPath),
                             StringComparison.CurrentCultureIgnoreCase) Then
                    UpdatePostkorbZipCallBack.Serialize(benutzerKorb, pointOfViewOfUserID)
                End If
                R = Nothing
            Catch ex As Exception
                ErrorMessage(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Same path check as the other overload, but it also passes the Akte on both sides to the
        ''' callback.
        ''' </summary>
        Private Sub UpdateEPKZip(ds As DataSources.DMSDocumentDataSourceBase, benutzerKorbAkte As Aktennummer, pointOfViewOfUserAkte As Aktennummer, benutzerKorb As Short, pointOfViewOfUserID As Short)
            Try
                Dim R As RARuntime = RARuntime.Instance
                If String.Equals(R.RAAddBackSlash(R.RAPlatz.sDatPath),
                             R.RAAddBackSlash(R.RAPlatz.sPoolPath),
                             StringComparison.CurrentCultureIgnoreCase) Then
                    UpdatePostkorbZipCallBack.Serialize(benutzerKorbAkte, pointOfViewOfUserAkte, benutzerKorb, pointOfViewOfUserID)
                End If
                R = Nothing
            Catch ex As Exception
                ErrorMessage(ex, True)
            End Try
        End Sub

        Public Sub DMSDocumentChanged(ds As DataSources.DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
        End Sub

        ''' <summary>
        ''' A changed note updates the Postkorb zip of every recipient whose disposition on the
        ''' document is still open; completed ones are skipped.
        ''' </summary>
        Public Sub NotizChanged(ds As DataSources.DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
            If doc.HatUnerledigteVerfugungen Then
                Using d As New DMSDocument(doc)
                    Dim vs As ICollection(Of DMSDocumentVefuegungFields) = d.QueryVerfuegungen()
                    If vs IsNot Nothing Then
                        For Each zself As DMSDocumentVefuegungFields In vs
                            If Not zself.Erledigt Then
                                If RARuntime.Instance.RADat(657).Contains("#13441#") Then
                                    UpdateEPKZip(ds, doc.Akte, doc.Akte, zself.ToUserID, zself.ToUserID)
                                Else
                                    UpdateEPKZip(ds, zself.ToUserID, zself.ToUserID)
                                End If
                            End If
                        Next
                    End If
                End Using

            End If
        End Sub
    End Class

    ''' <summary>
    ''' Queues a fulltext indexing request when a document's files change.
    ''' </summary>
    Friend Class UpdateFulltext
        Implements IDMSDocumentChanged

        ''' <summary>
        ''' Shared tracer that logs why a document was left out of indexing.
        ''' </summary>
        Private Shared _Tracer As New clsTraceNet("UpdateFulltext", galvolin.common.contracts.XPtraceAssemblyDebug.DocumentManager)

        Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
            If ds.GetProperty("LXBCreator") IsNot Nothing Then
                Return
            End If
            ' Under this development flag, documents whose Akte year is below the configured
            ' minimum are not indexed; a minimum of 0 or less turns the check off. E.g. a minimum
            ' of 2010 and a year of 2005 logs and returns.
            If Tools.IstInEntwicklung("#39620") Then
                Dim min As Integer = DMSSettings.MinFulltextIndexingYear
                If min > 0 AndAlso docAfterChange.Akte.Jahrgang4 < min Then
                    _Tracer.logInfo("Dokumentjahrgang {0}<{1} Min für Volltextsuche", docAfterChange.Akte.Jahrgang4, min)
                    Return
                End If
            End If

            ' Indexing runs for new files, a changed Dateiname, or a changed DateinameDruck that
            ' had a value before; a DateinameDruck that is newly set from empty does not count by
            ' itself.
            Dim update As Boolean = attributes.NewFiles OrElse
                docBeforeChange._objDateiname.DataChanged OrElse
                (docBeforeChange._objDateinameDruck.DataChanged AndAlso Not String.IsNullOrEmpty(docBeforeChange._objDateinameDruck.OriginalValue))
            If update Then
                Using newDoc As New DMSDocument(ds, docAfterChange)
                    If ds.FullTextEngine IsNot Nothing Then
                        Dim request As New Fulltext.FulltextRequest()
                        request.pool = Main.GetShortPool(ds.DatPath, ds.PoolPath)
                        request.recordid = docAfterChange.RecordID
                        request.file = docAfterChange.Dateiname
                        request.altfile = docAfterChange.DateinameDruck
                        request.reason = ""
                        'We don't need to wait for the old files to be deleted in the main thread of the client
                        request.FilesToDelete = Linq.Enumerable.ToArray(Linq.Enumerable.Except({docBeforeChange._objDateiname.OriginalValue, docBeforeChange._objDateinameDruck.OriginalValue}, {request.file, request.altfile}))
                        ' A fulltext engine that is not active ends the request silently; other
                        ' exceptions go on to the caller.
                        Try
                            Fulltext.FulltextQueue.EnqueueFulltextRequest(ds, request)
                        Catch ex As FulltextNotActiveException
                        End Try
                    End If
                End Using
            End If

        End Sub

        Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
        End Sub

        Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
        End Sub


    End Class

    ''' <summary>
    ''' Starts PDF creation for changed documents and announces a new preview when a PDF file name
    ''' changed.
    ''' </summary>
    Friend Class UpdatePDF
        Implements IDMSDocumentChanged

        Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
            ' Nothing happens unless the PDF creation setting is on and the property is not set.
            If Not Tools.IsGgfPDFErstellen107RAW OrElse Not ds.GetProperty("LXBCreator") Is Nothing Then
                Return
            End If

            If docAfterChange Is Nothing OrElse Not docAfterChange.Deleted Then
                ' Changes caused by preview creation never start a PDF creation, which keeps the
                ' preview run from starting another one.
                If docAfterChange IsNot Nothing AndAlso Not attributes.ChangedDueToCreatePreview Then
                    Using newDoc As New DMSDocument(docAfterChange)
                        If newDoc.shouldTriggerPDFCreation OrElse CbeAeEBInfo.shouldTriggerPDFCreation(newDoc) Then
                            ' OCR is requested only when the document uses OCR on saving and its
                            ' source file needs it.
                            Dim ocr As Boolean = newDoc.UseOcrOnSavingDocument AndAlso newDoc.OriginFileNeedOCR
                            If ExternCalls.ShouldCreatePDFFor(docAfterChange) Then ExternCalls.ggfPDFErstellen107RAW(docAfterChange.RecordID, ocr)
                        End If
                    End Using
                End If
                If docAfterChange IsNot Nothing AndAlso Not docAfterChange.Deleted Then
                    ' update is a Boolean?, and If treats a Nothing value as False. The print file
                    ' name is checked first; the main file name only when that did not already
                    ' give True.
                    Dim update As Boolean? = docAfterChange.DateinameDruck?.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) AndAlso (docBeforeChange._objDateinameDruck.DataChanged OrElse docAfterChange._objDateinameDruck.DataChanged)
                    If Not update Then update = docAfterChange.Dateiname?.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) AndAlso (docBeforeChange._objDateiname.DataChanged OrElse docAfterChange._objDateiname.DataChanged)
                    If update Then
                        DMSDocument.SendNotificationPreviewUpdated(docAfterChange.RecordID)
                    End If
                End If

            End If
        End Sub

        Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
        End Sub

        Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
        End Sub
    End Class

    ''' <summary>
    ''' Fan-out list of listeners: each event goes to every element in list order, and an exception
    ''' from one listener is shown and does not stop the ones after it.
    ''' </summary>
    Friend Class DataChangedListener
        Inherits LinkedList(Of IDMSDocumentChanged)
        Implements IDMSDocumentChanged

        Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
            Using e = GetEnumerator
                Dim lx As IDMSDocumentChanged
                While e.MoveNext
                    lx = e.Current
                    Try
                        lx.DMSDocumentChanged(ds, docBeforeChange, docAfterChange, attributes)
                    Catch ex As Exception
                        ErrorMessage(ex)
                    End Try
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Same fan-out as DMSDocumentChanged, for disposition changes.
        ''' </summary>
        Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
            Using e = GetEnumerator
                Dim lx As IDMSDocumentChanged
                While e.MoveNext
                    lx = e.Current
                    Try
                        lx.VerfuegungChanged(ds, doc, v)
                    Catch ex As Exception
                        ErrorMessage(ex)
                    End Try
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Same fan-out, for note changes.
        ''' </summary>
        Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
            Using e = GetEnumerator
                Dim lx As IDMSDocumentChanged
                While e.MoveNext
                    lx = e.Current
                    Try
                        lx.NotizChanged(ds, doc, v)
                    Catch ex As Exception
                        ErrorMessage(ex)
                    End Try
                End While
            End Using
        End Sub
    End Class

End Namespace
