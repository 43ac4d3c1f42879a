' Implements the callbacks that act on files dropped into a data source folder: each Invoke checks
' its trigger file, queues the consumed files through AddFile2Delete, and saves or deletes a DMS
' record. A save happens between Tools.LockDocument and Tools.UnlockDocument, keyed by the record
' being written. Multi-part uploads use one base name: a main descriptor holds a "!" followed by
' the number of linked parts, and each part is named base "@" index. A reader proceeds only when
' every part is present. DMSPostkorbInfoSaveCallBack does the same round trip for a single
' PostkrobInfo file.
Imports System.IO
Imports System.Xml.Serialization
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Postkorb
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace Data

    ''' <summary>
    ''' Saves one Verfuegung record from the serialized DMSDocumentVefuegungFields once its trigger
    ''' file exists.
    ''' </summary>
    <Serializable> Friend Class DMSDocumentVerfuegungSaveCallBack
        Inherits DataSourceCallBack

        Public Sub New()
            MyBase.New()
        End Sub

        Private _DMSDocumentVefuegungFields As DMSDocumentVefuegungFields

        Private _ID As String = Nothing

        Public Property DMSDocumentVefuegungFields As DMSDocumentVefuegungFields
            Get
                Return Me._DMSDocumentVefuegungFields
            End Get
            Set(value As DMSDocumentVefuegungFields)
                Me._DMSDocumentVefuegungFields = value
            End Set
        End Property

        ''' <summary>
        ''' Computed on first read and cached, so later changes to RecordID do not change it. An
        ''' unsaved record (RecordID 0 or below) gets a fresh GUID suffix. For example,
        ''' DMSDocumentRecordID 42 with RecordID 7 gives "42.7". With no fields set, the result is
        ''' Nothing and nothing is cached.
        ''' </summary>
        <XmlIgnore> Public Overrides ReadOnly Property ID As String
            Get
                If Me._ID IsNot Nothing Then
                    Return Me._ID
                End If

                If Me.DMSDocumentVefuegungFields Is Nothing Then
                    Return Nothing
                End If


                If Me.DMSDocumentVefuegungFields.RecordID <= 0 Then
                    Me._ID = $"{Me.DMSDocumentVefuegungFields.DMSDocumentRecordID}.{Guid.NewGuid.ToString}"
                Else
                    If Me.DMSDocumentVefuegungFields.RecordID > 0 Then
                        Me._ID = $"{Me.DMSDocumentVefuegungFields.DMSDocumentRecordID}.{Me.DMSDocumentVefuegungFields.RecordID}"
                    End If
                End If

                Return Me._ID
            End Get

        End Property

        ''' <summary>
        ''' Returns True only when the saved record ends up with a positive id. The Finally trace
        ''' logs the final retval, including 0 on an early exit.
        ''' </summary>
        Public Overrides Function Invoke() As Boolean
            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Normal, NameOf(Invoke), $"{NameOf(DMSDocumentVerfuegungSaveCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}")
            Dim retval As Integer = 0
            Try
                ' A missing trigger file means there is nothing to process; the file is queued for
                ' deletion only once it is known to exist.
                If File.Exists(Me.FileName) = False Then Return False
                Me.AddFile2Delete(Me.FileName)
                Using dmsv As New DMSDocumentVerfuegung(Me.DMSDocumentVefuegungFields)

                    ' The lock is keyed by the parent DMS document, not by the Verfuegung itself,
                    ' and is released right after Save.
                    Dim td = Tools.LockDocument(dmsv.DMSDocumentRecordID, 0)
                    Extensions.Trace(Tools.clsDebug, NameOf(Invoke), $"Updating/Saving {dmsv.RecordID.ToString}")
                    retval = dmsv.Save

                    Extensions.Trace(Tools.clsDebug, NameOf(Invoke), $"Updated/Saved as {retval.ToString}")
                    Tools.UnlockDocument(td)

                    ' dmsv.RecordID takes precedence over Save's return value, so an updated
                    ' record still reports its own id.
                    If retval <> dmsv.RecordID Then
                        retval = dmsv.RecordID
                    End If

                End Using


                If retval <= 0 Then Return False
                Return True
            Finally
                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Low, NameOf(Invoke), $"{NameOf(DMSDocumentVerfuegungSaveCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}->{retval}")
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Deletes one Verfuegung record. The ID rules match the save callback, so a save and a delete
    ''' of the same record produce the same key.
    ''' </summary>
    <Serializable> Friend Class DMSDocumentVerfuegungDeleteCallBack
        Inherits DataSourceCallBack

        Public Sub New()
            MyBase.New()
        End Sub

        Private _DMSDocumentVefuegungFields As DMSDocumentVefuegungFields

        Private _ID As String = Nothing

        Public Property DMSDocumentVefuegungFields As DMSDocumentVefuegungFields
            Get
                Return Me._DMSDocumentVefuegungFields
            End Get
            Set(value As DMSDocumentVefuegungFields)
                Me._DMSDocumentVefuegungFields = value
            End Set
        End Property

        ''' <summary>
        ''' Same derivation as the save callback: cached after the first read, GUID-based while
        ''' RecordID is 0 or below, otherwise "DMSDocumentRecordID.RecordID".
        ''' </summary>
        <XmlIgnore> Public Overrides ReadOnly Property ID As String
            Get
                If Me._ID IsNot Nothing Then
                    Return Me._ID
                End If

                If Me.DMSDocumentVefuegungFields Is Nothing Then
                    Return Nothing
                End If


                If Me.DMSDocumentVefuegungFields.RecordID <= 0 Then
                    Me._ID = $"{Me.DMSDocumentVefuegungFields.DMSDocumentRecordID}.{Guid.NewGuid.ToString}"
                Else
                    If Me.DMSDocumentVefuegungFields.RecordID > 0 Then
                        Me._ID = $"{Me.DMSDocumentVefuegungFields.DMSDocumentRecordID}.{Me.DMSDocumentVefuegungFields.RecordID}"
                    End If
                End If

                Return Me._ID
            End Get

        End Property

        Public Overrides Function Invoke() As Boolean
            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Normal, NameOf(Invoke), $"{NameOf(DMSDocumentVerfuegungDeleteCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}")
            Dim retval As Integer = 0
            Dim rvBool As Boolean
            Try
                If File.Exists(Me.FileName) = False Then Return False
                Me.AddFile2Delete(Me.FileName)
                Using dmsv As New DMSDocumentVerfuegung(Me.DMSDocumentVefuegungFields)
                    Dim td = Tools.LockDocument(dmsv.DMSDocumentRecordID, 0)
                    ' retval only carries the id into the trace lines; the method's result comes
                    ' from Delete.
                    retval = dmsv.RecordID
                    Extensions.Trace(Tools.clsDebug, NameOf(Invoke), $"Updating/Saving {dmsv.RecordID.ToString}")
                    rvBool = dmsv.Delete()

                    Extensions.Trace(Tools.clsDebug, NameOf(Invoke), $"Updated/Deleted as {retval.ToString}")
                    Tools.UnlockDocument(td)
                End Using

                ' False when Delete reports failure, even though the trigger file has already been
                ' queued for deletion.
                Return rvBool
            Finally
                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Low, NameOf(Invoke), $"{NameOf(DMSDocumentVerfuegungDeleteCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}->{retval}")
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Writes and reads a main document plus linked entries as a group of ".docsavenlinkxml" files
    ''' that share one GUID base name. saveAndCreateLink produces the group, and Invoke consumes it.
    ''' </summary>
    <Serializable> Friend Class DMSDocumentSaveAndCreateLinkCallBack
        Inherits DataSourceCallBack

        Private Shared ReadOnly _theTrace As clsTraceNet = New clsTraceNet("SaveAndCreateLinkCallBack", Tools.XPtraceAssemblyDebug)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The key is an empty string, not a per-file value.
        ''' </summary>
        Public Overrides ReadOnly Property ID As String
            Get
                Return String.Empty
            End Get

        End Property

        Public Overrides Function Invoke() As Boolean
            Return doDeserialize()
        End Function

        ''' <summary>
        ''' Copies the main file and its optional preview under a new GUID name into the data source
        ''' path. It then writes the main descriptor followed by one descriptor per linked entry.
        ''' Exceptions are logged and swallowed, and the result is 0 on every path.
        ''' </summary>
        Public Function saveAndCreateLink(docMain As DMSDocument, lstDoc As DMSDocumentList) As Integer
            _theTrace.funcIn("MainDoc: {0}, {1}", docMain.Aktennummer, docMain.Dateiname)

            Try
                Dim dmsDS As DMSDocumentDataSourceBase = If(docMain.DataSource Is Nothing, DMSDocumentDataSourceBase.CreateNewDefaultDataSource(), docMain.DataSource)

                Dim sDocFile As String = String.Empty
                ' DateinameOrg wins over Dateiname as the source file, and whichever is set is
                ' copied into the other, so both name the same original.
                With docMain
                    If String.IsNullOrEmpty(.DateinameOrg) = False Then
                        sDocFile = .DateinameOrg
                        .Dateiname = sDocFile
                    ElseIf String.IsNullOrEmpty(.Dateiname) = False Then
                        sDocFile = .Dateiname
                        .DateinameOrg = sDocFile
                    End If
                End With

                Dim sExtension As String = Path.GetExtension(sDocFile)
                Dim fileToSave As String
                Dim uGUID As String = Guid.NewGuid().ToString()
                Dim uGUIDSave As String = uGUID
                Dim sExtLinkXML As String = ".docsavenlinkxml"

                'Speichern der Datei:
                Dim xmlFileLink As String

                ' The linked count is encoded into the main descriptor's name so the reader knows
                ' how many "@" files to wait for.
                Dim linkedCount As Integer = lstDoc.Count

                ' The copy keeps the original extension; for example, "report.pdf" becomes
                ' "<guid>.pdf".
                fileToSave = dmsDS.GetFilePath(String.Concat(uGUIDSave, sExtension), "", True, "")

                galvolin.common.ramain.RAFileHelper.CopyFile(sDocFile, fileToSave)
                docMain.Dateiname = System.IO.Path.GetFileName(fileToSave)

                ' The preview is optional; when present it is stored as "<guid>_preview" plus its
                ' own extension.
                If String.IsNullOrEmpty(docMain.DateinameDruck) = False Then
                    sExtension = Path.GetExtension(docMain.DateinameDruck)
                    fileToSave = dmsDS.GetFilePath(String.Concat(uGUIDSave, "_preview", sExtension), "", True, "")

                    galvolin.common.ramain.RAFileHelper.CopyFile(docMain.DateinameDruck, fileToSave)
                    docMain.DateinameDruck = System.IO.Path.GetFileName(fileToSave)
                End If


                'MainDocument ohne Referebce (separator = '!'):
                xmlFileLink = dmsDS.GetFilePath($"{uGUIDSave}!{linkedCount}{sExtLinkXML}", "", True, "")
                ' The main descriptor is named "<guid>!<count>.docsavenlinkxml". With two linked
                ' entries that is "<guid>!2.docsavenlinkxml", followed by "<guid>@1" and
                ' "<guid>@2" descriptors.
                Using fs As FileStream = Streams.CreateFileStream(xmlFileLink, 4096, FileAccess.Write, FileShare.None, FileOptions.WriteThrough, xmlFileLink, "Speichern in den E-Postfach")
                    XMLFileSerialization.SerializeType(Of DMSDocumentFields)(New DMSDocumentFields(docMain), fs)
                End Using

                _theTrace.logInfo(xmlFileLink)

                'Die weitere Documente verlinken:
                Dim counter As Integer = 1

                ' Each linked entry is given the main document's copied file names, so all entries
                ' point at the single stored file and preview. Numbering starts at 1 to match the
                ' reader's loop.
                For Each ts As DMSDocumentFields In lstDoc
                    ts.DateinameOrg = docMain.DateinameOrg
                    ts.Dateiname = docMain.Dateiname
                    ts.DateinameDruck = docMain.DateinameDruck
                    xmlFileLink = dmsDS.GetFilePath($"{uGUIDSave}@{counter}{sExtLinkXML}", "", True, "")

                    Using fs As FileStream = Streams.CreateFileStream(xmlFileLink, 4096, FileAccess.Write, FileShare.None, FileOptions.WriteThrough, xmlFileLink, "Speichern in den E-Postfach")
                        XMLFileSerialization.SerializeType(Of DMSDocumentFields)(New DMSDocumentFields(ts), fs)
                    End Using

                    _theTrace.logInfo(xmlFileLink)
                    counter += 1
                Next


            Catch ex As Exception
                _theTrace.logErr(ex)
            End Try

            _theTrace.funcOut("MainDoc: {0}, {1}", docMain.Aktennummer, docMain.Dateiname)

            Return 0
        End Function


        ''' <summary>
        ''' Builds the main document and its linked list from disk and hands them to
        ''' SaveAndCreateLinkFor. A Nothing result from startDeserializing returns False without
        ''' saving.
        ''' </summary>
        Private Function doDeserialize() As Boolean
            Dim rvBool As Boolean = False
            _theTrace.funcIn("{0}", Me.FileName)
            Try
                Dim lstLinked As New DMSDocumentList
                Dim ts As DMSDocumentFields = startDeserializing(lstLinked)

                If ts Is Nothing Then
                    _theTrace.logInfo("False")
                    Return False
                End If

                Using td As New DMSDocument(ts)
                    td.SaveAndCreateLinkFor(lstLinked)
                End Using

            Catch ex As System.Exception
                _theTrace.logErr(ex)
            End Try
            _theTrace.funcOut("{0}, {1}", rvBool, Me.FileName)
            Return rvBool
        End Function

        ''' <summary>
        ''' Returns the main DMSDocumentFields with Dateiname and DateinameDruck rewritten to full
        ''' paths in the trigger file's folder, and fills lstLinked with the linked entries. Returns
        ''' Nothing whenever any file of the group is absent.
        ''' </summary>
        Private Function startDeserializing(lstLinked As DMSDocumentList) As DMSDocumentFields
            'Deseralisieren des Hauptdokuments:

            Dim docMain As DMSDocumentFields = Nothing

            Try
                If String.IsNullOrEmpty(Me.FileName) Then
                    _theTrace.logInfo("Keine Datei angegeben")
                    Return Nothing
                End If

                Dim mainDoc As String = System.IO.Path.GetFileName(Me.FileName)
                Dim idx As Integer = mainDoc.IndexOf("!")

                ' Only the "!" main descriptor starts processing; an "@" file reached on its own
                ' is left for its main descriptor to pick up.
                If idx < 0 Then
                    'Ein verlinktes Dokument:
                    _theTrace.logInfo("Kein Hauptdokument: {0}", mainDoc)
                    Return Nothing
                End If

                'Einen Hauptknoten vorfinden:
                docMain = XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(Me.FileName)
                ' Queued before the checks below; if any check fails, the Finally block clears
                ' _filestodelete.
                AddFile2Delete(Me.FileName)

                Dim sImpPath As String = IO.Path.GetDirectoryName(Me.FileName)
                _theTrace.logInfo("Imp-Path: {0}", sImpPath)

                Dim sFileDoc As String = String.Empty
                Dim sFilePrev As String = String.Empty


                'Die Dateien Hinzufügen:
                sFileDoc = IO.Path.Combine(sImpPath, docMain.Dateiname)
                ' The copied document may arrive after the descriptor; a missing document aborts
                ' this run rather than saving a record without its file.
                If IO.File.Exists(sFileDoc) = False Then
                    _theTrace.logInfo("Dokumentdatei noch nicht vorhanden: {0}", docMain.Dateiname)
                    docMain = Nothing
                    Return Nothing
                End If

                docMain.Dateiname = sFileDoc

                Me.AddFile2Delete(sFileDoc)

                If String.IsNullOrEmpty(docMain.DateinameDruck) = False Then
                    sFilePrev = IO.Path.Combine(sImpPath, docMain.DateinameDruck)
                    If IO.File.Exists(sFilePrev) = False Then
                        _theTrace.logInfo("Vorschaudatei noch nicht vorhanden: {0}", docMain.DateinameDruck)

                        docMain = Nothing
                        Return Nothing
                    End If

                    docMain.DateinameDruck = sFilePrev
                    Me.AddFile2Delete(sFilePrev)
                End If

                ' The base name is everything before "!", which is the GUID shared by all
                ' descriptors of the group.
                Dim linkedBaseName As String = mainDoc.Substring(0, idx)
                _theTrace.logInfo("BaseFilename: {0}", linkedBaseName)

                ' The substring length runs up to and including the first dot. For
                ' "g!3.docsavenlinkxml" with idx 1, the dot is at 3, the length is 2, the
                ' substring is "3.", and Val gives 3.
                Dim linkedCount As Integer = Val(mainDoc.Substring(idx + 1, mainDoc.IndexOf(".", idx + 1) - idx))
                _theTrace.logInfo("LinkCount: {0}", linkedCount)

                Dim linkedFile As String
                ' Every numbered part from 1 to the count must exist. One missing part discards
                ' what was collected, so the group is handled only when complete.
                For index As Integer = 1 To linkedCount
                    linkedFile = IO.Path.Combine(sImpPath, $"{linkedBaseName}@{index.ToString}.docsavenlinkxml")
                    If IO.File.Exists(linkedFile) = False Then
                        _theTrace.logInfo("Vorschaudatei noch nicht vorhanden: {0}", docMain.DateinameDruck)
                        docMain = Nothing
                        lstLinked.Clear()

                        Return Nothing
                    End If

                    Dim linkedDoc As DMSDocumentFields = XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(linkedFile)
                    lstLinked.Add(linkedDoc)
                    Me.AddFile2Delete(linkedFile)
                Next

            Catch ex As Exception
                _theTrace.logErr(ex)
                docMain = Nothing

            Finally
                ' Any failure path leaves docMain as Nothing, and then _filestodelete is emptied
                ' along with it.
                If docMain Is Nothing Then
                    _filestodelete.Clear()
                End If

            End Try

            Return docMain

        End Function

    End Class

    ''' <summary>
    ''' Saves a DMSDocumentFields descriptor and any "@" link descriptors beside it, making the
    ''' first saved record the parent of the rest.
    ''' </summary>
    <Serializable> Friend Class DMSDocumentSaveCallBack
        Inherits DMSDocumentCallBack

        Public Sub New()
            MyBase.New()
        End Sub

        Private _ID As String = Nothing

        ''' <summary>
        ''' A record not yet saved gets "N" plus a GUID, cached so repeated reads match. Once
        ''' RecordID is positive, the key becomes "EAID" plus the id, for example "EAID15", and the
        ''' cached value is no longer used.
        ''' </summary>
        <XmlIgnore>
        Public Overrides ReadOnly Property ID As String
            Get
                Dim fds = Me.DMSDocumentFields
                If fds Is Nothing Then Return Nothing


                If fds.RecordID <= 0 And Me._ID Is Nothing Then
                    Me._ID = $"N{Guid.NewGuid.ToString}"
                    Return Me._ID
                End If

                If fds.RecordID <= 0 And Me._ID IsNot Nothing Then
                    Return Me._ID
                End If

                Return $"EAID{fds.RecordID}"

            End Get
        End Property


        ''' <summary>
        ''' Prüfung ob die Datei lokal vorhanden ist oder nicht:
        ''' </summary>
        ''' <param name="ds"></param>
        ''' <param name="doc"></param>
        ''' <param name="srcPath"></param>
        ''' <returns></returns>
        Protected Function CloudBoxFileExists(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, srcPath As String) As Boolean
            'Voher ausprobieren ob es von XPrimova kommt, bei gescannten Dokument Übernahme passiert dies
            If Me.DMSDocumentFields.IsQuelleDDOrText = False Then
                'Erstmal das AbsulutePath feststellen:
                If Not String.IsNullOrEmpty(doc.Dateiname) AndAlso Not doc.Dateiname.Contains({Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar}, StringExtensions.SearchCriterion.Any) Then
                    'Nur einen Dateinamen vorhanden, eintragen der DocumentPath:
                    If System.IO.File.Exists(srcPath.CombinePath(doc.Dateiname)) Then
                        ' Resolves bare file names against srcPath and queues found files for
                        ' deletion. A missing bare name that starts with "n" makes the method
                        ' return False. The branch is chosen by this callback's own
                        ' IsQuelleDDOrText, even when doc is a linked descriptor. Names that
                        ' already contain a directory separator are left untouched.
                        doc.Dateiname = srcPath.CombinePath(doc.Dateiname)
                        Me.AddFile2Delete(srcPath.CombinePath(doc.Dateiname))
                    ElseIf doc.Dateiname.StartsWith("n") Then
                        Return False
                    End If
                End If
            Else
                ' For DD or text sources, the name is resolved through the data source instead of
                ' the drop folder.
                doc.Dateiname = ds.GetFilePath(doc.Dateiname, "", False, "")
            End If

            ' The preview name is handled the same way in both branches. A missing bare name that
            ' does not start with "n" passes through unchanged.
            If Not String.IsNullOrEmpty(doc.DateinameDruck) AndAlso
                Not doc.DateinameDruck.Contains({Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar}, StringExtensions.SearchCriterion.Any) Then


                If System.IO.File.Exists(srcPath.CombinePath(doc.DateinameDruck)) Then
                    doc.DateinameDruck = srcPath.CombinePath(doc.DateinameDruck)
                    Me.AddFile2Delete(srcPath.CombinePath(doc.DateinameDruck))
                ElseIf doc.DateinameDruck.StartsWith("n") Then
                    Return False
                End If
            End If

            Return True


        End Function

        ''' <summary>
        ''' Returns True only when the main record was saved with a positive id.
        ''' </summary>
        Public Overrides Function Invoke() As Boolean
            Extensions.Trace(Tools.clsDebug,
                             XPtraceSysDebug.Normal,
                             NameOf(Invoke),
                             $"{NameOf(DMSDocumentSaveCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}")


            Dim retval As Integer = 0
            Try

                ' A trigger file that has vanished is treated as not processed.
                If File.Exists(Me.FileName) = False Then Return False
                Me.AddFile2Delete(Me.FileName)


                'Speichern des Index-Dokuments:
                retval = Me.SaveDMSFileFromXMLSerialization(Path.GetDirectoryName(Me.FileName), Me.FileName)


                If retval <= 0 Then Return False

                Return True

            Finally
                Extensions.Trace(Tools.clsDebug,
                             XPtraceSysDebug.Low,
                             NameOf(Invoke),
                             $"{NameOf(DMSDocumentSaveCallBack)}: {Path.GetFileNameWithoutExtension(Me.FileName)}->{retval}")

            End Try

        End Function

        ''' <summary>
        ''' Gathers the main descriptor and every "&lt;base&gt;@*.dmsdocxm2" file in srcPath, then
        ''' saves them only if their number matches the count after "!". Returns the main record id,
        ''' or 0 when anything is missing or the save fails.
        ''' </summary>
        Private Function SaveDMSFileFromXMLSerialization(srcPath As String, file As String) As Integer
            Dim tmpFile As String

            Dim retval As Integer = 0
            Dim serializedFiles As New List(Of DMSDocumentFields)(10)
            Dim linkFiles As Integer = 0
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                ' A main file that is not yet available stops the whole group before anything is
                ' saved.
                If CloudBoxFileExists(ds, Me.DMSDocumentFields, srcPath) = False Then Return retval

                serializedFiles.Add(Me.DMSDocumentFields)

                ' For "g!2.xml" the parts are "g" and "2", so two linked files are expected. A
                ' name without "!" expects none, and a non-numeric count becomes 0.
                Dim str2Split As String() = Path.GetFileNameWithoutExtension(file).Split("!"c)
                If str2Split.Length > 1 Then
                    linkFiles = str2Split(1).RAToInteger(0)
                End If

                tmpFile = $"{(str2Split(0))}@*.dmsdocxm2"

                ' Directory.GetFiles returns an empty array when nothing matches, so an empty
                ' group just skips the loop.
                Dim tmpFiles As String() = Directory.GetFiles(srcPath, tmpFile)
                If tmpFiles IsNot Nothing AndAlso tmpFiles.Length > 0 Then
                    For Each lnkFile As String In tmpFiles
                        Me.AddFile2Delete(lnkFile)
                        Dim docDouble As DMSDocumentFields = XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(lnkFile)
                        If CloudBoxFileExists(ds, docDouble, srcPath) = False Then Return retval
                        serializedFiles.Add(docDouble)
                    Next
                End If
            End Using

            ' serializedFiles holds the main descriptor plus the found links. For example, count 2
            ' needs 3 entries; otherwise nothing is saved and 0 is returned.
            If linkFiles = (serializedFiles.Count - 1) Then
                Try
                    Dim mainRecID As Integer = 0
                    For nildx = 0 To serializedFiles.Count - 1
                        ' Each document is locked by its own RecordID for the length of its save.
                        Dim td = Tools.LockDocument(serializedFiles(nildx).RecordID, 0)
                        Using dmsDok As New DMSDocument(serializedFiles(nildx))
                            ' Index 0 is the main descriptor, so mainRecID is still 0 for it and
                            ' every later entry gets it as parent.
                            If mainRecID > 0 Then
                                dmsDok.ParentDocRecordID = mainRecID
                            End If

                            dmsDok.Save()
                            If mainRecID = 0 Then mainRecID = dmsDok.RecordID
                        End Using
                        Tools.UnlockDocument(td)
                    Next

                    retval = mainRecID

                Catch ex As System.Exception
                    Try
                        ' After a failed save, _filestodelete is cleared before the error is
                        ' reported, and retval stays 0.
                        _filestodelete.Clear()
                    Catch

                    End Try
                    Tools.ErrorMessage(ex, True)
                End Try

            End If

            Return retval

        End Function

        ''' <summary>
        ''' Writes the callback's fields as XML, the same format the save path reads back.
        ''' </summary>
        Public Overrides Sub Serialize(file As String)
            XMLFileSerialization.SerializeType(Of DMSDocumentFields)(Me.DMSDocumentFields, file)
        End Sub

    End Class


    ''' <summary>
    ''' Handles the ".dmsdocxml" layout, where attachments are found by name pattern and saved
    ''' recursively under their parent.
    ''' </summary>
    Friend Class DMSDocumentSaveCallBackOlderVersion
        Inherits DMSDocumentSaveCallBack

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The trigger file is queued for deletion before the save, and a result of 0 or below
        ''' returns False.
        ''' </summary>
        Public Overrides Function Invoke() As Boolean
            Extensions.Trace(Tools.clsDebug,
                            XPtraceSysDebug.Normal,
                            NameOf(Invoke),
                            $"{NameOf(DMSDocumentSaveCallBackOlderVersion)}: {Path.GetFileNameWithoutExtension(Me.FileName)}")

            Dim retval As Integer = 0
            Try

                If File.Exists(Me.FileName) = False Then Return False
                Me.AddFile2Delete(Me.FileName)
                'Speichern des Index-Dokuments:
                retval = Me.UnsafeDMSDocSaveXml(Path.GetDirectoryName(Me.FileName), Me.FileName)

                If retval <= 0 Then Return False

                Return True

            Finally
                Extensions.Trace(Tools.clsDebug,
                             XPtraceSysDebug.Low,
                             NameOf(Invoke),
                             $"{NameOf(DMSDocumentSaveCallBackOlderVersion)}: {Path.GetFileNameWithoutExtension(Me.FileName)}->{retval}")
            End Try

        End Function

        ''' <summary>
        ''' With no parent id, only a descriptor whose path contains no "@" is saved; an attachment
        ''' reached on its own returns 0. With a parent id, the descriptor is saved as that parent's
        ''' child, and its own attachments are then saved in turn.
        ''' </summary>
        Private Function UnsafeDMSDocSaveXml(srcPath As String, file As String, Optional dmsParentDocID As Integer = 0) As Integer
            Dim recID As Integer = 0
            Dim tmpFiles As Dictionary(Of String, String) = New Dictionary(Of String, String)
            If dmsParentDocID = 0 AndAlso file.IndexOf("@") >= 0 Then  'Nur die MainDocument bearbeiten
                tmpFiles.Add(file, file)
            Else
                If tmpFiles.ContainsKey(file) Then
                    'Die DMSDokumentant hat zuerst zu kommen:
                    tmpFiles.Remove(file)
                End If

                ' The directory is always taken from file itself, replacing whatever srcPath was
                ' passed in.
                srcPath = System.IO.Path.GetDirectoryName(file)
                Dim dmsD As DMSDocumentFields = XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(file)
                Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    ' A missing source file returns 0 before any lock is taken.
                    If Me.CloudBoxFileExists(ds, dmsD, srcPath) = False Then Return recID
                End Using
                Dim td = Tools.LockDocument(dmsD.RecordID, 0)

                If dmsParentDocID > 0 Then dmsD.ParentDocRecordID = dmsParentDocID

                ' A RecordIsDeleted exception is swallowed, leaving recID at 0, and the attachment
                ' pass is skipped for that record.
                Using dmsDok As New DMSDocument(dmsD)
                    Try
                        dmsDok.Save()
                        ' Attachments are processed only after the parent has been saved, because
                        ' they need its RecordID as their parent id.
                        Me.UnsafeDMSDocAttSaveXml(file, dmsDok)
                        recID = dmsDok.RecordID
                    Catch ex As Exceptions.RecordIsDeleted
                    End Try
                End Using
                Tools.UnlockDocument(td)
            End If

            Return recID

        End Function

        ''' <summary>
        ''' Finds "&lt;parent name&gt;@*.dmsdocxml" next to the parent file and saves each one under
        ''' dmsdoc. Since each attachment is checked for its own "@" files, nested attachments are
        ''' saved too. Errors are reported through Tools.ErrorMessage and do not reach the caller.
        ''' </summary>
        Private Sub UnsafeDMSDocAttSaveXml(sParentFile As String, dmsdoc As DMSDocument)
            Try
                Dim sPath As String = System.IO.Path.GetDirectoryName(sParentFile)
                Dim tmpFile As String = $"{System.IO.Path.GetFileNameWithoutExtension(sParentFile)}@*.dmsdocxml"
                Dim tmpFiles As String() = Directory.GetFiles(sPath, tmpFile)
                If tmpFiles IsNot Nothing AndAlso tmpFiles.Length > 0 Then
                    For Each sAtt As String In tmpFiles
                        Me.AddFile2Delete(sAtt)
                        UnsafeDMSDocSaveXml(sPath, sAtt, dmsdoc.RecordID)

                    Next
                End If

            Catch ex As System.Exception
                Tools.ErrorMessage(ex, True)
            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Saves one attachment record under ParentDoc, which must be set before Invoke because its
    ''' RecordID is read unconditionally.
    ''' </summary>
    Friend Class DMSDocumentSaveAttachmentCallBackOlderVersion
        Inherits DMSDocumentSaveCallBackOlderVersion

        Public Sub New()
            MyBase.New()
        End Sub
        Private _ID As String = Nothing

        <XmlIgnore>
        Public Overrides ReadOnly Property ID As String
            Get
                Dim fds = Me.DMSDocumentFields
                If fds Is Nothing Then Return Nothing


                If fds.RecordID <= 0 And Me._ID Is Nothing Then
                    Me._ID = $"N{Guid.NewGuid.ToString}"
                    Return Me._ID
                End If

                If fds.RecordID <= 0 And Me._ID IsNot Nothing Then
                    Return Me._ID
                End If

                Return $"EAID{fds.RecordID}"

            End Get
        End Property

        Private _ParentDoc As DMSDocumentFields

        Public Property ParentDoc() As DMSDocumentFields
            Get
                Return Me._ParentDoc
            End Get
            Set(value As DMSDocumentFields)
                Me._ParentDoc = value
            End Set
        End Property

        Public Overrides Function Invoke() As Boolean
            Extensions.Trace(Tools.clsDebug,
                             XPtraceSysDebug.Normal,
                             NameOf(Invoke),
                             $"{NameOf(DMSDocumentSaveAttachmentCallBackOlderVersion)}: {Path.GetFileNameWithoutExtension(Me.FileName)}")

            Dim retval As Integer = 0
            Try
                If File.Exists(Me.FileName) = False Then Return False

                Me.AddFile2Delete(Me.FileName)
                'Speichern des Attachments:
                Using dmsDok As New DMSDocument(DMSDocumentFields)
                    ' The parent link is set before file resolution and saving.
                    dmsDok.ParentDocRecordID = Me.ParentDoc.RecordID

                    ' Its Boolean result is not consulted here; the call is made for its effect of
                    ' expanding bare file names and queueing the found files.
                    CloudBoxFileExists(dmsDok.DataSource, dmsDok, Path.GetDirectoryName(Me.FileName))

                    retval = dmsDok.Save()
                End Using
                If retval <= 0 Then Return False

                Return True

            Finally
                Extensions.Trace(Tools.clsDebug,
                             XPtraceSysDebug.Low,
                             NameOf(Invoke),
                             $"{NameOf(DMSDocumentSaveAttachmentCallBackOlderVersion)}: {Path.GetFileNameWithoutExtension(Me.FileName)}->{retval}")
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Persists a PostkrobInfo by writing it to a ".pkinfosavexml" file in a data source folder,
    ''' and later reloads and saves it when the file is processed.
    ''' </summary>
    <Serializable> Friend Class DMSPostkorbInfoSaveCallBack
        Inherits DataSourceCallBack


        Private Shared ReadOnly _theTrace As clsTraceNet = New clsTraceNet(NameOf(DMSPostkorbInfoSaveCallBack), Tools.XPtraceAssemblyDebug)

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The key is an empty string for every instance.
        ''' </summary>
        Public Overrides ReadOnly Property ID As String
            Get
                Return String.Empty
            End Get

        End Property

        Public Overrides Function Invoke() As Boolean
            Return doDeSerialize()
        End Function

        ''' <summary>
        ''' Serializes pi into the path ds gives for the new file name; failures are only logged.
        ''' </summary>
        Public Sub SavePostkorbInfo(ds As DMSDocumentDataSourceBase, pi As PostkrobInfo)
            _theTrace.funcIn()
            Try

                ' The machine name plus the current tick count gives each writer a separate file
                ' name, for example "PC01" followed by the tick digits.
                Dim fn As String = String.Concat(Environment.MachineName, Now.Ticks.ToString, ".pkinfosavexml")
                Dim filepath As String = ds.GetFilePath(fn, "", True, "")

                XMLFileSerialization.SerializeType(Of PostkrobInfo)(pi, filepath)

                _theTrace.logInfo(filepath)

            Catch ex As System.Exception
                _theTrace.logErr(ex)
            End Try
            _theTrace.funcOut()

        End Sub

        ''' <summary>
        ''' Returns True only if both deserializing and pinfo.save complete without an exception;
        ''' any exception is logged and yields False.
        ''' </summary>
        Protected Function doDeSerialize() As Boolean
            Dim bret As Boolean = False
            _theTrace.funcIn(Me.FileName)

            Try
                Dim pinfo As PostkrobInfo = XMLFileSerialization.DeserializeType(Of PostkrobInfo)(Me.FileName)
                pinfo.save()
                bret = True

            Catch ex As System.Exception
                _theTrace.logErr(ex)
            End Try

            _theTrace.funcOut(Me.FileName)

            Return bret
        End Function

    End Class

End Namespace
