' Defines the eEB status values with their tooltip texts and colours, and uses them to decide
' whether a DMS document triggers PDF creation and gets a status stamp, and to write that stamp
' into the PDF. Alongside sit the serializable callback base types, two factories that rebuild
' document save callbacks from queued XML files, and a callback that records a file-archive update
' request as an XML file under the archive's requests folder. The lookup tables are filled once by
' the shared constructor. The decision and stamping methods read the status from the tagged value
' beaeebstatus through Val, so a non-numeric tag reads as 0. Each factory pairs a file extension
' with a name so callers can match it to queued files before calling CreateInstance.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.types
Imports galvolin.bu.dms.Callback
Imports galvolin.common.out
Imports galvolin.bu.dms.Data.DataSources
Imports talrevik.bu.dms.CollectiveDocument.Data.DataSources
Imports System.IO

Namespace Data


    ''' <summary>
    ''' Holds shared, read-only lookups from eEB status to tooltip text and colour, plus the PDF
    ''' trigger and stamping logic built on them; nothing here is per instance.
    ''' </summary>
    Class CbeAeEBInfo
#Region "Member"
        ''' <summary>
        ''' Der Status einer eEB Struktur
        ''' </summary>
        ''' <remarks></remarks>
        Enum EEBStatus
            ''' <summary>
            ''' Unbekannt lies outside 1..9 and has no entry in either table, so its tooltip is an
            ''' empty string and its colour Color.Empty.
            ''' </summary>
            Unbekannt = 999
            Vorbereitet = 1
            Angefordert = 2
            Ausstehend = 3 '(ich bin angefordert vom Gericht)
            Erteilt = 4 '(meine Anforderung wurde bestätigt)
            Abgelehnt = 5
            AngenommenGesendet = 6
            AbgelehntGesendet = 7
            BestaetigtEmpfangen = 8
            AbgelehntEmpfangen = 9
        End Enum
        ''' <summary>
        ''' Read once during type initialisation from the runtime module list; later changes to that
        ''' list are not picked up.
        ''' </summary>
        Private Shared _bApplyEEBStamp As Boolean
        ''' <summary>
        ''' Filled by initEEBInfoDic with one text per status 1 to 9; getEEBToolTip falls back to an
        ''' empty string for anything else.
        ''' </summary>
        Private Shared TheDicEEBInfoTT As Dictionary(Of CbeAeEBInfo.EEBStatus, String) = Nothing
        ''' <summary>
        ''' Filled together with the text table; the null test on this field decides whether
        ''' initialisation still has to run.
        ''' </summary>
        Private Shared TheDicEEBInfoColors As Dictionary(Of CbeAeEBInfo.EEBStatus, System.Drawing.Color) = Nothing
#End Region

#Region "Properties"
        Public Shared ReadOnly Property shouldApplyEEBStamp() As Boolean
            Get
                Return _bApplyEEBStamp
            End Get
        End Property
