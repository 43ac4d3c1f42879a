' Extends the DMS document with the attachment model, the enums for delete, copy, save and
' attribute-file modes, and the import logic that merges duplicate documents. An import with a
' matching Bemerkung adopts an existing record of the same Akte and deletes the other matches
' together with their files. Before a PDF is handed on, setStampOnPDFIfNecessary can add a
' confidential stamp and a receipt stamp. It writes the stamped copy to a temp file and then swaps
' it in for the original. Further helpers prune older archive versions, report file sizes and
' start audio or COM actions through reflection wrappers.
Imports talrevik.common.custom
Imports talrevik.business.textverarbeitung.global
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.out.Stamp
Imports galvolin.common.ramain
Imports galvolin.common.Data
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Data
    Partial Public Class DMSDocument
        Inherits DMSDocumentFields
        Implements IDisposable

        ''' <summary>
        ''' One attached file of a document, with its remark, selection state and an optional set of
        ''' attribute files, held in a lazily created DMSDocumentFields.
        ''' </summary>
        <Browsable(False)>
        Public Class Attachment
            Implements INotifyPropertyChanged

            Public Enum eAttachments
                eAttDefault
                eAttSigniert
                eAttSignierDatei
            End Enum

            Private _FileName As String
            Private _Bemerkung As String
            Private _SignatureAttachment As Attachment
            Private _FileType As eAttachments
            Private _Order As Integer
            Private _Fulltext As String
            Private _Selected As Boolean
            Private _OriginalValue As String


            ' add an attribute file to the attachment
            Private _DMSDocFields As DMSDocumentFields


            ''' <summary>
            ''' A new attachment starts selected, typed as eAttDefault and with no attribute fields.
            ''' </summary>
            Public Sub New()
                _FileName = String.Empty
                _Bemerkung = String.Empty
                _SignatureAttachment = Nothing
                _FileType = eAttachments.eAttDefault
                _Fulltext = Nothing
                _Selected = True
                _OriginalValue = Nothing
                _DMSDocFields = Nothing
            End Sub

            ''' <summary>
            ''' Copies another attachment. DMSDocFields gets its own new DMSDocumentFields instance,
            ''' while SignatureAttachment is carried over as the same reference. Order is not taken
            ''' over and keeps its default of 0.
            ''' </summary>
            Public Sub New(att As Attachment)
                _FileName = String.Empty
                _Bemerkung = String.Empty
                _SignatureAttachment = Nothing
                _FileType = eAttachments.eAttDefault
                _Fulltext = Nothing
                _Selected = True
                _OriginalValue = Nothing
                _DMSDocFields = Nothing
                With att
                    _FileName = .FileName
                    _Bemerkung = .Bemerkung
                    _SignatureAttachment = .SignatureAttachment
                    _FileType = .FileType
                    _Fulltext = .Fulltext
                    _Selected = .Selected
                    _OriginalValue = .OriginalValue
                    If Not .DMSDocFields Is Nothing Then
                        _DMSDocFields = New DMSDocumentFields(.DMSDocFields)
                    End If
                End With
            End Sub

            Public Property FileName() As String
                Get
                    Return _FileName
                End Get
                Set(value As String)
                    _FileName = value
                End Set
            End Property

            Public Property Bemerkung() As String
                Get
                    Return _Bemerkung
                End Get
                Set(value As String)
                    _Bemerkung = value
                End Set
            End Property

            Friend Property SignatureAttachment() As Attachment
                Get
                    Return _SignatureAttachment
                End Get
                Set(value As Attachment)
                    _SignatureAttachment = value
                End Set
            End Property

            Public Property FileType() As eAttachments
                Get
                    Return _FileType
                End Get
                Set(value As eAttachments)
                    _FileType = value
                End Set
            End Property

            Friend Property Order() As Integer
                Get
                    Return _Order
                End Get
                Set(value As Integer)
                    _Order = value
                End Set
            End Property

            Public Property Fulltext() As String
                Get
                    Return _Fulltext
                End Get
                Set(value As String)
                    _Fulltext = value
                End Set
            End Property

            Public Property Selected As Boolean
                Get
                    Return _Selected
                End Get
                Set(value As Boolean)
                    ' PropertyChanged is raised only when the value really changes, so setting the
                    ' same value twice notifies once.
                    If (_Selected <> value) Then
                        _Selected = value
                        OnPropertyChanged("Selected")
                    End If
                End Set
            End Property

            Friend Property OriginalValue As String
                Get
                    Return _OriginalValue
                End Get
                Set(value As String)
                    _OriginalValue = value
                End Set
            End Property

            Public Property DMSDocFields As DMSDocumentFields
                Get
                    Return _DMSDocFields
                End Get
                Set(value As DMSDocumentFields)
                    _DMSDocFields = value
                End Set
            End Property


