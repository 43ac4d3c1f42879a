' Builds one PDF day journal from the DMS documents created on the day of TheDateFrom. Documents
' are queried by creation date and split into up to two bookmarked sections: first the given
' Sachbearbeiter's own documents, then all remaining ones. Each section is a merge of per-Akte
' PDFs grouped by Aktennummer. Each grouping step removes the documents it takes from the shared
' query list, so the second section does not repeat the first. Intermediate PDFs are written to
' the temp path and deleted when create finishes.
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.out
Imports galvolin.central.routines

Namespace Data.EABuch

    Public Class clsEATagebuchCreator


        Private Shared _trace As New clsTraceNet("clsEATagebuchCreator")

        ''' <summary>
        ''' In this class ThePoolPath is only written to the trace.
        ''' </summary>
        Property ThePoolPath() As String

        ''' <summary>
        ''' When empty or Nothing, create skips the Sachbearbeiter section and every document goes
        ''' under "Andere Dokumente".
        ''' </summary>
        Property TheSachBearbeiter() As String

        Property TheDestinationFile() As String

        ''' <summary>
        ''' Only the date part counts, because normalizeDateParams strips the time before the query.
        ''' </summary>
        Property TheDateFrom() As Date

        ''' <summary>
        ''' create recomputes this from TheDateFrom, so a value set by the caller is overwritten.
        ''' </summary>
        Property TheDateTo() As Date

        ''' <summary>
        ''' Returns True on success and also when no documents were found, in which case a
        ''' substitute PDF with a notice is written instead. Returns False if an exception is thrown
        ''' or the final merge reports failure. Temp files are removed in every case.
        ''' </summary>
        Public Function create() As Boolean
            Dim bRet As Boolean = True
            Dim dicAkten As New Dictionary(Of String, DMSDocumentList)
            Dim sTmpFiles As New List(Of String)
            Dim sSBFile As String = String.Empty
            Dim sAktenGroupFile As String = String.Empty

            _trace.funcIn()
            Try
                ' Must run before the query, because it fixes the range to one whole day.
                normalizeDateParams()
                traceParams()
                Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
                    Using lstPDF As New DMSDocumentList(ds)

                        lstPDF.QueryDocumentsByCreationDate(Me.TheDateFrom, Me.TheDateTo)

                        If lstPDF.Count = 0 Then
                            ' With no hits the destination still gets a PDF that carries only the
                            ' notice, and bRet stays True.
                            ExternCalls.createErsatzPDF(New DMSDocumentFields(), $"Keine Dokumente für den {TheDateFrom.ToShortDateString} gefunden.", TheDestinationFile)
                        Else
                            Dim merger As New PDFDocumentsMerge
                            ' Keeps the bookmarks already inside each part and shows the bookmark
                            ' pane, so the Akte bookmarks from aktenGroupMerge stay visible under
                            ' each section.
                            merger.IncludeItemsBookmarks = True
                            merger.ViewerOption_BookmarkVisible = True


                            'Sachbearbeiter
                            If Not String.IsNullOrEmpty(Me.TheSachBearbeiter) Then
                                ' Must run before groupToAkte: extraction removes the
                                ' Sachbearbeiter's documents from lstPDF, so only the other
                                ' documents are left for the second section.
                                clearDictionary(dicAkten)
                                extractToSachBearbeiter(TheSachBearbeiter, lstPDF, dicAkten)
                                If dicAkten.Count > 0 Then
                                    sSBFile = aktenGroupMerge(dicAkten)
                                    ' Tracked so the Finally block deletes the intermediate file
                                    ' after the final merge.
                                    sTmpFiles.Add(sSBFile)
                                    merger.Add(New MergeDocument(sSBFile, $" -- Eigene Dokumente -- (Sachbearbeiter: {Me.TheSachBearbeiter})"))
                                End If
                            End If
                            'Sachbearbeiter

                            'Akten gruppieren
                            clearDictionary(dicAkten)
                            ' Takes everything still in lstPDF and removes it from the list.
                            groupToAkte(lstPDF, dicAkten)
                            If dicAkten.Count > 0 Then
                                sAktenGroupFile = aktenGroupMerge(dicAkten)
                                sTmpFiles.Add(sAktenGroupFile)
                                merger.Add(New MergeDocument(sAktenGroupFile, "-- Andere Dokumente --"))
                            End If
                            'Akten gruppieren
                            bRet = merger.Merge(Me.TheDestinationFile)

                        End If


                    End Using
                End Using

            Catch ex As Exception
                _trace.logErr(ex)
                bRet = False
            Finally
                ' Runs after the Using blocks have closed, including on failure; killFileList
                ' ignores errors for each file.
                killFileList(sTmpFiles)
                clearDictionary(dicAkten)
                sTmpFiles.Clear()
                sTmpFiles = Nothing
                dicAkten = Nothing
            End Try


            _trace.funcOut()
            Return bRet
        End Function

        Protected Overridable Sub initDefaultValues()
            Me.ThePoolPath = String.Empty
            Me.TheDateFrom = Today
            ' The default range runs from today 00:00:00 to 23:59:59.
            Me.TheDateTo = Me.TheDateFrom.AddHours(23).AddMinutes(59).AddSeconds(59)

        End Sub

        Protected Overridable Sub normalizeDateParams()
            ' Example: a TheDateFrom of 14:30 becomes 00:00:00 of that day, and TheDateTo becomes
            ' 23:59:59 of the same day.
            Me.TheDateFrom = Me.TheDateFrom.Date
            Me.TheDateTo = Me.TheDateFrom.AddHours(23).AddMinutes(59).AddSeconds(59)

        End Sub

        Protected Overridable Sub traceParams()
            _trace.logInfo("Pool: {0}, SB: {1}, Von: {2}, Bis: {3}", Me.ThePoolPath, Me.TheSachBearbeiter, Me.TheDateFrom.ToShortDateString, Me.TheDateTo.ToShortDateString)
        End Sub

        Public Sub New()
            initDefaultValues()
        End Sub