#End Region
#Region "Construction"
        ''' <summary>
        ''' Runs before the first use of any shared member, so the getters never see Nothing tables.
        ''' </summary>
        Shared Sub New()
            initEEBInfoDic()
        End Sub
#End Region
#Region "Functions"
        Private Shared Sub initEEBInfoDic()
            ' Guarded on the colour table, so a repeated call leaves the already-built tables and
            ' flag unchanged.
            If TheDicEEBInfoColors Is Nothing Then
                _bApplyEEBStamp = RARuntime.Instance.RADat(RADatEnum.PackageAdditionsModules).Contains("eebstp")
                TheDicEEBInfoTT = New Dictionary(Of EEBStatus, String)
                If TheDicEEBInfoTT.Count = 0 Then
                    With TheDicEEBInfoTT
                        ' Vorbereitet and Angefordert share one text, as do
                        ' Erteilt/AngenommenGesendet and Abgelehnt/AbgelehntGesendet; the same
                        ' text is also the stamp text.
                        .Add(EEBStatus.Vorbereitet, "Eigene eEB Anforderung")
                        .Add(EEBStatus.Angefordert, "Eigene eEB Anforderung")
                        .Add(EEBStatus.Ausstehend, "Fremde eEB Anforderung")
                        .Add(EEBStatus.Erteilt, "Fremde eEB Anforderung bestätigt")
                        .Add(EEBStatus.Abgelehnt, "Fremde eEB Anforderung abgelehnt")
                        .Add(EEBStatus.AngenommenGesendet, "Fremde eEB Anforderung bestätigt")
                        .Add(EEBStatus.AbgelehntGesendet, "Fremde eEB Anforderung abgelehnt")
                        .Add(EEBStatus.BestaetigtEmpfangen, "Eigene eEB Anforderung bestätigt")
                        .Add(EEBStatus.AbgelehntEmpfangen, "Eigene eEB Anforderung abgeleht")
                    End With
                End If

                TheDicEEBInfoColors = New Dictionary(Of EEBStatus, System.Drawing.Color)
                If TheDicEEBInfoColors.Count = 0 Then
                    With TheDicEEBInfoColors
                        ' One Color variable is reassigned per group, so statuses in the same
                        ' group get equal colours.
                        Dim oColor As System.Drawing.Color
                        ' blau
                        oColor = System.Drawing.Color.FromArgb(121, 204, 232)
                        .Add(EEBStatus.Vorbereitet, oColor)
                        .Add(EEBStatus.Angefordert, oColor)

                        ' rot
                        oColor = System.Drawing.Color.FromArgb(202, 76, 54)
                        .Add(EEBStatus.Ausstehend, oColor)

                        ' dunkelgrau
                        oColor = System.Drawing.Color.FromArgb(107, 107, 107)
                        .Add(EEBStatus.Erteilt, oColor)
                        .Add(EEBStatus.Abgelehnt, oColor)
                        .Add(EEBStatus.AngenommenGesendet, oColor)
                        .Add(EEBStatus.AbgelehntGesendet, oColor)

                        ' dunkelblau
                        oColor = System.Drawing.Color.FromArgb(0, 128, 182)
                        .Add(EEBStatus.BestaetigtEmpfangen, oColor)
                        .Add(EEBStatus.AbgelehntEmpfangen, oColor)
                    End With
                End If
            End If
        End Sub
        ''' <summary>
        ''' A status without an entry, such as Unbekannt or a Val result of 0, yields an empty
        ''' string instead of throwing.
        ''' </summary>
        Public Overloads Shared Function getEEBToolTip(ByVal status As EEBStatus) As String
            Dim sTT As String = String.Empty
            If TheDicEEBInfoTT.ContainsKey(status) Then
                sTT = TheDicEEBInfoTT.Item(status)
            End If
            Return sTT
        End Function
        ''' <summary>
        ''' Returns Color.Empty for unknown statuses; the stamp code also uses this value as font
        ''' and border colour.
        ''' </summary>
        Public Overloads Shared Function getEEBBackColor(ByVal status As EEBStatus) As System.Drawing.Color
            Dim oColor As System.Drawing.Color = System.Drawing.Color.Empty
            If TheDicEEBInfoColors.ContainsKey(status) Then
                oColor = TheDicEEBInfoColors.Item(status)
            End If
            Return oColor
        End Function
        ''' <summary>
        ''' Jede Beae bearbeitbare Abruf oder Anforderung wird in das PDFArchiv während der Konvertierung gespeichert
        ''' Der Record im PDFArchiv bleibt very long living und wird auch bei DMS Reorganisation nicht reorganisiert.
        ''' nur wenn der Abruf/Anforderung im DMS reorganisiert wird, findet eine Synchronisation der Daten mit
        ''' PDFArchiv statt. 
        ''' </summary>
        ''' <param name="dmsdoc"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function shouldTriggerPDFCreation(ByVal dmsdoc As DMSDocumentFields) As Boolean
            ' Example: tag "1" gives lState 1, which fails the strict greater-than test, so only
            ' an Eingang_beA_KSW source triggers; tag "4" triggers; a non-numeric tag gives 0 and
            ' does not. With the stamp flag off, nothing triggers.
            Dim bTrigger As Boolean = False
            Try
                If shouldApplyEEBStamp Then
                    Dim lState As Integer = Val(dmsdoc.taggedAppStringValue("beaeebstatus"))
                    If dmsdoc.Quelle = DMSDocumentFields.EnumQuelle.Eingang_beA_KSW OrElse (lState > EEBStatus.Vorbereitet AndAlso lState <= EEBStatus.AbgelehntEmpfangen) Then
                        bTrigger = True
                    End If
                End If
            Catch ex As Exception
                ' Any failure is reported with the record ID and the method returns False.
                ErrorMessage(ex, dmsdoc.RecordID.ToString)
            End Try
            Return bTrigger
        End Function
        ''' <summary>
        ''' Unlike shouldTriggerPDFCreation, this includes status 1 and ignores the document source,
        ''' so tag "1" is stamped without triggering creation by itself. Errors are reported and
        ''' yield False.
        ''' </summary>
        Public Shared Function shouldSetStampOnPDF(ByVal dmsdoc As DMSDocumentFields) As Boolean
            Try
                If shouldApplyEEBStamp Then
                    Dim status As Integer = Val(dmsdoc.taggedAppStringValue("beaeebstatus"))
                    If status >= EEBStatus.Vorbereitet AndAlso status <= EEBStatus.AbgelehntEmpfangen Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                ErrorMessage(ex, dmsdoc.RecordID.ToString)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Legt den Text aus der Tooltip als Stempel auf die PDF
        ''' </summary>
        ''' <param name="dmsdoc"></param>
        ''' <param name="sFile"></param>
        ''' <param name="xpos"></param>
        ''' <param name="ypos"></param>
        ''' <remarks></remarks>
        Public Shared Sub setStampOnPDF(ByVal dmsdoc As DMSDocumentFields, sFile As String, ByVal xpos As Integer, ByVal ypos As Integer)
            ' The marker test picks between the IPDFStamp path and the PDFTronLib text-stamp path.
            ' Both replace sFile in place with the stamped file; if a step fails before the
            ' replace, the error is reported and sFile keeps its old content.
            If RARuntime.Instance.RADat(RADatEnum.EWF_Beschreibung).Contains("#45044") Then ' Stempel Funktion aus talrevik.out.Stamps zu benutzen
                ' Saving to a separate temp file keeps sFile intact until a stamped result exists.
                Dim sFileTarget As String = galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "EEB")
                Try
                    Using pdf As IExistingPDFFileDocument = galvolin.common.out.GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                        pdf.Open(sFile)
                        ' If the opened document does not support IPDFStamp, nothing is saved and
                        ' sFile stays unchanged.
                        Dim stamp = TryCast(pdf, galvolin.common.out.Stamp.IPDFStamp)
                        If stamp IsNot Nothing Then
                            setStampOnPDF(stamp, dmsdoc, xpos, ypos)
                            pdf.Save(sFileTarget)
                            ' The original is deleted before the move because File.Move throws
                            ' when the target already exists.
                            If File.Exists(sFileTarget) Then
                                ' destination kill and move :
                                galvolin.common.out.General.FileSystem.KillFile(sFile, False)
                                File.Move(sFileTarget, sFile)
                            End If
                        End If

                    End Using
                Catch ex As Exception
                    ErrorMessage(ex, sFile)
                Finally
                    ' After a successful move the temp file no longer exists, so this only removes
                    ' leftovers from a failed save or move.
                    If File.Exists(sFileTarget) Then
                        galvolin.common.out.General.FileSystem.KillFile(sFileTarget, False)
                    End If
                End Try
            Else
                Try
                    ' The Val result is converted to the enum implicitly; values outside 1..9 give
                    ' an empty text and Color.Empty.
                    Dim status As EEBStatus = Val(dmsdoc.taggedAppStringValue("beaeebstatus"))
                    Dim sTextname As String = String.Empty
                    Dim stamp As New galvolin.tvp.PDFTronLib.StampStyle
                    With stamp
                        .FontSize = 10
                        .Text = getEEBToolTip(status)
                        .TopMargin = 0.8
                        .BorderMargin = 0.8
                        .FontName = "Arial"
                        .FontStyle = 1
                        .FontColor = getEEBBackColor(status)
                        .Border = True
                        .BorderColor = .FontColor
                    End With
                    ' CreateTextStamp returns the path of the file that is then copied over sFile;
                    ' an empty result ends the method and leaves sFile untouched.
                    sTextname = galvolin.tvp.PDFTronLib.CreateTextStamp(sFile, stamp)
                    If sTextname = String.Empty Then
                        Exit Sub
                    End If
                    ' Deletes the original, copies with overwrite, then removes the intermediate
                    ' file so only sFile remains.
                    galvolin.common.out.General.FileSystem.KillFile(sFile, False)
                    File.Copy(sTextname, sFile, True)
                    galvolin.common.out.General.FileSystem.KillFile(sTextname, False)
                Catch ex As Exception
                    ErrorMessage(ex, sFile)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Builds the same text, font and border settings as the PDFTronLib branch and passes them
        ''' to the stamper; saving is left to the caller, as the public overload does with pdf.Save.
        ''' </summary>
        Friend Shared Sub setStampOnPDF(ByVal stamper As galvolin.common.out.Stamp.IPDFStamp, ByVal dmsdoc As DMSDocumentFields, ByVal xpos As Integer, ByVal ypos As Integer)
            Dim status As EEBStatus = Val(dmsdoc.taggedAppStringValue("beaeebstatus"))
            Dim sTextname As String = String.Empty
            Dim stamp As New galvolin.common.out.Stamp.StampStyle
            With stamp
                .FontSize = 10
                .Text = getEEBToolTip(status)
                .TopMargin = 0.8
                .BorderMargin = 0.8
                .FontName = "Arial"
                .FontStyle = 1
                .FontColor = getEEBBackColor(status)
                .Border = True
                .BorderColor = .FontColor
            End With
            stamper.AddTextStamp(stamp)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Abstract base for serializable callbacks. XmlInclude tells the XML serializer that
    ''' DMSDocumentFields may appear where this type is declared.
    ''' </summary>
    <Serializable(),
        XmlInclude(GetType(DMSDocumentFields))>
    Public MustInherit Class DataSourceCallBack
        Implements ICallback


#Region "Members"
        ''' <summary>
        ''' Created lazily by AddFile2Delete; stays Nothing when no file was registered, which
        ''' CleanUp checks for.
        ''' </summary>
        Protected _filestodelete As LinkedList(Of String)
#End Region

#Region "Construction"
        ''' <summary>
        ''' Each instance starts with a fresh CallBackCreator.
        ''' </summary>
        Public Sub New()
            CallBackCreator = New CallBackCreator
        End Sub
