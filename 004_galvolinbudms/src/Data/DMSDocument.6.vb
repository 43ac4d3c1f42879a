' Sets up shared, type-wide state for DMSDocument: two maps between attribute-file types and file
' extensions, tracing, a registered broadcast window message and an optional save logger. It also
' handles disposal and wraps base-class fields in properties that recompute DDNr or record whether
' the deleted flag changed. The core is CopyFiles, which looks at the state of the main file name
' (Dateiname) and the preview file name (DateinameDruck), picks one of several branches and calls
' CopyToArchiv or CopyPreviewToArchiv to place files in the archive. Those two methods pass the
' actual copy to the data source through ReplaceARFileAndCrypt. The remaining helpers build a
' preview file name, move the source type (Quelle) forward after a new preview, and map a
' participant kind to a recipient kind.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Document
Imports galvolin.bu.dms.Data.FileConversion
Imports galvolin.bu.dms.Data.FileSystem
Imports galvolin.common.ramain
Imports talrevik.central.compression
Imports talrevik.central.generic.output
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports talrevik.central.trace.utility
Imports Selvolio.Communication.Base
Imports rm.Document
Imports talrevik.central.user.interface
Imports galvolin.bu.stm.Data.Beteiligter

Namespace Data
    Partial Public Class DMSDocument
        Inherits galvolin.bu.dms.Data.DMSDocumentFields
        Implements IDisposable

        ''' <summary>
        ''' Runs once before the type is first used. The two maps are not exact inverses:
        ''' eXFDF_Private and eXFDF_ReceiptStamp write AnnotationsExtension, but that extension
        ''' reads back only as eXFDF, and eSignature_p7s writes ".p7s", which reads back as
        ''' eSignature.
        ''' </summary>
        Shared Sub New()
            _tAttrFileMigrationSpan = TimeSpan.FromDays(180)
            _tAttrFileStartDate = DateTime.Parse("01.07.2022")
            _dicAttrFileDefExt = New Dictionary(Of TAttributeFileType, String) From {
                {TAttributeFileType.eUnknown, ".000"},
                {TAttributeFileType.eXFDF, AnnotationsExtension},
                {TAttributeFileType.eXFDF_Private, AnnotationsExtension},
                {TAttributeFileType.eXFDF_ReceiptStamp, AnnotationsExtension},
                {TAttributeFileType.eSignature, ".pkcs7"},
                {TAttributeFileType.eSignature_p7s, ".p7s"},
                {TAttributeFileType.eSignature_p7m, ".p7m"}}
            ' Both the empty extension and ".000" read as eUnknown, so a file with no extension
            ' resolves to the unknown type.
            _dicAttrFileExt2Type = New Dictionary(Of String, TAttributeFileType) From {
                {"", TAttributeFileType.eUnknown},
                {".000", TAttributeFileType.eUnknown},
                {AnnotationsExtension, TAttributeFileType.eXFDF},
                {".pkcs7", TAttributeFileType.eSignature},
                {".p7s", TAttributeFileType.eSignature},
                {".p7m", TAttributeFileType.eSignature_p7m}}
            _tracer = _theTrace
            _actualizeFilePropertyCounter = 0
            oTrace = New common.xptrace.XPTrace("DMSDocument", Tools.XPtraceAssemblyDebug)
            ' RegisterWindowMessage returns the same id for the same string in every process, so
            ' other programs can recognise the broadcast sent by SendNotificationPreviewUpdated.
            __BROADCAST_MESSAGE_PREVIEWUPDATED__Id = RegisterWindowMessage(_BROADCAST_MESSAGE_PREVIEWUPDATED_)
            ' The save logger is created only when this config file exists and one of its lines
            ' equals the executable's name without extension, compared case-sensitively by
            ' String.Equals.
            Dim saveLogConfigFile As String = Tools.LogfilePath.CombinePath("DMSDocumentSaveLog.Config")
            If IO.File.Exists(saveLogConfigFile) Then
                Try
                    If IO.File.ReadAllLines(saveLogConfigFile).Any(Function(item) String.Equals(item, Path.GetFileNameWithoutExtension(System.Windows.Forms.Application.ExecutablePath))) Then
                        ' The log name combines the executable name with the month and two-digit
                        ' year, so a new log file begins each month.
                        _SaveLogger = New Logger(Tools.LogfilePath.CombinePath(String.Format("{0}_SaveDoc_{1:MM-yy}.log", Path.GetFileNameWithoutExtension(System.Windows.Forms.Application.ExecutablePath), DateTime.Now)))
                    Else
                        ' Any error while reading the config is swallowed, which leaves
                        ' _SaveLogger at its previous value.
                        _SaveLogger = Nothing
                    End If
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' PostMessage queues the message for all top-level windows and does not wait for them. The
        ''' record id travels in lParam and wParam is zero.
        ''' </summary>
        Friend Shared Sub SendNotificationPreviewUpdated(recordID As Integer)
            PostMessage(New IntPtr(HWND_BROADCAST), __BROADCAST_MESSAGE_PREVIEWUPDATED__Id, IntPtr.Zero, recordID)
        End Sub
        ''' <summary>
        ''' Creates the default data source and sets m_bMyDataSource, so Dispose knows this instance
        ''' owns it and must dispose it. A failure is reported and then rethrown.
        ''' </summary>
        Private Sub Init()
            oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATE, NameOf(Init))
            Try
                Me.m_DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Me.m_bMyDataSource = True
            Catch ex As Exception
                ErrorMessage(ex, True)
                Throw ex
            Finally
                oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATEX, NameOf(Init))
            End Try
        End Sub
        <System.Diagnostics.DebuggerStepThrough()>
        Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Nicht ändern.Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' Temp files and attribute-file state are cleaned up before the data source is released.
        ''' The data source is disposed only when this instance owns it, but the reference is
        ''' cleared in every case, and Unlock is the last step.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then

                    Me.deleteTempFiles()
                    Me.onDisposeAttrFile()

                    If Me.m_bMyDataSource Then
                        If Me.m_DataSource IsNot Nothing Then
                            Me.m_DataSource.Dispose()
                        End If
                    End If
                    Me.m_DataSource = Nothing

                    Me.Unlock()
                End If

            End If
            ' Set even when disposing is False, so a second call to Dispose does nothing.
            Me.disposedValue = True
        End Sub
        Protected Overrides Sub Finalize()
            Me.Dispose(True)
            MyBase.Finalize()
        End Sub