#Region "Misc"

        ''' <summary>
        ''' Orders documents by their Akte value, using the Compare method reached through x.Akte.
        ''' </summary>
        Private Class __AktenComparer__
            Implements IComparer(Of DMSDocumentFields)
            Public Function Compare(x As DMSDocumentFields, y As DMSDocumentFields) As Integer Implements IComparer(Of DMSDocumentFields).Compare
                Return x.Akte.Compare(x.Akte, y.Akte)
            End Function
        End Class

        ''' <summary>
        ''' Puts documents of TheSearchedSB first. A match on x gives -1, so x wins even when both
        ''' match. Otherwise a match on y gives 1, and every other pair counts as equal (0).
        ''' Matching is an exact, case-sensitive string comparison.
        ''' </summary>
        Private Class __SBFirstComparer__
            Implements IComparer(Of DMSDocumentFields)

            Property TheSearchedSB() As String

            Sub New(searchedSB As String)
                Me.TheSearchedSB = searchedSB
            End Sub

            Public Function Compare(x As DMSDocumentFields, y As DMSDocumentFields) As Integer Implements IComparer(Of DMSDocumentFields).Compare
                Dim lRet As Integer = 0
                If String.Equals(Me.TheSearchedSB, x.Sachbearbeiter) Then
                    lRet = -1
                ElseIf String.Equals(y.Sachbearbeiter, Me.TheSearchedSB) Then
                    lRet = 1
                Else
                    lRet = 0
                End If
                Return lRet
            End Function

        End Class

        ''' <summary>
        ''' Each grouped list is emptied before the keys are dropped, so the DMSDocumentList
        ''' instances are cleared and not just unreferenced.
        ''' </summary>
        Protected Sub clearDictionary(dic As Dictionary(Of String, DMSDocumentList))
            For Each sAkt As String In dic.Keys
                dic(sAkt).Clear()
            Next
            dic.Clear()
        End Sub

        ''' <summary>
        ''' Each deletion is tried on its own, so an error on one file does not stop the others. The
        ''' list is emptied afterwards, which makes a repeated call do nothing.
        ''' </summary>
        Protected Overridable Sub killFileList(lst As List(Of String))
            For Each sTmp As String In lst
                Try
                    Tools.KillFileSilentlyEvenOnProcessEnd(sTmp)
                Catch ex As Exception
                End Try
            Next
            lst.Clear()
        End Sub
