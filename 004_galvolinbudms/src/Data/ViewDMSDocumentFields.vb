' Derives, for one DMS document, the codes and icons shown in its grid columns: document type,
' storage format, delivery route, incoming or outgoing party, and instant-message kind.
' ViewDMSDocumentFields extends DMSDocumentFields. On the first read of any of its lazy properties
' it builds a private PicValues helper from itself. The PicValues constructor fills a nine-slot
' string array in a fixed order: Typ first, then Art, then InOut, VersandWeg, SaveFormat and the
' rest, each reading slots filled before it. Each property then receives an ImageIDValuePair
' holding one slot's string and the Images member chosen for it; its ImageKey is that member's
' number as text.
Imports System.Windows.Forms

Imports galvolin.bu.dms.interfaces
Imports galvolin.common.ramain
Namespace Data
''' <summary>
''' Adds display data to the base fields: five cached ImageIDValuePair results, a free Data slot and
''' the bare file name. The five caches start as Nothing and are filled together by GetValues. Once
''' cached, the values stay as they are even if the underlying document fields change later.
''' </summary>
Public Class ViewDMSDocumentFields
    Inherits DMSDocumentFields

    ''' <summary>
    ''' Icon numbers, used as image keys through ImageIDValuePair.ImageKey. 0 is not a member; it is
    ''' what the lookup functions return when no icon applies. Several names share one number and so
    ''' resolve to the same icon.
    ''' </summary>
    Public Enum Images
        KTV = 1
        WinWord = 2
        Mail = 3
        Scan = 4
        Fax = 5
        Leer = 6
        DOS_Kommentar = 7
        Dokument = 8
        WebAkte1 = 9
        Briefdatei1 = 11
        Briefdatei2 = 12
        Briefdatei3 = 13
        WebAkte2 = 14
        Tresor = 15
        Archiv = 16
        MEMO = 17
            WDM = 18
            ERVSig = 21
            ERVuSig = 22
        Excel = 23
        Eingefuegt = 24
        WAV = 25
        SchadMgr = 26
        RechtMgr = 27
        EAkte = 28
        BriefdateiVerw = 29
        DokuVerw = 30
        DruckDateiVerw = 31
        Posteingang = 32
        Postausgang = 33
        WordTon = 34
        Lotus = 35
        EntwurfsModus = 36
        EAktenFenster = 37
        Adobe = 38
        WordDocAndPreView = 40
        KTVDocAndPreView = 41
        KTVDocAndPreViewAR = 42
        WordDocAndPreViewAR = 43
            WordDocAndLink = 44
            KTVDocAndLink = 45
        FaxGrau = 46
        _GBK = 122
        _Html = 123
            _EBrief = 133
            ''' <summary>
            ''' GetImageID_Typ and GetImageID_Speicherformat both choose these two members for draft
            ''' PDFs. For example, Typ 72 and SaveFormat eDTSpeicherFormat_Entwurf_PDF_KTV both end
            ''' at key "48".
            ''' </summary>
            Entwurf_PDF_KTV = 48
            Entwurf_PDF_Word = 49
            Direktdruck_PDF = 50
            ''' <summary>
            ''' Entwurf_Text_KTV (45), Entwurf_Text_Word (44), Endfassung_PDF_KTV (41) and
            ''' Endfassung_PDF_Word (40) carry the same numbers as KTVDocAndLink, WordDocAndLink,
            ''' KTVDocAndPreView and WordDocAndPreView, so either name resolves to one image key.
            ''' </summary>
            Entwurf_Text_KTV = 45
            Entwurf_Text_Word = 44
            Endfassung_PDF_KTV = 41
            Endfassung_PDF_Word = 40
            ''' <summary>
            ''' OpenOffice_Entwurf_PDF and OpenOffice_Entwurf_PDF_Text are both 139. Typ 88, Typ 90
            ''' and SaveFormat Entwurf_PDF_OpenOffice all end at key "139".
            ''' </summary>
            OpenOffice_Entwurf_PDF = 139
            OpenOffice_Entwurf_Text = 142
            OpenOffice_Entwurf_PDF_Text = 139
            OpenOffice_Endfassung_PDF_Text = 140
            OpenOffice_Archiviert = 141
            Telefonnotiz = 51
            DD_KTV = 52
            DD_Word = 53
        ''' <summary>
        ''' Party icons for the InOut column, chosen by GetImageID_InOut from eDocTypeInOut codes;
        ''' for example, an incoming court document shows key "73".
        ''' </summary>
        Hut_Dritte_In = 71
        Hut_Mandant_In = 72
        Hut_Gericht_In = 73
        Hut_Gegner_In = 74
        Hut_Dritte_Out = 75
        Hut_Mandant_Out = 76
        Hut_Gericht_Out = 77
        Hut_Gegner_Out = 78
        Hut_Memoclip = 102
        ''' <summary>
        ''' Module icons used by both the VersandWeg and SourceModul lookups. Their numbers are not
        ''' consecutive (ModKTV 124, ModWord 125, ModNotariat 64), so every mapping to them is done
        ''' case by case, never by offset.
        ''' </summary>
        Hut_ModAkten_A = 57
        Hut_ModAdressen_B = 58
        Hut_ModAktenKonto_C = 59
        Hut_Mod_DD = 99
        Hut_Mod_D = 101
        Hut_ModFiBu_F = 60
        Hut_ModGebuehren_G = 61
        Hut_ModInsolvenz_I = 62
        Hut_ModKTV_K = 124
        Hut_ModWord_M = 125
        Hut_ModNotariat_N = 64
        Hut_ModOffenePosten_O = 65
        Hut_ModVerfahren_V = 66
        Hut_ModNachrichten_W = 67
        Hut_ModBerechnungen_X = 68
        Hut_ModZV_Z = 69
            Hut_Telefonnotiz = 119
            Hut_Unzugeordnet = 121
            ''' <summary>
            ''' Hut_Intern repeats 121 from Hut_Unzugeordnet. GetImageID_InOut returns
            ''' Hut_Unzugeordnet for intern documents, which yields the same key anyway.
            ''' </summary>
            Hut_Intern = 121
        ''' <summary>
        ''' Channel icons for the VersandWeg column, paired with eDocTypeVersandWeg codes by
        ''' GetImageID_Versandweg; for example, route Fax_In (22) shows key "84".
        ''' </summary>
        GBK_In = 79
        Eingefuegt_In = 80
        WebAkte_In = 83
        Fax_In = 84
        Lotus_In = 85
        Mail_In = 86
        Scan_In = 87
            RaEPost_In = 126
            GBK_Out = 88
            RechtMgr_Out = 90
        SchadMgr_Out = 91
        WebAkte_Out = 92
        Fax_Out = 93
        Lotus_Out = 94
        Mail_Out = 95
            RaEPost_Out = 127
            Grafik = 97
        Msg = 98
            SMS_In = 120
            raebriefAnlage_In = 131
            raebriefAnlage_Out = 132

            ''' <summary>
            ''' Instant-message icons 134 to 138, returned by GetImageID_Sofortnachricht from the
            ''' eSofortnachrichtType stored in the SofortNachricht slot.
            ''' </summary>
            Sofortnachricht_Telefonnotiz = 134
            Sofortnachricht_ENachricht = 135
            Sofortnachricht_EAkte = 136
            Sofortnachricht_EPostfach = 137
            Sofortnachricht_AW100 = 138

            ''' <summary>
            ''' GetImageID_Versandweg returns EVS_In, EVS_Out, EVSAnlage_In and EVSAnlage_Out for
            ''' the four EVS routes 38 to 41.
            ''' </summary>
            EVS = 143
            EVS_In = 144
            EVS_Out = 145
            EVSAnlage = 146
            EVSAnlage_In = 147
            EVSAnlage_Out = 148

            ''' <summary>
            ''' Returned by GetImageID_Versandweg for route beA_Out (42), which
            ''' clmVersandWegAusgang_Bestimmen sets when GesendetAn_beA is true.
            ''' </summary>
            beA_Out = 149
        End Enum
    ''' <summary>
    ''' Result of one column lookup. Value is the raw code string from PicValues (for example "73"
    ''' for Typ), and ImageID is the icon chosen for it by the PicValues default property.
    ''' </summary>
    Public Class ImageIDValuePair
        Public ImageID As Images
        ''' <summary>
        ''' Key form of ImageID: its number as decimal text, so Hut_Mandant_In gives "72". When no
        ''' icon applies, ImageID is 0 and the key is "0".
        ''' </summary>
        Public ReadOnly Property ImageKey As String
            Get
                Return CInt(ImageID).ToString
            End Get
        End Property
        Public Value As String

    End Class

    ''' <summary>
    ''' Lazily filled caches for the Typ, SaveFormat, VersandWeg, InOut and SofortNachricht columns.
    ''' Nothing means not yet computed. Any one of them being Nothing on read recomputes all five.
    ''' </summary>
    Private _Typ As ImageIDValuePair
    Private _SaveFormat As ImageIDValuePair
    Private _Versandweg As ImageIDValuePair
    Private _InOut As ImageIDValuePair
    Private _Sofortnachricht As ImageIDValuePair

    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' None of the constructors touches the caches. A copy built from another ViewDMSDocumentFields
    ''' therefore starts empty and computes its own values on first read.
    ''' </summary>
    Sub New(ByVal C As DMSDocumentFields)
        MyBase.New(C)
    End Sub
    Sub New(ByVal C As ViewDMSDocumentFields)
        MyBase.New(C)
    End Sub

    ''' <summary>
    ''' Builds a PicValues helper from this instance; its constructor computes every column code at
    ''' once. Five of the results are then stored. Art, AkteSort, VersandWegAusgang and SourceModul
    ''' are computed as well but are not kept by this class.
    ''' </summary>
    Private Sub GetValues()

        Dim clmValue As New PicValues(Me)
        _Typ = clmValue.GetValues(PicValues.EnumGridValues.Typ)
        _SaveFormat = clmValue.GetValues(PicValues.EnumGridValues.SaveFormat)
        _Versandweg = clmValue.GetValues(PicValues.EnumGridValues.VersandWeg)
        _InOut = clmValue.GetValues(PicValues.EnumGridValues.InOut)
        _Sofortnachricht = clmValue.GetValues(PicValues.EnumGridValues.SofortNachricht)
    End Sub
    ''' <summary>
    ''' Returns the type code and its icon. The first read of any of the five properties fills all
    ''' of them, so the first read of the other four does no further work.
    ''' </summary>
    Public Overridable ReadOnly Property Typ As ImageIDValuePair
        Get
            If _Typ Is Nothing Then
                Call GetValues()
            End If
            Return _Typ
        End Get
    End Property
    Public Overridable ReadOnly Property SaveFormat As ImageIDValuePair
        Get
            If _SaveFormat Is Nothing Then
                Call GetValues()
            End If
            Return _SaveFormat
        End Get
    End Property
    ''' <summary>
    ''' Reads the VersandWeg slot, the route derived from direction and channel, not the separate
    ''' VersandWegAusgang slot.
    ''' </summary>
    Public Overridable ReadOnly Property Versandweg As ImageIDValuePair
        Get
            If _Versandweg Is Nothing Then
                Call GetValues()
            End If
            Return _Versandweg
        End Get
    End Property
    Public Overridable ReadOnly Property InOut As ImageIDValuePair
        Get
            If _InOut Is Nothing Then
                Call GetValues()
            End If
            Return _InOut
        End Get
    End Property
    ''' <summary>
    ''' Friend only, unlike the other four properties, but it shares the same lazy fill through
    ''' GetValues.
    ''' </summary>
    Friend Overridable ReadOnly Property Sofortnachricht As ImageIDValuePair
        Get
            If _Sofortnachricht Is Nothing Then
                Call GetValues()
            End If
            Return _Sofortnachricht
        End Get
    End Property
    ''' <summary>
    ''' Returns Main.Settings.ImageList on each call; this class keeps no copy of its own.
    ''' </summary>
    Public Shared Function ImageList() As ImageList
        Return Main.Settings.ImageList
    End Function


    ''' <summary>
    ''' Opaque slot that this class only stores and returns; no code in this file reads it.
    ''' </summary>
    Private _Data As Object
    Public Overridable Property Data As Object
        Get
            Return _Data
        End Get
        Set(ByVal value As Object)
            _Data = value
        End Set
    End Property
    ''' <summary>
    ''' Strips any directory part from Dateiname through Path.GetFileName; for example,
    ''' "akten\brief.docx" becomes "brief.docx", and an empty name stays empty.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayDateiname As String
        Get
            Return System.IO.Path.GetFileName(Dateiname)
        End Get
    End Property
    ''' <summary>
    ''' Computes the nine column codes for one document into m_Values, keyed by EnumGridValues. The
    ''' default GetImageID property turns a code into an icon. Codes are stored as decimal strings:
    ''' the private enums below give the numbers for the InOut, VersandWeg, SaveFormat, SourceModul
    ''' and SofortNachricht columns, while Typ uses bare numbers such as 1, 9, 45 or 73.
    ''' </summary>
    Private Class PicValues
        'Update for new columns !!!!
        Private Const m_CountValues As Integer = 9

        ''' <summary>
        ''' Slot indices into m_Values. The values 0 to 8 must stay contiguous and below
        ''' m_CountValues, because set_value and get_value index the array with them directly.
        ''' </summary>
        Public Enum EnumGridValues
            SourceModul = 0
            SaveFormat = 1
            VersandWegAusgang = 2
            VersandWeg = 3
            InOut = 4
            Typ = 5
            Art = 6
            AkteSort = 7
            SofortNachricht = 8
        End Enum
        ''' <summary>
        ''' File-kind classification returned by GetDocumentType, numbered from 1. A function result
        ''' of 0 is no member and reaches the default branch of CheckDocumentType.
        ''' </summary>
        Private Enum eDocType
            eDocType_Unknown = 1
            eDocType_Grafik
            eDocType_Msg
            eDocType_Pdf
            eDocType_Audio
            eDocType_Word
            eDocType_KTV
            eDocType_Excel
            eDocType_Html
            eDocType_raeBrief
            eDocType_OpenOfficeWriter
        End Enum
        ''' <summary>
        ''' Party and direction codes for the InOut slot, from Unzugeordnet = 0 to Intern = 11.
        ''' Codes 1 to 4 are incoming and 5 to 8 outgoing; clmVersandWeg_Bestimmen relies on these
        ''' ranges to choose an In or Out route.
        ''' </summary>
        Private Enum eDocTypeInOut
            eDTInOut_Unzugeordnet = 0
            eDTInOut_Dritte_In
            eDTInOut_Mandant_In
            eDTInOut_Gericht_In
            eDTInOut_Gegner_In
            eDTInOut_Dritte_Out
            eDTInOut_Mandant_Out
            eDTInOut_Gericht_Out
            eDTInOut_Gegner_Out
            eDTInOut_Memoclip
            eDTInOut_Telefonnotiz
            eDTInOut_Intern
        End Enum
        ''' <summary>
        ''' Storage format codes for the SaveFormat slot, numbered from 1: for example Audio 1,
        ''' Grafik 3, Endfassung_PDF_Word 9, Adobe 13, OpenOffice 22, Terminevorblatt 24.
        ''' </summary>
        Private Enum eDocTypeSpeicherFormat
            eDTSpeicherFormat_Audio = 1
            eDTSpeicherFormat_Excel
            eDTSpeicherFormat_Grafik
            eDTSpeicherFormat_Entwurf_PDF_KTV
            eDTSpeicherFormat_Entwurf_PDF_Word
            eDTSpeicherFormat_Entwurf_Text_KTV
            eDTSpeicherFormat_Entwurf_Text_Word
            eDTSpeicherFormat_Endfassung_PDF_KTV
            eDTSpeicherFormat_Endfassung_PDF_Word
            eDTSpeicherFormat_KTV
            eDTSpeicherFormat_Word
            eDTSpeicherFormat_Msg
            eDTSpeicherFormat_Adobe
            eDTSpeicherFormat_Html
            eDTSpeicherFormat_BriefDatei_1
            eDTSpeicherFormat_BriefDatei_2
            eDTSpeicherFormat_BriefDatei_3
            eDTSpeicherFormat_EBrief
            eDTSpeicherFormat_Entwurf_PDF_OpenOffice
            eDTSpeicherFormat_Entwurf_Text_OpenOffice
            eDTSpeicherFormat_Endfassung_PDF_OpenOffice
            eDTSpeicherFormat_OpenOffice
            eDTSpeicherFormat_Telefonnotiz
            eDTSpeicherFormat_Terminevorblatt
        End Enum
        ''' <summary>
        ''' Source module codes for the SourceModul slot. The first seventeen follow the same order
        ''' and numbers as eDocTypeVersandWeg (ModZV is 17 in both), which lets getModuleDocType
        ''' produce either numbering from one table.
        ''' </summary>
        Private Enum eDocTypeUrsprungsModul
            eDTUrsprungsModul_Memoclip = 1
            eDTUrsprungsModul_ModAkten
            eDTUrsprungsModul_ModAdressen
            eDTUrsprungsModul_ModAktenKonto
            eDTUrsprungsModul_ModDD
            eDTUrsprungsModul_ModD
            eDTUrsprungsModul_ModFiBu
            eDTUrsprungsModul_ModGebuehren
            eDTUrsprungsModul_ModInsolvenz
            eDTUrsprungsModul_ModKTV
            eDTUrsprungsModul_ModWord
            eDTUrsprungsModul_ModNotariat
            eDTUrsprungsModul_ModOffenePosten
            eDTUrsprungsModul_ModVerfahren
            eDTUrsprungsModul_ModNachrichten
            eDTUrsprungsModul_ModBerechnungen
            eDTUrsprungsModul_ModZV
            eDTUrsprungsModul_Telefonnotiz
            eDTUrsprungsModul_OpenOffice
        End Enum
        ''' <summary>
        ''' Route codes for VersandWeg and VersandWegAusgang. Codes 1 to 17 are module outputs, 19
        ''' to 25 inbound channels and 26 to 32 outbound channels. SMS and RAE post follow from 33.
        ''' ModOpenOffice is pinned to 37, and the EVS and beA members count on from 38 to 42.
        ''' </summary>
        Private Enum eDocTypeVersandWeg
            Memoclip = 1
            ModAkten
            ModAdressen
            ModAktenKonto
            ModDD
            ModD
            ModFiBu
            ModGebuehren
            ModInsolvenz
            ModKTV
            ModWord
            ModNotariat
            ModOffenePosten
            ModVerfahren
            ModNachrichten
            ModBerechnungen
            ModZV
            Telefonnotiz
            GBK_In
            Eingefuegt_In
            WebAkte_In
            Fax_In
            Lotus_In
            Mail_In
            Scan_In
            GBK_Out
            RechtMgr_Out
            SchadMgr_Out
            WebAkte_Out
            Fax_Out
            Lotus_Out
            Mail_Out
            SMS_In
            RaEPost_In
            RaEPost_Out
            raebriefAnlage_In
            raebriefAnlage_Out
            ModOpenOffice = 37
            EVS_In
            EVS_Out
            EVS_Anlage_In
            EVS_Anlage_Out
            beA_Out
        End Enum
        ''' <summary>
        ''' Instant-message kinds for the SofortNachricht slot, from Keine = 0 to AW100 = 5. Keine
        ''' has no icon.
        ''' </summary>
        Private Enum eSofortnachrichtType
            eSofortnachricht_Keine
            eSofortnachricht_EAkte
            eSofortnachricht_Telefonnotiz
            eSofortnachricht_ENachricht
            eSofortnachricht_EPostfach
            eSofortnachricht_AW100
        End Enum
        ''' <summary>
        ''' SetChildTypLikeParent raises GetValue with the parent record number and the Typ index. A
        ''' handler fills sValue and sets bRetOk to True to supply the parent's stored code.
        ''' </summary>
        Public Event GetValue(ByVal lDSNr As Integer, ByVal eValueIndex As EnumGridValues, ByRef sValue As String, ByRef bRetOk As Boolean)
        Public Event SetValue(ByVal lDSNr As Integer, ByVal eValueIndex As EnumGridValues, ByVal sValue As String, ByRef bRetOk As Boolean)

        ''' <summary>
        ''' One string per EnumGridValues slot, indices 0 to m_CountValues - 1. Slots hold decimal
        ''' codes, except Art, which holds a short extension label. Entries never assigned stay
        ''' Nothing.
        ''' </summary>
        Private m_Values(m_CountValues - 1) As String

        ''' <summary>
        ''' Fills the slots for objEADoc. Typ is decided first from Quelle, file extensions and
        ''' licences, then overridden by WebAkte and Ausgelagert status; Art is either set together
        ''' with Typ or derived afterwards. The clm..._Bestimmen calls run last and in this order:
        ''' InOut reads Typ, VersandWeg reads Typ and InOut, and SaveFormat reads the final Typ.
        ''' </summary>
        Public Sub GetValues(ByVal objEADoc As DMSDocumentFields)

            Dim lWertOld As DMSDocumentFields.EnumQuelle
            Dim lValueIndex As EnumGridValues
            ' Records whether a branch of the source select already set Art. When it stays False,
            ' Art is derived after the select from the Typ chosen there, and the empty-name,
            ' RTF/DOC and XLS refinements run.
            Dim bArtGesetzt As Boolean = False
            For lValueIndex = LBound(m_Values) To UBound(m_Values)
                Select Case lValueIndex

                    Case EnumGridValues.Art, EnumGridValues.AkteSort


                        m_Values(lWertOld) = ""

                    Case Else

                        m_Values(lWertOld) = "0"

                End Select
            Next


            ''Art des Dokumentes bestimmen
            'Neu 71 Word doc mit Text,72=KTV Text, 73=Worddoc mit PrevPdf, 74= KTVDoc mit PrevPdf
            lWertOld = objEADoc.Quelle

            ' Chooses Typ by source. Usually Typ is the Quelle number itself, which later lets
            ' clmVersandWeg_Bestimmen cast Typ back to EnumQuelle. Other branches store fixed
            ' codes that GetImageID_Typ and clmSpeicherFormat_Bestimmen recognise, such as 3, 19,
            ' 45, 62, 71 to 74 or 76.
            Select Case lWertOld
                Case DMSDocumentFields.EnumQuelle.Word_Entwurf_PDF, DMSDocumentFields.EnumQuelle.KTV_Entwurf_PDF, DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_PDF
                    ' For a child document, SetChildTypLikeParent may already have stored the
                    ' parent's Typ. The Quelle number is used only when it did not.
                    If SetChildTypLikeParent(objEADoc) Then
                        set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    Else
                        set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                        set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    End If
                    bArtGesetzt = True

                Case DMSDocumentFields.EnumQuelle.KTV_Entwurf_Text, DMSDocumentFields.EnumQuelle.Word_Entwurf_Text, DMSDocumentFields.EnumQuelle.Word_Entwurf_PDF_Text, DMSDocumentFields.EnumQuelle.KTV_Entwurf_PDF_Text, DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_Text, DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_PDF_Text
                    If Not SetChildTypLikeParent(objEADoc) Then
                        ' A text draft whose print file is a PDF gets a PDF-draft code. For
                        ' example, Word_Entwurf_Text with DateinameDruck "brief.pdf" becomes 71;
                        ' it shows the Entwurf_PDF_Word icon and gets SaveFormat Entwurf_PDF_Word
                        ' (5). KTV gives 72, OpenOffice 90, and the mixed PDF_Text sources keep
                        ' their own number.
                        If GetFileExtensionLCase(objEADoc.DateinameDruck) = ".pdf" Then
                            Select Case lWertOld
                                Case DMSDocumentFields.EnumQuelle.KTV_Entwurf_Text
                                    set_value(EnumGridValues.Typ, "72")
                                Case DMSDocumentFields.EnumQuelle.Word_Entwurf_Text
                                    set_value(EnumGridValues.Typ, "71")
                                Case DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_Text
                                    set_value(EnumGridValues.Typ, 90.ToString)
                                Case Else
                                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                            End Select

                        Else
                            set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                        End If


                    End If
                    ' Art is set for every text draft, whether Typ was inherited or chosen here.
                    Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    bArtGesetzt = True
                Case DMSDocumentFields.EnumQuelle.OpenOffice_Endfassung_PDF_Text, DMSDocumentFields.EnumQuelle.OpenOffice_Archiviert
                    If Not SetChildTypLikeParent(objEADoc) Then
                        set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                    End If
                    Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    bArtGesetzt = True
                ' Lotus sources always get 62, the Lotus icon, regardless of any parent.
                Case DMSDocumentFields.EnumQuelle.LotusNotes
                    Call set_value(EnumGridValues.Typ, 62.ToString)
                    Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    bArtGesetzt = True
                ' Excel sources always get 3, which GetImageID_Typ shows as Excel and
                ' clmSpeicherFormat_Bestimmen stores as format Excel (2).
                Case DMSDocumentFields.EnumQuelle.Excel
                    Call set_value(EnumGridValues.Typ, "3")
                    Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    bArtGesetzt = True
                ' Print files only set Typ here; Art is left to the common step after the select.
                Case DMSDocumentFields.EnumQuelle.KTV_Druckdatei, DMSDocumentFields.EnumQuelle.Word_Druckdatei, DMSDocumentFields.EnumQuelle.OpenOffice_Druckdatei
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                ' Insolvency documents keep their Quelle number, unless Dateiname ends in .msg;
                ' that switches Typ to 11, the Mail icon.
                Case DMSDocumentFields.EnumQuelle.Insolvenz_Druckdatei, DMSDocumentFields.EnumQuelle.Insolvenz_Archiviert
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                    If objEADoc.Dateiname.IsNotEmpty Then
                        If GetFileExtensionLCase(objEADoc.Dateiname) = ".msg" Then
                            set_value(EnumGridValues.Typ, "11")
                        End If
                    End If
                ' Archived Word documents get "1" by default, "45" (Adobe icon) when the stored
                ' file is a PDF, and "73" when only the print file is a PDF. The last test runs
                ' after the others and so wins: brief.docx printed to brief.pdf gives 73, then
                ' SaveFormat Endfassung_PDF_Word (9).
                Case DMSDocumentFields.EnumQuelle.Word_Archiviert
                    If SetChildTypLikeParent(objEADoc) Then
                        Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    Else
                        set_value(EnumGridValues.Typ, "1")
                        If GetFileExtensionLCase(objEADoc.Dateiname) = ".pdf" Then
                            set_value(EnumGridValues.Typ, "45")
                        End If
                        If (GetFileExtensionLCase(objEADoc.DateinameDruck) = ".pdf") And (GetFileExtensionLCase(objEADoc.Dateiname) <> ".pdf") Then
                            set_value(EnumGridValues.Typ, "73")
                        End If
                        Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    End If
                    bArtGesetzt = True
                ' Incoming-channel sources keep their Quelle number as Typ. When the document has
                ' no case file (Akte.Nummer is 0), the same number also goes into AkteSort; Art is
                ' derived after the select.
                Case DMSDocumentFields.EnumQuelle.Fax_Eingang, DMSDocumentFields.EnumQuelle.Scan2, DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage, DMSDocumentFields.EnumQuelle.Memo_Kurznotizen, DMSDocumentFields.EnumQuelle.GesendetAn_WebAkte, DMSDocumentFields.EnumQuelle.EmpfangenAus_WebAkte, DMSDocumentFields.EnumQuelle.WDM, DMSDocumentFields.EnumQuelle.ERVuSig, DMSDocumentFields.EnumQuelle.ERVSig1, DMSDocumentFields.EnumQuelle.ERVSig2
                    If objEADoc.Akte.Nummer = 0 Then
                        set_value(EnumGridValues.AkteSort, CInt(lWertOld).ToString)
                    End If
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)

                ' Letter files only set Typ; Art follows in the common step.
                Case DMSDocumentFields.EnumQuelle.Briefdatei_Neu, DMSDocumentFields.EnumQuelle.Briefdatei_Gedruckt
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                ' Only the inherited path sets Art here. Otherwise Art is derived after the select
                ' from the Typ chosen below.
                Case DMSDocumentFields.EnumQuelle.KTV_Archiviert, DMSDocumentFields.EnumQuelle.Aktennotiz
                    If SetChildTypLikeParent(objEADoc) Then
                        Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                        bArtGesetzt = True
                    Else
                        Select Case lWertOld
                            Case DMSDocumentFields.EnumQuelle.KTV_Archiviert
                                ' A stored PDF always gives 45. Otherwise, with a KTV licence an
                                ' archived KTV document becomes 9 (KTV icon), or 74 when its print
                                ' file is a PDF. Without that licence it becomes 1 or 73, the Word
                                ' counterparts.
                                If GetFileExtensionLCase(objEADoc.Dateiname) = ".pdf" Then
                                    set_value(EnumGridValues.Typ, "45")
                                Else
                                    ' 28.03.2020 Fyi: Wir wollen die bei KTV aus WEB importierten Dokumente als KTV speichern 
                                    set_value(EnumGridValues.Typ, If(DMSLicenses.KTV, "9", "1"))
                                    If (GetFileExtensionLCase(objEADoc.DateinameDruck) = ".pdf") And (GetFileExtensionLCase(objEADoc.Dateiname) <> ".pdf") Then
                                        ' 28.03.2020 Fyi: Wie oben - Bei KTV wollen wir nix in Word speichern, auch kein Endfassung PDF Word
                                        set_value(EnumGridValues.Typ, If(DMSLicenses.KTV, "74", "73"))
                                    End If
                                End If


                            Case DMSDocumentFields.EnumQuelle.Aktennotiz
                                ' 15 shows the MEMO icon, and clmInOut_Bestimmen turns it into
                                ' InOut Memoclip whatever the direction.
                                set_value(EnumGridValues.Typ, "15")

                        End Select
                    End If

                ' An inserted file with an audio extension in DateinameOrg (.wav, .mp3, .mp4,
                ' .wma) becomes 19, with Art derived later. Any other inserted file keeps its
                ' Quelle number and gets Art at once.
                Case DMSDocumentFields.EnumQuelle.EingefügteDatei
                    Select Case GetFileExtensionLCase(objEADoc.DateinameOrg)
                        Case ".wav", ".mp3", ".mp4", ".wma"
                            set_value(EnumGridValues.Typ, "19")
                        Case Else
                            set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                            Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                            bArtGesetzt = True
                    End Select


                Case DMSDocumentFields.EnumQuelle.TelefonNotiz, DMSDocumentFields.EnumQuelle.Memo_ENachricht
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                    Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    bArtGesetzt = True
                ' Audio sources get 19, the WAV icon and the Audio storage format.
                Case DMSDocumentFields.EnumQuelle.Audio
                    Call set_value(EnumGridValues.Typ, "19")
                    Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                    bArtGesetzt = True
                ' Plain files: audio extensions of DateinameOrg give 19, a PDF Dateiname gives 76,
                ' and anything else 0. The later fallback may still turn 0 into a word-processor
                ' code.
                Case DMSDocumentFields.EnumQuelle.Datei
                    Select Case GetFileExtensionLCase(objEADoc.DateinameOrg)
                        Case ".wav", ".mp3", ".mp4", ".wma"
                            set_value(EnumGridValues.Typ, "19")
                        Case Else
                            If GetFileExtensionLCase(objEADoc.Dateiname) = ".pdf" Then
                                set_value(EnumGridValues.Typ, "76")
                            Else
                                set_value(EnumGridValues.Typ, "0")
                            End If
                    End Select

                ' For final PDFs with text, the licence decides the family. Here a Word licence
                ' gives 73, otherwise 74; the KTV case below prefers 74 when KTV is licensed.
                Case DMSDocumentFields.EnumQuelle.Word_Endfassung_PDF_Text

                    If SetChildTypLikeParent(objEADoc) Then
                        Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                        bArtGesetzt = True
                    Else
                        set_value(EnumGridValues.Typ, If(DMSLicenses.Word, "73", "74"))
                    End If

                Case DMSDocumentFields.EnumQuelle.KTV_Endfassung_PDF_Text

                    If SetChildTypLikeParent(objEADoc) Then
                        Call set_value(EnumGridValues.Art, DokumentArt(lWertOld, 0, objEADoc))
                        bArtGesetzt = True
                    Else
                        set_value(EnumGridValues.Typ, If(DMSLicenses.KTV, "74", "73"))
                    End If

                ' These keep their Quelle number so that clmVersandWeg_Bestimmen can read the
                ' channel back from Typ.
                Case DMSDocumentFields.EnumQuelle.Gerichtsbriefkasten, DMSDocumentFields.EnumQuelle.SMS, DMSDocumentFields.EnumQuelle.RAE_Post, DMSDocumentFields.EnumQuelle.RAE_Post_Anlage
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                Case DMSDocumentFields.EnumQuelle.EVS
                    set_value(EnumGridValues.Typ, CInt(lWertOld).ToString)
                ' Any other source gets 76 for a PDF Dateiname, otherwise 0.
                Case Else
                    If GetFileExtensionLCase(objEADoc.Dateiname) = ".pdf" Then
                        set_value(EnumGridValues.Typ, "76")
                    Else
                        set_value(EnumGridValues.Typ, "0")
                    End If
            End Select

            ' Art is derived from the current Typ. An empty Dateiname then sets Typ to 25, the
            ' DOS_Kommentar icon.
            If Not bArtGesetzt Then
                set_value(EnumGridValues.Art, DokumentArt(lWertOld, get_value(EnumGridValues.Typ).RAToInteger, objEADoc))

                If Len(objEADoc.Dateiname) = 0 Then
                    set_value(EnumGridValues.Typ, "25")
                End If

                'Test auf unbekannte Dateierweiterung, 2013-05-10 geändert von Html Doc nach default Doc word
                If get_value(EnumGridValues.Typ).Equals("0") And GetFileExtensionLCase(objEADoc.Dateiname).IsNotEmpty Then
                    ' When Typ is still "0" and Dateiname has an extension, RTF files (by either
                    ' name) or a .doc original take the preferred word processor's code: 1 for
                    ' Word, 9 for KTV, 92 for OpenOffice. A .doc Dateiname then forces 1 whatever
                    ' the preference.
                    If (GetFileExtensionLCase(objEADoc.Dateiname) = ".rtf") Or (GetFileExtensionLCase(objEADoc.DateinameOrg) = ".rtf") Or (GetFileExtensionLCase(objEADoc.DateinameOrg) = ".doc") Then
                        Select Case Main.Settings.BevorzugteTV
                            Case Textverarbeitung.MSWord
                                set_value(EnumGridValues.Typ, "1")
                            Case Textverarbeitung.KTV
                                set_value(EnumGridValues.Typ, "9")
                            Case Textverarbeitung.OpenOffice
                                set_value(EnumGridValues.Typ, 92.ToString)
                        End Select

                    End If
                    If GetFileExtensionLCase(objEADoc.Dateiname) = ".doc" Then
                        set_value(EnumGridValues.Typ, "1")
                    End If
                End If

                ' .xls files are set to 3 unless Typ is already 44, 35, 38 or 39. The WebAkte and
                ' archive overrides below can still replace it.
                If GetFileExtensionLCase(objEADoc.Dateiname) = ".xls" Then
                    Select Case get_value(EnumGridValues.Typ)
                        Case "44", "38", "39", "35"
                        Case Else
                            set_value(EnumGridValues.Typ, "3")
                    End Select
                End If
            End If


            ' WebAkte status overrides Typ after all the rules above: 35 for sent to WebAkte, 36
            ' for received from it, 39 for sent to the RechtsschutzManager and 38 for sent to the
            ' Schadenmanager.
            If objEADoc.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte Then
                set_value(EnumGridValues.Typ, "35")
            End If
            If objEADoc.WebAkte = DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte Then
                set_value(EnumGridValues.Typ, "36")
            End If
            If objEADoc.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager Then
                set_value(EnumGridValues.Typ, "39")
            End If

            If objEADoc.WebAkte = DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager Then
                set_value(EnumGridValues.Typ, "38")
            End If

            ' Outsourced storage is applied last and so beats the WebAkte codes. Hard disk and
            ' archive drive give 16, CD/DVD gives 17, and all show the Archiv icon. These codes
            ' match no format case in clmSpeicherFormat_Bestimmen, so its fallback decides
            ' SaveFormat.
            If objEADoc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.Festplatte Then
                set_value(EnumGridValues.Typ, "16")
            End If
            If objEADoc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.CD_DVD Then
                set_value(EnumGridValues.Typ, "17")
            End If
            If objEADoc.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW Then
                set_value(EnumGridValues.Typ, "16")
            End If

            ' InOut must be set before VersandWeg, which reads it to decide between In and Out
            ' routes.
            clmInOut_Bestimmen(objEADoc)
            clmVersandWeg_Bestimmen(objEADoc)
            ' VersandWegAusgang and SourceModul are written only while IstInEntwicklung("ALPHA")
            ' is true; otherwise this method leaves those slots alone.
            If IstInEntwicklung("ALPHA") Then
                clmVersandWegAusgang_Bestimmen(objEADoc)
            End If
            clmSpeicherFormat_Bestimmen(objEADoc)
            If IstInEntwicklung("ALPHA") Then
                clmUrsprungsModul_Bestimmen(objEADoc.SourceModule)

            End If
            clmSofortNachricht_Bestimmen(objEADoc)
        End Sub
        ''' <summary>
        ''' Pairs a slot's stored string with its icon; for example, Typ "73" gives ImageID
        ''' WordDocAndPreView. Art and AkteSort always give ImageID 0.
        ''' </summary>
        Public Function GetValues(ByVal eValueIndex As EnumGridValues) As ImageIDValuePair
            Dim ret As New ImageIDValuePair
            ret.Value = get_value(eValueIndex)
            ret.ImageID = GetImageID(eValueIndex, ret.Value)
            Return ret
        End Function

        ''' <summary>
        ''' Copies the parent document's Typ when objEADoc has a ParentDocRecordID above 0. The
        ''' value is requested through the GetValue event; only if a handler sets bRetOk does Typ
        ''' change and the function return True. It returns False when IstInEntwicklung("V03") is
        ''' true, when there is no parent, or when no handler answers; callers then choose Typ
        ''' themselves.
        ''' </summary>
        Private Function SetChildTypLikeParent(ByVal objEADoc As DMSDocumentFields) As Boolean
            If IstInEntwicklung("V03") Then Return False
            If objEADoc.ParentDocRecordID > 0 Then
                Dim sTyp As String = String.Empty
                Dim bRetOk As Boolean = False
                RaiseEvent GetValue(objEADoc.ParentDocRecordID, EnumGridValues.Typ, sTyp, bRetOk)
                If bRetOk Then
                    set_value(EnumGridValues.Typ, sTyp)
                End If
                Return bRetOk
            End If
            Return False
        End Function
        ''' <summary>
        ''' Builds the Art label from the file extension: Dateiname's extension in upper case
        ''' without the dot, or DateinameOrg's if Dateiname has none. Labels shorter than 3 or
        ''' longer than 4 characters become "Dokument". For example, "brief.docx" gives "DOCX",
        ''' "scan.tif" gives "TIF", and "notiz.c" gives "Dokument". The result depends only on the
        ''' two file names, not on Dart or lPraezisierung.
        ''' </summary>
        Private Function DokumentArt(ByVal Dart As Integer, ByVal lPraezisierung As Integer _
                                    , ByVal objEADoc As DMSDocumentFields) As String
            DokumentArt = GetFileExtensionUCase(objEADoc.Dateiname)
            If DokumentArt.IsNotEmpty Then
                DokumentArt = DokumentArt.Substring(1)
            Else
                DokumentArt = GetFileExtensionUCase(objEADoc.DateinameOrg)
                If DokumentArt.IsNotEmpty Then
                    DokumentArt = DokumentArt.Substring(1)
                Else
                    DokumentArt = String.Empty
                End If

            End If
            If Len(DokumentArt) > 4 Or Len(DokumentArt) < 3 Then
                DokumentArt = "Dokument"
            End If
        End Function

        ''' <summary>
        ''' Combines direction (EingangAusgangModus) and party (EmpfaengerArt) into an eDocTypeInOut
        ''' code. For example, Eingang with Mandant gives 2 (Mandant_In), shown as Hut_Mandant_In.
        ''' Intern gives 11 and Unbestimmt 0. Any mode or party not listed leaves lModus at its
        ''' default 0, Unzugeordnet.
        ''' </summary>
        Private Sub clmInOut_Bestimmen(ByVal objEADoc As DMSDocumentFields)

            Dim lModus As eDocTypeInOut
            'Ermitteln der Richtung, ein- oder Ausgang
            Select Case objEADoc.EingangAusgangModus
                Case EingangAusgangModi.Ausgang
                    Select Case objEADoc.EmpfaengerArt
                        Case EmpfaengerArten.Drittbeteiligter
                            lModus = eDocTypeInOut.eDTInOut_Dritte_Out
                        Case EmpfaengerArten.Gegner
                            lModus = eDocTypeInOut.eDTInOut_Gegner_Out
                        Case EmpfaengerArten.Gericht
                            lModus = eDocTypeInOut.eDTInOut_Gericht_Out
                        Case EmpfaengerArten.Mandant
                            lModus = eDocTypeInOut.eDTInOut_Mandant_Out
                        Case EmpfaengerArten.NichtZugeordnet
                            lModus = eDocTypeInOut.eDTInOut_Unzugeordnet
                    End Select
                Case EingangAusgangModi.Eingang
                    Select Case objEADoc.EmpfaengerArt
                        Case EmpfaengerArten.Drittbeteiligter
                            lModus = eDocTypeInOut.eDTInOut_Dritte_In
                        Case EmpfaengerArten.Gegner
                            lModus = eDocTypeInOut.eDTInOut_Gegner_In
                        Case EmpfaengerArten.Gericht
                            lModus = eDocTypeInOut.eDTInOut_Gericht_In
                        Case EmpfaengerArten.Mandant
                            lModus = eDocTypeInOut.eDTInOut_Mandant_In
                        Case EmpfaengerArten.NichtZugeordnet
                            lModus = eDocTypeInOut.eDTInOut_Unzugeordnet
                    End Select
                Case EingangAusgangModi.Intern
                    lModus = eDocTypeInOut.eDTInOut_Intern
                Case EingangAusgangModi.Unbestimmt
                    lModus = eDocTypeInOut.eDTInOut_Unzugeordnet
                Case Else
            End Select
            'Ermitteln des Mediums, z.B. Telefonnotiz
            Select Case get_value(EnumGridValues.Typ).RAToInteger
                ' The medium beats the direction: Typ 75 forces Telefonnotiz, and Typ 15 or 77
                ' forces Memoclip.
                Case 75
                    lModus = eDocTypeInOut.eDTInOut_Telefonnotiz
                Case 15, 77
                    lModus = eDocTypeInOut.eDTInOut_Memoclip
            End Select
            set_value(EnumGridValues.InOut, CInt(lModus).ToString)
        End Sub

        ''' <summary>
        ''' Derives the route code. Sources whose direction depends on the document (fax, e-mail,
        ''' Lotus, court mailbox, RAE post and its attachments, EVS) are marked bWechselEinAusgang
        ''' and resolved from the InOut slot. Scan, inserted file and SMS have fixed inbound routes.
        ''' NotValid and Direktdruck_PDF use the source module, and everything else follows WebAkte
        ''' status. The result goes to VersandWeg, with 0 meaning no route.
        ''' </summary>
        Private Sub clmVersandWeg_Bestimmen(ByVal objEADoc As DMSDocumentFields)

            Dim lModus As Integer
            Dim bWechselEinAusgang As Boolean = False
            Dim bModuleOutput As Boolean = False

            Dim bOutput As Boolean
            Dim bInput As Boolean

            'Verdeckter Ausgang per WebAkte, Lotus, Fax, Scanner
            Select Case CType(get_value(EnumGridValues.Typ).RAToInteger, DMSDocumentFields.EnumQuelle)
                ' Typ is cast back to EnumQuelle, so these cases see the Quelle only while Typ
                ' still holds the Quelle number. A Typ replaced by a fixed code or by a WebAkte or
                ' archive override is compared as that number instead.
                Case DMSDocumentFields.EnumQuelle.Fax_Eingang, DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage, DMSDocumentFields.EnumQuelle.LotusNotes
                    bWechselEinAusgang = True
                    lModus = 0
                Case DMSDocumentFields.EnumQuelle.Scan2
                    lModus = eDocTypeVersandWeg.Scan_In
                Case DMSDocumentFields.EnumQuelle.EingefügteDatei, DMSDocumentFields.EnumQuelle.EingefügteDatei2
                    lModus = eDocTypeVersandWeg.Eingefuegt_In
                Case DMSDocumentFields.EnumQuelle.NotValid, DMSDocumentFields.EnumQuelle.Direktdruck_PDF
                    bModuleOutput = True
                    lModus = 0
                Case DMSDocumentFields.EnumQuelle.Gerichtsbriefkasten
                    bWechselEinAusgang = True
                    lModus = 0
                Case DMSDocumentFields.EnumQuelle.SMS
                    lModus = eDocTypeVersandWeg.SMS_In
                Case DMSDocumentFields.EnumQuelle.RAE_Post
                    bWechselEinAusgang = True
                    lModus = 0
                Case DMSDocumentFields.EnumQuelle.RAE_Post_Anlage
                    bWechselEinAusgang = True
                    lModus = 0
                Case DMSDocumentFields.EnumQuelle.EVS
                    bWechselEinAusgang = True
                    lModus = 0
                Case Else
                    ' While ALPHA is active, the outbound WebAkte, RechtsschutzManager and
                    ' Schadenmanager routes become 0; only WebAkte_In survives.
                    Select Case objEADoc.WebAkte
                        Case DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte
                            lModus = eDocTypeVersandWeg.WebAkte_In

                        Case DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager
                            If IstInEntwicklung("ALPHA") Then
                                lModus = 0
                            Else
                                lModus = eDocTypeVersandWeg.RechtMgr_Out
                            End If
                        Case DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager
                            If IstInEntwicklung("ALPHA") Then
                                lModus = 0
                            Else
                                lModus = eDocTypeVersandWeg.SchadMgr_Out
                            End If
                        Case DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte
                            If IstInEntwicklung("ALPHA") Then
                                lModus = 0
                            Else
                                lModus = eDocTypeVersandWeg.WebAkte_Out
                            End If
                        Case DMSDocumentFields.StatusWebAkte.Keine
                            lModus = 0
                    End Select
            End Select

            ' lModus 0 here means the first pass did not settle the route. Only the
            ' bWechselEinAusgang and bModuleOutput cases try further.
            If lModus = 0 Then
                'Normaler Ein/Ausgang
                If bWechselEinAusgang Then
                    'Besondere Richtungsbestimmung
                    If Val(get_value(EnumGridValues.InOut)) > 0 Then

                        If CType(get_value(EnumGridValues.Typ).RAToInteger, DMSDocumentFields.EnumQuelle) = DMSDocumentFields.EnumQuelle.NotValid Or _
                            CType(get_value(EnumGridValues.Typ).RAToInteger, DMSDocumentFields.EnumQuelle) = DMSDocumentFields.EnumQuelle.Direktdruck_PDF Then
                            lModus = GetLDocSourceModule(objEADoc.SourceModule)
                        Else
                            ' InOut codes 1 to 4 mark input and 5 to 8 output. Memoclip,
                            ' Telefonnotiz and Intern set neither, so the channel select below
                            ' yields 0 for them.
                            Select Case CType(get_value(EnumGridValues.InOut).RAToInteger, eDocTypeInOut)
                                Case eDocTypeInOut.eDTInOut_Dritte_In, eDocTypeInOut.eDTInOut_Gegner_In, eDocTypeInOut.eDTInOut_Gericht_In, eDocTypeInOut.eDTInOut_Mandant_In
                                    bOutput = False
                                    bInput = True
                                Case eDocTypeInOut.eDTInOut_Dritte_Out, eDocTypeInOut.eDTInOut_Gegner_Out, eDocTypeInOut.eDTInOut_Gericht_Out, eDocTypeInOut.eDTInOut_Mandant_Out
                                    bOutput = True
                                    bInput = False
                                Case Else
                                    bOutput = False
                                    bInput = False
                            End Select


                            'In und Outputwege sind in der gespeicherten Variable hard kodiert und können als "Konstanten verwendet werden."
                            'RaeEpost Variable Raee_Input --> 34, Raee_Output --> 35


                            Select Case CType(get_value(EnumGridValues.Typ).RAToInteger, DMSDocumentFields.EnumQuelle)
                                ' Each channel then takes its In or Out route. For example,
                                ' Fax_Eingang with InOut Gericht_Out (7) gives Fax_Out (30), or 0
                                ' while ALPHA is active.
                                Case DMSDocumentFields.EnumQuelle.Fax_Eingang
                                    If bInput Then
                                        lModus = eDocTypeVersandWeg.Fax_In
                                    ElseIf bOutput Then
                                        If IstInEntwicklung("ALPHA") Then
                                            lModus = 0
                                        Else
                                            lModus = eDocTypeVersandWeg.Fax_Out
                                        End If

                                    Else
                                        lModus = 0
                                    End If
                                Case DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage
                                    If bInput Then
                                        lModus = eDocTypeVersandWeg.Mail_In
                                    ElseIf bOutput Then
                                        If IstInEntwicklung("ALPHA") Then
                                            lModus = 0
                                        Else
                                            lModus = eDocTypeVersandWeg.Mail_Out
                                        End If

                                    Else
                                        lModus = 0
                                    End If
                                Case DMSDocumentFields.EnumQuelle.LotusNotes
                                    If bInput Then
                                        lModus = eDocTypeVersandWeg.Lotus_In
                                    ElseIf bOutput Then
                                        If IstInEntwicklung("ALPHA") Then
                                            lModus = 0
                                        Else
                                            lModus = eDocTypeVersandWeg.Lotus_Out
                                        End If

                                    Else
                                        lModus = 0
                                    End If
                                Case DMSDocumentFields.EnumQuelle.Gerichtsbriefkasten
                                    If bInput Then
                                        lModus = eDocTypeVersandWeg.GBK_In
                                    ElseIf bOutput Then
                                        If IstInEntwicklung("ALPHA") Then
                                            lModus = 0
                                        Else
                                            lModus = eDocTypeVersandWeg.GBK_Out
                                        End If
                                    Else
                                        lModus = 0
                                    End If
                                Case DMSDocumentFields.EnumQuelle.RAE_Post
                                    If bInput Then
                                        lModus = eDocTypeVersandWeg.RaEPost_In
                                    ElseIf bOutput Then
                                        If IstInEntwicklung("ALPHA") Then
                                            lModus = 0
                                        Else
                                            lModus = eDocTypeVersandWeg.RaEPost_Out
                                        End If
                                    Else
                                        lModus = 0
                                    End If
                                Case DMSDocumentFields.EnumQuelle.RAE_Post_Anlage
                                    If bInput Then
                                        lModus = eDocTypeVersandWeg.raebriefAnlage_In
                                    ElseIf bOutput Then
                                        If IstInEntwicklung("ALPHA") Then
                                            lModus = 0
                                        Else
                                            lModus = eDocTypeVersandWeg.raebriefAnlage_Out
                                        End If

                                    Else
                                        lModus = 0
                                    End If
                                ' An EVS document with at least one ChildLinks entry counts as an
                                ' attachment: inbound EVS_Anlage_In (40), outbound EVS_Anlage_Out
                                ' (41). Without entries, or with ChildLinks Nothing, it gets
                                ' EVS_In (38) or EVS_Out (39).
                                Case DMSDocumentFields.EnumQuelle.EVS
                                    If Not objEADoc.ChildLinks Is Nothing AndAlso objEADoc.ChildLinks.Length > 0 Then
                                        If bInput Then
                                            lModus = eDocTypeVersandWeg.EVS_Anlage_In
                                        ElseIf bOutput Then
                                            If IstInEntwicklung("ALPHA") Then
                                                lModus = 0
                                            Else
                                                lModus = eDocTypeVersandWeg.EVS_Anlage_Out
                                            End If
                                        Else
                                            lModus = 0
                                        End If
                                    Else
                                        If bInput Then
                                            lModus = eDocTypeVersandWeg.EVS_In
                                        ElseIf bOutput Then
                                            If IstInEntwicklung("ALPHA") Then
                                                lModus = 0
                                            Else
                                                lModus = eDocTypeVersandWeg.EVS_Out
                                            End If
                                        Else
                                            lModus = 0
                                        End If
                                    End If
                                Case Else
                                    lModus = 0
                            End Select
                        End If
                    Else
                        'Input/Output nicht bestimmt
                        lModus = 0
                    End If
                Else
                    ' Print outputs without a channel show the module they came from; for example,
                    ' SourceModule.Word gives ModWord (11). ALPHA suppresses this to 0.
                    If bModuleOutput Then
                        If IstInEntwicklung("ALPHA") Then
                            lModus = 0
                        Else
                            lModus = GetLDocSourceModule(objEADoc.SourceModule)
                        End If
                    End If
                    'Normaler Modulausgang
                End If
            End If

            ' lModus is an Integer and is stored as its decimal text, for example "22" for Fax_In.
            Call set_value(EnumGridValues.VersandWeg, lModus)

        End Sub

        ''' <summary>
        ''' Maps a SourceModule to a module code: in the eDocTypeUrsprungsModul numbering when
        ''' bUrsprungsModul is True, in eDocTypeVersandWeg otherwise. Both numberings agree up to
        ''' ModZV (17) and differ for OpenOffice, 19 versus 37. Modules without a case give 0.
        ''' </summary>
        Private Function getModuleDocType(ByVal Modul As SourceModule, Optional ByVal bUrsprungsModul As Boolean = False) As Integer
            Dim lModule As Integer
            Select Case Modul
                Case SourceModule.LotusNotes
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModAdressen), CInt(eDocTypeVersandWeg.ModAdressen))
                Case SourceModule.Aktenverwaltung
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModAkten), CInt(eDocTypeVersandWeg.ModAkten))
                Case SourceModule.AktenKontenblatt
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModAktenKonto), CInt(eDocTypeVersandWeg.ModAktenKonto))
                Case SourceModule.FiBu
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModFiBu), CInt(eDocTypeVersandWeg.ModFiBu))
                Case SourceModule.Gebühren
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModGebuehren), CInt(eDocTypeVersandWeg.ModGebuehren))
                Case SourceModule.Insolvenzmanager
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModInsolvenz), CInt(eDocTypeVersandWeg.ModInsolvenz))
                Case SourceModule.KTV
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModKTV), CInt(eDocTypeVersandWeg.ModKTV))
                Case SourceModule.Word
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModWord), CInt(eDocTypeVersandWeg.ModWord))
                Case SourceModule.Notariat
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModNotariat), CInt(eDocTypeVersandWeg.ModNotariat))
                Case SourceModule.OffenePosten
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModOffenePosten), CInt(eDocTypeVersandWeg.ModOffenePosten))
                Case SourceModule.Verfahrensmanager
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModVerfahren), CInt(eDocTypeVersandWeg.ModVerfahren))
                Case SourceModule.ZV100

                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModZV), CInt(eDocTypeVersandWeg.ModZV))
                Case SourceModule.Berechnungen
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModBerechnungen), CInt(eDocTypeVersandWeg.ModBerechnungen))
                Case SourceModule.NAWA
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_ModNachrichten), CInt(eDocTypeVersandWeg.ModNachrichten))
                Case SourceModule.OpenOffice
                    lModule = If(bUrsprungsModul, CInt(eDocTypeUrsprungsModul.eDTUrsprungsModul_OpenOffice), CInt(eDocTypeVersandWeg.ModOpenOffice))
                Case Else
                    lModule = 0
            End Select
            Return lModule
        End Function

        ''' <summary>
        ''' Builds an outbound route independent of InOut. A WebAkte status sets a first value. Each
        ''' GesendetAls/GesendetAn flag then overwrites it in the order e-mail, fax, court mailbox,
        ''' beA, so the last true flag wins: e-mail and beA both set give beA_Out (42). With nothing
        ''' set, the slot gets "0".
        ''' </summary>
        Private Sub clmVersandWegAusgang_Bestimmen(ByVal objEADoc As DMSDocumentFields)
            Dim lModus As eDocTypeVersandWeg = Nothing
            'Verdeckter Ausgang per WebAkte, Lotus, Fax, Scanner
            Select Case objEADoc.WebAkte
                Case DMSDocumentFields.StatusWebAkte.EmpfangenVon_WebAkte
                    lModus = eDocTypeVersandWeg.WebAkte_In
                Case DMSDocumentFields.StatusWebAkte.GesendetAn_RechtsschutzManager
                    lModus = eDocTypeVersandWeg.RechtMgr_Out
                Case DMSDocumentFields.StatusWebAkte.GesendetAn_Schadenmanager
                    lModus = eDocTypeVersandWeg.SchadMgr_Out
                Case DMSDocumentFields.StatusWebAkte.GesendetAn_WebAkte
                    lModus = eDocTypeVersandWeg.WebAkte_Out
            End Select
            If objEADoc.GesendetAls_EMail Then
                lModus = eDocTypeVersandWeg.Mail_Out
            End If
            If objEADoc.GesendetAls_Fax Then
                lModus = eDocTypeVersandWeg.Fax_Out
            End If
            If objEADoc.GesendetAn_GBK Then
                lModus = eDocTypeVersandWeg.GBK_Out
            End If
            If objEADoc.GesendetAn_beA Then
                lModus = eDocTypeVersandWeg.beA_Out
            End If

            Call set_value(EnumGridValues.VersandWegAusgang, CInt(lModus).ToString)
        End Sub

        ''' <summary>
        ''' Chooses the storage format. A .wav or .wav.enc original returns Audio (1) at once.
        ''' Otherwise Typ maps to a format, and for child documents a recognised file kind replaces
        ''' it. If the result is still 0, KTV and Word modules decide by whether the print file is a
        ''' PDF, and other modules fall back to the file kind alone.
        ''' </summary>
        Private Sub clmSpeicherFormat_Bestimmen(ByVal objEADoc As DMSDocumentFields)
            Dim lModus As eDocTypeSpeicherFormat = Nothing

            ' EndsWith ignores case here, so an original named "DIKTAT.WAV" also counts as audio.
            If objEADoc.DateinameOrg.EndsWith(".wav", StringComparison.CurrentCultureIgnoreCase) _
                    Or objEADoc.DateinameOrg.EndsWith(".wav.enc", StringComparison.CurrentCultureIgnoreCase) Then
                ' Exit Sub skips the parent and fallback steps, so audio originals stay Audio even
                ' for child documents.
                Call set_value(EnumGridValues.SaveFormat, 1)
                Exit Sub
            End If

            ' Typ codes group into formats. For example, 65 and 71 are Word PDF drafts (5), 45 and
            ' 76 are Adobe (13), and 30, 34, 130 and 230 are Briefdatei 1. Archive codes 16 and
            ' 17, like 0, match nothing and go through the fallback below.
            Select Case get_value(EnumGridValues.Typ).RAToInteger
                Case 65, 71
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_PDF_Word
                Case 66, 72
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_PDF_KTV
                Case 69
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_Text_KTV
                Case 70
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_Text_Word
                Case 3, 80
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Excel
                Case 45
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Adobe
                Case 73
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_Word
                Case 74
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_KTV
                Case 1, 12, 21, 61
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Word
                Case 9, 20
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_KTV
                Case 19, 63
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Audio
                Case 76
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Adobe
                Case 30, 34, 130, 230
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_BriefDatei_1
                Case 31, 131, 231
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_BriefDatei_2
                Case 32
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_BriefDatei_3

                Case 88, 90
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_PDF_OpenOffice
                Case 89
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_Text_OpenOffice
                Case 91
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_OpenOffice
                Case 92, 93
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_OpenOffice
                Case 75
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Telefonnotiz
                Case 96
                    lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Terminevorblatt

                Case Else
                    lModus = 0
            End Select

            ' For child documents, a recognised file kind wins over the Typ-derived format; an
            ' unrecognised kind keeps lModus as the default.
            If Not IstInEntwicklung("V03") AndAlso (objEADoc.ParentDocRecordID > 0) Then
                lModus = CheckDocumentType(objEADoc, lModus)
            End If

            ' Example: a KTV-module document with no matching Typ and a PDF print file becomes
            ' Endfassung_PDF_KTV (8); without the PDF it becomes KTV (10).
            If lModus = 0 Then
                If objEADoc.SourceModule = SourceModule.KTV Then
                    ' KTV
                    If GetFileExtensionLCase(objEADoc.DateinameDruck).Equals(".pdf") Then
                        lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_KTV
                    Else
                        lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_KTV
                    End If
                ElseIf objEADoc.SourceModule = SourceModule.Word Then
                    ' Word
                    If GetFileExtensionLCase(objEADoc.DateinameDruck).Equals(".pdf") Then
                        lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_Word
                    Else
                        lModus = eDocTypeSpeicherFormat.eDTSpeicherFormat_Word
                    End If
                Else
                    lModus = CheckDocumentType(objEADoc, 0)
                End If
            End If

            ' lModus is an eDocTypeSpeicherFormat and reaches the slot as its number, for example
            ' "9" for Endfassung_PDF_Word.
            Call set_value(EnumGridValues.SaveFormat, lModus)

        End Sub

        ''' <summary>
        ''' Turns GetDocumentType's file kind into a storage format. Word and KTV split on whether
        ''' DateinameDruck is a PDF. Audio, OpenOffice Writer and Unknown kinds return lDefault. For
        ''' example, a .msg file gives Msg (12), and a .htm file gives Html (14).
        ''' </summary>
        Private Function CheckDocumentType(ByVal objEADoc As DMSDocumentFields, ByVal lDefault As eDocTypeSpeicherFormat) As eDocTypeSpeicherFormat
            Select Case GetDocumentType(objEADoc)
                Case eDocType.eDocType_Grafik
                    CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Grafik
                Case eDocType.eDocType_Msg
                    CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Msg
                Case eDocType.eDocType_Pdf
                    CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Adobe

                Case eDocType.eDocType_Word
                    If GetFileExtensionLCase(objEADoc.DateinameDruck).Equals(".pdf") Then
                        CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_Word
                    Else
                        CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Word
                    End If
                Case eDocType.eDocType_KTV
                    If GetFileExtensionLCase(objEADoc.DateinameDruck).Equals(".pdf") Then
                        CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_KTV
                    Else
                        CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_KTV
                    End If

                Case eDocType.eDocType_Excel
                    CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Excel
                Case eDocType.eDocType_Html
                    CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_Html
                Case eDocType.eDocType_raeBrief
                    CheckDocumentType = eDocTypeSpeicherFormat.eDTSpeicherFormat_EBrief
                Case Else
                    CheckDocumentType = lDefault
            End Select
        End Function

        ''' <summary>
        ''' Writes the source module code in UrsprungsModul numbering while ALPHA is active, "0"
        ''' otherwise. GetValues calls it only under ALPHA.
        ''' </summary>
        Private Sub clmUrsprungsModul_Bestimmen(ByVal Modul As SourceModule)
            If IstInEntwicklung("ALPHA") Then
                set_value(EnumGridValues.SourceModul, GetLDocSourceModule(Modul, True).ToString)
            Else
                set_value(EnumGridValues.SourceModul, "0")
            End If

        End Sub

        ''' <summary>
        ''' Negative module values give 0 without a lookup, and lookup results below 1 are clamped
        ''' to 0.
        ''' </summary>
        Private Function GetLDocSourceModule(ByVal Modul As SourceModule, Optional ByVal bUrsprungsModul As Boolean = False) As Integer
            Dim lRet As Integer = 0
            If Not Modul < 0 Then
                lRet = getModuleDocType(Modul, bUrsprungsModul)
                If lRet < 1 Then
                    lRet = 0
                End If
            End If
            Return lRet
        End Function

        ''' <summary>
        ''' Classifies the file by extension. Dateiname is used unless it has no dot; then
        ''' DateinameOrg is used, and if that has no dot either the kind is Unknown. The order of
        ''' tests matters: GetFileKind's Grafik group comes first, with .pdf in it split off as Pdf,
        ''' then .msg, Excel, HTML, .emessage, the Text group and the Audio group.
        ''' </summary>
        Private Function GetDocumentType(ByVal objEADoc As DMSDocumentFields) As eDocType
            Dim sName As String = objEADoc.Dateiname
            Dim sPosExt As String

            If Not sName.Contains(".") Then sName = objEADoc.DateinameOrg
            If Not sName.Contains(".") Then
                GetDocumentType = eDocType.eDocType_Unknown
                Exit Function
            End If

            'Letzter Punkt = Datenameerweiterungsbeginn
            sPosExt = GetFileExtensionLCase(sName)


            If GetFileKind(sPosExt) = FileKind.Grafik Then
                If sPosExt = ".pdf" Then
                    GetDocumentType = eDocType.eDocType_Pdf
                Else
                    GetDocumentType = eDocType.eDocType_Grafik
                End If

            ElseIf sPosExt = ".msg" Then

                GetDocumentType = eDocType.eDocType_Msg

            ElseIf sPosExt = ".xls" Or sPosExt = ".xlsx" Then
                GetDocumentType = eDocType.eDocType_Excel
            ElseIf sPosExt = ".htm" Or sPosExt = ".html" Or sPosExt = ".shtml" Or sPosExt = ".shtm" Then

                GetDocumentType = eDocType.eDocType_Html
            ElseIf sPosExt = ".emessage" Then

                GetDocumentType = eDocType.eDocType_raeBrief

            ElseIf GetFileKind(sPosExt) = FileKind.Text Then
                ' A .doc or .docx extension is Word whatever Quelle says. Other Text-group
                ' extensions are classified by the document's source.
                If sPosExt = ".doc" OrElse sPosExt = ".docx" Then
                    GetDocumentType = eDocType.eDocType_Word
                    Exit Function
                End If

                Select Case objEADoc.Quelle
                    Case DMSDocumentFields.EnumQuelle.KTV_Archiviert
                        GetDocumentType = eDocType.eDocType_KTV
                    Case DMSDocumentFields.EnumQuelle.KTV_Entwurf_PDF, DMSDocumentFields.EnumQuelle.KTV_Entwurf_PDF_Text
                        GetDocumentType = eDocType.eDocType_KTV
                    Case DMSDocumentFields.EnumQuelle.KTV_Entwurf_Text
                        GetDocumentType = eDocType.eDocType_KTV
                    Case DMSDocumentFields.EnumQuelle.KTV_Endfassung_PDF_Text
                        GetDocumentType = eDocType.eDocType_KTV

                    Case DMSDocumentFields.EnumQuelle.Word_Archiviert
                        GetDocumentType = eDocType.eDocType_Word
                    Case DMSDocumentFields.EnumQuelle.Word_Entwurf_PDF, DMSDocumentFields.EnumQuelle.Word_Entwurf_PDF_Text
                        GetDocumentType = eDocType.eDocType_Word
                    Case DMSDocumentFields.EnumQuelle.Word_Entwurf_Text
                        GetDocumentType = eDocType.eDocType_Word
                    Case DMSDocumentFields.EnumQuelle.Word_Endfassung_PDF_Text
                        GetDocumentType = eDocType.eDocType_Word
                    Case DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_PDF, DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_Text, DMSDocumentFields.EnumQuelle.OpenOffice_Entwurf_PDF_Text, DMSDocumentFields.EnumQuelle.OpenOffice_Endfassung_PDF_Text, DMSDocumentFields.EnumQuelle.OpenOffice_Archiviert
                        GetDocumentType = eDocType.eDocType_OpenOfficeWriter
                    Case Else
                        ' Sources without a family follow the preferred word processor. If
                        ' BevorzugteTV is none of the three, the function returns 0, which is no
                        ' eDocType member, and CheckDocumentType falls to its default.
                        Select Case Main.Settings.BevorzugteTV
                            Case Textverarbeitung.MSWord
                                GetDocumentType = eDocType.eDocType_Word
                                Exit Function
                            Case Textverarbeitung.KTV
                                GetDocumentType = eDocType.eDocType_KTV
                                Exit Function
                            Case Textverarbeitung.OpenOffice
                                GetDocumentType = eDocType.eDocType_OpenOfficeWriter
                                Exit Function
                        End Select

                End Select


            ElseIf GetFileKind(sPosExt) = FileKind.Audio Then
                GetDocumentType = eDocType.eDocType_Audio
            Else

                GetDocumentType = eDocType.eDocType_Unknown
            End If
        End Function

        ''' <summary>
        ''' Maps an InOut code to its party icon. Intern shares Hut_Unzugeordnet, and a code with no
        ''' case returns 0.
        ''' </summary>
        Private Function GetImageID_InOut(ByVal lTyp As eDocTypeInOut) As Images
            Select Case lTyp
                Case eDocTypeInOut.eDTInOut_Dritte_In
                    GetImageID_InOut = Images.Hut_Dritte_In
                Case eDocTypeInOut.eDTInOut_Mandant_In
                    GetImageID_InOut = Images.Hut_Mandant_In
                Case eDocTypeInOut.eDTInOut_Gericht_In
                    GetImageID_InOut = Images.Hut_Gericht_In
                Case eDocTypeInOut.eDTInOut_Gegner_In
                    GetImageID_InOut = Images.Hut_Gegner_In
                Case eDocTypeInOut.eDTInOut_Dritte_Out
                    GetImageID_InOut = Images.Hut_Dritte_Out
                Case eDocTypeInOut.eDTInOut_Mandant_Out
                    GetImageID_InOut = Images.Hut_Mandant_Out
                Case eDocTypeInOut.eDTInOut_Gericht_Out
                    GetImageID_InOut = Images.Hut_Gericht_Out
                Case eDocTypeInOut.eDTInOut_Gegner_Out
                    GetImageID_InOut = Images.Hut_Gegner_Out
                Case eDocTypeInOut.eDTInOut_Unzugeordnet
                    GetImageID_InOut = Images.Hut_Unzugeordnet
            Case eDocTypeInOut.eDTInOut_Telefonnotiz
                GetImageID_InOut = Images.Hut_Telefonnotiz
            Case eDocTypeInOut.eDTInOut_Memoclip
                GetImageID_InOut = Images.Hut_Memoclip
            Case eDocTypeInOut.eDTInOut_Intern
                GetImageID_InOut = Images.Hut_Unzugeordnet
            Case Else

            End Select
        End Function

        ''' <summary>
        ''' Maps a route code to its icon. Inbound routes always get theirs, while outbound ones
        ''' return 0 while ALPHA is active. Routes with no case, such as Memoclip, ModDD, ModD or
        ''' Telefonnotiz, return 0.
        ''' </summary>
        Private Function GetImageID_Versandweg(ByVal lTyp As eDocTypeVersandWeg) As Images

                Select Case lTyp
                Case eDocTypeVersandWeg.ModAkten
                    GetImageID_Versandweg = Images.Hut_ModAkten_A
                Case eDocTypeVersandWeg.ModAdressen
                    GetImageID_Versandweg = Images.Hut_ModAdressen_B
                Case eDocTypeVersandWeg.ModAktenKonto
                    GetImageID_Versandweg = Images.Hut_ModAktenKonto_C
                Case eDocTypeVersandWeg.ModFiBu
                    GetImageID_Versandweg = Images.Hut_ModFiBu_F
                Case eDocTypeVersandWeg.ModGebuehren
                    GetImageID_Versandweg = Images.Hut_ModGebuehren_G
                Case eDocTypeVersandWeg.ModInsolvenz
                    GetImageID_Versandweg = Images.Hut_ModInsolvenz_I
                Case eDocTypeVersandWeg.ModKTV
                    GetImageID_Versandweg = Images.Hut_ModKTV_K
                Case eDocTypeVersandWeg.ModWord
                    GetImageID_Versandweg = Images.Hut_ModWord_M
                Case eDocTypeVersandWeg.ModNotariat
                    GetImageID_Versandweg = Images.Hut_ModNotariat_N
                Case eDocTypeVersandWeg.ModOffenePosten
                    GetImageID_Versandweg = Images.Hut_ModOffenePosten_O
                Case eDocTypeVersandWeg.ModVerfahren
                    GetImageID_Versandweg = Images.Hut_ModVerfahren_V
                Case eDocTypeVersandWeg.ModNachrichten
                    GetImageID_Versandweg = Images.Hut_ModNachrichten_W
                Case eDocTypeVersandWeg.ModBerechnungen
                    GetImageID_Versandweg = Images.Hut_ModBerechnungen_X
                Case eDocTypeVersandWeg.ModZV
                    GetImageID_Versandweg = Images.Hut_ModZV_Z
                Case eDocTypeVersandWeg.GBK_In
                    GetImageID_Versandweg = Images.GBK_In
                Case eDocTypeVersandWeg.RaEPost_In
                    GetImageID_Versandweg = Images.RaEPost_In
                Case eDocTypeVersandWeg.raebriefAnlage_In
                    GetImageID_Versandweg = Images.raebriefAnlage_In
                Case eDocTypeVersandWeg.Eingefuegt_In
                    GetImageID_Versandweg = Images.Eingefuegt_In
                Case eDocTypeVersandWeg.WebAkte_In
                    GetImageID_Versandweg = Images.WebAkte_In
                Case eDocTypeVersandWeg.Fax_In
                    GetImageID_Versandweg = Images.Fax_In
                Case eDocTypeVersandWeg.Lotus_In
                    GetImageID_Versandweg = Images.Lotus_In
                    Case eDocTypeVersandWeg.Mail_In
                        GetImageID_Versandweg = Images.Mail_In
                Case eDocTypeVersandWeg.Scan_In
                    GetImageID_Versandweg = Images.Scan_In
                Case eDocTypeVersandWeg.GBK_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.GBK_Out
                    End If
                Case eDocTypeVersandWeg.RaEPost_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.RaEPost_Out
                    End If
                Case eDocTypeVersandWeg.raebriefAnlage_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.raebriefAnlage_Out
                    End If
                Case eDocTypeVersandWeg.RechtMgr_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.RechtMgr_Out
                    End If
                Case eDocTypeVersandWeg.SchadMgr_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.SchadMgr_Out
                    End If
                Case eDocTypeVersandWeg.WebAkte_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.WebAkte_Out
                    End If
                Case eDocTypeVersandWeg.Fax_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.Fax_Out
                    End If
                Case eDocTypeVersandWeg.Lotus_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.Lotus_Out
                    End If
                Case eDocTypeVersandWeg.Mail_Out
                    If IstInEntwicklung("ALPHA") Then
                        GetImageID_Versandweg = 0
                    Else
                        GetImageID_Versandweg = Images.Mail_Out
                    End If
                Case eDocTypeVersandWeg.SMS_In
                    GetImageID_Versandweg = Images.SMS_In
                Case eDocTypeVersandWeg.EVS_In
                        GetImageID_Versandweg = Images.EVS_In
                    Case eDocTypeVersandWeg.EVS_Out
                        GetImageID_Versandweg = Images.EVS_Out
                    Case eDocTypeVersandWeg.EVS_Anlage_In
                        GetImageID_Versandweg = Images.EVSAnlage_In
                    Case eDocTypeVersandWeg.EVS_Anlage_Out
                        GetImageID_Versandweg = Images.EVSAnlage_Out
                    Case eDocTypeVersandWeg.beA_Out
                        GetImageID_Versandweg = Images.beA_Out
                Case Else

            End Select
        End Function

        ''' <summary>
        ''' Maps a storage format to its icon. Entwurf_Text formats use the DocAndLink icons,
        ''' Endfassung PDF formats the DocAndPreView icons, and Terminevorblatt the Adobe icon.
        ''' eDTSpeicherFormat_OpenOffice has no case and gives 0.
        ''' </summary>
        Private Function GetImageID_Speicherformat(ByVal lTyp As eDocTypeSpeicherFormat) As Images
            'Nur aktuell zulässige Werte zurückgeben
            Select Case lTyp
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Word
                    GetImageID_Speicherformat = Images.WinWord
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Excel
                    GetImageID_Speicherformat = Images.Excel
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_KTV
                    GetImageID_Speicherformat = Images.KTV
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Audio
                    GetImageID_Speicherformat = Images.WAV
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Adobe
                    GetImageID_Speicherformat = Images.Adobe
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_PDF_Word
                    GetImageID_Speicherformat = Images.Entwurf_PDF_Word
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_PDF_KTV
                    GetImageID_Speicherformat = Images.Entwurf_PDF_KTV
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_Text_KTV
                    GetImageID_Speicherformat = Images.KTVDocAndLink
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_Text_Word
                    GetImageID_Speicherformat = Images.WordDocAndLink
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_Word
                    GetImageID_Speicherformat = Images.WordDocAndPreView
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_KTV
                    GetImageID_Speicherformat = Images.KTVDocAndPreView
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Msg
                    GetImageID_Speicherformat = Images.Msg
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Grafik
                    GetImageID_Speicherformat = Images.Grafik
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Html
                    GetImageID_Speicherformat = Images._Html
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_BriefDatei_1
                    GetImageID_Speicherformat = Images.Briefdatei1
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_BriefDatei_2
                    GetImageID_Speicherformat = Images.Briefdatei2
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_BriefDatei_3
                    GetImageID_Speicherformat = Images.Briefdatei3
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_PDF_OpenOffice
                    GetImageID_Speicherformat = Images.OpenOffice_Entwurf_PDF
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Entwurf_Text_OpenOffice
                    GetImageID_Speicherformat = Images.OpenOffice_Entwurf_Text
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Endfassung_PDF_OpenOffice
                    GetImageID_Speicherformat = Images.OpenOffice_Endfassung_PDF_Text
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_EBrief
                    GetImageID_Speicherformat = Images._EBrief
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Telefonnotiz
                    GetImageID_Speicherformat = Images.Telefonnotiz
                Case eDocTypeSpeicherFormat.eDTSpeicherFormat_Terminevorblatt
                    GetImageID_Speicherformat = Images.Adobe
                Case Else
                    GetImageID_Speicherformat = 0
            End Select
        End Function

        ''' <summary>
        ''' Module icons for the SourceModul column. OpenOffice gives 0 explicitly; Memoclip, ModDD,
        ''' ModD and Telefonnotiz give 0 through Case Else.
        ''' </summary>
        Private Function GetImageID_UrsprungsModul(ByVal lTyp As eDocTypeUrsprungsModul) As Images

            'Nur aktuell zulässige Werte zurückgeben
            Select Case lTyp
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModAkten
                    GetImageID_UrsprungsModul = Images.Hut_ModAkten_A
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModAdressen
                    GetImageID_UrsprungsModul = Images.Hut_ModAdressen_B
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModAktenKonto
                    GetImageID_UrsprungsModul = Images.Hut_ModAktenKonto_C
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModFiBu
                    GetImageID_UrsprungsModul = Images.Hut_ModFiBu_F
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModGebuehren
                    GetImageID_UrsprungsModul = Images.Hut_ModGebuehren_G
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModInsolvenz
                    GetImageID_UrsprungsModul = Images.Hut_ModInsolvenz_I
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModKTV
                    GetImageID_UrsprungsModul = Images.Hut_ModKTV_K
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModWord
                    GetImageID_UrsprungsModul = Images.Hut_ModWord_M
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModNotariat
                    GetImageID_UrsprungsModul = Images.Hut_ModNotariat_N
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModOffenePosten
                    GetImageID_UrsprungsModul = Images.Hut_ModOffenePosten_O
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModVerfahren
                    GetImageID_UrsprungsModul = Images.Hut_ModVerfahren_V
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModNachrichten
                    GetImageID_UrsprungsModul = Images.Hut_ModNachrichten_W
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModBerechnungen
                    GetImageID_UrsprungsModul = Images.Hut_ModBerechnungen_X
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_ModZV
                    GetImageID_UrsprungsModul = Images.Hut_ModZV_Z
                Case eDocTypeUrsprungsModul.eDTUrsprungsModul_OpenOffice
                    GetImageID_UrsprungsModul = 0
                Case Else
                    GetImageID_UrsprungsModul = 0
            End Select
        End Function
        ''' <summary>
        ''' Only the eight outbound channel routes listed here get icons, and unlike in
        ''' GetImageID_Versandweg none is suppressed by ALPHA. Any other route gives 0.
        ''' </summary>
        Private Function GetImageID_VersandWegAusgang(ByVal lTyp As eDocTypeVersandWeg) As Images
            Select Case lTyp
                Case eDocTypeVersandWeg.GBK_Out
                    GetImageID_VersandWegAusgang = Images.GBK_Out
                Case eDocTypeVersandWeg.RaEPost_Out
                    GetImageID_VersandWegAusgang = Images.RaEPost_Out
                Case eDocTypeVersandWeg.RechtMgr_Out
                    GetImageID_VersandWegAusgang = Images.RechtMgr_Out
                Case eDocTypeVersandWeg.SchadMgr_Out
                    GetImageID_VersandWegAusgang = Images.SchadMgr_Out
                Case eDocTypeVersandWeg.WebAkte_Out
                    GetImageID_VersandWegAusgang = Images.WebAkte_Out
                Case eDocTypeVersandWeg.Fax_Out
                    GetImageID_VersandWegAusgang = Images.Fax_Out
                Case eDocTypeVersandWeg.Lotus_Out
                    GetImageID_VersandWegAusgang = Images.Lotus_Out
                Case eDocTypeVersandWeg.Mail_Out
                    GetImageID_VersandWegAusgang = Images.Mail_Out
                Case Else
                    GetImageID_VersandWegAusgang = 0
            End Select
        End Function
        ''' <summary>
        ''' Maps a Typ code to its icon, with several codes sharing one: 16 to 18 Archiv, 15 and 77
        ''' MEMO, 20 to 22 Dokument, 14 and 44 Eingefuegt, 71 and 65 Entwurf_PDF_Word. Codes 76, 78,
        ''' 79 and 81 show Leer as 0 does, and unlisted codes return 0.
        ''' </summary>
        Private Function GetImageID_Typ(ByVal l As Integer) As Images
            Select Case l
                Case 0
                    GetImageID_Typ = Images.Leer
                Case 1
                    GetImageID_Typ = Images.WinWord
                Case 2
                    GetImageID_Typ = Images.Fax
                Case 3
                    GetImageID_Typ = Images.Excel
                Case 7
                    GetImageID_Typ = Images.Scan
                Case 9
                    GetImageID_Typ = Images.KTV
                Case 11
                    GetImageID_Typ = Images.Mail
                Case 15, 77
                    GetImageID_Typ = Images.MEMO
                Case 16, 17, 18
                    GetImageID_Typ = Images.Archiv
                Case 19
                    GetImageID_Typ = Images.WAV
                Case 20
                    GetImageID_Typ = Images.Dokument
                Case 21
                    GetImageID_Typ = Images.Dokument
                Case 22
                    GetImageID_Typ = Images.Dokument
                Case 25
                    GetImageID_Typ = Images.DOS_Kommentar
                Case 30, 130, 230
                    GetImageID_Typ = Images.Briefdatei1
                Case 31, 131, 231
                    GetImageID_Typ = Images.Briefdatei2
                Case 32
                    GetImageID_Typ = Images.Briefdatei3
                Case 34
                    GetImageID_Typ = Images.Briefdatei1
                Case 35
                    GetImageID_Typ = Images.WebAkte1
                Case 36
                    GetImageID_Typ = Images.WebAkte2
                Case 37
                    GetImageID_Typ = Images.WDM
                Case 38
                    GetImageID_Typ = Images.SchadMgr
                Case 39
                    GetImageID_Typ = Images.RechtMgr
                Case 41
                    GetImageID_Typ = Images.ERVuSig
                Case 42, 43
                    GetImageID_Typ = Images.ERVSig
                Case 14, 44
                    GetImageID_Typ = Images.Eingefuegt
                Case 45
                    GetImageID_Typ = Images.Adobe
                Case 61
                    GetImageID_Typ = Images.WordTon

                Case 65
                    GetImageID_Typ = Images.Entwurf_PDF_Word
                Case 66
                    GetImageID_Typ = Images.Entwurf_PDF_KTV
                Case 67
                    GetImageID_Typ = Images.WordDocAndPreViewAR
                Case 68
                    GetImageID_Typ = Images.KTVDocAndPreViewAR
                Case 69
                    GetImageID_Typ = Images.KTVDocAndLink
                Case 70
                    GetImageID_Typ = Images.WordDocAndLink
                Case 71
                    GetImageID_Typ = Images.Entwurf_PDF_Word
                Case 72
                    GetImageID_Typ = Images.Entwurf_PDF_KTV
                Case 73
                    GetImageID_Typ = Images.WordDocAndPreView
                Case 74
                    GetImageID_Typ = Images.KTVDocAndPreView

                Case 88
                    GetImageID_Typ = Images.OpenOffice_Entwurf_PDF
                Case 89
                    GetImageID_Typ = Images.OpenOffice_Entwurf_Text
                Case 91
                    GetImageID_Typ = Images.OpenOffice_Endfassung_PDF_Text
                Case 90
                    GetImageID_Typ = Images.OpenOffice_Entwurf_PDF
                Case 92
                    GetImageID_Typ = Images.OpenOffice_Archiviert
                Case 62
                    GetImageID_Typ = Images.Lotus
                Case 75
                    GetImageID_Typ = Images.Telefonnotiz
                Case 76
                    GetImageID_Typ = Images.Leer
                Case 78
                    GetImageID_Typ = Images.Leer
                Case 79
                    GetImageID_Typ = Images.Leer
                Case 81 'E-Mail an WebAkte
                    GetImageID_Typ = Images.Leer
                Case Else
            End Select

        End Function

        ''' <summary>
        ''' Dispatches to the lookup for the slot. The code slots convert sValue with RAToInteger
        ''' and pass it on as that slot's enum. Art and AkteSort hold a label or a source number,
        ''' not an icon code, and give 0. As the Default property it can also be read as
        ''' helper(index, value).
        ''' </summary>
        Default Public ReadOnly Property GetImageID(ByVal eValueIndex As EnumGridValues, ByVal sValue As String) As Images
            Get
                Select Case eValueIndex

                    Case EnumGridValues.Typ
                        Dim lWert As Integer = sValue.RAToInteger
                        Return GetImageID_Typ(lWert)
                    Case EnumGridValues.SaveFormat
                        Return GetImageID_Speicherformat(sValue.RAToInteger)
                    Case EnumGridValues.SourceModul
                        Return GetImageID_UrsprungsModul(sValue.RAToInteger)
                    Case EnumGridValues.InOut
                        Return GetImageID_InOut(sValue.RAToInteger)
                    Case EnumGridValues.VersandWeg
                        Return GetImageID_Versandweg(sValue.RAToInteger)
                    Case EnumGridValues.VersandWegAusgang
                        Return GetImageID_VersandWegAusgang(sValue.RAToInteger)
                case EnumGridValues.SofortNachricht
                    return GetImageID_Sofortnachricht( sValue.RAToInteger )

                Case EnumGridValues.Art, EnumGridValues.AkteSort


                        Return 0


                End Select
            End Get
        End Property
        Public ReadOnly Property get_value(ByVal eValueIndex As EnumGridValues) As String
            Get
                ' RABetween compares the index with 0 and m_CountValues. When it reports the index
                ' as outside that range, String.Empty is returned without touching the array.
                If RARuntime.Instance.RABetween(eValueIndex, 0, m_CountValues) Then
                    Return m_Values(eValueIndex)
                End If
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Writes without a range check. Some callers pass an Integer or an enum, which VB converts
        ''' implicitly to its decimal text, so SaveFormat Audio is stored as "1".
        ''' </summary>
        Private Sub set_value(ByVal eValueIndex As EnumGridValues, ByVal value As String)
            m_Values(eValueIndex) = value
        End Sub

        ''' <summary>
        ''' Leaves every slot Nothing; only the constructor taking a document computes values.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Computes all slots during construction, so the helper is complete once New returns;
        ''' ViewDMSDocumentFields.GetValues reads it right after.
        ''' </summary>
        Public Sub New(ByVal doc As DMSDocumentFields)
            MyBase.New()
            Call GetValues(doc)
        End Sub

        ''' <summary>
        ''' Classifies instant messages only when GesendetAls_SofortNachricht is set. Telephone
        ''' notes give 2 and ENachricht memos 3. Otherwise the source module decides: EPostfach 4,
        ''' AW100 5, anything else EAkte 1. Documents not sent this way get Keine, stored as "0".
        ''' </summary>
        Private Sub clmSofortNachricht_Bestimmen(ByVal objEADoc As DMSDocumentFields)

            Dim sofortNachrichtType As eSofortnachrichtType
            If objEADoc.GesendetAls_SofortNachricht Then

                Select Case objEADoc.Quelle
                    Case  DMSDocumentFields.EnumQuelle.TelefonNotiz
                        sofortNachrichtType = eSofortnachrichtType.eSofortnachricht_Telefonnotiz
                    case DMSDocumentFields.EnumQuelle.Memo_ENachricht
                        sofortNachrichtType = eSofortnachrichtType.eSofortnachricht_ENachricht
                    Case Else

                        Select Case objEADoc.SourceModule
                            Case SourceModule.EPostfach
                                sofortNachrichtType = eSofortnachrichtType.eSofortnachricht_EPostfach

                            Case SourceModule.AW100
                                sofortNachrichtType = eSofortnachrichtType.eSofortnachricht_AW100
                            Case Else
                                sofortNachrichtType = eSofortnachrichtType.eSofortnachricht_EAkte

                        End Select

                End Select
            Else
                sofortNachrichtType = eSofortnachrichtType.eSofortnachricht_Keine
            End If

            ' CType to Integer followed by CStr stores the kind as decimal text; for example,
            ' AW100 becomes "5".
            set_value( EnumGridValues.SofortNachricht, CStr(CType(sofortNachrichtType, Integer)) )


        End Sub


        ''' <summary>
        ''' Maps each instant-message kind to its icon, key 134 to 138. Keine has no case and
        ''' returns 0.
        ''' </summary>
        Private Function GetImageID_Sofortnachricht(ByVal lTyp As eSofortnachrichtType) As Images
            Select Case lTyp
                case eSofortnachrichtType.eSofortnachricht_Telefonnotiz
                    Return Images.Sofortnachricht_Telefonnotiz
                Case eSofortnachrichtType.eSofortnachricht_EAkte
                    GetImageID_Sofortnachricht = Images.Sofortnachricht_EAkte
                Case eSofortnachrichtType.eSofortnachricht_ENachricht
                    GetImageID_Sofortnachricht = Images.Sofortnachricht_ENachricht
                Case eSofortnachrichtType.eSofortnachricht_EPostfach
                    GetImageID_Sofortnachricht = Images.Sofortnachricht_EPostfach
                Case eSofortnachrichtType.eSofortnachricht_AW100
                    GetImageID_Sofortnachricht = Images.Sofortnachricht_AW100
                Case Else

            End Select
        End Function
    End Class


End Class
End Namespace