#End Region

#Region "Implementation of ICallback"
        Public Overridable Property FileName As String Implements ICallback.FileName

        Public Overridable Property CallBackCreator As CallBackCreator Implements ICallback.CallBackCreator

        Public MustOverride ReadOnly Property ID As String Implements ICallback.ID

        Public Overridable Property FileExtension As String Implements ICallback.FileExtension

        Public MustOverride Function Invoke() As Boolean Implements ICallback.Invoke

        Public Overridable Sub Serialize(ByVal file As String) Implements ICallback.Serialize
            ' Serializes with DataSourceCallBack as the declared type for every subclass that does
            ' not override this.
            XMLFileSerialization.SerializeType(Of DataSourceCallBack)(Me, file)
        End Sub
#End Region

#Region "Functions"
        Public Sub AddFile2Delete(ByVal file As String)
            If _filestodelete Is Nothing Then
                _filestodelete = New LinkedList(Of String)
            End If
            _filestodelete.AddLast(file)
        End Sub

        ''' <summary>
        ''' Deletes the registered paths in insertion order; the list is not emptied, so a second
        ''' call tries the same deletions again.
        ''' </summary>
        Public Overridable Sub CleanUp() Implements ICallback.CleanUp
            If _filestodelete IsNot Nothing Then
                For Each sFile As String In _filestodelete
                    MyFile.KillFile(sFile, False)
                Next
            End If
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Base for callbacks that carry one document's fields.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class DMSDocumentCallBack
        Inherits DataSourceCallBack