#Region "Properties"
        Public Overrides Property Dateiname As String
            <System.Diagnostics.DebuggerStepThrough()>
            Get
                Return MyBase.Dateiname
            End Get
            <System.Diagnostics.DebuggerStepThrough()>
            Set(value As String)
                MyBase.Dateiname = value
                ' Each assignment to the file name recomputes DDNr through GetDD, unless data is
                ' being loaded.
                Me.GetDD()
            End Set
        End Property
        Public Overrides Property DateinameDruck As String
            <System.Diagnostics.DebuggerStepThrough()>
            Get
                Return MyBase.DateinameDruck
            End Get
            <System.Diagnostics.DebuggerStepThrough()>
            Set(ByVal Value As String)
                MyBase.DateinameDruck = Value
            End Set
        End Property
        Public Shadows Property Quelle As EnumQuelle
            Get
                ' CType converts between this class's EnumQuelle and the base class's EnumQuelle
                ' by value.
                Return CType(MyBase.Quelle, EnumQuelle)
            End Get
            Set(value As EnumQuelle)
                MyBase.Quelle = CType(value, DMSDocumentFields.EnumQuelle)
                ' Like Dateiname, changing the source type recomputes DDNr, because GetDD depends
                ' on IsQuelleDDOrText.
                Me.GetDD()
            End Set
        End Property
        Public Shadows Property Deleted As Boolean
            Get
                Return MyBase.Deleted
            End Get
            Friend Set(Value As Boolean)
                ' m_DeletedChanged is True only when this assignment actually changes the value.
                ' Setting the same value again resets it to False.
                Me.m_DeletedChanged = (Not MyBase.Deleted = Value)
                MyBase.Deleted = Value
            End Set
        End Property
        Public Shadows Property Geaendert As Date
            Get
                Return MyBase.Geaendert
            End Get
            Friend Set(value As Date)
                ' Read access is public, but only code in the same assembly can set this value.
                MyBase.Geaendert = value
            End Set
        End Property
        Public Shadows Property Ausgelagert As Auslagerungstyp
            Get
                Return MyBase.Ausgelagert
            End Get
            Friend Set(value As Auslagerungstyp)
                MyBase.Ausgelagert = value
            End Set
        End Property
        Public Shadows Property WebAkte As StatusWebAkte
            Get
                Return MyBase.WebAkte
            End Get
            Friend Set(value As StatusWebAkte)
                MyBase.WebAkte = value
            End Set
        End Property
        <Obsolete("Wird noch nicht verwendet")>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        <System.ComponentModel.Browsable(False)>
        <System.Xml.Serialization.XmlIgnore()>
        Public Shadows Property GesendetAls_EMail As Boolean
            Get
                Return MyBase.GesendetAls_EMail
            End Get
            Friend Set(value As Boolean)
                MyBase.GesendetAls_EMail = value
            End Set
        End Property
        <Obsolete("Wird noch nicht verwendet")>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        <System.ComponentModel.Browsable(False)>
        <System.Xml.Serialization.XmlIgnore()>
        Public Shadows Property GesendetAls_Fax As Boolean
            Get
                Return MyBase.GesendetAls_Fax
            End Get
            Friend Set(value As Boolean)
                MyBase.GesendetAls_Fax = value
            End Set
        End Property
        <Obsolete("Wird nicht mehr verwendet")>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        <System.ComponentModel.Browsable(False)>
        <System.Xml.Serialization.XmlIgnore()>
        Public Shadows Property GesendetAn_GBK As Boolean
            Get
                Return MyBase.GesendetAn_GBK
            End Get
            Friend Set(value As Boolean)
                MyBase.GesendetAn_GBK = value
            End Set
        End Property
        Public Shadows Property GesendetAn_beA As Boolean
            Get
                Return MyBase.GesendetAn_beA
            End Get
            Set(value As Boolean)
                MyBase.GesendetAn_beA = value
            End Set
        End Property

        Public Shadows Property ChildLinks As Integer()
            Get
                Return MyBase.ChildLinks
            End Get
            Friend Set(value As Integer())
                ' The array is handed to the base class as is.
                MyBase.ChildLinks = value
            End Set
        End Property
        Public Shadows Property ParentLink As Integer
            Get
                Return MyBase.ParentLink
            End Get
            Friend Set(value As Integer)
                MyBase.ParentLink = value
            End Set
        End Property