#End Region


        ''' <summary>
        ''' Moves every document whose Sachbearbeiter equals sb exactly (case-sensitive) from
        ''' dmsDocList into dicResult, grouped by Aktennummer. Errors are only logged, so the caller
        ''' keeps whatever was collected up to that point.
        ''' </summary>
        Protected Overridable Sub extractToSachBearbeiter(sb As String, dmsDocList As DMSDocumentList, dicResult As Dictionary(Of String, DMSDocumentList))
            Dim lstTemp As New List(Of DMSDocumentFields)
            _trace.funcIn(sb)
            Try
                For Each dmsDoc As DMSDocumentFields In dmsDocList
                    If String.Equals(dmsDoc.Sachbearbeiter, sb) Then
                        If Not dicResult.ContainsKey(dmsDoc.Aktennummer) Then
                            dicResult.Add(dmsDoc.Aktennummer, New DMSDocumentList)
                        End If
                        dicResult(dmsDoc.Aktennummer).Add(dmsDoc)
                        lstTemp.Add(dmsDoc)
                    End If
                Next
            Catch ex As Exception
                _trace.logErr(ex)
            Finally
                ' Removal waits until after the loop so that dmsDocList is not changed while it is
                ' enumerated. It also runs after an error, which keeps dicResult and dmsDocList
                ' from sharing documents.
                For Each d As DMSDocumentFields In lstTemp
                    dmsDocList.Remove(d)
                Next
                lstTemp.Clear()
            End Try
            _trace.funcOut(sb)
        End Sub

        ''' <summary>
        ''' Uses the same grouping as extractToSachBearbeiter but with no filter: every document
        ''' moves from dmsDocList into dicResult under its Aktennummer.
        ''' </summary>
        Protected Overridable Sub groupToAkte(dmsDocList As DMSDocumentList, dicResult As Dictionary(Of String, DMSDocumentList))
            Dim lstTemp As New List(Of DMSDocumentFields)
            _trace.funcIn()
            Try
                For Each dmsDoc As DMSDocumentFields In dmsDocList
                    If Not dicResult.ContainsKey(dmsDoc.Aktennummer) Then
                        dicResult.Add(dmsDoc.Aktennummer, New DMSDocumentList)
                    End If
                    dicResult(dmsDoc.Aktennummer).Add(dmsDoc)
                    lstTemp.Add(dmsDoc)

                Next
            Catch ex As Exception
                _trace.logErr(ex)
            Finally
                For Each d As DMSDocumentFields In lstTemp
                    dmsDocList.Remove(d)
                Next
                lstTemp.Clear()
            End Try
            _trace.funcOut()
        End Sub


        ''' <summary>
        ''' Writes one temp PDF per Akte with ExternCalls.mergePDFs_ByNow and bookmarks each as
        ''' "Akte: &lt;key&gt;". It then merges those into one temp PDF, returns its path and
        ''' deletes the per-Akte files. Returns an empty string when no part was added. The caller
        ''' must delete the returned file.
        ''' </summary>
        Protected Overridable Function aktenGroupMerge(dicDocs As Dictionary(Of String, DMSDocumentList), Optional ds As DMSDocumentDataSourceBase = Nothing) As String
            Dim sTmpFile As String = String.Empty
            Dim docsTmp As New PDFDocumentsMerge
            Dim lstTempFiles As New List(Of String)
            Dim sTempPath As String = Tools.GetTempPath()
            _trace.funcIn()
            Try

                docsTmp.IncludeItemsBookmarks = True
                docsTmp.ViewerOption_BookmarkVisible = True

                Using lstTmpDocList As New DMSDocumentList()
                    For Each key As String In dicDocs.Keys
                        ' GUID names keep the files in the shared temp folder from colliding.
                        Dim sTmpMerge = Path.Combine(sTempPath, System.Guid.NewGuid.ToString & ".pdf")
                        ExternCalls.mergePDFs_ByNow(dicDocs(key), sTmpMerge, ds, _trace)
                        docsTmp.Add(New MergeDocument(sTmpMerge, "Akte: " & key))
                        lstTempFiles.Add(sTmpMerge)
                    Next
                End Using


            Catch ex As Exception
                _trace.logErr(ex)
            Finally
                ' Runs in Finally, so Akten merged before an exception still end up in the result.
                If docsTmp.Count > 0 Then
                    Dim sTmpMerge As String = Path.Combine(sTempPath, System.Guid.NewGuid.ToString & ".pdf")
                    docsTmp.Merge(sTmpMerge)
                    sTmpFile = sTmpMerge
                    docsTmp.Clear()
                End If
                killFileList(lstTempFiles)
                lstTempFiles = Nothing
                docsTmp = Nothing
            End Try

            _trace.funcOut()
            Return sTmpFile
        End Function


    End Class

End Namespace
