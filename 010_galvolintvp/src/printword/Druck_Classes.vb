Namespace printword
''' <summary>
''' Values are explicit, so adding or reordering members does not shift the numbers of existing
''' ones.
''' </summary>
Public Enum SaveFormat As Short
    ''' <summary>
    ''' 0 is the default of any enum field, so a new SpeichernParameter2017 starts with eSaveFormat
    ''' = FORMAT_NONE.
    ''' </summary>
    FORMAT_NONE = 0
    FORMAT_TEXT = 1
    FORMAT_PDF = 2
    FORMAT_DOCLINK = 3
    FORMAT_DOCPDFLINK = 4
    FORMAT_DOCARCH = 5
    FORMAT_DOCPDFARCH = 6
    FORMAT_ENDFASSUNG_PDF = 7
    FORMAT_ENDFASSUNG_DOC = 8
    FORMAT_ENDFASSUNG_DOCPDF = 9
    ' The names the E-Versand window (044) gives the formats.
    word_nur_formatiert = FORMAT_TEXT
    PDF_nicht_archiviert = FORMAT_PDF
    word_verlinkt = FORMAT_DOCLINK
    word_formatiert_blau_gelb_gemischt_verlinkt = FORMAT_DOCPDFLINK
    word = FORMAT_DOCARCH
    word_formatiert_blau_gelb_gemischt_unverlinkt = FORMAT_DOCPDFARCH
    PDF_archiviert_Endfassung = FORMAT_ENDFASSUNG_PDF
End Enum

''' <summary>
''' Value type: assigning it or passing it ByVal copies every field. A callee that sets iResult or
''' any other field changes only its own copy unless the structure is passed ByRef. String fields
''' are Nothing until assigned.
''' </summary>
Public Structure SpeichernParameter2017
    Public sSachbearbeiter As String
    Public sRubrik As String
    Public sSchlagwort As String
    Public sBemerkung As String
    Public sDDNr As String
    Public sPostkorbOUT As String
    Public iPostkorbIN As Integer
    Public sAktennummer As String
    Public eEmpfaengerArt As galvolin.bu.dms.EmpfaengerArt
    Public sDateiExtension As String
    Public sAbsenderEmpfaenger As String
    Public iAdressNummerGgfVertreter As Integer
    Public bMitEAkte As Boolean
    Public bMitDruckdatei As Boolean
    Public bMitTextverzeichnis As Boolean
    Public eSaveFormat As SaveFormat
    Public iResult As Integer
    Public bSofortnachricht As Boolean
    Public sUnterordner As String
    Public bELO As Boolean
    Public iWorkprogressStatus2 As Integer
    Public iID As Integer
    Public sDKSvonAn As String
    Public bDocumentIsReadOnly As Boolean
    Public bHatUnerledigteVerfugungen As Boolean
    Public bWebAkte As Boolean
    Public sReservierteDDNr As String
    ''' <summary>
    ''' Holds DateTime.MinValue until assigned, so check it before treating it as a real document
    ''' date.
    ''' </summary>
    Public dtDocumentDate As DateTime
    Public sSclipFileName As String
End Structure

Public Enum TV_PrintMode As Short
    ''' <summary>
    ''' 0 is the default, so an unassigned TV_PrintMode field reads as Standard.
    ''' </summary>
    TV_PrintMode_Standard = 0
    TV_PrintMode_SelvoLio = 1
End Enum