#End Region ' Properties

#Region "Dateinamen anpassen"
        Public Overrides Property PoolPath As String
            Get
                Return MyBase.PoolPath
            End Get
            Set(value As String)
                MyBase.PoolPath = value
                ' Keeps the data source's pool path in step with the document. This requires
                ' DataSource to be non-Nothing when the setter runs.
                Me.DataSource.PoolPath = value
            End Set
        End Property
        ''' <summary>
        ''' Does nothing while m_bLoadingData is set, so loading a record keeps the stored DDNr.
        ''' Otherwise DD or text sources take DDNr from the number parsed out of Dateiname by
        ''' DruckDatei, and every other source gets 0.
        ''' </summary>
        Private Sub GetDD()
            If Not Me.m_bLoadingData Then
                If Me.IsQuelleDDOrText Then
                    Dim ori As New DruckDatei(Me.Dateiname)
                    Me.DDNr = ori.Nummer
                Else
                    Me.DDNr = 0
                End If
            End If
        End Sub
        Friend Function GetSomeExistingARFilename(forMainFile As Boolean) As String
            ' The data source decides the name, based on this document. forMainFile selects the
            ' main file rather than the preview.
            Return Me.DataSource.GetSomeExistingARFilename(Me, forMainFile)
        End Function

#End Region ' Dateinamen anpassen

#Region "Dokumentenablage CopyFiles"
        ''' <summary>
        ''' Quell- und Vorschaudatei(en) in Archivordner kopieren,
        ''' Originaldateinamen des Dokuments sichern,
        ''' Dateinamen des Dokuments ersetzen,
        ''' Datum der Originaldatei übertragen
        ''' (aufgerufen nach UpdatePath() vor Speichern in DB)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Overloads Function CopyFiles() As Boolean
            ' If the data source cannot copy files, the method returns False and changes no file
            ' name.
            If Not Me.DataSource.canCopyFile Then Return False
            oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATE, NameOf(CopyFiles))

            Try
                ' doCopyDDinAR marks that a branch has already dealt with the preview, so the
                ' preview step after the branches is skipped.
                Dim doCopyDDinAR As Boolean = False 'to idendity is file changes and move the old preview
                Dim SaveToDB As Boolean = False
                Dim modifiedFile As String = String.Empty
                ' Passed ByRef as the "copied" argument of each CopyToArchiv call. Each call first
                ' resets it to False, so it ends up holding the result of the last copy unless a
                ' branch sets it afterwards.
                Dim ImportTexttoDB As Boolean = False
                ' Kept so the OCR check at the end can tell whether the main file name changed.
                Dim filenameOriginal As String = Me.Dateiname


                If Dateiname.IsEmpty Then

                    ' Branch for an empty file name: the original file (DateinameOrg) is tried
                    ' first. If it exists, it becomes the main archive file.
                    oTrace.Trace(NameOf(CopyFiles), "Dateiname.IsEmpty")
                    '************************************************ 
                    '* Dateiname undefiniert = Archivdatei (Manuelle Ablage)    
                    '************************************************ 
                    modifiedFile = Me.m_DataSource.GetFilePath(Me.DateinameOrg, "", True, "")
                    oTrace.Trace(NameOf(CopyFiles), "DateinameOrg=" & modifiedFile)

                    If Not String.IsNullOrEmpty(modifiedFile) AndAlso Me.DataSource.IoFile.Exists(modifiedFile) Then
                        Me.Dateiname = CopyToArchiv(modifiedFile, ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(True), False)
                        oTrace.Trace(NameOf(CopyFiles), ".Dateiname=" & Me.Dateiname)
                        SaveToDB = True
                    Else

                        ' Fallback when there is no original file: the preview is used instead.
                        modifiedFile = Me.m_DataSource.GetFilePath(Me.DateinameDruck, "", True, "")
                        oTrace.Trace(NameOf(CopyFiles), ".DateinameDruck=" & modifiedFile)

                        If modifiedFile.IsNotEmpty AndAlso Me.m_DataSource.FileExists(modifiedFile) Then
                            oTrace.Trace(NameOf(CopyFiles), ".DateinameDruck exists")
                            ' A preview outside the archive is copied into it first, and its old
                            ' path is kept as DateinameOrg unless exporting. In both cases the
                            ' main file name becomes the preview name.
                            If Main.IsPathAbsolute(Me.DateinameDruck) And Not Me.m_DataSource.IstImArchiv(modifiedFile) Then
                                If Not Me.isExporting Then Me.DateinameOrg = Me.DateinameDruck
                                Me.DateinameDruck = Me.CopyPreviewToArchiv(Me.DateinameDruck, ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(False), False)
                                oTrace.Trace(NameOf(CopyFiles), ".DateinameDruck=" & Me.DateinameDruck)
                            End If
                            doCopyDDinAR = True
                            Me.Dateiname = Me.DateinameDruck
                            SaveToDB = True
                        Else
                            oTrace.Trace(NameOf(CopyFiles), "nothing to copy")
                        End If
                    End If

                ElseIf Me.m_DataSource.IsTempPath(Me.m_DataSource.GetFilePath(Me.Dateiname, "", True, "")) Then
                    ' Branch for a main file that resolves into a temp folder: it is copied into
                    ' the archive. SaveToDB is not set here, so the return value depends only on
                    ' the preview step after the branches.
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname ist temporär")
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname=" & Me.Dateiname)
                    If Not Me.isExporting Then Me.DateinameOrg = Me.Dateiname
                    Me.Dateiname = Me.CopyToArchiv(Me.m_DataSource.GetFilePath(Me.Dateiname, "", True, ""), ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(True), False)

                ElseIf Main.IsPathAbsolute(Me.Dateiname) AndAlso Not Me.DataSource.IstImArchiv(Me.Dateiname) AndAlso Not Me.IsQuelleDDOrText Then
                    'absoluter Pfad + nicht im Archiv + nicht DD-Quelle -> importieren
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname ist keine AR- oder Druckdatei")
                    ' Branch for an absolute path outside the archive on a source that is neither
                    ' DD nor text: the file is imported into the archive and marked for saving.
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname=" & Me.Dateiname)
                    oTrace.Trace(NameOf(CopyFiles), "absolute path")
                    If Not Me.isExporting Then Me.DateinameOrg = Me.Dateiname
                    Me.Dateiname = Me.CopyToArchiv(Me.Dateiname, ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(True), False)
                    SaveToDB = True
                ElseIf Me.IsQuelleDDOrText OrElse (Not Main.IsPathAbsolute(Me.Dateiname) AndAlso Not Me.m_DataSource.IstImArchiv(Me.Dateiname)) Then
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname ist nicht leer")
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname=" & Me.Dateiname)
                    oTrace.Trace(NameOf(CopyFiles), "keine Archivdatei")

                    modifiedFile = Me.m_DataSource.GetFilePath(Me.Dateiname, "", True, "")
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname=" & modifiedFile)
                    Me.Dateiname = Me.m_DataSource.GetFilePath(Me.Dateiname, "", False, "")

                    If Not Me.isExporting Then Me.DateinameOrg = modifiedFile
                    ' If the resolved file does not exist, none of the flags change and the
                    ' preview step that follows decides the return value.
                    If Me.DataSource.IoFile.Exists(modifiedFile) Then 'Dateiname existiert sonst überhaupt nicht, er ist also neu
                        oTrace.Trace(NameOf(CopyFiles), ".Dateiname exists")

                        Dim saveFormat As EAkteDocumentType = Me.SaveFormatEAkte
                        ' A PDF preview that differs from the main file and lies outside the
                        ' archive forces graphic handling, whatever format is configured.
                        If Not String.IsNullOrEmpty(Me.DateinameDruck) AndAlso Not Me.Dateiname.Equals(Me.DateinameDruck) AndAlso Not Me.m_DataSource.IstImArchiv(Me.DateinameDruck) AndAlso RAFileHelper.GetFileExtensionLCase(Me.DateinameDruck) = ".pdf" Then
                            oTrace.Trace(NameOf(CopyFiles), String.Format("SaveFormatEAkte={0} DateinameDruck={1}", saveFormat, Me.DateinameDruck))
                            saveFormat = EAkteDocumentType.Grafik
                        End If

                        Select Case saveFormat
                            ' Text format leaves doCopyDDinAR False, so an absolute preview is
                            ' still copied by the step after the branches. That copy overwrites
                            ' ImportTexttoDB with its own "copied" result.
                            Case EAkteDocumentType.Text
                                oTrace.Trace(NameOf(CopyFiles), "EAkteDocumentType.Text")
                                SaveToDB = True 'Damit m_bLoadingData = False; damit TextPos neu geholt wird
                                ImportTexttoDB = True
                            Case EAkteDocumentType.Grafik
                                ' Bei Druckdatei: Text + Grafik ausblenden und Text dann anzeigen,
                                ' sobald die Druckdatei gespeichert wurde
                                oTrace.Trace(NameOf(CopyFiles), "EAkteDocumentType.Grafik")
                                ' If the preview exists, or a name is reserved for it, Exit Select
                                ' leaves every flag unchanged and the preview is copied later.
                                ' Otherwise the document is marked for text import and the preview
                                ' step is skipped.
                                If Not String.IsNullOrEmpty(Me.DateinameDruck) AndAlso (Me.m_DataSource.FileExists(Me.DateinameDruck) Or m_bReserviereDateiname) Then
                                    'dateiname druck existiert so wird diese angepasst
                                    Exit Select
                                End If
                                ImportTexttoDB = True
                                SaveToDB = True
                                doCopyDDinAR = True

                            Case EAkteDocumentType.GrafikText ' Grafik + Text
                                oTrace.Trace(NameOf(CopyFiles), "EAkteDocumentType.Grafik+Text")
                                ' AndAlso binds tighter than OrElse, so text import applies when
                                ' the preview name is empty, when the preview is missing and no
                                ' name is reserved, or when the preview exists and the main file
                                ' is older than the preview.
                                If String.IsNullOrEmpty(Me.DateinameDruck) OrElse (Not Me.m_DataSource.FileExists(Me.DateinameDruck) And Not m_bReserviereDateiname) OrElse
                                 Me.m_DataSource.FileExists(Me.DateinameDruck) AndAlso Me.DataSource.IsFirstFileOlderThanSecond(Me.Dateiname, Me.DateinameDruck) Then
                                    ' Dokumente, die als Text und als Grafik gespeichert werden: es wird sowohl ein PDF als 
                                    ' auch als Text gelesen 
                                    ' (SAMPLE: In Mail erstellt, gesendet und in DMS abgespeichert)
                                    oTrace.Trace(NameOf(CopyFiles), ".DateinameDruck=" & Me.DateinameDruck)
                                    ImportTexttoDB = True
                                ElseIf (Me.DateinameDruck.IsNotEmpty AndAlso Me.m_DataSource.FileExists(Me.DateinameDruck)) And Not Me.m_DataSource.IstImArchiv(Me.DateinameDruck) Then
                                    Me.DateinameDruck = Me.CopyPreviewToArchiv(Me.DateinameDruck, ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(False), False)
                                End If
                                oTrace.Trace(NameOf(CopyFiles), ">.DateinameDruck=" & Me.DateinameDruck)
                                SaveToDB = True
                                doCopyDDinAR = True
                        End Select
                    End If
                Else
                    '**************************************** 
                    '*  sonstige Requests    
                    '********************
                    oTrace.Trace(NameOf(CopyFiles), "alles andere")
                    oTrace.Trace(NameOf(CopyFiles), ".Dateiname=" & Me.Dateiname)
                    oTrace.Trace(NameOf(CopyFiles), "absolute path")

                    ' Branch for a file already in the archive: an absolute path is turned into a
                    ' path relative to PoolPath. DateinameOrg is filled only if it is still empty,
                    ' and SaveToDB stays False.
                    If Me.m_DataSource.IstImArchiv(Me.Dateiname) Then
                        If Main.IsPathAbsolute(Me.Dateiname) Then   'Zerlegen der Datei, wird im Druck-Menu im Textprogramm das NextDDFile geholt
                            If String.IsNullOrEmpty(Me.DateinameOrg) AndAlso Not isExporting Then Me.DateinameOrg = Me.Dateiname
                            Me.Dateiname = Me.DataSource.GetFilePath(Me.Dateiname, Me.PoolPath, False, "")
                        End If
                    Else ' Kommt einfach zu Ersetzen der Datei
                        ' Branch for a file not in the archive: it replaces the archive content.
                        ' The error is reported here and then passed on to the outer handler,
                        ' which reports it as well.
                        If Not Me.isExporting Then Me.DateinameOrg = Me.Dateiname
                        Try
                            'Text kann nur stehen, wenn der Content ersetzt wurde.
                            Me.Dateiname = CopyToArchiv(Me.Dateiname, ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(True), False)
                            SaveToDB = True
                        Catch ex As Exception
                            ErrorMessage(ex, True)
                            Throw
                        End Try

                    End If
                End If
                ' Preview step: runs only when no branch handled the preview. It copies a preview
                ' given as an absolute path that exists, and records first whether the source PDF
                ' is searchable, except when exporting.
                If Not doCopyDDinAR Then
                    If Main.IsPathAbsolute(Me.DateinameDruck) Then
                        modifiedFile = m_DataSource.GetFilePath(Me.DateinameDruck, "", True, "")
                        oTrace.Trace(NameOf(CopyFiles), "Vorschaudatei=" & modifiedFile)
                        If (Not String.IsNullOrEmpty(modifiedFile)) AndAlso m_DataSource.FileExists(modifiedFile) Then
                            If Not isExporting Then Me.OCRPreviewFileSearchable = common.out.OCRInfoBase.isPDFSearchable(modifiedFile)
                            Me.DateinameDruck = Me.CopyPreviewToArchiv(Me.DateinameDruck, ImportTexttoDB, Nothing, Me.GetSomeExistingARFilename(False), False)
                            SaveToDB = True
                        End If
                    End If
                End If
                ' Full-text indexing is requested only when a full-text engine is configured.
                If ImportTexttoDB AndAlso Not Me.m_DataSource.FullTextEngine Is Nothing Then
                    Me.FulltextStatus = StatusFulltext.CanBeIndexed
                End If
                If Not Me.isExporting Then
                    ' The OCR check runs for new records, while the check is still pending, or
                    ' when the main file name changed (compared without case, e.g. "A.pdf" to
                    ' "a.PDF" counts as unchanged).
                    If (Me.IsANewRecord OrElse (Not Me.OCRNeedCheckDone) OrElse Not Me.Dateiname.Equals(filenameOriginal, StringComparison.CurrentCultureIgnoreCase)) Then
                        Me.CheckOrigin4OCR(filenameOriginal)
                    End If
                End If

                Return SaveToDB
            Catch ex As Exception
                ErrorMessage(ex, True)
                Throw ex
            Finally
                oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATEX, NameOf(CopyFiles))
            End Try
        End Function
#End Region ' Dokumentenablage CopyFiles

#Region "Dokumentenablage Copy To Archiv"
        ''' <summary>
        ''' Kopiert eine beliebige Datei ins Archiv. Dabei werden die Pfade usw. abgeglichen.
        ''' </summary>
        ''' <param name="sFileName">absoluter Pfad zu der zu kopiernden Datei</param>
        ''' <param name="copied"></param>
        ''' <param name="sARFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function CopyToArchiv(ByVal sFileName As String, ByRef copied As Boolean,
                                     Optional ByVal sDestRelativeARFilePath As String = Nothing,
                                     Optional ByRef sARFile As String = Nothing,
                                     Optional ByVal bCopyOnlyIfNewer As Boolean = False _
                                     ) As String
            ' Returns an empty string when copying is not possible. A caller that assigns the
            ' result to a file name would clear that name, which is why CopyFiles checks
            ' canCopyFile first.
            If Not Me.DataSource.canCopyFile Then Return String.Empty
            oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATE, NameOf(CopyToArchiv), sFileName.RANoNothing)
            oTrace.Trace(NameOf(CopyToArchiv), "D=" + sDestRelativeARFilePath.RANoNothing)
            oTrace.Trace(NameOf(CopyToArchiv), "AR=" + sARFile.RANoNothing)


            Dim ARFile As String = String.Empty
            ' The source is resolved to an absolute path against the case file's pool path before
            ' the existence check.
            sFileName = GetFilePath(sFileName, Me.Akte.PoolPath, True)

            ' Reset first, so the caller's flag reflects only this call.
            copied = False
            Try
                If Me.DataSource.IoFile.Exists(sFileName) Then
                    Dim absARFile As String = If(String.IsNullOrEmpty(sARFile), String.Empty, Me.m_DataSource.GetFilePath(sARFile, "", True, ""))
                    ' If the source already is the target archive file, nothing is copied and the
                    ' relative form of its versioning root is returned.
                    If Not String.Equals(sFileName, absARFile, StringComparison.CurrentCultureIgnoreCase) Then
                        If String.IsNullOrEmpty(sDestRelativeARFilePath) Then
                            ' Without an explicit destination, the target name is either a new
                            ' archive name from the data source or the given sARFile. A given
                            ' sARFile that has an extension is passed through RAStripExtension,
                            ' and the source's extension is then appended.
                            If String.IsNullOrEmpty(sARFile) Then
                                sARFile = Me.m_DataSource.GetNewArchivFile(Me, sFileName)
                            ElseIf RAFileHelper.GetFileExtensionLCase(sARFile.RANoNothing).IsNotEmpty() Then
                                sARFile = RARuntime.Instance.RAStripExtension(sARFile)
                            End If
                            'Keinen Punkt in die Datei aufnehmen: Bug 6462
                            'Bug 4385: Untereinträge in html muss die extension erhalten bleiben und bei Dateiname.dat erhalten bleiben
                            If sFileName.Contains(".") Then
                                ' A source whose file name starts with "ref_" and whose path ends
                                ' in ".dat" is stored with ".txt". The ".dat" test is
                                ' case-sensitive, so ".DAT" keeps its own extension.
                                If IO.Path.GetFileName(sFileName).StartsWith("ref_") And sFileName.EndsWith(".dat") Then
                                    sARFile &= ".txt"
                                Else
                                    ' The extension is appended in lower case, so a source ending
                                    ' in ".DOCX" yields a target ending in ".docx".
                                    sARFile &= RAFileHelper.GetFileExtensionLCase(sFileName)
                                End If
                            Else
                                '503 h4Z - Import von DIR: 1Fach + 1XFach.gex: Dritte Datei wird als c41d63.gex ohne Endung abgelegt
                                sARFile &= RAFileHelper.GetFileExtension(RAFileHelper.GetFileType(sFileName, ""))
                            End If

                        Else
                            sARFile = sDestRelativeARFilePath
                        End If
                        oTrace.Trace(NameOf(CopyToArchiv), "sARFile=" & sARFile)
                        ' From here on the target name is passed to the data source exactly as
                        ' chosen above.
                        absARFile = sARFile 'rootARFile

                        If Not String.IsNullOrEmpty(sARFile) Then

                            ' With bCopyOnlyIfNewer and an existing target, the file is replaced
                            ' only if the source's UTC write time is strictly later. For equal
                            ' times "copied" stays False, but the archive name is still returned.
                            If bCopyOnlyIfNewer AndAlso Me.m_DataSource.FileExists(absARFile) Then

                                If DateTime.Compare(Me.DataSource.IoFile.GetLastWriteTimeUtc(sFileName), Me.m_DataSource.GetLastWriteTimeUtc(absARFile)) > 0 Then
                                    absARFile = Me.m_DataSource.ReplaceARFileAndCrypt(Me, sFileName, absARFile)
                                    If absARFile.IsNotEmpty Then
                                        copied = True
                                    End If
                                End If
                            Else
                                absARFile = Me.m_DataSource.ReplaceARFileAndCrypt(Me, sFileName, absARFile)
                                If absARFile.IsNotEmpty Then
                                    copied = True
                                End If
                            End If
                            ' The result is the relative form of the versioning root of sARFile,
                            ' not the value returned by ReplaceARFileAndCrypt. Because sARFile is
                            ' ByRef, a caller passing a variable receives the chosen name;
                            ' CopyFiles passes a function result, so it keeps nothing.
                            ARFile = Me.m_DataSource.GetFilePath(Me.DataSource.GetVersioningRootFile(sARFile), "", False, "")
                            Return ARFile
                        Else
                            Return String.Empty
                        End If
                    Else
                        ARFile = Me.m_DataSource.GetFilePath(Me.DataSource.GetVersioningRootFile(sARFile), "", False, "")
                        Return ARFile
                    End If
                Else
                    ' A missing source raises FileNotFoundException, which the handler below
                    ' reports and rethrows.
                    Throw New FileNotFoundException($"Datei ""{sFileName}"" existiert nicht.")
                End If
            Catch ex As Exception
                ErrorMessage(ex, True)
                Throw ex
            Finally
                oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATEX, NameOf(CopyToArchiv), ARFile.RANoNothing)
            End Try
        End Function

        ''' <summary>
        ''' Wrapper around CopyToArchiv with its own trace entry and exit for previews. An error is
        ''' reported both inside CopyToArchiv and here before it propagates.
        ''' </summary>
        Private Function CopyPreviewToArchiv(ByVal sFileName As String, ByRef copied As Boolean,
                                     Optional ByVal sDestRelativeARFilePath As String = Nothing,
                                     Optional ByRef sARFile As String = Nothing,
                                     Optional ByVal bCopyOnlyIfNewer As Boolean = False
                                     ) As String
            If Not Me.DataSource.canCopyFile Then Return String.Empty
            oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATE, NameOf(CopyPreviewToArchiv), sFileName)
            oTrace.Trace(NameOf(CopyPreviewToArchiv), "Dest=" & sDestRelativeARFilePath.RANoNothing)
            oTrace.Trace(NameOf(CopyPreviewToArchiv), "sARFile=" & sARFile.RANoNothing)

            Dim sARPreviewFile As String = String.Empty
            Try
                sARPreviewFile = Me.CopyToArchiv(sFileName, copied, sDestRelativeARFilePath, sARFile, bCopyOnlyIfNewer)

                Return sARPreviewFile
            Catch ex As Exception
                ErrorMessage(ex, True)
                Throw ex
            Finally
                oTrace.Trace(common.contracts.XPtraceSysDebug.DELEGATEX, NameOf(CopyPreviewToArchiv), sARPreviewFile)
            End Try
        End Function

        ''' <summary>
        ''' An empty archive name falls back to the current main file name. Any other name is
        ''' lower-cased and resolved to an absolute path.
        ''' </summary>
        Private Sub SaveDDInArchiv(sARDateiname As String, sARPreviewFile As String)
            If String.IsNullOrEmpty(sARDateiname) Then
                sARDateiname = Me.Dateiname
            Else
                sARDateiname = m_DataSource.GetFilePath(sARDateiname.ToLower, "", True, "")
            End If

            ' For the preview, Nothing selects the main file name, an empty string keeps the
            ' current preview, and any other value is lower-cased and resolved.
            If sARPreviewFile Is Nothing Then
                sARPreviewFile = Me.Dateiname
            ElseIf sARPreviewFile.IsEmpty Then
                sARPreviewFile = Me.DateinameDruck
            Else
                sARPreviewFile = m_DataSource.GetFilePath(sARPreviewFile.ToLower, "", True, "")
            End If

            ' The document is changed and saved only when the archive file exists and the source
            ' is DD or text. Setting Quelle and Dateiname each runs GetDD again.
            If Me.m_DataSource.FileExists(sARDateiname) AndAlso Me.IsQuelleDDOrText Then
                Me.Quelle = CType(Me.GetArchivQuelleIfArchived, EnumQuelle)
                Me.Dateiname = sARDateiname
                Me.DateinameDruck = sARPreviewFile

                Me.Save()
            End If

        End Sub

        Friend Function GetTextverarbeitungFromQuelle(eQuelle As EnumQuelle) As Textverarbeitung
            ' Converts to the base enum by value before calling the base implementation.
            Return MyBase.GetTextverarbeitungFromQuelle(CType(eQuelle, DMSDocumentFields.EnumQuelle))
        End Function
#End Region ' Dokumentenablage Copy To Archiv

#Region "Events"
        ''' <summary>
        ''' InstanceModified inform PreviewWindow to show/don't show notification
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnDocumentAdded(sender As Object, e As DMSDocumentEventArgs)
            ' Raises the event with the sender that was passed in, which need not be this
            ' instance. Subclasses can override to add handling.
            RaiseEvent DMSDocumentAdded(sender, e)
        End Sub

        ''' <summary>
        ''' InstanceModified inform PreviewWindow to show/don't show notification
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnDocumentDeleted(sender As Object, e As DMSDocumentEventArgs)
            RaiseEvent DMSDocumentDeleted(sender, e)
        End Sub

#End Region ' Events

#Region "Hilfs-Funktion extern  Interface To DMS"
        ''' <summary>
        ''' Bestimmt den Dokumentenpfad für ein neues Printfile (Preview)
        ''' </summary>
        Private Function BestimmeNextDDpfad(Druckdateiformat As String) As String
            ' Builds a candidate preview path under the pool path's "D" folder, but returns only
            ' "D" followed by the number read from RADat(47). For example, a setting of "12"
            ' returns "D12".
            Try
                Dim bCreateDateDir As Boolean
                Dim sNextDDPfad As String
                Dim sNextDDString As String
                'Abfrage, ob Verzeichnisdateistrukur des Poolpath mit Datum bzw. mit Mandantennummer erweitert werden soll
                bCreateDateDir = RARuntime.Instance.RADat(280).Contains("J")
                sNextDDPfad = Path.Combine(RANoNothing(m_DataSource.PoolPath), "D")
                Dim sNextMax As String = Math.Max(RAToInteger(RARuntime.Instance.RADat(47).Trim, 0), 1).ToString
                sNextDDString = "D"
                Do
                    'Maximale Preview-Nummer holen -> problematisch, wenn gleichzeitig mehrere Benutzer runterfahren
                    sNextMax = RARuntime.Instance.RADat(47).Trim
                    ' Without central storage, the user number is inserted as a folder, giving
                    ' PoolPath\D<user>\D12 in lower case for user 5 and number 12 written as
                    ' ...\d5\d12.
                    If Not Main.Settings.ZentraleDDSpeicherung Then
                        'Besteht Datumsunterordner, dann lieber für jeden Benutzer getrennt ablegen
                        sNextDDPfad &= RARuntime.Instance.RABenutzer.lNummer
                        sNextDDString = sNextDDString & Path.Combine(RARuntime.Instance.RABenutzer.lNummer.ToString, "D") & sNextMax
                    Else
                        sNextDDString = sNextDDString & Path.DirectorySeparatorChar & "D" & sNextMax
                    End If
                    sNextDDPfad = Path.Combine(sNextDDPfad, "D") & sNextMax
                    sNextDDPfad = sNextDDPfad.ToLower
                    If bCreateDateDir Then
                        ' The loop repeats while a file with that name and the given print-file
                        ' format exists. Each pass re-reads the number from the setting.
                        bCreateDateDir = RARuntime.Instance.RAFileExist(sNextDDPfad & "." & Druckdateiformat) <> 0
                    End If
                Loop While bCreateDateDir ' Wird erhöht, falls Datei mit max. Nummer schon existiert
                Return "D" & sNextMax
            Catch ex As Exception
                ' On any error a message box is shown and an empty string is returned instead of
                ' throwing.
                ErrorMessageWithMessagebox(ex)
                Return String.Empty
            End Try

        End Function

        Private Sub SetNewPreviewForDD(sNewPreviewFile As String)
            'Damit sich der Status des Dokuments ändert
            If Not Main.Settings.IsReadOnlyUser Then
                ' Read-only users change nothing. For the others, draft text sources move to the
                ' matching draft PDF+text type, and archived Word moves to final PDF+text. The
                ' remaining listed cases keep their source type.
                Select Case Me.Quelle
                    Case EnumQuelle.Word_Entwurf_Text, EnumQuelle.Word_Entwurf_PDF_Text 'vorher FromDD
                        ' Preview wird beim Importing neu erzeugt, daher nur noch Quelle ändern
                        Me.Quelle = EnumQuelle.Word_Entwurf_PDF_Text
                    Case EnumQuelle.KTV_Entwurf_Text, EnumQuelle.KTV_Entwurf_PDF_Text
                        Me.Quelle = EnumQuelle.KTV_Entwurf_PDF_Text
                    Case EnumQuelle.Word_Archiviert, EnumQuelle.Word_Endfassung_PDF_Text
                        Me.Quelle = EnumQuelle.Word_Endfassung_PDF_Text
                    Case EnumQuelle.Word_Entwurf_PDF
                    Case EnumQuelle.KTV_Entwurf_PDF
                    Case EnumQuelle.Word_Archiviert + EnumQuelle.Word_Entwurf_Text
                    Case EnumQuelle.KTV_Archiviert + EnumQuelle.KTV_Entwurf_PDF_Text
                    Case EnumQuelle.KTV_Endfassung_PDF_Text

                End Select

                ' The new preview is set after the source type, so IsQuelleDDOrText below sees the
                ' updated type.
                Me.DateinameDruck = sNewPreviewFile
                If Me.IsQuelleDDOrText AndAlso Not String.IsNullOrEmpty(Me.DateinameDruck) Then
                    ' The main file's UTC write time is converted to local time. Dokumentdatum
                    ' only moves forward: it is replaced only when the file is newer by more than
                    ' zero seconds.
                    Dim dateMod As DateTime = TimeZoneInfo.ConvertTimeFromUtc(Me.m_DataSource.GetLastWriteTimeUtc(Me.Dateiname), TimeZoneInfo.Local)
                    If (dateMod - Me.Dokumentdatum).TotalSeconds > 0 Then
                        Me.Dokumentdatum = dateMod
                    End If
                End If
                ' The preview update is applied first, and only afterwards is the original checked
                ' for deletion.
                Me.updateDocumentAfterPreviewOP(Me, True)
                Me.deleteOriginalIfNecessary(False)

            End If
        End Sub