#Region "Properties"

        Public Overridable Property DMSDocumentFields As DMSDocumentFields
#End Region

#Region "FileExtension Hide fur Veröffentlichung"
        ''' <summary>
        ''' Overridden only to add XmlIgnore, so the extension is left out of this callback's XML;
        ''' get and set still go straight to the base property.
        ''' </summary>
        <XmlIgnore()> Public Overrides Property FileExtension As String
            Get
                Return MyBase.FileExtension
            End Get
            Set(ByVal value As String)
                MyBase.FileExtension = value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Matched by the .dmsdocxm2 extension and the DMSDocument_Save name with Old appended; queued
    ''' file names containing '@' yield Nothing here.
    ''' </summary>
    Friend Class DMSDocumentSaveCallBackFactory
        Implements ICallBackFactory

        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentSaveCallBack
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            If filename.Contains("@") Then
                Return Nothing
            Else
                ' The document fields come from the queued file itself and are bound together with
                ' its path.
                Dim fields As DMSDocumentFields = XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(filename)
                Return New DMSDocumentSaveCallBack With
                {
                    .FileName = filename,
                    .DMSDocumentFields = fields
                }
            End If
        End Function

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return DMSDocumentDataSourceBase.SpecialImplementations.DMSDocument_Save.ToString + "Old"
            End Get
        End Property

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".dmsdocxm2"
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Uses the plain DMSDocument_Save name and the .dmsdocxml extension. A '@' in the queued file
    ''' name marks an attachment, which is bound to its parent document.
    ''' </summary>
    Friend Class DMSDocumentSaveOlderVersionCallBackFactory
        Implements ICallBackFactory

        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentSaveCallBackOlderVersion()
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim ContainAt As Boolean = filename.Contains("@")

            ' The fields are read before branching, so an unreadable file fails for both kinds.
            Dim fields As DMSDocumentFields = XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(filename)
            If ContainAt Then
                Dim parentDoc As DMSDocumentFields = GetParentRecordID(fields)
                If parentDoc IsNot Nothing Then
                    Return New DMSDocumentSaveAttachmentCallBackOlderVersion() With
                    {
                        .FileName = filename,
                        .DMSDocumentFields = fields,
                        .ParentDoc = parentDoc
                    }
                Else
                    ' If no parent is found, no callback is created for the attachment.
                    Return Nothing
                End If
            Else
                Return New DMSDocumentSaveCallBackOlderVersion() With
                {
                    .FileName = filename,
                    .DMSDocumentFields = fields
                }
            End If
        End Function
        Private Function GetParentRecordID(ByVal doc As DMSDocumentFields) As DMSDocumentFields
            Dim doctarget As String = Path.GetFileNameWithoutExtension(doc.Dateiname)
            doctarget = doctarget.Substring(0, doctarget.IndexOf("@")).ToLower
            If (Not String.IsNullOrEmpty(doctarget)) AndAlso doctarget.StartsWith("n", StringComparison.CurrentCultureIgnoreCase) Then
                Using dmslist As New DMSDocumentList
                    ' Including deleted documents means a parent that has since been deleted can
                    ' still be returned.
                    dmslist.DataSource.Modeflags = DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs
                    If dmslist.QueryDocuments(doc.Akte) > 0 Then
                        For Each dmsdoc As DMSDocumentFields In dmslist
                            If Path.GetFileNameWithoutExtension(dmsdoc.DateinameOrg).StartsWith(doctarget, StringComparison.CurrentCultureIgnoreCase) Then
                                ' Returning from inside Using still disposes the document list.
                                Return dmsdoc
                            End If
                        Next
                    End If
                End Using
            End If
            Return Nothing
        End Function
        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return DMSDocumentDataSourceBase.SpecialImplementations.DMSDocument_Save.ToString
            End Get
        End Property

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".dmsdocxml"
            End Get
        End Property
    End Class