#Region "INotifyPropertyChanged members"

            Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

            Private Sub OnPropertyChanged(ByVal propertyName As String)
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End Sub
#End Region ' INotifyPropertyChanged members


            ''' <summary>
            ''' Any type equal to 0 throws here, which covers eUnknown and its aliases Unknown and
            ''' None. On first use the field set is created and seeded with this attachment's
            ''' Bemerkung and FileName, then the file is registered with its type and the
            ''' auto-delete flag.
            ''' </summary>
            Public Sub addAttributeFile(ByVal eType As TAttributeFileType, ByVal sAttrFile As String, Optional ByVal bAutoDelete As Boolean = False)
                If eType = TAttributeFileType.eUnknown Then
                    Throw New InvalidOperationException(String.Format("{0}: Der Dateityp {1} wird derzeit nicht unterstützt.", "addAttributeFile", eType))
                End If

                If Me.DMSDocFields Is Nothing Then
                    Me.DMSDocFields = New DMSDocumentFields()

                    Me.DMSDocFields.Bemerkung = Me.Bemerkung
                    Me.DMSDocFields.Dateiname = Me.FileName
                End If

                Me.DMSDocFields.addAttributeFileTmp(sAttrFile, eType, bAutoDelete)
            End Sub

            ''' <summary>
            ''' Lets getAttributeFileType derive the type from the file. If that yields eUnknown,
            ''' the typed overload throws.
            ''' </summary>
            Public Sub addAttributeFile(ByVal sAttrFile As String, Optional ByVal bAutoDelete As Boolean = False)
                addAttributeFile(getAttributeFileType(sAttrFile), sAttrFile, bAutoDelete)
            End Sub

            ''' <summary>
            ''' Returns Nothing while no attribute file has ever been added, because DMSDocFields is
            ''' created only by addAttributeFile.
            ''' </summary>
            Public Function getAttributFile(ByVal eType As TAttributeFileType) As String
                If (Not Me.DMSDocFields Is Nothing) Then
                    Return Me.DMSDocFields.getAttributeFileTmp(eType)
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Reads as True only when a receipt-stamp XFDF file is registered. The setter stores
            ''' nothing; it only raises PropertyChanged so that bound views read the getter again.
            ''' </summary>
            Public Property AttributeFileReceiptStamp As Boolean
                Get
                    If Me.DMSDocFields Is Nothing Then Return False
                    Return Not String.IsNullOrEmpty(Me.DMSDocFields.getAttributeFileTmp(TAttributeFileType.eXFDF_ReceiptStamp))
                End Get
                Set(value As Boolean)
                    OnPropertyChanged("AttributeFileReceiptStamp")
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Plain holder for the parts of an attribute file name. eType defaults to eUnknown and
        ''' iVersion to 0.
        ''' </summary>
        Public Class TAttributeFileInfo
            Public sARBaseName As String = Nothing
            Public sOrgExt As String = Nothing
            Public eType As TAttributeFileType = TAttributeFileType.eUnknown
            Public iVersion As Integer = 0
        End Class