''' <summary>
''' Copying this structure copies field values only. oAnlagen, beaEmpfaengerListe and
''' AdressatenEVersand are references, so all copies share and modify the same lists. They are
''' Nothing until a list is created, so check before iterating.
''' </summary>
Public Structure Druckparameter2017
    ''' <summary>
    ''' Counts are 0 in a fresh structure, so nothing is printed for a copy type until its count is
    ''' set.
    ''' </summary>
    Public iAnzOrig As Integer
    Public bAufdruckOrigin As Boolean
    Public iAnzAbschrift As Integer
    Public bAufdruckAbschrift As Boolean
    Public iAnzBegAbschrift As Integer
    Public bAufdruckBegAbschrift As Boolean
    Public iAnzFreiAbschrift As Integer
    Public iAnzEntwurf As Integer
    Public iAnzLAbschrift As Integer
    Public strAufdruckFreiAbschrift As String
    Public strAufdruckLAbschrift As String
    Public bAlleSeiten As Boolean
    Public iVonSeite As Integer
    Public iBisSeite As Integer

    Public strDruckerOriginal As String 'genutzter Drukcer beim drucken des Originals
    Public strSchachtS1Original As String 'genutzter Schacht beim drucken der ersten Seite des Originals
    Public strSchachtFOriginal As String 'genutzter Schacht beim drucken der folge Seiten des Originals
    Public bSignetOriginal As Boolean
    Public bDuplexOriginal As Boolean 'Original beidseitig bedrucken
    Public bDuplexS1Original As Boolean 'erste Seite Original beidseitig bedrucken
    Public bDuplexFOriginal As Boolean 'folge Seiten Original beidseitig bedrucken

    Public strDruckerAbschrift As String 'genutzter Drukcer beim drucken der Abschrift(en)
    Public strSchachtS1Abschrift As String 'genutzter Schacht beim drucken der ersten Seite der Abschriften
    Public strSchachtFAbschrift As String 'genutzter Schacht beim drucken der folge Seiten der Abschriften
    Public bSignetAbschrift As Boolean
    Public bDuplexAbschrift As Boolean 'Abschriften beidseitig bedrucken
    Public bDuplexS1Abschrift As Boolean 'erste Seite Abschrift beidseitig bedrucken
    Public bDuplexFAbschrift As Boolean 'folge Seiten Abschrift beidseitig bedrucken

    Public strDruckerLAbschrift As String 'genutzter Drukcer beim drucken der Letztabschrift
    Public strSchachtS1LAbschrift As String 'genutzter Schacht beim drucken der ersten Seite der Letztabschrift
    Public strSchachtFLAbschrift As String 'genutzter Schacht beim drucken der folge Seiten der Letztbschrift
    Public bSignetLAbschrift As Boolean
    Public bMarkierungLABschrift As Boolean
    Public bDuplexLAbschrift As Boolean 'Letztabschrift beidseitig bedrucken
    Public bDuplexS1LAbschrift As Boolean 'erste Seite Letztabschrift beidseitig bedrucken
    Public bDuplexFLAbschrift As Boolean 'folge Seiten Letztabschrift beidseitig bedrucken
    Public bSignaturmappe As Boolean
    Public bEBrief As Boolean
    Public bEBriefOriginal As Boolean
    Public bEBriefPDF As Boolean

    Public bVersandTextFile As Boolean
    Public bVersandPDFFile As Boolean
    Public bVersandMitKurzbrief As Boolean
    Public bDruckMitKurzbrief As Boolean
    Public bFaxZusätzlich As Boolean
    Public bFaxOriginal As Boolean

    Public oAnlagen As System.Collections.Generic.List(Of EGVPDocumentsItem)
    Public bAnlagenGesammelt As Boolean
    Public bAnlagenstempelBemerkung As Boolean
    Public bAnlageOriginal As Boolean

    Public bDokumentSpeichern As Boolean
    Public bDokumentSpeicherText As Boolean
    Public bTextUndAnlageZusammenPDF As Boolean
    Public bChangeAttachmentsToPDF As Boolean

    Public bChkEAkte As Boolean
    Public bChkDrucken As Boolean
    Public bBEA As Boolean
    Public bChkZustellAnschreiben As Boolean
    Public bChkEB As Boolean
    Public bZA2Fach As Boolean 'Zustellanschreiben zum Brief 2 fach drucken
    Public iZoomOriginal As Integer
    Public iZoomAbschriften As Integer
    Public iSeitenanzahl As Integer
    Public oZusatzanschreiben As Zusatzschreiben
    Public sAktennummer As String

    Public sFaxdrucker As String
    Public bAbschriftPHvorhanden As Boolean

    Public beaAbsender As Selvolio.beA.Export.Absender
    Public beaEmpfaenger As Selvolio.beA.Export.Empfaenger
    Public beaEmpfaengerListe As System.Collections.Generic.List(Of Selvolio.beA.Export.Empfaenger)
    Public sAnlagestring As String

    Public bEVersand As Boolean
    Public bZIP As Boolean
    Public AdressatenEVersand As System.Collections.Generic.List(Of Selvolio.Central.EVersand.Adressat)

    Public pdfPreviewPath As String
    Public pdfFontsEmbedded As Boolean
    Public pdfHasImages As Boolean
    Public pdfUseOCR As Boolean
    Public forceAttachmentSignature As Boolean
    Public bAnlagenSortierfunktion As Boolean
    Public bAnlagenMitNullbeginnen As Boolean

    Public bConvertBeaAttachmentsToPDF As Boolean
End Structure
End Namespace