End Namespace

Namespace Data

    ''' <summary>
    ''' Serializable request that names one Akte by pool, year, number and sub-file. It writes
    ''' itself as XML but cannot run itself.
    ''' </summary>
    <Serializable()>
    Public Class AktenZipCallback
        Implements ICallback
        ''' <summary>
        ''' The shared Serialize replaces this wholesale, so the pool the constructor set applies
        ''' only to the default instance.
        ''' </summary>
        Protected _Akte As Aktennummer = New Aktennummer()

#Region "Properties"
        Public Property ShortDatenpool As String
            Get
                Return _Akte.ShortDatenpool
            End Get
            Set(value As String)
                ' A null or empty pool is stored as "\" instead of being left empty.
                If String.IsNullOrEmpty(value) Then
                    value = "\"
                End If
                _Akte.Datenpool = value
            End Set
        End Property

        Public Property Aktennummer As String
            Get
                Return _Akte.Akte(False)
            End Get
            Set(value As String)
                _Akte.Akte(False) = value
            End Set
        End Property

#End Region

        Sub CleanUp() Implements ICallback.CleanUp
        End Sub

        Property CallBackCreator As CallBackCreator Implements ICallback.CallBackCreator
        Property FileExtension As String Implements ICallback.FileExtension
        Property FileName As String Implements ICallback.FileName
        ''' <summary>
        ''' Example: pool "\P1\", Nummer 42, UnterAkte 3 gives
        ''' "UpdateAkteZ.P1.&lt;Jahrgang4&gt;.000042.003". One leading and one trailing separator
        ''' are trimmed; an empty pool drops its segment. The ID plus the extension forms the
        ''' request file name.
        ''' </summary>
        ReadOnly Property ID As String Implements ICallback.ID
            Get

                Dim sPool As String = _Akte.ShortDatenpool
                If sPool.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                    sPool = sPool.Substring(1)
                End If
                If sPool.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                    sPool = sPool.Substring(0, sPool.Length - 1)
                End If

                If String.IsNullOrEmpty(sPool.TrimStart) Then
                    Return String.Format("UpdateAkteZ.{1}.{2:000000}.{3:000}", sPool, _Akte.Jahrgang4, _Akte.Nummer, _Akte.UnterAkte)
                Else
                    Return String.Format("UpdateAkteZ.{0}.{1}.{2:000000}.{3:000}", sPool, _Akte.Jahrgang4, _Akte.Nummer, _Akte.UnterAkte)
                End If
            End Get
        End Property

        Public Overridable Function Invoke() As Boolean Implements ICallback.Invoke

            ' Calling Invoke on this type always throws; only a subclass that overrides it can be
            ' run.
            Throw New NotSupportedException("Die Klasse Data.AktenZipCallback dient nur der Serialisierung und ist eine Basis der Klasse AktenZipCallback aus der applogic.dll ")

        End Function

        Public Overridable Sub Serialize(file As String) Implements ICallback.Serialize
            ' Serializes with AktenZipCallback as the declared type.
            XMLFileSerialization.SerializeType(Of AktenZipCallback)(Me, file)
        End Sub
        ''' <summary>
        ''' Only when both gates pass, it writes
        ''' &lt;DMSArchivPath&gt;/&lt;DataArchivRelativeSubDir&gt;/requests/&lt;ID&gt;.aktenzip,
        ''' creating the folder if it is missing; the data source is disposed afterwards.
        ''' </summary>
        Public Shared Sub Serialize(ByVal Aktennummer As Aktennummer)
            If ShouldSerialize() AndAlso ShouldProcess(Aktennummer) Then
                Dim MyZipCallBack As Data.AktenZipCallback = New Data.AktenZipCallback
                MyZipCallBack._Akte = Aktennummer

                Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    Dim file As String = StringExtensions.CombinePath(StringExtensions.CombinePath(StringExtensions.CombinePath(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "requests"), MyZipCallBack.ID & MyZipCallBack.FileExtension)
                    Dim dir As String = System.IO.Path.GetDirectoryName(file)
                    If Not IO.Directory.Exists(dir) Then
                        IO.Directory.CreateDirectory(dir)
                    End If
                    MyZipCallBack.Serialize(file)
                End Using

            End If
        End Sub

#Region "Functions"
        ''' <summary>
        ''' Sets the extension to .aktenzip and takes the short pool from the runtime's pool path.
        ''' </summary>
        Public Sub New()
            CallBackCreator = New CallBackCreator
            FileExtension = Extension
            ShortDatenpool = Main.GetShortPool(RARuntime.Instance.RAPlatz.sPoolPath)
        End Sub