#Region "Generelle Funktionen für alle Einträge dieser Tabelle"

        ''' <summary>
        ''' Finally equals DBEintragUndDateiloeschen (2) and PredecessorAndSuccessor equals
        ''' DBEintragloeschen (1), so the aliases are interchangeable with those values.
        ''' </summary>
        Public Enum DeleteMode
            Archivieren = 0
            DBEintragloeschen = 1
            DBEintragUndDateiloeschen = 2
            Archivieren_UndDateiloeschen = 4
            Archivieren_UndBeibehalten = 3
            DDNurInDDV = 5
            ZusatzOption_DateiNICHTInsGeloeschtVerzeichnis = 10000
            ForOutsourceOnly = 10 'Wird nur für Outsource als Flag verwendet
            ' Names 045 uses: a final delete of entry and file; entry only (its caller removes it finally afterwards).
            [Finally] = DBEintragUndDateiloeschen
            PredecessorAndSuccessor = DBEintragloeschen
        End Enum

        Private Enum HowToDelete
            Keep
            MarkAsDeleted
            FinalDelete
            TypeChanged
        End Enum


        ''' <summary>Bits of the e-file save format (SaveFormatEAkte, EAkteDocumentType) the dialogs test.</summary>
        <Flags>
        Public Enum EnumSaveFormat
            ''' <summary>
            ''' SaveOnlyTifAndPDF sets both the Grafik and Pdf bits, so a test against it matches a
            ''' format carrying either bit.
            ''' </summary>
            doc_Saveas_TXT = EAkteDocumentType.Text
            doc_Saveas_PDF = EAkteDocumentType.Pdf
            SaveOnlyTifAndPDF = EAkteDocumentType.Grafik Or EAkteDocumentType.Pdf
        End Enum

        Public Enum FileCopyType
            ArchivFile = 0
            OrgFileCopy = 1
            OrgFileNonCopy = 2
            PDF = 3
            Preview = 4
            TIF = 5
            <Browsable(False)>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Original = 6
            PDF_NoNewCreation = 7
            PNG_Serie = 8
            PDF_NoUseOfExternalProgrammsIfPossible = 9
            PDF_WithNoDommyPDF = 10
            <Browsable(False)>
            <EditorBrowsable(EditorBrowsableState.Never)>
            PDF_WithNoDummyReorgSpecial = 11
            OrgFileCopy_WithSignature = 12
            PDF_WithAnnotations = 13
            PDF_PURE = 14
        End Enum

        ''' <summary>
        ''' Unknown and None share the value 0 with eUnknown. The signature variants p7s (40) and
        ''' p7m (400) are hidden from property grids.
        ''' </summary>
        Public Enum TAttributeFileType
            eUnknown = 0
            eXFDF = 1
            eXFDF_Private = 2
            eXFDF_ReceiptStamp = 3
            eSignature = 4
            <Browsable(False)>
            eSignature_p7s = 40
            <Browsable(False)>
            eSignature_p7m = 400
            ISRParameterFile = 5
            Unknown = eUnknown
            None = eUnknown
        End Enum


        ''' <summary>
        ''' Generic merge of matching documents. If this document has no RecordID yet (0), the first
        ''' match lends its RecordID and EinfuegeDatum. Every later match whose RecordID differs is
        ''' deleted, database entry and file alike. If RecordID is already set, every match with
        ''' another RecordID is deleted. The query runs lazily, so comparsion is called per element
        ''' while the loop runs.
        ''' </summary>
        Private Sub CheckSpecialCases_GetExistingDocument_(lst As DMSDocumentList, comparsion As Func(Of DMSDocumentFields, Boolean))
            Dim akte As DMSDocumentFields
            Dim lAkte As IEnumerable(Of DMSDocumentFields)

            lAkte = (From l As DMSDocumentFields In lst Where comparsion(l))

            If Not lAkte Is Nothing Then
                Dim RecId As Integer = Me.RecordID

                For Each akte In lAkte
                    If RecId = 0 Then
                        ' das erste Dokument wird übernommen
                        RecId = akte.RecordID
                        Me.RecordID = akte.RecordID
                        Me.EinfuegeDatum = akte.EinfuegeDatum

                    ElseIf akte.RecordID <> Me.RecordID Then
                        Using doc As New DMSDocument(akte)
                            doc.Delete(DeleteMode.DBEintragUndDateiloeschen, False)
                        End Using
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Checks the special cases that can occur when importing certain specific documents.
        ''' </summary>
        ''' <param name="sBemerkung">Bemerkung.</param>
        ''' <returns>
        ''' True, if the document's Bemerkung matches the given one.
        ''' </returns>
        Private Function CheckSpecialCases_SpecialDescription(ByVal sBemerkung As String) As Boolean
            ' Returns True whenever the Bemerkung matches, whatever merging happens, and False
            ' otherwise. A "true" WebAkteCopy tag (any case) skips the merge.
            If Me.Bemerkung.Equals(sBemerkung) Then
                If Me.taggedAppStringValue("WebAkteCopy").ToLower() = "true" Then
                    Return True
                Else

                    ' check if another document with the same comment already exists --------------------------------------
                    Using lst As New DMSDocumentList(Me.DataSource)
                        ' Merging runs only when the Akte has at least one document. The #2AKPR
                        ' development switch routes it through the generic helper instead of the
                        ' path below.
                        If lst.QueryDocuments(Me.Akte) > 0 Then
                            If IstInEntwicklung("#2AKPR") Then
                                CheckSpecialCases_GetExistingDocument_(lst, Function(f) f.Bemerkung.Equals(sBemerkung))

                                Return True
                            End If

                            Dim lAkte As IEnumerable(Of DMSDocumentFields)

                            lAkte = (From l As DMSDocumentFields In lst Where l.Bemerkung.Equals(Me.Bemerkung))

                            If Not lAkte Is Nothing Then
                                ' there are already arch1 entries which fulfill the desired criteria
                                ' they will be compared and a document found from WHICH the following data will be used
                                ' and at the end all older entries will be deleted
                                Dim RecId As Integer = Me.RecordID

                                For Each akte As DMSDocumentFields In lAkte
                                    ' Documents tagged as WebAkteCopy are neither adopted nor
                                    ' deleted.
                                    If akte.taggedAppStringValue("WebAkteCopy").ToLower() = "true" Then
                                        Continue For
                                    End If
                                    If RecId = 0 Then
                                        ' das erste Dokument wird übernommen
                                        RecId = akte.RecordID
                                        ' The snapshot must be taken before Copy overwrites the
                                        ' fields. This document then takes the matched record's
                                        ' data but keeps its own insert and document dates, file
                                        ' names and user.
                                        Dim lastDMSDoc As New DMSDocumentFields(Me)

                                        Me.Copy(akte)
                                        Me.EinfuegeDatum = lastDMSDoc.EinfuegeDatum
                                        Me.Dokumentdatum = lastDMSDoc.Dokumentdatum
                                        Me.Geaendert = lastDMSDoc.Dokumentdatum
                                        Me.Dateiname = lastDMSDoc.Dateiname
                                        Me.DateinameDruck = lastDMSDoc.DateinameDruck
                                        Me.Benutzer = lastDMSDoc.Benutzer
                                    ElseIf akte.RecordID <> Me.RecordID Then
                                        ' Each further match with a different RecordID is removed
                                        ' together with its file, leaving one record per
                                        ' Bemerkung.
                                        Using doc As New DMSDocument(akte)
                                            doc.Delete(DeleteMode.DBEintragUndDateiloeschen, False)
                                        End Using
                                    End If
                                Next
                            End If ' Akte ist Nothing
                        End If ' query und lst.count
                    End Using ' lst
                End If
                Return True
            End If ' bemerkung.equals
            Return False
        End Function

        Friend ReadOnly Property IsANewRecord() As Boolean
            Get
                Return _bNewRecord
            End Get
        End Property

#End Region

#Region "Lokale, nicht exponierte Funktionen dieser Klasse - müssen in den folgenden Funktionen mit Workflow unterstützung auftauchen"

#End Region

#Region "Lokale, öffentliche Funktionen dieser Klasse - müssen auch in WF/NonWF Funktionen mit oder ohne Workflow unterstützt sein"

        ''' <summary>
        ''' Converts millimetres to a point size. Values up to 1 fall back to 16. Example: 10 mm
        ''' gives 10 * 2.845 = 28.45, which Convert.ToInt32 rounds to 28.
        ''' </summary>
        Private Function GetPtFromMilimeter(milimeter As Double) As Integer
            Dim size As Integer = 16
            If milimeter > 1 Then size = Convert.ToInt32(milimeter * 2.845)
            Return size
        End Function

        ''' <summary>
        ''' Removes stamps through the PDF library and clears NeedToBeStampedAsConfidential
        ''' afterwards. Any exception is rethrown unchanged, and the flag is then left as it was.
        ''' </summary>
        Private Sub DeleteAllStamps(filePath As String)
            Try

                Using a As IExistingPDFFileDocument = galvolin.common.out.GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                    Dim _stamper As IPDFStamp = TryCast(a, IPDFStamp)
                    If Not _stamper Is Nothing Then
                        _stamper.DeleteAllStamps()
                    End If
                End Using

                Me.NeedToBeStampedAsConfidential = False

            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' True when the document is marked confidential or is flagged as needing the confidential
        ''' stamp.
        ''' </summary>
        Friend Function shouldSetConfidentialStampOnPdf() As Boolean
            If Me.MarkedAsConfidential = False AndAlso Me.NeedToBeStampedAsConfidential = False Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' setzt gewünschte stempel auf der PDF datei im temporären dms oder tiv order
        ''' </summary>
        ''' <param name="sTmpPDFFileToSubtitute">
        ''' pdf datei die gestempelt und dann substituiert wird
        ''' </param>
        <Browsable(False)>
        Public Sub setStampOnPDFIfNecessary(sTmpPDFFileToSubtitute As String)
            ' This local shadows the method of the same name. The decision comes from
            ' CbeAeEBInfo.shouldSetStampOnPDF, not from the local flags.
            Dim shouldSetConfidentialStampOnPdf As Boolean = CbeAeEBInfo.shouldSetStampOnPDF(Me)

            ' Runtime setting 283 picks the path. With #45044 present, both stamp kinds are
            ' applied in one pass on a temp copy. Without it, only the confidential stamp is set,
            ' in place, by CbeAeEBInfo.
            If RARuntime.Instance.RADat(283).Contains("#45044") Then
                ' Um den Postverteilungsablauf anzubieten
                ' einen Eingangsstempel hinzufügen
                Dim shouldSetReceiptStampOnPdf As Boolean = Me.Eingangsdatum.HasValue AndAlso Me.Eingangsstempel

                ' A receipt stamp needs both an Eingangsdatum value and the Eingangsstempel flag.
                If shouldSetConfidentialStampOnPdf OrElse shouldSetReceiptStampOnPdf Then
                    Dim randomTempFile As String = Global.galvolin.common.out.General.FileSystem.GetTempFile(".pdf", "EEB")

                    Try
                        Using stamped As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                            stamped.Open(sTmpPDFFileToSubtitute)

                            Dim _stamper As IPDFStamp = TryCast(stamped, IPDFStamp)

                            ' Saving happens only if the document supports IPDFStamp. Otherwise no
                            ' temp file appears and the original stays untouched.
                            If _stamper IsNot Nothing Then
                                If shouldSetConfidentialStampOnPdf Then
                                    Dim x As Integer = 20
                                    Dim y As Integer = 20
                                    '' Stempel-Kopfdaten aus Stammdaten übernehmen
                                    CbeAeEBInfo.setStampOnPDF(_stamper, Me, x, y)
                                End If
                                If shouldSetReceiptStampOnPdf Then
                                    addReceiptStamp(_stamper)
                                End If

                                stamped.Save(randomTempFile)
                            End If
                        End Using

                        ' The original is deleted first because File.Move fails when the target
                        ' already exists. The stamped copy then takes its name, so callers keep
                        ' using the same path.
                        If File.Exists(randomTempFile) Then
                            Global.galvolin.common.out.General.FileSystem.KillFile(sTmpPDFFileToSubtitute, False)
                            File.Move(randomTempFile, sTmpPDFFileToSubtitute)

                        End If
                    Catch ex As Exception
                        ' Errors are reported but not thrown, so the caller carries on with the
                        ' unstamped file.
                        ErrorMessage(ex, Me.RecordID.ToString)
                    End Try
                End If
            Else
                If shouldSetConfidentialStampOnPdf Then
                    Try
                        Dim x As Integer = 20
                        Dim y As Integer = 20

                        '' Stempel-Kopfdaten aus Stammdaten übernehmen
                        CbeAeEBInfo.setStampOnPDF(Me, sTmpPDFFileToSubtitute, x, y)
                    Catch ex As Exception
                        ErrorMessage(ex, Me.RecordID.ToString)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds a receipt stamp only when the stamper also supports XMP data. That data serves as
        ''' the marker that prevents stamping the same PDF twice.
        ''' </summary>
        Private Sub addReceiptStamp(stamper As IPDFStamp)
            Dim xmp_stamper = TryCast(stamper, IPDFXmp)

            If Not xmp_stamper Is Nothing Then
                ' The key contains the customer number, so a stamp recorded under another number
                ' does not count as already present.
                Dim receiptStampKey As String = String.Format("ReceiptStamp:{0}", Main.GetKundenNummer())

                ' lookup whether the stamp was already set
                Try
                    Dim data = xmp_stamper.GetData(receiptStampKey)

                    If (Not data Is Nothing AndAlso data.Any()) Then
                        'no need to add the stamp since it was already set
                        Return
                    End If
                Catch ex As Exception
                    ' A failed lookup is only reported, and stamping continues as if no marker
                    ' existed.
                    ErrorMessage(ex)
                End Try

                ' Reads the stamp position from the global profile. On first use it writes the
                ' default "2,0;9,2" back to the profile, so later runs read the saved value.
                Dim defaultStampPosition As String = RARuntime.Instance.RAGetProfile("E-Akte", "EingStempPos", _ReceiptStampIniValueNotSaved, Main.Settings.IniName_DP_Global)

                ' stamp position not set yet
                If defaultStampPosition = _ReceiptStampIniValueNotSaved Then
                    defaultStampPosition = "2,0;9,2"
                    RARuntime.Instance.RAPutProfile("E-Akte", "EingStempPos", defaultStampPosition, Main.Settings.IniName_DP_Global)
                End If

                ' Splits on ';' and ' '. The profile value must yield at least two tokens, or
                ' indexing values(1) below throws.
                Dim defaultStampPosition_tokens = defaultStampPosition.Split(";"C, " "C)

                Dim defaultStampPosition_values As Single() = defaultStampPosition_tokens.Select(
                    Function(item As String) As Single
                        Dim value As Single
                        ' Dots become the current decimal separator before parsing, and unparsable
                        ' or empty tokens become 0. Example: with a comma as decimal separator,
                        ' "2,0;9,2" gives 2.0 and 9.2.
                        Return If(Single.TryParse(item.Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator), value), value, 0.0F)
                    End Function).ToArray()

                ' Black bold bordered text in the default printing font. The first position value
                ' becomes BorderMargin and the second TopMargin. Eingangsdatum.Value is safe here
                ' because the caller checked HasValue.
                Dim eingangsstempelStil As New galvolin.common.out.Stamp.StampStyle() With
                {
                    .Border = True,
                    .BorderColor = Color.Black,
                    .FontColor = Color.Black,
                    .FontName = PrintingSettings.DefaultFontName,
                    .FontSize = CInt(PrintingSettings.DefaultFontSize),
                    .FontStyle = FontStyle.Bold,
                    .RightMargin = False,
                    .BorderMargin = defaultStampPosition_values(0),
                    .TopMargin = defaultStampPosition_values(1),
                    .Text = "Eingegangen am: " & Me.Eingangsdatum.Value.ToShortDateString()
                }

                ' The marker is written after the stamp, holding the UTF-8 bytes of the receipt
                ' date, so the next call finds it and returns early.
                stamper.AddTextStamp(eingangsstempelStil, 1, 1)

                'the key holds the Kundennummer, so each customer number has its own receipt stamp
                'and a stamp set for another Kundennummer does not count as already set.

                xmp_stamper.AddData(receiptStampKey, Encoding.UTF8.GetBytes(Me.Eingangsdatum.ToString()))
            End If

        End Sub

        ''' <summary>
        ''' For the main file and the preview file, both only when stored in the archive, keeps the
        ''' newest archive version and deletes all others. Example: versions returned as v3, v2, v1
        ''' delete v2 and v1. A null or empty version list deletes nothing.
        ''' </summary>
        Private Sub DeleteAllOlderVersionsAndFaultedCopies()
            Dim a() As String = {Dateiname, DateinameDruck}
            Dim sFile As String
            Dim sPath As String
            Dim sLastFile As String
            Dim lNewest As IEnumerable(Of String)

            For Each sFile In a
                If Not String.IsNullOrEmpty(sFile) AndAlso IstImArchiv(sFile) Then
                    sPath = GetFilePath(sFile, True)

                    lNewest = DataSource.GetDescOrderedFileVersionsFromAR(sPath)
                    sLastFile = lNewest?.FirstOrDefault()

                    If Not String.IsNullOrEmpty(sLastFile) Then
                        DataSource.DeleteAllVersionsAndFaultedCopies(lNewest.Except({sLastFile}))
                    End If
                End If
            Next
        End Sub