#End Region ' Hilfs-Funktion extern  Interface To DMS

        ''' <summary>
        ''' Maps a participant kind to a recipient kind. Courts, authorities, bailiffs, tax offices
        ''' and enforcement courts all become Gericht, and the opponent's lawyer counts as Gegner.
        ''' </summary>
        Public Shared Function RABeteiligterToEmpfaengerArt(eBetArt As galvolin.stm.RABeteiligtenArt) As EmpfaengerArt
            Select Case eBetArt
                Case galvolin.stm.RABeteiligtenArt.Gegner, galvolin.stm.RABeteiligtenArt.GegnerRA
                    Return EmpfaengerArt.Gegner
                Case galvolin.stm.RABeteiligtenArt.Mandant
                    Return EmpfaengerArt.Mandant
                Case galvolin.stm.RABeteiligtenArt.Gerichtsvollzieher, galvolin.stm.RABeteiligtenArt.Behoerde, galvolin.stm.RABeteiligtenArt.Finanzamt, galvolin.stm.RABeteiligtenArt.Vollstreckungsgericht, galvolin.stm.RABeteiligtenArt.Gericht
                    Return EmpfaengerArt.Gericht
                ' Checked after the named kinds, so any value of zero or less maps to Unbekannt,
                ' and any other positive value not listed maps to Sonstige.
                Case Is <= 0
                    Return EmpfaengerArt.Unbekannt
                Case Else
                    Return EmpfaengerArt.Sonstige
            End Select
        End Function

    End Class
End Namespace