#End Region
        Public Const Extension As String = ".aktenzip"
#Region "Functions"

        ''' <summary>
        ''' Read once at type initialisation.
        ''' </summary>
        Private Shared ReorgExecutedBefore As Boolean = DMSSettings.ReorgExecutedBefore

        ''' <summary>
        ''' Returns False, so the shared Serialize never writes a request.
        ''' </summary>
        Public Shared Function ShouldSerialize() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' An Akte counts as locked when a lock file exists in its pool folder. With Nummer 42 and
        ''' UnterAkte 0 the name is "42-&lt;Jahrgang2&gt;.lck"; with UnterAkte 3 it is
        ''' "42-&lt;Jahrgang2&gt;-3.lck", unpadded. A locked Akte is traced and returns False.
        ''' </summary>
        Public Shared Function ShouldProcess(ByVal akte As Data.Aktennummer) As Boolean
            Dim sFormatLck As String
            Dim bShould As Boolean
            If akte.UnterAkte > 0 Then
                sFormatLck = "{0}-{1}-{2}.lck"
            Else
                sFormatLck = "{0}-{1}.lck"
            End If
            bShould = Not System.IO.File.Exists(StringExtensions.CombinePath(akte.PoolPath, String.Format(sFormatLck, akte.Nummer, akte.Jahrgang2, akte.UnterAkte)))
            If Not bShould Then
                Extensions.Trace(Tools.clsDebug(), "ShouldProcess", String.Format("Akte {0} Pool {1} ist gesperrt", akte.ToString, akte.PoolPath))
            End If
            Return bShould
        End Function

#End Region
    End Class


End Namespace