#Region "LL- Callback Funktionen"

        ''' <summary>
        ''' Size of the main file as reported by the data source, used by the LL callbacks.
        ''' </summary>
        Public ReadOnly Property MainFileLength() As Integer
            Get
                Return DataSource.GetFileLength(Dateiname)
            End Get
        End Property

        ''' <summary>
        ''' Same as MainFileLength but for the preview file DateinameDruck.
        ''' </summary>
        Public ReadOnly Property PreviewFileLength() As Integer
            Get
                Return DataSource.GetFileLength(DateinameDruck)
            End Get
        End Property

#End Region ' LL- Callback Funktionen

#End Region ' Lokale öffentliche Funktionen dieser Klasse

#Region "Helper classes"

        ' helper class to run AUDIO UI method
        Private Class CAudioUILauncher
            Inherits NetReflection

            ''' <summary>
            ''' Binds by assembly and type name at runtime, so the audio assembly needs to be
            ''' present only when this wrapper is used.
            ''' </summary>
            Public Sub New()
                MyBase.New("Selvolio.Central.Audio.dll", "Selvolio.Central.Audio.UIs.CAudioUILauncher")
            End Sub

            Public Function SClipAudioPlay(ByVal sSoundFile As String, ByVal sWindowTitle As String) As Boolean
                ' The reflective call returns an Object, which CBool converts to the result.
                Return CBool(ExecuteMethod("SClipAudioPlay", sSoundFile, sWindowTitle))
            End Function
        End Class

        ' helper class to run COM Server methods
        Private Class CCOM_TVP_AppStarter
            Inherits COMReflection

            Public Sub New()
                ' Creates the COM object by its ProgID, so the TVP server must be registered on
                ' the machine.
                MyBase.New("galvolin.tvp", "ApplicationStarter")
            End Sub

            Public Sub FileExecute(ByVal sFile As String)
                ExecuteMethod("FileExecute", sFile)
            End Sub
        End Class

#End Region

        ''' <summary>
        ''' As an iterator, nothing runs until the result is enumerated. For a signed document the
        ''' signature attribute file is first written next to the temp file, without an extension.
        ''' The single yielded value is the result of copying the archive file.
        ''' </summary>
        Private Iterator Function CopyFromArchiveWithSignature(sOriginalFile As String, sTempFile As String) As IEnumerable(Of String)
            If Me.Signiert Then
                Me.getAttributeFile(TAttributeFileType.eSignature, System.IO.Path.ChangeExtension(sTempFile, Nothing))
            End If
            Yield m_DataSource.CopyFileFromArchiv(sOriginalFile, sTempFile)
        End Function

    End Class

End Namespace
