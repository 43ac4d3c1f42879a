Imports System.IO
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.[out].Logging
Imports galvolin.bu.dms.Data.WebAkte
Imports RuntimeCommon = galvolin.common.ramain

Namespace Data
    ''' <summary>
    ''' Represents a file in the WebAkte
    ''' </summary>
    ''' <remarks></remarks>
    Public Class WebAkteDocument
        Implements IDisposable

        ''' <summary>
        ''' Every DMS load and save and every _clsWebAkte call of this instance goes through this
        ''' data source. A constructor assigns it and Dispose sets it to Nothing; after that, the
        ''' properties that read _clsWebAkte throw a NullReferenceException.
        ''' </summary>
        Private m_DataSource As DataSources.DMSDocumentDataSourceBase


        ''' <summary>
        ''' When this is set, EingangAusgangModus, EmpfaengerArt, SourceModule, Empfaenger, Akte and
        ''' DMSDocumentRecordID read and write this record instead of local state. Send hands a new
        ''' DMSDocumentFields built from it to the worker thread, where AddExtendedProperties
        ''' serializes it into the request XML.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced), Global.System.ComponentModel.Browsable(False)>
        Public Property AssociatedDMSDocument As DMSDocumentFields

        ''' <summary>
        ''' Stored on the data source's WebAkte object, not in m_CreateArchivCopy. SendDocuments
        ''' reads the private field instead when it decides whether attachments get an archive copy.
        ''' </summary>
        Public Property CreateArchivCopy As Boolean
            Get
                Return m_DataSource._clsWebAkte.bCreateArchivCopy
            End Get
            Set(value As Boolean)
                m_DataSource._clsWebAkte.bCreateArchivCopy = value
            End Set
        End Property
        ''' <summary>
        ''' Read by SendDocuments and set back to True at the end of each of its runs; the
        ''' CreateArchivCopy property does not touch it.
        ''' </summary>
        Private m_CreateArchivCopy As Boolean = True

        ''' <summary>
        ''' Held on the data source's WebAkte object and passed to the send dialog as bForceMail.
        ''' SendDocuments builds its forcemail attribute from m_bForceMail instead.
        ''' </summary>
        Public Property ForceMail As Boolean
            Get
                Return m_DataSource._clsWebAkte.bForceMail
            End Get
            Set(value As Boolean)
                m_DataSource._clsWebAkte.bForceMail = value
            End Set
        End Property
        Private m_bForceMail As Boolean = False

        ''' <summary>
        ''' Without an associated record, the getter reports Interner_Eingang and the setter
        ''' discards the value, so the mode can only be stored on a record.
        ''' </summary>
        Public Property EingangAusgangModus As EingangAusgangModi
            Get
                If AssociatedDMSDocument Is Nothing Then
                    Return EingangAusgangModi.Interner_Eingang
                End If

                Return AssociatedDMSDocument.EingangAusgangModus
            End Get
            Set(value As EingangAusgangModi)
                If AssociatedDMSDocument IsNot Nothing Then
                    AssociatedDMSDocument.EingangAusgangModus = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Written only by SendDocuments. In the manager modes it is switched to Eingang while the
        ''' receipt is saved and back to Ausgang afterwards.
        ''' </summary>
        Private m_eEingangAusgangModus As EingangAusgangModi

        ''' <summary>
        ''' Without an associated record, the value lives in m_eEmpfaengerArt and each assignment
        ''' also resets the WebAkte object's picture flag through SetEingangAusgangPic. With a
        ''' record, the value is stored on the record only.
        ''' </summary>
        Public Property EmpfaengerArt As EmpfaengerArt
            Get
                If AssociatedDMSDocument Is Nothing Then
                    Return m_eEmpfaengerArt
                End If

                Return AssociatedDMSDocument.EmpfaengerArt
            End Get
            Set(value As EmpfaengerArt)
                If AssociatedDMSDocument Is Nothing Then
                    m_eEmpfaengerArt = value
                    SetEingangAusgangPic()
                Else
                    AssociatedDMSDocument.EmpfaengerArt = value
                End If
            End Set
        End Property
        Private m_eEmpfaengerArt As EmpfaengerArt = EmpfaengerArt.Unbekannt

        ''' <summary>
        ''' Same split as EmpfaengerArt: a local field plus a picture-flag reset when no record is
        ''' associated, otherwise the record's SourceModule.
        ''' </summary>
        Public Property SourceModule As SourceModule
            Get
                If AssociatedDMSDocument Is Nothing Then
                    Return m_SourceModule
                End If

                Return AssociatedDMSDocument.SourceModule
            End Get
            Set(value As SourceModule)
                If AssociatedDMSDocument Is Nothing Then
                    m_SourceModule = value
                    SetEingangAusgangPic()
                Else
                    AssociatedDMSDocument.SourceModule = value
                End If
            End Set
        End Property
        Private m_SourceModule As SourceModule = SourceModule.DOKUMANZ_Allgemein

        ''' <summary>
        ''' Without a record, the recipient is kept in _clsWebAkte.sEmpfaenger; with one, it maps to
        ''' the record's AbsenderEmpfaenger. SaveDialogShow writes the dialog's recipient back
        ''' through this setter.
        ''' </summary>
        Public Property Empfaenger As String
            Get
                If AssociatedDMSDocument Is Nothing Then
                    Return m_DataSource._clsWebAkte.sEmpfaenger
                End If

                Return AssociatedDMSDocument.AbsenderEmpfaenger
            End Get
            Set(value As String)
                If AssociatedDMSDocument Is Nothing Then
                    m_DataSource._clsWebAkte.sEmpfaenger = value
                Else
                    AssociatedDMSDocument.AbsenderEmpfaenger = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' SendDocuments passes this field, not the Empfaenger property, when it saves text records
        ''' and attachments.
        ''' </summary>
        Private m_sEmpfaenger As String = String.Empty

        ''' <summary>
        ''' Always yields 0 and ignores assigned values.
        ''' </summary>
        Public Property RoomNodeID As Integer
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property
        Private m_iRoomNodeID As Integer = 0

        Public Property RootNodeID As Integer
            'property was still being used after removing deadcode, but always returned 0. =>
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property
        Private m_iRootNodeID As Integer = 0

        ''' <summary>
        ''' 0 stands for no associated record; otherwise this is the record's own RecordID.
        ''' </summary>
        Public ReadOnly Property DMSDocumentRecordID As Integer
            Get
                If AssociatedDMSDocument Is Nothing Then
                    Return 0
                End If

                Return AssociatedDMSDocument.RecordID
            End Get
        End Property
        Private m_DMSDocumentRecordID As Integer

        ''' <summary>
        ''' Sends a file to the WebAkte
        ''' </summary>
        ''' <param name="WebAkteFile">The file to Send</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(WebAkteFile As WebAkteFile) As Boolean
            ' Sends uncompressed. Every single-argument Send overload defaults sendCompressedFile
            ' to False in the same way.
            Return Send(WebAkteFile, False)
        End Function

        ''' <summary>
        ''' Sends a file to the WebAkte
        ''' </summary>
        ''' <param name="WebAkteFile">The file to Send</param>
        ''' <param name="sendCompressedFile">Zip the file before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(WebAkteFile As WebAkteFile, sendCompressedFile As Boolean) As Boolean
            ' A single file becomes a one-element collection, so that this path also ends in the
            ' collection overload.
            Dim WebAkteFiles As WebAkteFileCollection

            Send = False
            'Sendet eine Datei an die WebAkte

            If WebAkteFile IsNot Nothing Then
                WebAkteFiles = New WebAkteFileCollection()
                WebAkteFiles.Add(WebAkteFile)
                Send = Send(WebAkteFiles, sendCompressedFile)
            Else
                ' The cast is needed because a bare Nothing would match several Send overloads. A
                ' Nothing collection means no files, so only the message text is sent.
                Send = Send(DirectCast(Nothing, WebAkteFileCollection), sendCompressedFile)
            End If
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentList">The list of files</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(DMSDocumentList As DMSDocumentListBase) As Boolean
            Return Send(DMSDocumentList, False)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentList">The list of files</param>
        ''' <param name="sendCompressedFile">Zip the files before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(DMSDocumentList As DMSDocumentListBase, sendCompressedFile As Boolean) As Boolean
            ' Stays Nothing for a Nothing list, which the collection overload treats as a
            ' text-only send. An empty list gives an empty collection, and the formats then stay
            ' at None.
            Dim WebAkteFilesList As WebAkteFileCollection = Nothing

            'Sendet eine Liste Dateien an die WebAkte
            If DMSDocumentList IsNot Nothing Then
                WebAkteFilesList = New WebAkteFileCollection()
                ' Each record is wrapped in its own WebAkteFile; conversion into the send format
                ' happens later, in GetFiles on the worker thread.
                For Each DMSDocumentFields As DMSDocumentFields In DMSDocumentList
                    WebAkteFilesList.Add(New WebAkteFile(DMSDocumentFields))
                Next
            End If

            Return Send(WebAkteFilesList, sendCompressedFile)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentList">The list of files</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(DMSDocumentList As DMSDocumentList) As Boolean
            Return Send(DMSDocumentList, False)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentList">The list of files</param>
        ''' <param name="sendCompressedFile">Zip the files before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(DMSDocumentList As DMSDocumentList, sendCompressedFile As Boolean) As Boolean
            ' Same conversion as the DMSDocumentListBase overload, written separately for the
            ' DMSDocumentList type.
            Dim WebAkteFilesList As WebAkteFileCollection = Nothing

            'Sendet eine Liste Dateien an die WebAkte
            If DMSDocumentList IsNot Nothing Then
                WebAkteFilesList = New WebAkteFileCollection()
                For Each DMSDocumentFields As DMSDocumentFields In DMSDocumentList
                    WebAkteFilesList.Add(New WebAkteFile(DMSDocumentFields))
                Next
            End If

            Return Send(WebAkteFilesList, sendCompressedFile)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentList">The list of files</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(DMSDocumentList As IEnumerable(Of DMSDocumentFields)) As Boolean
            Return Send(DMSDocumentList, False)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentList">The list of files</param>
        ''' <param name="sendCompressedFile">Zip the files before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Send(DMSDocumentList As IEnumerable(Of DMSDocumentFields), sendCompressedFile As Boolean) As Boolean
            ' Same conversion for any enumeration of DMSDocumentFields; the sequence is enumerated
            ' once, on the calling thread.
            Dim WebAkteFilesList As WebAkteFileCollection = Nothing

            'Sendet eine Liste Dateien an die WebAkte
            If DMSDocumentList IsNot Nothing Then
                WebAkteFilesList = New WebAkteFileCollection()
                For Each DMSDocumentFields As DMSDocumentFields In DMSDocumentList
                    WebAkteFilesList.Add(New WebAkteFile(DMSDocumentFields))
                Next
            End If

            Return Send(WebAkteFilesList, sendCompressedFile)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="WebAkteFiles">The list of files</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(WebAkteFiles As WebAkteFileCollection) As Boolean
            ' Uncompressed entry point for callers that already built a WebAkteFileCollection.
            Return Send(WebAkteFiles, False)
        End Function

        ''' <summary>
        ''' Sends a list of files to the WebAkte
        ''' </summary>
        ''' <param name="WebAkteFiles">The list of files</param>
        ''' <param name="sendCompressedFile">Zip the files before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(WebAkteFiles As WebAkteFileCollection, sendCompressedFile As Boolean) As Boolean
            'Sendet die Dateien in Files an die Akte
            Dim sRubRum As String
            ' Starts as None (8). With at least one file it becomes Original Or PDF, that is 1 + 4
            ' = 5, and this value goes to GetAllowedDocumentFormats and to the send dialog.
            Dim AllowedFileFormats = EnumAllowedFileFormats.None
            ' Collects one name per file for the server's format check; a file with neither a
            ' FileName nor DMS fields adds nothing.
            Dim allowedFileNames = New List(Of String)
            Dim sXML As String = String.Empty
            Dim bIniClearOK As Boolean = True
            Dim originalSubject As String

            If clsDebug().RADebugFlag(XPtraceSysDebug.monitor) Then clsDebug.Monitor("Send", "WebAkteDocument")
            Try
                'Mögliche Sendformate angenen
                If WebAkteFiles IsNot Nothing Then
                    If WebAkteFiles.Count > 0 Then
                        AllowedFileFormats = EnumAllowedFileFormats.Original Or EnumAllowedFileFormats.PDF
                    End If
                    For Each item In WebAkteFiles
                        ' Items that carry only a record ID get their DMS fields loaded here. If
                        ' Load returns 0, the item stays without fields, and GetFiles later skips
                        ' it during conversion.
                        If item.DMSDocumentFields Is Nothing AndAlso item.DMSDocumentRecordID <> 0 Then
                            Using DMSDocumentFields = New DMSDocument(Me.m_DataSource)
                                If DMSDocumentFields.Load(item.DMSDocumentRecordID) <> 0 Then
                                    item.DMSDocumentFields = New DMSDocumentFields(DMSDocumentFields)
                                End If
                            End Using
                        End If

                        ' An explicit FileName takes precedence over the record's Dateiname, so a
                        ' caller-supplied path is what the server checks.
                        If item.FileName.IsNotEmpty() Then
                            allowedFileNames.Add(item.FileName)
                        ElseIf item.DMSDocumentFields IsNot Nothing Then
                            allowedFileNames.Add(item.DMSDocumentFields.Dateiname)
                        End If
                    Next
                End If

                'Sendeformate vom Server übertragen
                'Mailto:, OrgFile:, PDF:, TIF:
                sXML = String.Empty

                bIniClearOK = True
                ' Only the claim and legal-protection manager modes ask the server for its XML. In
                ' every other mode sXML stays empty and bIniClearOK stays True, so the send
                ' continues.
                Select Case m_ManagerMode
                    Case EnumManagerMode.Schadenmanager, EnumManagerMode.Rechtschutzmanager

                        If clsDebug().RADebugFlag() Then clsDebug.Monitor("Send", "ShowWebAkteSchadenmanager")
                        sXML = Me.m_DataSource._clsWebAkte.ShowWebAkteSchadenmanager(Nothing, Akte.Akte, m_ManagerMode)
                        ' The reply must contain the text xml. Otherwise the rest of Send is
                        ' skipped without any message, while Send still returns True.
                        bIniClearOK = sXML.RANoNothing().Contains("xml")

                End Select


                ' The format query needs both a non-empty name list and server XML, so it runs
                ' only in the manager modes with at least one named file.
                If allowedFileNames IsNot Nothing AndAlso allowedFileNames.Count > 0 AndAlso sXML <> String.Empty Then
                    Me.m_DataSource._clsWebAkte.GetAllowedDocumentFormats(sXML, allowedFileNames.ToArray(), AllowedFileFormats)
                End If


                ' Send reports True whenever no exception escapes. That includes a cancelled
                ' dialog and a send that is still running on the worker thread; the actual outcome
                ' is shown only by getFilesAndSend's message box.
                If bIniClearOK Then
                    'Versicherungsdaten holen
                    sRubRum = GetSendRubrum(Akte)

                    ' The subject falls back to the rubrum and then to "Dokument". An empty
                    ' subject with rubrum "ABC" gives "ABC", an empty subject and rubrum give
                    ' "Dokument", and a set subject is kept as it is.
                    originalSubject = If(m_sSubject.IsEmpty(), If(sRubRum.IsEmpty(), "Dokument", sRubRum), m_sSubject)

                    'Send-Dialog anzeigen und prüfen, ob an die akte gesendet werden soll.
                    Dim iAllowedFileFormats = EnumAllowedFileFormats.Original
                    ' Without the dialog, the files go out in their original format. With it, the
                    ' dialog returns the chosen format, and Unknown (0) means the user cancelled.
                    If m_bShowSendDialog Then
                        ' The dialog also writes MessageText, Subject and Empfaenger back to this
                        ' instance, which is why the thread arguments are read only after this
                        ' call.
                        iAllowedFileFormats = SaveDialogShow(WebAkteFiles, AllowedFileFormats, originalSubject, Me.ManagerMode)
                        bIniClearOK = iAllowedFileFormats <> 0
                    End If

                    If bIniClearOK Then
                        ' Waits for a send still running on this instance, so a second Send waits
                        ' for the first worker and _SendingThread is not replaced while that
                        ' worker runs. The caller blocks during the wait.
                        Me.SendingThread?.Join()
                        ' The lambda receives one Object array whose positions must match the
                        ' array passed to Start; index 10 is the data source for the worker.
                        _SendingThread = New Threading.Thread(
                            Sub(p As Object)
                                Dim ds As DataSources.DMSDocumentDataSourceBase = Nothing

                                Try
                                    Dim args = DirectCast(p, Object())
                                    ' The data source is taken out of the array before the call,
                                    ' so the Finally block can dispose it even when
                                    ' getFilesAndSend throws. A failing cast leaves ds as Nothing.
                                    ds = DirectCast(args(10), DataSources.DMSDocumentDataSourceBase)
                                    getFilesAndSend(
                                        DirectCast(args(0), Aktennummer),
                                        CStr(args(1)),
                                        CStr(args(2)),
                                        DirectCast(args(3), DMSDocumentFields),
                                        DirectCast(args(4), WebAkteFileCollection),
                                        CStr(args(5)),
                                        CStr(args(6)),
                                        CType(args(7), WebAkteDocument.EnumAllowedFileFormats),
                                        CType(args(8), WebAkte.EnumManagerMode),
                                        CBool(args(9)),
                                        ds
                                    )

                                Catch ex As Exception

                                    ' Errors end here and are only traced; nothing propagates to
                                    ' the Send caller, which has already returned.
                                    If clsDebug().RADebugFlag(XPtraceSysDebug.err) Then clsDebug.Monitor("SendToWebAkteThread", "WebAkteDocument", ex.Message)
                                Finally

                                    ' The worker disposes its own data source here. Clearing the
                                    ' field makes SendingThread report Nothing once the work is
                                    ' done.
                                    ds?.Dispose()
                                    Me._SendingThread = Nothing

                                End Try
                            End Sub)
                        ' Runs in the multithreaded apartment as a foreground thread, so the
                        ' process waits for an unfinished send before it ends.
                        Me.SendingThread.SetApartmentState(Threading.ApartmentState.MTA)
                        Me.SendingThread.IsBackground = False
                        Me.SendingThread.Name = "SendToWebAkte"
                        ' The values are captured when Start runs, after the dialog. The
                        ' associated record goes over as a new DMSDocumentFields object and the
                        ' data source as whatever Clone returns, and the worker disposes that data
                        ' source itself.
                        Me.SendingThread.Start(
                            {
                                Akte, 'aktennummer As Aktennummer
                                Subject, 'subject As String
                                MessageText, 'messageText As String
                                If(AssociatedDMSDocument Is Nothing, Nothing, New DMSDocumentFields(AssociatedDMSDocument)), 'associatedDMSDocument As DMSDocumentFields
                                WebAkteFiles, 'webAkteFiles As WebAkteFileCollection
                                sXML,
                                sRubRum, 'sRubrum As String
                                iAllowedFileFormats, 'eSendFormat As EnumAllowedFileFormats
                                Me.ManagerMode, 'managerMode As WebAkte.EnumManagerMode
                                sendCompressedFile, 'sendCompressedFile As Boolean
                                Me.m_DataSource.Clone() 'ds As DataSources.DMSDocumentDataSourceBase
                            }
                        )
                    End If
                End If

                Send = True

            Catch ex As Exception
                'Ebene Top
                If clsDebug().RADebugFlag(XPtraceSysDebug.err) Then clsDebug.Monitor("Send", "WebAkteDocument", ex.Message)
                Throw ex
            Finally
                If clsDebug().RADebugFlag(XPtraceSysDebug.monitor_exit) Then clsDebug.Monitor("Send", "WebAkteDocument")
            End Try
        End Function

        Private _SendingThread As Threading.Thread
        ''' <summary>
        ''' Holds the current worker thread or Nothing. Callers can Join it to wait until the send
        ''' and its result message are finished.
        ''' </summary>
        Public ReadOnly Property SendingThread As Threading.Thread
            Get
                Return _SendingThread
            End Get
        End Property

        ''' <summary>
        ''' Runs on the worker thread with the values captured by Send. It exports the files into a
        ''' temp folder, optionally zips them and extends the message text, shows a wait dialog,
        ''' appends the associated record as extended properties and sends through the COM object.
        ''' It then always closes the dialog, deletes the temp files and shows a success or failure
        ''' box.
        ''' </summary>
        Private Sub getFilesAndSend(
            ByVal caseFile As Aktennummer,
            ByVal subject As String,
            ByVal messageText As String,
            ByVal associatedDMSDocument As DMSDocumentFields,
            ByVal WebAkteFiles As WebAkteFileCollection,
            ByVal sXML As String,
            ByVal sRubrum As String,
            ByVal eSendFormat As WebAkteDocument.EnumAllowedFileFormats,
            ByVal managerMode As WebAkte.EnumManagerMode,
            ByVal sendCompressedFile As Boolean,
            ByVal ds As DataSources.DMSDocumentDataSourceBase
        )
            ' Each call gets a fresh temp directory, which the Finally block deletes with all its
            ' contents.
            Dim destTempFolder = Global.galvolin.common.[out].General.FileSystem.GetTempDir()
            Dim tmpWaitThread As WaitThread = Nothing
            Dim tempFiles As List(Of String) = Nothing
            ' Decided before compression replaces the collection. It only chooses between the
            ' document wording and the text-message wording of the result box.
            Dim hasFileToSend = Not WebAkteFiles.IsNullOrEmpty()
            Dim success As Boolean = False


            ' GetFiles rewrites each item's FileName to its exported path. If GetFiles throws,
            ' tempFiles stays Nothing, and only the recursive delete of destTempFolder removes the
            ' exports made so far.
            Try
                '0. Send Dialog: (Maybe skipped in previos step)
                '   Switch to Mail-Dialog (if entries are marked with sending type "Mail")


                '1. Open all files that are marked as File-Send (not Mail-Send)-Files:
                tempFiles = GetFiles(ds, WebAkteFiles, eSendFormat, destTempFolder)


                '2. Compress / Zip files (if chosen)
                If sendCompressedFile Then
                    ' Built before getCompressedFiles replaces WebAkteFiles, so it lists the
                    ' exported files. For exports a.pdf and b.docx it reads "- a.pdf", "- b.docx",
                    ' then a blank line and the hint about saving the zip attachment.
                    Dim fileInformationList = String.Join(vbCrLf, WebAkteFiles.Select(Function(waf) "- " & IO.Path.GetFileName(waf.FileName))) & vbCrLf & vbCrLf & "Damit das ZIP-Archiv (komprimierte Dateien) entpackt und die darin enthaltenen Dokumente gelesen werden können, ist die Anlage *.zip zu speichern."

                    ' The returned collection holds one entry: the archive together with its new
                    ' DMS record.
                    WebAkteFiles = getCompressedFiles(ds, WebAkteFiles, subject)
                    Dim zipFileName = WebAkteFiles.First().FileName
                    ' The archive path joins tempFiles, so the Finally block deletes the file; the
                    ' DMS record created for it remains.
                    tempFiles.Add(zipFileName)

                    ' Danach eine Mitteilung im WebAkte-Kurzbrief: Inhalt der zip-Datei (keine Dialogbox öffnen, deshalb auch die Empfänger-Adresse wie beim Eingangsbrief nicht mitschicken)
                    ' Da der WebAkte-Kurzbrief normalerweise nicht empfangen wird, wenn nur Dateien, aber keine Kurzbriefe vorhanden sind, 
                    ' wird er trotzdem empfangen. Das ist ein geringfügiges Problem, die Alternative wäre, den Kurzbrief auch bei nicht vorhandenem Kurzbrief zu übertragen (trotz des zusätzlichen Risikos).
                    Dim sbWebakteBody = New Text.StringBuilder()
                    sbWebakteBody.AppendLine()
                    sbWebakteBody.Append("Folgende Datei ist als Anlage beigefügt: ")
                    sbWebakteBody.AppendLine(IO.Path.GetFileName(zipFileName))
                    sbWebakteBody.AppendLine()
                    sbWebakteBody.AppendLine("Inhalt:")
                    sbWebakteBody.AppendLine(fileInformationList)
                    ' The zip description is appended after a line break, below any text the user
                    ' entered.
                    messageText &= vbCrLf & sbWebakteBody.ToString()
                End If


                '3. Message/Wait-Dialog anzeigen 

                tmpWaitThread = New WaitThread("Senden an WebAkte")
                ' The wait dialog runs on its own thread until the Finally block calls Interrupt.
                tmpWaitThread.Start()

                '4. Send each file into the WebAkte (and therefore close the files in Excel or whereever...)
                sXML = AddExtendedProperties(associatedDMSDocument, sXML)
                ' The subject is passed as both header and web caption, and sXML already carries
                ' the associated record's extended properties. The list returned by
                ' SendDocumentsCOM is not used.
                SendDocumentsCOM(ds, caseFile, sRubrum, subject, subject, messageText, WebAkteFiles, sXML, managerMode)

                ' Set only when SendDocumentsCOM returns without an exception; any earlier
                ' exception is logged below and leads to the failure box.
                success = True
            Catch ex As Exception
                '5. Error? Write to Log
                ProcessLogger.LogError(ex)
            Finally
                '8. Close Waiting Dialog (If we would stay here due to succes, the dialog would still be open) => Finally
                tmpWaitThread?.Interrupt()

                '9. Temporäre Ausgabe-Dateien löschen
                If tempFiles IsNot Nothing Then
                    ' Deletes each exported file and the archive one by one before the folder
                    ' itself.
                    For Each item In tempFiles
                        KillFileSilentlyEvenOnProcessEnd(item)
                    Next
                End If

                Try
                    ' Recursive delete. If it fails, the error is logged and the folder is
                    ' registered for removal at process end.
                    Directory.Delete(destTempFolder, True) ' should be empty now - files where deleted above
                Catch ex As Exception
                    ProcessLogger.LogError(ex)
                    Global.galvolin.common.[out].General.FileSystem.KillDirectoryOnProcessEnd(destTempFolder)
                End Try

                '10. Message-Dialog: Send-Error or Success (X Files to y recipients where successfully send to case, e.g. 1125-827-12

                Dim managerName As String

                ' Any failure while choosing or showing the result box is swallowed, so the
                ' Finally block cannot throw on the worker thread.
                Try
                    ' Names the receiver in the result box; any mode other than the two managers
                    ' is shown as WebAkte.
                    Select Case managerMode
                        Case EnumManagerMode.Schadenmanager ' 1 Schadenmanager
                            managerName = "Kfz-Schadenversicherung"
                        Case EnumManagerMode.Rechtschutzmanager '2 Rechtsschutzmanager
                            managerName = "Rechtsschutzversicherung"
                        Case Else   '0,3 WebAkte bzw. WebAkte_Text
                            managerName = "WebAkte"
                    End Select

                    ' Chooses among four texts: success or failure, each worded either for
                    ' documents or for a text-only message, and all naming caseFile.Akte.
                    If success Then
                        If hasFileToSend Then
                            RuntimeCommon.RARuntime.Instance.RAMsgBoxEx($"Die Dokumente zur Akte {caseFile.Akte} wurden erfolgreich an die {managerName} versandt", "E-Akte")
                        Else
                            RuntimeCommon.RARuntime.Instance.RAMsgBoxEx($"Die Textnachricht zur Akte {caseFile.Akte} wurde erfolgreich an die {managerName} versandt", "E-Akte")
                        End If
                    Else
                        'Fehler aufgetreten
                        If hasFileToSend Then
                            RuntimeCommon.RARuntime.Instance.RAMsgBoxEx($"Der Versand der Dokumente zur Akte {caseFile.Akte} an die {managerName} ist fehlgeschlagen", "E-Akte", MessageBoxIcon.Error)
                        Else
                            RuntimeCommon.RARuntime.Instance.RAMsgBoxEx($"Der Versand der Textnachricht zur Akte {caseFile.Akte} an die {managerName} ist fehlgeschlagen", "E-Akte", MessageBoxIcon.Error)
                        End If
                    End If
                Catch
                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Zippt die zu versendenden Dateien und legt das Archiv als neues DMS-Dokument an.
        ''' </summary>
        Private Function getCompressedFiles(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal webAkteFiles As WebAkteFileCollection, ByVal subject As String) As WebAkteFileCollection

            '1. Zip all files
            Dim tempArchivName As String = Tools.GetUniqueFilename(Path.GetTempPath(), "Anlagen", Nothing, ".zip", False)

            'if archive contains more than one file => xceed
            Dim zipper As New razip.XCeedZipperWithDiskFolder()
            ' The archive name comes from Tools.GetUniqueFilename with the system temp path, the
            ' base name Anlagen and the .zip extension. It lies outside destTempFolder and is
            ' therefore removed through tempFiles.
            zipper.CompressionLevel = ZipCompressionLevel.Compress_Level_High
            ' Zips the FileName of every item, which GetFiles has already replaced with the
            ' exported path. A failed zip raises RADMSException, and the whole send then ends in
            ' the failure box.
            If zipper.Zip((From item In webAkteFiles Select item.FileName).ToList, tempArchivName) Then
                '2. Add new DMFields data set in database
                Dim newDoc As DMSDocumentFields
                ' The archive gets its own DMS record in the case file of the first item, marked
                ' as WebAkteSonstige and as outgoing via WebAkte. An empty collection makes First
                ' throw.
                Using doc = New DMSDocument(ds)
                    doc.Akte = webAkteFiles.First().Akte
                    doc.Quelle = DMSDocument.EnumQuelle.WebAkteSonstige
                    ' Folderinfo ( returns first string here if mulitple strings are found)
                    Dim tempFolderId = (From waf In webAkteFiles Select waf.DMSDocumentFields.OrdnerID).Distinct.FirstOrDefault
                    ' Every item needs DMS fields here. Of the distinct folder IDs the first one
                    ' is used, and a blank first ID leaves OrdnerID unset.
                    If (Not String.IsNullOrWhiteSpace(tempFolderId)) Then
                        doc.OrdnerID = tempFolderId
                    End If

                    ' The subject becomes the record's remark and the temp archive path its file
                    ' name.
                    doc.Bemerkung = subject
                    doc.Dateiname = tempArchivName
                    doc.DKSVonAnObject = New CDKSVonAnValue(
                        New CDKSWeg(TEnumDKSWeg.WebAkte),
                        New CDKSRichtung(EingangAusgangModi.Ausgang),
                        New CDKSKuerzel())
                    doc.Save()
                    ' Built after Save, so the fields reflect the saved record.
                    newDoc = New DMSDocumentFields(doc)
                End Using

                '3. Add new Webakte file (data fields object + file path)
                Return New WebAkteFileCollection From {New WebAkteFile(newDoc) With {.FileName = tempArchivName}}
            Else
                Throw New Common.Contracts.Exceptions.RADMSException("Die zu versendenden Datein an die WebAkte konnten nicht komprimiert werden.")
            End If

        End Function

        ''' <summary>
        ''' Erstellt die Exportdateien zum Versenden
        ''' </summary>
        ''' <returns>Die erzeugten Dateinamen mit Vollpfad</returns>
        ''' <remarks>Kann eine Datei nicht erzeugt werden, wird eine FileNotFoundException ausgelöst.</remarks>
        Private Shared Function GetFiles(ByVal ds As DataSources.DMSDocumentDataSourceBase,
                                         col As WebAkteFileCollection,
                                         SendFormat As WebAkteDocument.EnumAllowedFileFormats,
                                         destTempFolder As String
        ) As List(Of String)

            ' Only items with DMS fields are exported and listed. Items without them keep their
            ' resolved path and are neither converted nor returned for deletion.
            Dim sRet As New List(Of String)
            If col IsNot Nothing Then
                For Each item In col


                    ' Every item's FileName is first resolved through the data source; for DMS
                    ' items it is later replaced by the exported path.
                    item.FileName = ds.GetFilePath(item.FileName)


                    If item.DMSDocumentFields IsNot Nothing Then
                        '3. Dateiversand an WebAkte

                        '3.2 Dateien konvertieren

                        Dim strConvertMode As DMSDocument.FileCopyType
                        ' Maps one chosen format to a copy mode. A flag combination such as 5
                        ' (Original Or PDF) matches none of the cases and leaves strConvertMode at
                        ' its enum's zero value.
                        Select Case SendFormat
                            Case WebAkteDocument.EnumAllowedFileFormats.Original ' Original
                                strConvertMode = DMSDocument.FileCopyType.OrgFileCopy
                            Case WebAkteDocument.EnumAllowedFileFormats.PDF ' PDF
                                strConvertMode = DMSDocument.FileCopyType.PDF_WithNoDommyPDF
                            Case WebAkteDocument.EnumAllowedFileFormats.TIF ' Tif
                                strConvertMode = DMSDocument.FileCopyType.TIF
                        End Select


                        ' The conversion runs on a DMSDocument built from the item's fields, which
                        ' is disposed right after.
                        Using DMSDoc = New DMSDocument(item.DMSDocumentFields)
                            ' #WA2Counsense
                            DMSDoc.RunConvertInTheCallerProcessIfPossible = True
                            ' The output path comes from Tools.GetUniqueFilename applied to
                            ' destTempFolder combined with the document's friendly file name.
                            Dim outputFilePath = DMSDoc.GetDMSFile(strConvertMode, Tools.GetUniqueFilename(RuntimeCommon.StringExtensions.CombinePath(destTempFolder, DMSDoc.GetFriendlyFileName)))

                            ' An empty path, or an output file that does not exist, stops the
                            ' whole export with a FileNotFoundException. The message names PDF or
                            ' TIFF for those copy modes and otherwise reports the source file by
                            ' its Dateiname.
                            If String.IsNullOrEmpty(outputFilePath) OrElse RuntimeCommon.RARuntime.Instance.RAFileExist(outputFilePath) = 0 Then
                                Dim strError As String
                                If strConvertMode = DMSDocument.FileCopyType.PDF Then
                                    strError = String.Format("Fehler beim Erzeugen der {0}-Datei ({1})", "PDF", DMSDoc.Dateiname)
                                ElseIf strConvertMode = DMSDocument.FileCopyType.TIF Then
                                    strError = String.Format("Fehler beim Erzeugen der {0}-Datei ({1})", "TIFF", DMSDoc.Dateiname)
                                Else
                                    strError = String.Format("Datei existiert nicht ({0})", DMSDoc.Dateiname)
                                End If

                                Throw New IO.FileNotFoundException(strError)

                            Else
                                ' On success, the item points at the exported copy, which is what
                                ' the zip and the COM send then use.
                                item.FileName = outputFilePath
                                sRet.Add(item.FileName)
                            End If
                        End Using
                    End If
                Next
            End If

            Return sRet

        End Function

        ''' <summary>
        ''' Fills the COM dialog parameters, shows the dialog, copies the user's message, subject
        ''' and recipient back into this instance and returns the chosen send format.
        ''' </summary>
        Private Function SaveDialogShow(col As WebAkteFileCollection, AllowedFileFormats As WebAkteDocument.EnumAllowedFileFormats, sWebCaption As String, eShowAs As EnumManagerMode) As WebAkteDocument.EnumAllowedFileFormats
            If clsDebug().RADebugFlag(XPtraceSysDebug.monitor) Then clsDebug.Monitor("SaveDialogShow", "WebAkteDocument")

            Try
                Dim clsSendParams As New COMWrapper.clsShowSendToParameters     'Variable, in der alle Parameter geshpeichert werden

                With clsSendParams
                    ' True when the case has a long name.
                    .bAlleAktenMitLangbez = Akte.AktenBezeichnungLang.IsNotEmpty
                    .bForceMail = ForceMail
                    ' The dialog always works on a single case file.
                    .bNurEineAkte = True
                    ' The flags go over as their integer value, for example 5 for Original Or PDF;
                    ' Mode is the manager mode's integer.
                    .eAllowedFormats = CInt(AllowedFileFormats)
                    .Mode = CInt(eShowAs)

                    If col IsNot Nothing Then
                        ' The file list is created only if absent and receives one entry per item;
                        ' a Nothing collection leaves Files as the parameter object has it.
                        If .Files Is Nothing Then .Files = New COMWrapper.clsFiles
                        For Each item In col
                            .Files.Add(New COMWrapper.clsFile(item))
                        Next
                    End If

                    ' Picture and address suggestion are set to 0 on every call.
                    .lEingangAusgangPic = 0
                    .lVorschlagEmpaengerAdresse = 0
                    .sAktenLangBezeichnung = Akte.AktenBezeichnungLang
                    .sAktennummer = Akte.Akte
                    .sEmpfaenger = Empfaenger
                    ' The prepared subject pre-fills the remark, and the dialog returns the edited
                    ' text in the same field.
                    .sReturnBemerkung = sWebCaption
                    ' The e-Akte remark comes from the first file's record when it has one;
                    ' otherwise it is empty.
                    If col IsNot Nothing AndAlso col.Count > 0 Then
                        If col.Item(0).DMSDocumentFields IsNot Nothing Then
                            .sReturnEAkteBemerkung = col.Item(0).DMSDocumentFields.Bemerkung
                        Else
                            .sReturnEAkteBemerkung = ""
                        End If
                    Else
                        .sReturnEAkteBemerkung = ""
                    End If
                    .sReturnNachricht = MessageText
                End With

                'Senden-Dialog aufrufen, oben haben wir die Vorbelegungsvariable übergeben und hier bekommen wir die aktuellen Eingaben aus dem Dialog zurück
                m_DataSource._clsWebAkte.ShowSendToEx(Nothing, clsSendParams)

                'Dialogvariablen zurück zuweisen
                Me.MessageText = clsSendParams.sReturnNachricht
                ' The results come back through the same parameter object and overwrite Subject,
                ' MessageText and Empfaenger before Send checks the returned format.
                Me.Subject = clsSendParams.sReturnBemerkung
                Me.Empfaenger = clsSendParams.sEmpfaenger

                ' The raw ReturnSendFormat is cast to the flags enum; Send reads 0 (Unknown) as a
                ' cancel.
                Return CType(clsSendParams.ReturnSendFormat, WebAkteDocument.EnumAllowedFileFormats)    'WebAkte senden Parameter

            Catch ex As Exception
                'Ebene Top
                If clsDebug().RADebugFlag(XPtraceSysDebug.err) Then clsDebug.Monitor("SaveDialogShow", "WebAkteDocument", ex.Message)
                Throw ex
            Finally
                If clsDebug().RADebugFlag(XPtraceSysDebug.monitor_exit) Then clsDebug.Monitor("SaveDialogShow", "WebAkteDocument")
            End Try
        End Function

        ''' <summary>
        ''' Sendet ein Dokument an die WebAkte
        ''' </summary>
        ''' <param name="Aktennummer">Die Akte, die angeschrieben werden soll</param>
        ''' <param name="sRubRum">Der Kurzbriefheader (Wird fallls möglich aus der Datenbank beschimmt)</param>
        ''' <param name="sHeader">Die Überschrift, die unter der Akte in der WebAkte erscheinen soll</param>
        ''' <param name="sWebCaption">Der Titel ddes Kurzbriefes</param>
        ''' <param name="sWebText">der Text des Kurzbriefes</param>
        ''' <param name="sXML">ZU erweiternde XML-Datei.
        ''' <example>
        ''' <![CDATA[
        ''' <counsense_case>
        ''' <document-type id="a35488ec-28d0-423d-9b98-92ae11d24ca8" program-function="1" requires-review="0">
        '''     <property name="keywords">Einspruch Einspruchsbegruendung</property>
        ''' </document-type>
        ''' </counsense_case>' 
        ''' ]]>
        ''' </example></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function SendDocumentsCOM(ds As DataSources.DMSDocumentDataSourceBase,
                                                 Aktennummer As Aktennummer,
                                                 sRubRum As String,
                                                 sHeader As String,
                                                 sWebCaption As String,
                                                 sWebText As String,
                                                 Files As WebAkteFileCollection,
                                                 sXML As String, managerMode As EnumManagerMode) As DMSDocumentList
            ' Converts the collection with ToClsFiles, or leaves Nothing for a text-only send, and
            ' hands everything to SendDocumentsEx. The function returns Nothing in every case.
            Dim selectedFilesCol As COMWrapper.clsFiles = Nothing  'Das zu übertragende Paket
            If Files IsNot Nothing Then
                selectedFilesCol = Files.ToClsFiles()
            End If

            ds._clsWebAkte.SendDocumentsEx(managerMode, Aktennummer.Akte, sRubRum, sHeader, sWebCaption, sWebText, selectedFilesCol, sXML)
            Return Nothing
        End Function

        ''' <summary>
        ''' Always writes Keins to lEingangAusgangPic, whatever EmpfaengerArt or SourceModule were
        ''' set to.
        ''' </summary>
        Private Sub SetEingangAusgangPic()
            Dim eingangAusgangPics As ui.EnumEingangAusgangPics = ui.EnumEingangAusgangPics.Keins

            m_DataSource._clsWebAkte.lEingangAusgangPic = eingangAusgangPics

        End Sub

        ''' <summary>
        ''' Without an associated record, the input is returned unchanged. Otherwise the record is
        ''' serialized with XmlSerializer, wrapped in an ExtendedProperties element and appended
        ''' after inXML.
        ''' </summary>
        Private Shared Function AddExtendedProperties(associatedDMSDocument As DMSDocumentFields, inXML As String) As String

            If associatedDMSDocument Is Nothing Then
                Return inXML
            End If

            ' Serialize DMSDocument as XML '#EidechsenM01
            Dim xml As String
            Dim encoding As System.Text.Encoding = Text.Encoding.UTF8
            Using ms = New MemoryStream()
                Dim xmls = New System.Xml.Serialization.XmlSerializer(GetType(DMSDocumentFields))
                Dim sw = New StreamWriter(ms)

                ' Create an XmlWriterSettings object with the correct options.
                Dim settings = New System.Xml.XmlWriterSettings()
                settings.CheckCharacters = True
                settings.CloseOutput = True
                settings.ConformanceLevel = System.Xml.ConformanceLevel.Document
                settings.Encoding = encoding
                settings.Indent = True
                settings.OmitXmlDeclaration = True

                'Serializing to XML '#EidechsenM01
                Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(ms)
                    xmls.Serialize(writer, associatedDMSDocument)
                    'Encoding Stream to string:http://www.codeproject.com/KB/cpp/ScintillaNET.aspx
                    xml = encoding.GetString(ms.GetBuffer, 0, CInt(ms.Length))
                    ' The serialized text is wrapped as it is, with no further processing.
                    xml = String.Format("<ExtendedProperties>{0}</ExtendedProperties>", xml)
                End Using
            End Using

            ' A Nothing input yields the fragment alone. Otherwise the fragment directly follows
            ' the input text, outside any root element of that text.
            If inXML Is Nothing Then
                Return xml
            Else
                Return inXML & xml
            End If
        End Function

        ''' <summary>
        ''' Turns a caption into a usable file name. Reserved characters become underscores (a
        ''' double quote becomes an apostrophe), the full path is capped at 260 characters, and a
        ''' counter is appended while a file with that name exists.
        ''' </summary>
        Private Function GetAcceptableFilename(sPath As String, sFilename As String, sExt As String) As String
            sFilename = Replace(sFilename, "/", "_")
            sFilename = Replace(sFilename, """", "'")
            sFilename = Replace(sFilename, "\", "_")
            sFilename = Replace(sFilename, ":", "_")
            sFilename = Replace(sFilename, "*", "_")
            sFilename = Replace(sFilename, "?", "_")
            sFilename = Replace(sFilename, "<", "_")
            sFilename = Replace(sFilename, ">", "_")
            sFilename = Replace(sFilename, "|", "_")

            Dim lCounter As Long = 0

            ' A non-empty path gets a trailing backslash before the length is measured.
            If Len(sPath) > 0 Then
                sPath = RuntimeCommon.RARuntime.Instance.RAAddBackSlash(sPath)
            End If

            ' Cuts the name so that path, name and extension total 260 characters. With a
            ' 5-character path and ".pdf" (4 characters), a 300-character name is cut to 251.
            If Len(sPath & sFilename & sExt) > 260 Then
                sFilename = Left(sFilename, 260 - Len(sPath & sExt))
            End If

            Dim sRet As String = sPath & sFilename & sExt
            ' The counter starts at 0, so when Brief.pdf exists the next tries are Brief0.pdf,
            ' Brief1.pdf and so on. The name is shortened again if the counter pushes the length
            ' past 260.
            Do While RuntimeCommon.RARuntime.Instance.RAFileExist(sRet) <> 0
                If Len(sPath & sFilename & lCounter & sExt) > 260 Then
                    sFilename = Left(sFilename, 260 - Len(sPath & sExt & lCounter))
                End If
                sRet = sPath & sFilename & lCounter & sExt
                lCounter += 1
            Loop

            Return sRet
        End Function

        ''' <summary>
        ''' Returns a self-closing attachment element whose values pass through Extensions.ToXML,
        ''' with a descriptionid attribute only when one is given. For plain values "a.pdf" and "7"
        ''' it gives &lt;attachment filename="a.pdf" descriptionid="7" /&gt;.
        ''' </summary>
        Private Function xmlAttachment(sDateiname As String, Optional DescriptionID As String = "") As String
            Dim sRet As String = "<attachment filename=""" & Extensions.ToXML(sDateiname) & """ "
            If Len(DescriptionID) > 0 Then
                sRet = sRet & "descriptionid=""" & Extensions.ToXML(DescriptionID) & """ "
            End If
            sRet += "/>"
            Return sRet
        End Function

        ''' <summary>
        ''' Hängt die ausgewählten Dateien an das Upload-Paket an und liefert die Attachment-Knoten für den Kurzbrief
        ''' </summary>
        ''' <returns>Die Attachment-Knoten oder "FEHLER", wenn die Dateigröße überschritten wird</returns>
        Private Function AddDocuments(up As WebAkteSend,
                                      Mode As WebAkte.EnumManagerMode,
                                      Aktennummer As Aktennummer,
                                      sRubRum As String,
                                      Files As WebAkteFileCollection,
                                      ByRef lCountSent As Integer,
                                      Optional lMaxFileSize As Integer = 4000000) As String

            ' Walks Files and uploads each selected item whose file exists. In the manager modes
            ' it keeps a running byte total and stops at the first file that pushes the total over
            ' lMaxFileSize, showing a warning and returning "FEHLER". Files already added to the
            ' upload list stay there, and lCountSent counts every file added.
            Dim upload As RAWebakteClient.File
            Dim bManagerMode As Boolean
            Dim lFileSizeSum As Integer
            Dim sCaption As String
            Dim bSend As Boolean
            Dim sXMLFiles As String = String.Empty
            Dim sFileName As String
            Dim sPath As String = String.Empty

            ' Only the two manager modes enforce the size limit and send DescriptionID.
            bManagerMode = Mode = WebAkte.EnumManagerMode.Rechtschutzmanager Or Mode = WebAkte.EnumManagerMode.Schadenmanager
            sCaption = Mode.GetManagerCaption()

            If Files IsNot Nothing Then
                For Each item In Files
                    If item.FileName.IsNotEmpty And item.Selected AndAlso RuntimeCommon.RARuntime.Instance.RAFileExist(item.FileName) <> 0 Then
                        If bManagerMode Then
                            lFileSizeSum += RuntimeCommon.RARuntime.Instance.RAFileSize(item.FileName)
                            ' The check runs after adding. With a limit of 4000000 and files of
                            ' 2500000 and 1800000 bytes, the total of 4300000 fails on the second
                            ' file, while the first has already been queued.
                            If lFileSizeSum > lMaxFileSize Then
                                ' The wording depends on the number of files in the whole
                                ' collection, not on how many were selected.
                                If Files.Count > 1 Then
                                    RuntimeCommon.RARuntime.Instance.RAMsgBoxEx("Die Summe der Dateigrößen überschreitet die " & Format(lMaxFileSize, "0,000") & " Byte Grenze." & Environment.NewLine & "Die Dokumente können nicht versendet werden.", MsgBoxStyle.Exclamation, sCaption)
                                Else
                                    RuntimeCommon.RARuntime.Instance.RAMsgBoxEx("Die Dateigröße überschreitet die " & Format(lMaxFileSize, "0,000") & " Byte Grenze." & Environment.NewLine & "Das Dokument kann nicht versendet werden.", MsgBoxStyle.Exclamation, sCaption)
                                End If
                                bSend = False
                            Else
                                bSend = True
                            End If
                        Else
                            bSend = True
                        End If

                        If bSend Then
                            ' A non-blank caption becomes the upload name. The extension argument
                            ' is whatever remains of FileName after removing the RAStripExtension
                            ' result, and GetAcceptableFilename is called with an empty path.
                            If Len(LTrim(item.Caption)) > 0 Then
                                sFileName = GetAcceptableFilename(sPath, item.Caption, Replace(item.FileName, RuntimeCommon.RARuntime.Instance.RAStripExtension(item.FileName), ""))
                            Else
                                sFileName = item.FileName
                            End If

                            Select Case Mode
                                Case WebAkte.EnumManagerMode.WebAkte
                                    ' The attachment node carries only the text after the last
                                    ' backslash. WebAkte mode sends the bare name, the manager
                                    ' modes add the item's DescriptionID, and any other mode adds
                                    ' no node while the file is still uploaded.
                                    sXMLFiles += xmlAttachment(Mid(sFileName, InStrRev(sFileName, "\") + 1))
                                Case WebAkte.EnumManagerMode.Schadenmanager, WebAkte.EnumManagerMode.Rechtschutzmanager
                                    sXMLFiles += xmlAttachment(Mid(sFileName, InStrRev(sFileName, "\") + 1), item.DescriptionID)
                            End Select

                            ' The upload always loads the real FileName; the caption-based name
                            ' appears only in the attachment node.
                            upload = New RAWebakteClient.File
                            upload.Aktennummer = Aktennummer.Akte
                            upload.Dateiname = item.FileName
                            With upload
                                .Datum = Date.Now.ToString()
                                .Dokumentdatum = item.DocumentDate.ToString()
                                .Dokumenttitel = item.Caption
                                .Erstelldatum = item.Creation.ToString()
                                .Rubrum = Extensions.ToXML(sRubRum)
                                .Load(item.FileName)
                            End With
                            up.LibWebAkte.FileUploads.Add(upload)
                            lCountSent += 1
                        Else
                            ' "FEHLER" replaces all nodes collected so far, and SendDocuments
                            ' compares against this exact text.
                            sXMLFiles = "FEHLER"
                            Exit For
                        End If
                    End If
                Next
            End If

            AddDocuments = sXMLFiles
            upload = Nothing
        End Function

        ''' <summary>
        ''' Reads the limit from the first MaxFileSize=" text in sXML and falls back to 4000000
        ''' bytes when it is not found. An exception is reported through ErrorMessage and yields 0,
        ''' which makes every non-empty file in a manager send exceed the limit.
        ''' </summary>
        Private Function GetMaxFileSize(sXML As String) As Integer
            Extensions.Trace(Tools.clsDebug(), XPtraceSysDebug.monitor, "WebAkteDocument.GetMaxFileSize")

            Try
                Dim lMaxFileSize As Integer = 4000000
                Dim lPos As Integer
                Dim sSearch As String = "MaxFileSize="""

                lPos = sXML.IndexOf(sSearch)
                If lPos > 0 Then
                    ' The text after the opening quote goes to RAToInteger, with 0 as its
                    ' fallback.
                    lMaxFileSize = RuntimeCommon.StringExtensions.RAToInteger(sXML.Substring(lPos + sSearch.Length), 0)
                End If

                Return lMaxFileSize

            Catch ex As Exception
                ErrorMessage(ex, True)
                Return 0
            Finally
                Extensions.Trace(Tools.clsDebug(), XPtraceSysDebug.monitor_exit, "WebAkteDocument.GetMaxFileSize")
            End Try
        End Function

        ''' <summary>
        ''' Copies the attributes of one response node into the structure, which is a value type and
        ''' is therefore passed ByRef. Returns False for Nothing, leaving Document untouched.
        ''' </summary>
        Private Function FillWebDocument(Node As Xml.XmlNode, ByRef Document As WebDocument) As Boolean
            If Node IsNot Nothing Then
                Document.lRoomID = RuntimeCommon.StringExtensions.RAToInteger(Extensions.getXMLNodeAttribute(Node, "roomid", "0"), 0)
                Document.lNodeID = RuntimeCommon.StringExtensions.RAToInteger(Extensions.getXMLNodeAttribute(Node, "nodeid", "0"), 0)
                ' rootnodeid is preferred and rootid is the fallback; both root fields end up with
                ' the same value.
                Document.lRootID = RuntimeCommon.StringExtensions.RAToInteger(Extensions.getXMLNodeAttribute(Node, "rootnodeid", Extensions.getXMLNodeAttribute(Node, "rootid", "0")), 0)
                Document.lRootNodeID = Document.lRootID
                Document.sRootHeader = Extensions.XMLtoString(Extensions.getXMLNodeAttribute(Node, "rootheader", String.Empty))
                Document.sHeader = Extensions.XMLtoString(Extensions.getXMLNodeAttribute(Node, "header", String.Empty))
                Document.sType = Extensions.getXMLNodeAttribute(Node, "type", "0")
                Document.bIsNew = RuntimeCommon.StringExtensions.RAToInteger(Extensions.getXMLNodeAttribute(Node, "isnew", "0"), 0) <> 0
                Document.sChild = Extensions.getXMLNodeAttribute(Node, "childs", "0")
                Document.bMandatsbeauftragung = False
                ' Date and time are joined with a single space, which gives " " when both
                ' attributes are absent.
                Document.sCreateDateTime = Extensions.getXMLNodeAttribute(Node, "createdate", "") & " " & Extensions.getXMLNodeAttribute(Node, "createtime", "")
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Erstellt den Quittungstext für die Senderückmeldung des Managers
        ''' </summary>
        Private Function sGetQuittungstext(sRequest As String, docResponse As Xml.XmlDocument, ByRef sReturnHeader As String) As String
            ' Builds the receipt text for a manager send: a dashed header with send date, user and
            ' computer, then claim data from the request XML. A placeholder in the claim data is
            ' later replaced by the manual fax and mail contacts from the response, and
            ' sReturnHeader receives the header line.
            Dim sTemp As String
            Dim sSchadendaten As String = String.Empty
            Dim sDatum As String = String.Empty
            Dim arrDatum() As String
            Dim sText As String
            Dim docRequest As New Xml.XmlDocument
            Dim sSparteID As String
            Dim oSparten As SchadenSparten
            Dim node As Xml.XmlNode

            sReturnHeader = String.Empty

            node = docResponse.SelectSingleNode("//xml/addDocument")
            If node IsNot Nothing Then
                sDatum = Extensions.getXMLNodeAttribute(node, "date", "")
                If sDatum.IsNotEmpty Then
                    ' The date attribute is split on slashes and reordered, so MM/DD/YYYY becomes
                    ' YYYY.MM.DD followed by the time; it needs at least three parts.
                    arrDatum = sDatum.Split("/"c)
                    sDatum = arrDatum(2) & "." & arrDatum(0) & "." & arrDatum(1) & " " & CStr(TimeValue(Extensions.getXMLNodeAttribute(node, "time", "")))
                End If
            End If

            sTemp = "Senderückmeldung des " & m_ManagerMode.GetManagerCaption() & "s"
            sReturnHeader = sTemp

            sText = New String("-"c, 72) & Environment.NewLine & sTemp
            sText &= Environment.NewLine
            If sDatum.Length > 0 Then
                sText = sText & "Sendung vom: " & sDatum & Environment.NewLine
            End If
            sText = sText & "Benutzer: " & RuntimeCommon.RARuntime.Instance.RABenutzer.sName & "(" & CStr(RuntimeCommon.RARuntime.Instance.RABenutzer.lNummer) & ")" & Environment.NewLine
            sText = sText & "Computer: " & Environment.MachineName & Environment.NewLine
            sText = sText & New String("-"c, 72) & Environment.NewLine & Environment.NewLine
            ' sSchadendaten is still empty at this point; the claim block is added further down,
            ' after its placeholder has been replaced.
            sText &= sSchadendaten

            docRequest.LoadXml(Extensions.ToXML(sRequest))
            node = docRequest.SelectSingleNode("//xml/addDocument/GDV/schadendaten")
            If node IsNot Nothing Then
                sSchadendaten = Environment.NewLine & "Schadendaten:" & Environment.NewLine & Environment.NewLine

                ' The claim branch name is looked up by its ID in SchadenSparten for the current
                ' manager mode. An unknown ID leaves the name empty but still prints the ID.
                oSparten = New SchadenSparten(ManagerMode)
                sSparteID = Extensions.getXMLNodeAttribute(node, "schadensparte", String.Empty)
                sTemp = String.Empty
                If oSparten.ContainsKey(sSparteID) Then
                    sTemp = oSparten(sSparteID).Sparte
                End If
                sSchadendaten = sSchadendaten & "Schadensparte (ID): " & sTemp & " (" & sSparteID & ")" & Environment.NewLine

                Dim sVersicherungID As String = Extensions.getXMLNodeAttribute(node, "versicherung", "0")
                Dim oVersicherungen As New VersicherungsListe
                ' A NUL character placed after the insurer line serves as a marker; before the
                ' text is used, it is replaced by the contact lines or removed.
                sSchadendaten = sSchadendaten & "Versicherung (ID): " & oVersicherungen.getVersicherung(RuntimeCommon.StringExtensions.RAToInteger(sVersicherungID, 0)) & " (" & sVersicherungID & ")" & Environment.NewLine & CStr(Convert.ToChar(0))
                sSchadendaten = sSchadendaten & "Versicherungsscheinnr.: " & Extensions.XMLtoString(Extensions.getXMLNodeAttribute(node, "versicherungsscheinnummer", "")) & Environment.NewLine
                sSchadendaten = sSchadendaten & "Schadennummer.: " & Extensions.XMLtoString(Extensions.getXMLNodeAttribute(node, "schadennummer", "")) & Environment.NewLine
                sSchadendaten = sSchadendaten & "Schadendatum: " & Extensions.getXMLNodeAttribute(node, "schadendatum", "") & Environment.NewLine

                sTemp = Extensions.getXMLNodeAttribute(node, "kfzkennzeichen", "")
                If Len(sTemp) > 0 Then
                    sSchadendaten = sSchadendaten & "Kfz-Kennzeichen: " & sTemp & Environment.NewLine
                    sSchadendaten = sSchadendaten & "Landeskennzeichen: " & Extensions.XMLtoString(Extensions.getXMLNodeAttribute(node, "kfzland", "")) & Environment.NewLine
                End If
            End If

            node = docResponse.SelectSingleNode("//xml/addDocument/GDV/schadendaten")
            ' Contact lines are produced only when the response also has claim data and the
            ' request produced a claim block; otherwise the marker is replaced by nothing.
            If node IsNot Nothing And Len(sSchadendaten) > 0 Then
                sTemp = "Manueller Kontakt (Fax): " & Extensions.XMLtoString(Extensions.getXMLNodeAttribute(node, "fax", "")) & Environment.NewLine &
                    "Manueller Kontakt (Mail): " & Extensions.XMLtoString(Extensions.getXMLNodeAttribute(node, "mail", "")) & Environment.NewLine
            Else
                sTemp = String.Empty
            End If
            sSchadendaten = Replace(sSchadendaten, CStr(Convert.ToChar(0)), sTemp)

            sText = sText & sSchadendaten & Environment.NewLine

            ' An optional manager message from the response is appended at the end.
            node = docResponse.SelectSingleNode("//xml/addDocument/schadenmanager/message")
            If node IsNot Nothing Then
                sGetQuittungstext = sText & Extensions.XMLtoString(node.Value)
            Else
                sGetQuittungstext = sText
            End If
            node = Nothing
        End Function

        ''' <summary>
        ''' Pairs an attachment ID with its file name for WebDocument.Attachment.
        ''' </summary>
        Private Structure Attachments
            Public lID As Integer
            Public sDateiname As String
        End Structure

        ''' <summary>
        ''' Holds one document node of a WebAkte response plus the body text to save. SendDocuments
        ''' reuses one instance and temporarily changes its header and node ID while saving the
        ''' receipt.
        ''' </summary>
        Private Structure WebDocument
            Public lRoomID As Integer
            Public lNodeID As Integer
            Public lRootID As Integer
            Public lRootNodeID As Integer
            Public sRootHeader As String
            Public sHeader As String
            Public sChild As String
            Public sBody As String
            Public sType As String
            Public bIsNew As Boolean
            Public Attachment() As Attachments
            Public bMandatsbeauftragung As Boolean
            Public sCreateDateTime As String
        End Structure

        ''' <summary>
        ''' Original 1, TIF 2 and PDF 4 can be combined. Unknown 0 marks a cancelled dialog, and
        ''' None 8 is the starting value before any file is known.
        ''' </summary>
        <Flags()>
        Friend Enum EnumAllowedFileFormats
            Unknown = 0
            Original = 1
            TIF = 2
            PDF = 4
            None = 8
        End Enum

#Region "File browser vererbungen"


        ''' <summary>
        ''' Writes Text in WebAkte-Kurzbrief and attaches-it to the WebAkte group in the DMS
        ''' </summary>
        ''' <param name="WebDocument">WebAkte-Kurzbrief with Body = Text to Write</param>
        ''' <param name="sEmpfaenger"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function TextAusWebAkteInEAkteSpeichern(ByVal WebDocument As WebDocument, sEmpfaenger As String, EingangAusgangModus As EingangAusgangModi, empfaengerArt As EmpfaengerArt, SourceModule As SourceModule) As Integer

            ' Writes the body as RTF into a temp file, resolves the case file from the room and
            ' root node IDs and saves it through WebAkte_Speichern. On error it shows a message
            ' box and returns 0 instead of a record ID.
            Try

                'Datei aus webDocument.Body speichern
                Dim sTempDatei As String = Tools.GetTempFile(".rtf", "$ea")
                ' The body text is converted to RTF before writing, so the stored record is an RTF
                ' file.
                File.WriteAllText(sTempDatei, TextConversion.TextToRTF(WebDocument.sBody))

                'Akte "Aktennummer" ermitteln
                Dim WebAkteID = New WebAkte.CWebAkteID(WebDocument.lRoomID, WebDocument.lRootNodeID)
                Dim AktNr As Aktennummer = m_DataSource.WebAkteGetWebAkte(WebAkteID)

                'In Client-DMS abspeichern
                Return WebAkte_Speichern(sTempDatei & MainConstants.vbLf, AktNr, WebAkteID, WebDocument.lNodeID, WebDocument.sType, WebDocument.sHeader, WebDocument.sChild, 0, sEmpfaenger, EingangAusgangModus, empfaengerArt, SourceModule)

            Catch ex As Exception
                'Ebene Top
                ErrorMessageWithMessagebox(ex)
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Binds one DMS File to the Webakte (Inserts only if the file is not connetec yet)
        ''' </summary>
        ''' <param name="sDateiname"></param>
        ''' <param name="Aktnr">The associated Case File (identified using caseFileNumber)</param>
        ''' <param name="WebAkteID">Not clear... maybe specifies the Webakte group?!?</param>
        ''' <param name="lNodeID">??? DMS-File specific AgentID? And which one is its parent in the tree?</param>
        ''' <param name="sTyp"></param>
        ''' <param name="sHeader"></param>
        ''' <param name="sChilds"></param>
        ''' <param name="lIDAttachment"></param>
        ''' <param name="sEmpfaenger"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function WebAkte_Speichern(ByVal sDateiname As String,
                                           Aktnr As Aktennummer,
                                           WebAkteID As WebAkte.CWebAkteID,
                                           lNodeID As Integer,
                                           sTyp As String,
                                           sHeader As String,
                                           sChilds As String,
                                           lIDAttachment As Integer,
                                           sEmpfaenger As String,
                                           EingangAusgangModus As EingangAusgangModi,
                                           empfaengerArt As EmpfaengerArt,
                                           SourceModule As SourceModule) As Integer

            ' Saves a file as a WebAkte text record, links it into the WebAkte tree and the
            ' attachment table when the IDs allow it, and then deletes the source file. Returns
            ' the new record ID, or 0 on error.
            Dim lRet As Integer = 0

            Try

                Dim sBemerkung As String
                Using WebAkteFields As New DMSDocument(m_DataSource)

                    'Beim Text einfach alles in Body, sonst eine Datei...
                    If sDateiname.EndsWith(MainConstants.vbLf) Then
                        ' A trailing line feed marks a text body: the header alone becomes the
                        ' remark and the marker is cut off the file name. Plain files get "
                        ' (Datei)" after the header.
                        sBemerkung = sHeader
                        sDateiname = RuntimeCommon.StringExtensions.RALeft(sDateiname, sDateiname.Length - 1)
                    Else
                        sBemerkung = sHeader & " (Datei)"
                    End If

                    With WebAkteFields
                        .Akte.Akte = Aktnr.Akte
                        .AbsenderEmpfaenger = sEmpfaenger
                        .Bemerkung = sBemerkung
                        .Dokumentdatum = Date.Now
                        .Dateiname = sDateiname
                        ' Both branches store the source as WebAkteText, with the current time as
                        ' the document date.
                        .Quelle = DMSDocument.EnumQuelle.WebAkteText
                        .EingangAusgangModus = EingangAusgangModus
                        .EmpfaengerArt = empfaengerArt
                        .SourceModule = SourceModule
                        ' bEingang is True only for incoming records, and it changes the status
                        ' only in the two WebAkte modes.
                        SetDMSDocumentStatusWebAkte(WebAkteFields, EingangAusgangModus = EingangAusgangModi.Eingang)
                        lRet = .Save()
                    End With

                    If lRet > 0 Then
                        ' A positive ID from Save means the record exists. It is linked to the
                        ' WebAkte node only once and only for a positive node ID, which is why the
                        ' manager receipt, saved with node 0, stays unlinked.
                        If Not m_DataSource.WebAkteIsDMSDocumentInWebAkte(lRet) AndAlso lNodeID > 0 Then
                            Call m_DataSource.WebAkteAddDMSDocument(Aktnr, WebAkteID, lRet, lNodeID, sTyp, sChilds, sHeader, CStr(True))
                        End If

                        ' Attachment rows need a positive attachment ID.
                        ' TextAusWebAkteInEAkteSpeichern passes 0, so that path never adds one.
                        If (lIDAttachment > 0) AndAlso (Not m_DataSource.WebAkteIsAttachmentInDB(lNodeID, lIDAttachment)) Then
                            m_DataSource.WebAkteAddAttachmentToDB(lNodeID, lIDAttachment, sDateiname, "")
                        End If

                        'Temporäre Datei löschen, falls vorhanden
                        If RuntimeCommon.RARuntime.Instance.RAFileExist(sDateiname) <> 0 Then
                            ' The source file is removed after the record is saved, so callers
                            ' must not reuse sDateiname.
                            Tools.KillFileSilentlyEvenOnProcessEnd(sDateiname)
                        End If
                    End If
                End Using

                Return lRet

            Catch ex As Exception
                'Ebene Top
                ErrorMessageWithMessagebox(ex)
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Returns False for every input, so SendDocuments ends with an error box whenever the case
        ''' has no WebAkte room yet.
        ''' </summary>
        Private Function createWebAkte(versand As WebAkteSend, sHeader As String, Akte As Aktennummer, sUserid As String, sAdresse As String, WebAkteID As WebAkte.CWebAkteID, Optional sCreateMsgText As String = "", Optional sMsgCaption As String = "", Optional bShowBerechtigungen As Boolean = False) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Sends through WebAkteSend instead of the COM object. It builds an addDocument request
        ''' with the message and attachment nodes, uploads the files, and after the reply stores the
        ''' Kurzbrief, the manager receipt and archive copies of attachments as DMS records. Returns
        ''' the records it touched: an empty list when no WebAkte access exists or the room cannot
        ''' be used, and Nothing when the server reports an error.
        ''' </summary>
        Private Function SendDocuments(Aktennummer As Aktennummer,
                                      sRubRum As String,
                                      sHeader As String,
                                      sWebCaption As String,
                                      sWebText As String,
                                      Files As WebAkteFileCollection,
                                      sXML As String) As DMSDocumentList

            Extensions.Trace(Tools.clsDebug(), XPtraceSysDebug.monitor, "WebAkteDocument.SendDocuments", "Me.ManagerMode=" & System.Enum.GetName(Me.ManagerMode.GetType(), Me.ManagerMode))

            Dim versand As WebAkteSend
            Dim lCountSent As Integer = 0
            Dim lEingangID As Integer = 0

            Dim bEingangAdded As Boolean = False
            Dim bOK As Boolean
            Dim WebAkte As New WebAkte(m_DataSource, Aktennummer)
            Dim RoomID As Integer
            Dim SentFiles As New DMSDocumentList
            Dim WebAkteID As WebAkte.CWebAkteID

            versand = New WebAkteSend

            ' Without WebAkte access data, nothing is sent and the empty list is returned.
            If versand.WebAkteZugangsdaten.WebAkte_Vorhanden Then

                Dim sAnwort As String

                Dim bMessage2Client As Boolean

                'Prüfen, ob WebAkteObjekte vorhanden sind
                WebAkteID = m_DataSource.WebAkteGetWebAkte(Aktennummer)
                RoomID = WebAkteID.RoomID

                ' Room -1 cancels, 0 means no room yet and tries createWebAkte, and any other
                ' value is used as it is.
                Select Case RoomID
                    Case -1
                        'Abbruch
                        Return SentFiles

                    Case 0
                        'WebAkte anlegen oder Abbruch
                        If Not createWebAkte(versand, WebAkte.GetWebAktenbezeichnung, Aktennummer, String.Empty, String.Empty, WebAkteID, "", ManagerMode.GetManagerCaption, True) Then
                            RuntimeCommon.RARuntime.Instance.RAMsgBoxEx("Fehler beim Erzeugen der Akte '" & Aktennummer.Akte & "' in der WebAkte: " &
                                MainConstants.vbCrLf & versand.WebErr.errNummer & " - " &
                                versand.WebErr.errDescript & " - " &
                                versand.WebErr.Text,
                                MsgBoxStyle.Information,
                                String.Empty, ManagerMode.GetManagerCaption())
                            Return SentFiles
                        End If
                End Select

                'zu versendende Dokumente ermitteln und in Array versenden

                'Prüfen ob es sich um den Rechtsschutzmanager handelt, denn dann braucht man die Rückmeldung nicht
                Dim bManagerMode As Boolean
                ' In the manager modes, the record is forced to outgoing with recipient type
                ' RechtsanwaeltID. Without an associated record, the mode setter discards its
                ' value while EmpfaengerArt lands in m_eEmpfaengerArt.
                bManagerMode = ManagerMode = EnumManagerMode.Rechtschutzmanager Or ManagerMode = EnumManagerMode.Schadenmanager
                If bManagerMode Then
                    EingangAusgangModus = EingangAusgangModi.Ausgang
                    EmpfaengerArt = EmpfaengerArt.RechtsanwaeltID
                End If

                bMessage2Client = True
                Dim sClientXML As String
                ' For example, room 12, root node 34, caption Brief and an empty text produce
                ' <xml><addDocument roomid='12' nodeid='34' header='Brief'
                ' forcemail="false"><body>---</body>, which stays open for attachments and server
                ' XML.
                sClientXML = "<xml><addDocument roomid='" & WebAkteID.RoomID & "' nodeid='" & WebAkteID.RootNodeID & "' header='" &
                    Extensions.ToXML(sWebCaption) & "' forcemail=""" & If(m_bForceMail, "true", "false") & """><body>" &
                    Extensions.ToXML(If(sWebText.IsEmpty, "---", sWebText)) & "</body>"

                'Files anhängen
                If ManagerMode <> EnumManagerMode.WebAkte_Text Then
                    ' The size limit comes from the server XML. "FEHLER" stops the request,
                    ' although the marker text is still appended to the XML that is never sent.
                    Dim sFiles As String = AddDocuments(versand, ManagerMode, Aktennummer, sRubRum, Files, lCountSent, GetMaxFileSize(sXML))
                    If sFiles = "FEHLER" Then
                        bMessage2Client = False
                    End If
                    sClientXML += sFiles
                End If

                If bMessage2Client Then

                    'xml-Structur aus webakte_send.js auslesen
                    Dim sXMLStructur As String
                    ' Whatever getXMLValue returns for the xml tag of the server XML is inserted
                    ' before the closing tags.
                    sXMLStructur = getXMLValue(sXML, "xml")

                    If sXMLStructur.IsNotEmpty() Then
                        sClientXML += sXMLStructur
                    End If

                    sClientXML += "</addDocument></xml>"
                    ' The raw reply is kept for parsing. On an error, a service-notification box
                    ' is shown and Nothing is returned rather than an empty list.
                    sAnwort = versand.SendAnWeb(sClientXML)

                    Tools.EA_DeBug("WebAkteDocument.SendDocuments", versand.WebErr.HasError.ToString, sAnwort)

                    If versand.WebErr.HasError Then
                        'Funktion verlassen, alles noch mal überdenken
                        Tools.EA_DeBug("WebAkteDocument.SendDocuments", "Beim Übertragen einer Datei ist ein Fehler aufgetreten")
                        MessageBox.Show("Beim Übertragen einer Datei ist ein Fehler aufgetreten:" & Environment.NewLine &
                            versand.WebErr.errNummer & " - " &
                            versand.WebErr.errDescript & " - " &
                            versand.WebErr.Text,
                                          "Dokument in WebAkte speichern",
                                          MessageBoxButtons.OK,
                                          MessageBoxIcon.Error,
                                          MessageBoxDefaultButton.Button1,
                                          MessageBoxOptions.ServiceNotification)
                        Tools.EA_DeBug("WebAkteDocument.SendDocuments", "out", "1")
                        Return Nothing
                    End If

                End If

                Dim xWebDocumentFile As Integer
                Dim WebDocumentFil As WebAkteDocument.WebDocument

                If bMessage2Client Then

                    'Quittungstext aus sXML auslesen
                    Dim docResponse As New Xml.XmlDocument
                    docResponse.LoadXml(Extensions.ToXML(sAnwort))

                    WebDocumentFil = New WebDocument()
                    ' The first document element of the reply fills WebDocumentFil. When there is
                    ' none, nothing is stored locally and the empty SentFiles list is returned.
                    Dim bOKLokal = FillWebDocument(docResponse.GetElementsByTagName("document")(0), WebDocumentFil)
                    If bOKLokal Then
                        'WebAkteHeader anpassen
                        WebAkte.CheckWebAkteHeader(WebAkteID, WebDocumentFil.sRootHeader)

                        If bManagerMode Then
                            'WebAkte-Header ermitteln
                            Dim sWebAkteHeader As String = String.Empty
                            ' The receipt header comes back through sWebAkteHeader. A non-empty
                            ' receipt is always stored, because the server has already accepted
                            ' the send.
                            Dim sQuittung As String = sGetQuittungstext(sClientXML, docResponse, sWebAkteHeader)
                            Dim sHeaderX As String, xRootNodeX As Integer
                            If Len(sQuittung) > 0 Then        'WebAkte bereits an Server gesendet!! Quittung darf nicht zurufsgehalten werden!!
                                'Quittung in Eingang abspeichern:

                                sHeaderX = WebDocumentFil.sHeader
                                ' Header and node ID are swapped for the receipt and restored
                                ' afterwards; node 0 keeps the receipt out of the WebAkte tree.
                                WebDocumentFil.sBody = sQuittung
                                WebDocumentFil.sRootHeader = Aktennummer.Akte
                                WebDocumentFil.sHeader = sWebAkteHeader
                                xRootNodeX = WebDocumentFil.lNodeID
                                WebDocumentFil.lNodeID = 0

                                If bManagerMode Then
                                    m_eEingangAusgangModus = EingangAusgangModi.Eingang
                                    m_eEmpfaengerArt = EmpfaengerArt.RechtsanwaeltID
                                End If
                                ' lEingangID becomes non-zero once the receipt is saved; the
                                ' receipt is then marked and parented to the Kurzbrief at the end.
                                lEingangID = TextAusWebAkteInEAkteSpeichern(WebDocumentFil, m_sEmpfaenger, EingangAusgangModi.Eingang, m_eEmpfaengerArt, m_SourceModule)

                                If bManagerMode Then
                                    m_eEingangAusgangModus = EingangAusgangModi.Ausgang
                                    m_eEmpfaengerArt = EmpfaengerArt.RechtsanwaeltID
                                End If
                                WebDocumentFil.sHeader = sHeaderX
                                WebDocumentFil.lNodeID = xRootNodeX
                            End If
                        End If

                        'WebAkte-Kurzbrief loaden und und Kurzbrief als Kurzbrief aufnehmen, nicht Attachment
                        Using WebAkteSendKurzbrief As New DMSDocument(m_DataSource)

                            ' An empty text is replaced here, so the following check always
                            ' passes.
                            If sWebText.IsEmpty Then
                                sWebText = "--- Sendung ohne Kurzbrief ---"
                            End If

                            If sWebText.IsNotEmpty Then

                                WebDocumentFil.sBody = sWebText
                                WebDocumentFil.sRootHeader = Aktennummer.Akte

                                Const dynamicSubjectLength As Integer = 120

                                ' The title is the caption plus "/" and at most 120 characters of
                                ' the header, when the header is non-blank and differs from the
                                ' caption; caption Brief and header Anlage give Brief/Anlage.
                                Dim sTitel As String = sWebCaption & RuntimeCommon.StringExtensions.RALeft(If(sHeader.TrimStart(New Char() {}).IsNotEmpty And sWebCaption <> sHeader, "/" & sHeader, ""), dynamicSubjectLength)
                                WebDocumentFil.sHeader = sWebCaption

                                ' In text mode, the first file's record serves as the Kurzbrief
                                ' instead of a new text record; Files must not be Nothing here.
                                If ManagerMode = EnumManagerMode.WebAkte_Text Then
                                    If Files.Count > 0 Then
                                        xWebDocumentFile = Files(0).DMSDocumentRecordID
                                        WebAkteSendKurzbrief.Load(xWebDocumentFile)
                                        SetDMSDocumentStatusWebAkte(WebAkteSendKurzbrief)
                                        bEingangAdded = True
                                    End If
                                End If

                                If Not bEingangAdded Then
                                    WebDocumentFil.sHeader = sTitel
                                    ' Otherwise the message text is saved as an outgoing record,
                                    ' and its ID becomes the parent of the attachments.
                                    xWebDocumentFile = TextAusWebAkteInEAkteSpeichern(
                                        WebDocumentFil,
                                        m_sEmpfaenger,
                                        EingangAusgangModi.Ausgang,
                                        m_eEmpfaengerArt,
                                        m_SourceModule)
                                    WebDocumentFil.sHeader = sHeader
                                End If

                                ' The Kurzbrief entry is placed first in SentFiles.
                                SentFiles.Insert(0, New DMSDocumentFields(WebAkteSendKurzbrief))
                            End If

                            bOK = True 'gleich bei der ersten Datei entscheiden

                            Dim xDoc As Xml.XmlNodeList

                            xDoc = docResponse.GetElementsByTagName("attachment")
                            If xDoc.Count > 0 Then

                                ' Attachments are stored only when the reply's first attachment
                                ' element carries attributes, such as <attachment id="5"/>. No
                                ' attachment element, or a bare one, skips the loop.
                                bOK = xDoc.Item(0).Attributes.Count < 1

                            End If

                            'Attachments speichern (ohne CheckWebAkteAttachments)
                            If Not bOK AndAlso (Files IsNot Nothing) Then
                                For Each item In Files
                                    If item.FileName.IsNotEmpty And item.Selected Then


                                        ' Each selected item's record is loaded into the same
                                        ' DMSDocument object, marked as sent, parented to the
                                        ' Kurzbrief and given the recipient.
                                        WebAkteSendKurzbrief.Load(item.DMSDocumentRecordID)
                                        SetDMSDocumentStatusWebAkte(WebAkteSendKurzbrief)
                                        WebAkteSendKurzbrief.ParentDocRecordID = xWebDocumentFile

                                        WebAkteSendKurzbrief.AbsenderEmpfaenger = m_sEmpfaenger
                                        If m_CreateArchivCopy Then

                                            Dim bDateiImAkteArchiv As Boolean
                                            ' Holds True when IstImArchiv reports the file as not
                                            ' archived, so the block below copies PDF or TIF
                                            ' exports only for files that are already archived.
                                            bDateiImAkteArchiv = Not m_DataSource.IstImArchiv(WebAkteSendKurzbrief.Dateiname)
                                            Using DMSDocumentArchiv As DMSDocument = New DMSDocument(m_DataSource, WebAkteSendKurzbrief)
                                                If DMSDocumentArchiv IsNot Nothing Then
                                                    ' The copy is built from the loaded record with
                                                    ' RecordID cleared, and the ID returned by its Save
                                                    ' replaces the item's record ID.
                                                    DMSDocumentArchiv.RecordID = 0
                                                    If Not bDateiImAkteArchiv Then
                                                        Select Case RuntimeCommon.RAFileHelper.GetFileExtensionLCase(item.FileName)
                                                            ' Only .pdf and .tif exports are copied beside the
                                                            ' stored file, under its base name with the new
                                                            ' extension. The source record then gets the copy as
                                                            ' its print file when its save format includes
                                                            ' SaveOnlyTifAndPDF.
                                                            Case ".pdf", ".tif"
                                                                'Datei im DMS-Archiv überschreiben, sodas mit neuem Namen d.h. .tif oder pdf gespeichert wird
                                                                Dim sTemp As String = m_DataSource.GetFilePath(RuntimeCommon.RARuntime.Instance.RAStripExtension(WebAkteSendKurzbrief.Dateiname) & RuntimeCommon.RAFileHelper.GetFileExtensionLCase(item.FileName))
                                                                RuntimeCommon.RAFileHelper.CopyFile(item.FileName, sTemp)

                                                                DMSDocumentArchiv.Dateiname = m_DataSource.GetFilePath(sTemp)
                                                                DMSDocumentArchiv.DateinameDruck = String.Empty

                                                                ' A bit test: the flag counts as set only when every
                                                                ' bit of SaveOnlyTifAndPDF is present in
                                                                ' SaveFormatEAkte.
                                                                If (DMSDocumentArchiv.SaveFormatEAkte And DMSDocument.EnumSaveFormat.SaveOnlyTifAndPDF) = DMSDocument.EnumSaveFormat.SaveOnlyTifAndPDF Then
                                                                    WebAkteSendKurzbrief.DateinameDruck = DMSDocumentArchiv.Dateiname
                                                                    WebAkteSendKurzbrief.Save()
                                                                End If
                                                        End Select
                                                    End If
                                                    ' The copy keeps the source record's file name as
                                                    ' DateinameOrg.
                                                    DMSDocumentArchiv.DateinameOrg = WebAkteSendKurzbrief.Dateiname
                                                    item.DMSDocumentRecordID = DMSDocumentArchiv.Save()
                                                    SentFiles.Add(New DMSDocumentFields(DMSDocumentArchiv))
                                                End If
                                            End Using
                                        Else

                                            'Pdf bzw. tif hochladen aber nicht auf Arch+vorhanden + KB-Anhang übers DMS-Archiv erzeugen
                                            If (RAFileHelper.GetFileExtensionLCase(item.FileName) <> RuntimeCommon.RAFileHelper.GetFileExtensionLCase(WebAkteSendKurzbrief.Dateiname)) And m_DataSource.IstImArchiv(WebAkteSendKurzbrief.Dateiname) Then
                                                ' Without an archive copy, a converted export
                                                ' replaces an archived stored file in place when the
                                                ' extensions differ. The export is copied beside the
                                                ' stored file, the old file is deleted, and the
                                                ' record is saved under the new name.
                                                Dim sTemp As String = m_DataSource.GetFilePath(RuntimeCommon.RARuntime.Instance.RAStripExtension(WebAkteSendKurzbrief.Dateiname) & RuntimeCommon.RAFileHelper.GetFileExtensionLCase(item.FileName))
                                                RuntimeCommon.RAFileHelper.CopyFile(item.FileName, sTemp)

                                                If RuntimeCommon.RARuntime.Instance.RAFileExist(m_DataSource.GetFilePath(WebAkteSendKurzbrief.Dateiname)) <> 0 Then
                                                    Tools.KillFileSilentlyEvenOnProcessEnd(m_DataSource.GetFilePath(WebAkteSendKurzbrief.Dateiname))
                                                End If

                                                WebAkteSendKurzbrief.Dateiname = m_DataSource.GetFilePath(sTemp)
                                                WebAkteSendKurzbrief.DateinameDruck = String.Empty
                                                item.DMSDocumentRecordID = WebAkteSendKurzbrief.Save()
                                            End If
                                        End If
                                    End If

                                    ' Runs for every item, selected or not, and links the item's
                                    ' record to the reply's node unless it is already in the
                                    ' WebAkte.
                                    If Not m_DataSource.WebAkteIsDMSDocumentInWebAkte(item.DMSDocumentRecordID) Then
                                        m_DataSource.WebAkteAddDMSDocument(
                                            Aktennummer,
                                            WebAkteID,
                                            item.DMSDocumentRecordID,
                                            WebDocumentFil.lNodeID,
                                            WebDocumentFil.sType,
                                            WebDocumentFil.sChild,
                                            WebDocumentFil.sHeader,
                                            CStr(True))
                                    End If

                                    ' Adds whatever record the shared DMSDocument object currently
                                    ' holds, once per item.
                                    SentFiles.Add(New DMSDocumentFields(WebAkteSendKurzbrief))
                                Next
                            End If

                            If lEingangID <> 0 Then

                                'Dokumente im Eingang kennzeichnen
                                Dim tempDMSDocument As DMSDocument

                                ' This is the same object as WebAkteSendKurzbrief, so the receipt
                                ' is loaded into it after the attachment loop.
                                tempDMSDocument = WebAkteSendKurzbrief

                                With tempDMSDocument
                                    ' The receipt is updated only when Load returns its own ID; it
                                    ' then gets the sent status and the Kurzbrief as its parent.
                                    If .Load(lEingangID) = lEingangID Then
                                        SetDMSDocumentStatusWebAkte(WebAkteSendKurzbrief)
                                        .ParentDocRecordID = xWebDocumentFile
                                        .Save()
                                        SentFiles.Add(New DMSDocumentFields(tempDMSDocument))
                                    End If
                                End With
                            End If
                        End Using
                    End If
                End If

                'CreateArchivCopy wieder zurück setzen
                m_CreateArchivCopy = True
            End If

            Return SentFiles
        End Function

        ''' <summary>
        ''' Sets the WebAkte status according to the manager mode; bEingang matters only in the two
        ''' WebAkte modes. The current user number is stamped in every case.
        ''' </summary>
        Private Sub SetDMSDocumentStatusWebAkte(EADoc As DMSDocument, Optional bEingang As Boolean = False)

            Select Case ManagerMode
                Case EnumManagerMode.Rechtschutzmanager
                    EADoc.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager
                Case EnumManagerMode.Schadenmanager
                    EADoc.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager
                Case EnumManagerMode.WebAkte, EnumManagerMode.WebAkte_Text
                    EADoc.WebAkte = If(bEingang, DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte, DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte)
            End Select

            EADoc.WebAkteAbgeholtGesendetVonBenutzer = RuntimeCommon.RARuntime.Instance.RABenutzer.lNummer

        End Sub

        ''' <summary>
        ''' Picks the rubrum text by the runtime setting RADat(134): an uppercase K gives the short
        ''' and long names joined directly, a lowercase k gives the long name only, and anything
        ''' else gives the short name. A Nothing case file gives an empty string.
        ''' </summary>
        Private Function GetSendRubrum(Akte As Global.galvolin.stm.clsAkte) As String

            'Versicherungsdaten holen

            If Akte IsNot Nothing Then
                Try

                    ' Contains is case-sensitive and K is tested first, so a setting holding both
                    ' letters yields the combined form.
                    If RuntimeCommon.RARuntime.Instance.RADat(134).Contains("K") Then
                        Return Akte.sAktenkurzbezeichnung & Akte.sAktenlangbezeichnung

                    ElseIf RuntimeCommon.RARuntime.Instance.RADat(134).Contains("k") Then
                        Return Akte.sAktenlangbezeichnung

                    Else
                        Return Akte.sAktenkurzbezeichnung
                    End If

                Catch ex As Exception
                    'Ebene Top
                    ErrorMessage(ex, True)
                    Throw ex
                End Try
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Delegates with the case number string.
        ''' </summary>
        Private Function GetSendRubrum(Akte As Aktennummer) As String
            If Akte IsNot Nothing Then
                Return GetSendRubrum(Akte.Akte)

            End If

            Return String.Empty
        End Function

        Private Function GetSendRubrum(Akte As String) As String

            If Not String.IsNullOrEmpty(Akte) Then
                Try

                    ' User case files have no rubrum and give an empty string; other case files
                    ' are loaded through clsAktenroutinen before the text is chosen.
                    If Data.Aktennummer.IstBenutzerAkte(Akte) = False Then
                        Dim sAKTR As New Global.galvolin.stm.clsAktenroutinen
                        Dim stmAkte As Global.galvolin.stm.clsAkte
                        stmAkte = sAKTR.getakte_net(Akte, CType(64, Global.galvolin.stm.clsAktenroutinen.raEnumlleseart), False)

                        Return GetSendRubrum(stmAkte)

                    Else
                        Return String.Empty
                    End If

                Catch ex As Exception
                    'Ebene Top
                    ErrorMessage(ex, True)
                    ' Errors are shown through ErrorMessage and rethrown, so Send fails with them.
                    Throw ex
                End Try
            End If

            Return String.Empty
        End Function

#End Region

        ''' <summary>
        ''' Sends a dms file into the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentFields">DMS document to send</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(DMSDocumentFields As DMSDocumentFields) As Boolean
            Return Send(DMSDocumentFields, False)
        End Function

        ''' <summary>
        ''' Sends a dms file into the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentFields">DMS document to send</param>
        ''' <param name="sendCompressedFile">Zip the file before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(DMSDocumentFields As DMSDocumentFields, sendCompressedFile As Boolean) As Boolean
            ' The record is wrapped as a single WebAkteFile.
            Dim WebAkteFile As New WebAkteFile(DMSDocumentFields)
            Return Send(WebAkteFile, sendCompressedFile)
        End Function

        ''' <summary>
        ''' Sends a DMS-Document into the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentRecordID">Recordid of the DMS-document to send</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(DMSDocumentRecordID As Integer) As Boolean
            Return Send(DMSDocumentRecordID, False)
        End Function

        ''' <summary>
        ''' Sends a DMS-Document into the WebAkte
        ''' </summary>
        ''' <param name="DMSDocumentRecordID">Recordid of the DMS-document to send</param>
        ''' <param name="sendCompressedFile">Zip the file before sending it</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send(DMSDocumentRecordID As Integer, sendCompressedFile As Boolean) As Boolean
            ' Loads by record ID without checking Load's result. The document is disposed after
            ' Send returns, which is after the worker thread has been started.
            Using DMSDocument As New DMSDocument(m_DataSource)
                DMSDocument.Load(DMSDocumentRecordID)
                Return Send(DMSDocument, sendCompressedFile)
            End Using
        End Function

        ''' <summary>
        ''' Sends a document to the WebAkte (used by client)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Send() As Boolean
            ' Without files, only the message text is sent, and the dialog shows no file list.
            Return Send(DirectCast(Nothing, WebAkteFile))
        End Function

        ''' <summary>
        ''' Determines the server query, the dialog mode, the receiver named in the result box and
        ''' the WebAkte status; WebAkte is the default.
        ''' </summary>
        Public Property ManagerMode As WebAkte.EnumManagerMode
            Get
                Return m_ManagerMode
            End Get
            Set(value As WebAkte.EnumManagerMode)
                m_ManagerMode = value
            End Set
        End Property
        Private m_ManagerMode As WebAkte.EnumManagerMode = WebAkte.EnumManagerMode.WebAkte

        ''' <summary>
        ''' The getter passes the value through RANoNothing, while Send checks the raw field to
        ''' choose the fallback subject.
        ''' </summary>
        Public Property Subject As String
            Get
                Return m_sSubject.RANoNothing
            End Get
            Set(value As String)
                m_sSubject = value
            End Set
        End Property
        Private m_sSubject As String = String.Empty

        ''' <summary>
        ''' Pre-fills the dialog and is replaced by its result. The worker appends the zip content
        ''' list to its own parameter, not to this property.
        ''' </summary>
        Public Property MessageText As String
            Get
                Return m_sMessageText.RANoNothing
            End Get
            Set(value As String)
                m_sMessageText = value
            End Set
        End Property
        Private m_sMessageText As String = String.Empty

        ''' <summary>
        ''' Without an associated record, the case number lives in _Akte; both constructors store a
        ''' new Aktennummer here.
        ''' </summary>
        Public Property Akte As Aktennummer
            Get
                If AssociatedDMSDocument Is Nothing Then
                    Return _Akte
                End If

                Return AssociatedDMSDocument.Akte
            End Get
            Set(value As Aktennummer)
                If AssociatedDMSDocument Is Nothing Then
                    _Akte = value
                Else
                    AssociatedDMSDocument.Akte = value
                End If

            End Set
        End Property
        Private _Akte As Aktennummer

        ''' <summary>
        ''' Off by default, so Send goes straight to the worker with the original format unless a
        ''' caller switches it on.
        ''' </summary>
        Public Property ShowSaveDialog As Boolean
            Get
                Return m_bShowSendDialog
            End Get
            Set(value As Boolean)
                m_bShowSendDialog = value
            End Set
        End Property
        Private m_bShowSendDialog As Boolean

#Region "IDisposable Support"
        Private disposedValue As Boolean = False

        ''' <summary>
        ''' Creates and owns a default data source.
        ''' </summary>
        Public Sub New()
            Me.m_DataSource = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            Me.Akte = New Aktennummer
        End Sub

        ''' <summary>
        ''' Takes over the given data source. Dispose disposes it, so the caller must not keep using
        ''' it afterwards.
        ''' </summary>
        Friend Sub New(ds As DataSources.DMSDocumentDataSourceBase)
            Me.m_DataSource = ds
            Me.Akte = New Aktennummer
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Disposes the data source at most once, guarded by disposedValue.
            If Not Me.disposedValue Then
                If disposing Then
                    If Me.m_DataSource IsNot Nothing Then
                        Me.m_DataSource.Dispose()
                        Me.m_DataSource = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Runs only when Dispose was not called, because Dispose suppresses finalization.
        ''' </summary>
        Protected Overrides Sub Finalize()
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            MyBase.Finalize()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
