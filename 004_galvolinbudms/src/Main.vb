Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.bu.dms.General
Imports galvolin.bu.dms.RAM

''' <summary>
''' Shared state of the DMS: its settings, the pool helpers and the trace queue.
''' </summary>
Public Module Main

    Private ReadOnly _lock As New Object
    Private _settings As Settings

    ''' <summary>One queue thread for all trace output of the DMS.</summary>
    Friend _TraceThread As CQueuedActionsThread = New CQueuedActionsThread() With {.InvokeAsync = True}

    ''' <summary>The control characters 0 to 31.</summary>
    Public ReadOnly Chars0To31 As Char() = Enumerable.Range(0, 32).Select(Function(i) ChrW(i)).ToArray

    ''' <summary>DbType of a .NET column type (GetSchemaTable's DataType).</summary>
    Public ReadOnly typeMap As New Dictionary(Of Type, DbType) From {
        {GetType(Byte), DbType.Byte}, {GetType(SByte), DbType.SByte}, {GetType(Short), DbType.Int16},
        {GetType(UShort), DbType.UInt16}, {GetType(Integer), DbType.Int32}, {GetType(UInteger), DbType.UInt32},
        {GetType(Long), DbType.Int64}, {GetType(ULong), DbType.UInt64}, {GetType(Single), DbType.Single},
        {GetType(Double), DbType.Double}, {GetType(Decimal), DbType.Decimal}, {GetType(Boolean), DbType.Boolean},
        {GetType(String), DbType.String}, {GetType(Char), DbType.StringFixedLength}, {GetType(Guid), DbType.Guid},
        {GetType(DateTime), DbType.DateTime}, {GetType(DateTimeOffset), DbType.DateTimeOffset},
        {GetType(TimeSpan), DbType.Time}, {GetType(Byte()), DbType.Binary}, {GetType(Object), DbType.Object}}

    Friend ReadOnly Property Settings As Settings
        Get
            Initialize()
            Return _settings
        End Get
    End Property

    ''' <summary>Creates the settings of the DMS once.</summary>
    Public Sub Initialize()
        SyncLock _lock
            If _settings Is Nothing Then _settings = New Settings()
        End SyncLock
    End Sub

    Public Function GetShortPool(poolPath As String) As String
        Return CDatenPool.GetShortPool(poolPath)
    End Function

    Public Function GetShortPool(datPath As String, poolPath As String) As String
        Return CDatenPool.GetShortPool(datPath, poolPath)
    End Function

    Public Function GetPoolPathFromShort(shortpool As String) As String
        Return CDatenPool.GetPoolPathFromShort(shortpool)
    End Function

    ''' <summary>True for "X:\..." and "\\server\...".</summary>
    Public Function IsPathAbsolute(path As String) As Boolean
        If String.IsNullOrEmpty(path) Then Return False
        Return path.StartsWith("\\") OrElse path.StartsWith("/") OrElse (path.Length > 2 AndAlso path(1) = ":"c AndAlso (path(2) = "\"c OrElse path(2) = "/"c))
    End Function

    Public Function IsPoolValid(poolPath As String) As Boolean
        Return Not String.IsNullOrEmpty(poolPath) AndAlso CDatenPool.existPool(poolPath)
    End Function

    ''' <summary>True for a path below the temp folder of the user or of the DMS.</summary>
    Public Function IsTempPath(path As String) As Boolean
        If String.IsNullOrEmpty(path) Then Return False
        Dim full = IO.Path.GetFullPath(path)
        Return full.StartsWith(IO.Path.GetTempPath(), StringComparison.OrdinalIgnoreCase) OrElse
               full.StartsWith(IO.Path.GetFullPath(galvolin.bu.Tools.GetTempPath()), StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function GetKundenNummer() As String
        Return Settings.Kundennummer
    End Function

    ''' <summary>Reads (or with Schreiben writes) an Integer value below the SELVOLIO key SuperKey of the user.</summary>
    Public Sub EintragRegistry(Key As String, ByRef Entry As Integer, Schreiben As Boolean, Optional SuperKey As String = "Aktenarchiv")
        Dim reg As New RAclsRegistry
        If Schreiben Then
            reg.WriteUserInformationLong(SuperKey, Key, Entry)
        Else
            reg.QueryUserInformationLong(SuperKey, Key, Entry)
        End If
    End Sub

    ''' <summary>RADat parameter of the "#nnnnn" feature switches (#39620: full-text search in the search control).</summary>
    Public Const RunTimeEkteFeatureFtUse As Integer = 283

    ''' <summary>Trace flag of the forms' load and show traces.</summary>
    Public Const DEBUG_FORM As galvolin.common.contracts.XPtraceSysDebug = galvolin.common.contracts.XPtraceSysDebug.Debugfn

    ''' <summary>
    ''' True when the files the document names (Dateiname, DateinameOrg, DateinameDruck) exist where they
    ''' are given with a full path; else the missing ones are shown in a message box and False comes back.
    ''' </summary>
    Friend Function checkFilesExistWithHint(doc As Data.DMSDocumentFields, tracer As clsTraceNet) As Boolean
        Dim missing = (From f In {doc.Dateiname, doc.DateinameOrg, doc.DateinameDruck}
                       Where Not String.IsNullOrEmpty(f) AndAlso IO.Path.IsPathRooted(f) AndAlso Not File.Exists(f)
                       Select f).Distinct().ToList()
        If missing.Count = 0 Then Return True
        If tracer IsNot Nothing Then tracer.logInfo("Missing files: {0}", String.Join("; ", missing))
        RARuntime.Instance.RAMsgBoxEx("Die Datei wurde nicht gefunden:" & vbCrLf & String.Join(vbCrLf, missing), "E-Akte Speicherdialog", MessageBoxButtons.OK)
        Return False
    End Function

    ''' <summary>The same check from the save dialog itself.</summary>
    Friend Function checkFilesExistWithSlider(doc As Data.DMSDocumentFields, tracer As clsTraceNet) As Boolean
        Return checkFilesExistWithHint(doc, tracer)
    End Function

    ''' <summary>Whether documents are locked (DMSDocumentFields.Lock) while they are changed; on by default.</summary>
    Public Property ActivateDSLock As Boolean = True

    ''' <summary>
    ''' Whether the decimal digit at position digitPos (0 = ones, 2 = hundreds) of value has the bits
    ''' of bitMask: the stored source numbers carry flags in their hundreds (n+100, n+200 ...).
    ''' </summary>
    Friend Function IsBitInDecimalDigitSet(value As Long, digitPos As Integer, bitMask As Integer) As Boolean
        Dim digit = CInt((Math.Abs(value) \ CLng(10 ^ digitPos)) Mod 10)
        Return (digit And bitMask) = bitMask
    End Function

    ''' <summary>The DMS's texts by their resource names.</summary>
    Friend ReadOnly Property RM As New DMSTexts()

End Module

''' <summary>
''' The DMS's captions by resource name (and text number); a name without a text comes back as
''' "#number name", so that a missing text shows which one it is.
''' </summary>
Friend NotInheritable Class DMSTexts
    Private ReadOnly _texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"dms_main_caption_checkdruckdateien", "Druckdateien prüfen"}}

    Public Function GetString(name As String, number As Integer) As String
        Dim text As String = Nothing
        Return If(_texts.TryGetValue(name, text), text, $"#{number} {name}")
    End Function
End Class

''' <summary>
''' RADat parameter numbers under the names the DMS reads them by. 283 (the "#nnnnn" and "*SPLIT*"
''' switches) and 607 (ELO workflow) are read under their numbers elsewhere; 659 (RA-Box parts,
''' "rab"), 664 (package additions) and 272 (trace settings) are guesses.
''' </summary>
Public Enum etPasswords
    pKonvFullText = 283
    pWorkflowConfig = 607
End Enum

Public Enum RADatEnum
    EWF_Beschreibung = 283
    PackageAdditionsModules = 664
End Enum

Public Enum RARuntimeDataParameters
    StartupIniTraceReferenzFiles = 272
End Enum

Public Enum RAFileNrTypes
    EA_RAZugriff_Messages = 659
End Enum

''' <summary>Who sees a document in the personal in-tray (DMSDocumentFields.BenPostfach).</summary>
Public Enum eBenPostfach As Short
    eWeder = 0
End Enum

''' <summary>Section and entries of the DMS in the global ini.</summary>
Public Class DMSEntry
    Public Const DMSSection As String = "DMS"
    ''' <summary>Index (140 to 143) of the label of the in-tray.</summary>
    Public Const PENameIdx As String = "PENameIdx"
End Class

''' <summary>Processing status of the status dropdown (DMSDocumentBearbeitungsstatus2); 0 is none.</summary>
Public Enum TDMSBearbeitungStatus
    Unbekannt = 0
End Enum

''' <summary>Sub flags of the data source traces (SQL command building).</summary>
Public Enum XPsubTraceDbmCommands As Long
    TE_DmsDataSource_CreateParams = 1
End Enum

#Region "Delegates"
Public Delegate Sub ProgressEventHandler(sender As Object, e As ProgressEventArgs)
Public Delegate Sub InfoEventHandler(sender As Object, e As InfoEventArgs)
Public Delegate Sub ErrorEventHandler(sender As Object, e As ErrorEventArgs)
Public Delegate Sub DMSDocumentEventHandler(sender As Object, e As Data.DMSDocumentEventArgs)
Public Delegate Sub DMSDocumentQueryEventHandler(sender As Object, e As Data.DMSDocumentQueryEventArgs)
#End Region

#Region "Interfaces"
''' <summary>A class that reports its progress.</summary>
Public Interface IProgress
    Event Progress As ProgressEventHandler
End Interface

Public Interface IDataChanged
    Property DataChanged As Boolean
End Interface

Public Interface IFileChangeWatcher
    Inherits IDisposable
    Event FileChanged As EventHandler
    ReadOnly Property File As String
End Interface
#End Region

#Region "Enums"
''' <summary>Direction of a document. The names after the first five are other names of these.</summary>
Public Enum EingangAusgangModi
    Keine = 0
    Eingang = 1
    Ausgang = 2
    Intern = 3
    Auto = 4
    von = Eingang
    an = Ausgang
    Unbekannt = Keine
    Undefiniert = Keine
    Unbestimmt = Keine
    Unspecified = Keine
    Unspezifisch = Keine
    Unknown = Keine
    NichtBestimmt = Keine
    NichtInitialisiert = Keine
    RichtungUnbestimmt = Keine
    Neutral = Keine
    WiedervorlageAbAtDokumentdatum = Keine
    Postausgang = Ausgang
    Interner_Eingang = Intern
    DefaultSetting = Auto
    SelectionMode = Auto
    AngezeigtText = Auto
    Beide = Auto
    Ausgang_Eingang = Auto
End Enum

''' <summary>Kind of sender or recipient. The names after the first eight are other names of these.</summary>
Public Enum EmpfaengerArt
    Undefiniert = 0
    Mandant = 1
    Gericht = 2
    GegnerBevollmaechtigter = 3
    Dritte = 4
    Sachbearbeiter = 5
    Rechtsanwalt = 6
    Versicherer = 7
    Absendend = 8
    Gegner = 9
    Keine = Undefiniert
    Unbekannt = Undefiniert
    Nicht_bestimmt = Undefiniert
    Sonstige = Dritte
    Dritter = Dritte
    Mandantenempfaenger = Mandant
    GegnerOderBevollmaechtigter = GegnerBevollmaechtigter
    GegnerbevollmaechtigterBeteiligteStelle = GegnerBevollmaechtigter
    RechtsanwaeltID = Rechtsanwalt
    Sender = Absendend
End Enum

''' <summary>Party groups of the document list.</summary>
Public Enum EmpfaengerArten
    NichtZugeordnet = 0
    Mandant = 1
    Gericht = 2
    Gegner = 3
    Drittbeteiligter = 4
End Enum

''' <summary>Program module that created a document.</summary>
Public Enum SourceModule
    NotSet = 0
    Main = 1
    Aktenverwaltung = 2
    AktenKontenblatt = 3
    FiBu = 4
    Gebühren = 5
    Insolvenzmanager = 6
    KTV = 7
    Word = 8
    Notariat = 9
    OffenePosten = 10
    Verfahrensmanager = 11
    ZV100 = 12
    Berechnungen = 13
    NAWA = 14
    OpenOffice = 15
    LotusNotes = 16
    EPostfach = 17
    AW100 = 18
    BlattAkte = 19
    DOKUMANZ_Allgemein = 20
    EingangDMSCore = 21
    Unknown = NotSet
    Unbekannt = NotSet
    Postfach = EPostfach
    ZV = ZV100
    Blatt = BlattAkte
End Enum

''' <summary>Route of a document (DKS).</summary>
Public Enum TEnumDKSWeg
    Keine = 0
    Fax = 1
    Post = 2
    EMail = 3
    Direkt = 4
    BeA = 5
    WebAkte = 6
    GoApp = 7
    EBrief = 8
    SupportMeldung = 9
    EmailMandantenportal = 10
    NONE = Keine
    Kein = Keine
End Enum

''' <summary>State of the full-text search (flags; negative values read as NotActive).</summary>
<Flags>
Public Enum FullTextActivationState
    NotActive_autoPause = -1
    NotActive = 0
    Active = 1
    Paused = 2
    Reset = 4
    pause_requested = 8
    Reset_requested = 16
    UserSetting = Active Or Paused
End Enum

''' <summary>Formats a document is kept in (flags).</summary>
<Flags>
Public Enum EAkteDocumentType
    ea = 0
    Text = 1
    pdf = 2
    Grafik = 4
    TextArchiv = 8
    MSG = 16
    XMLBinary = 32
    PDFA = 64
    EAkteDisabled = 128
    MainFlags = Text Or Pdf Or Grafik
    TextAndPDF = Text Or Pdf
    GrafikText = Grafik Or Text
    OnlyText = Text
    OnlyPDF = Pdf
    PdfOnly = Pdf
    IMAGE = Grafik
    RODText = Text Or Pdf
    RODTextGesamt = Text
    RODPDF = Pdf
End Enum

Public Enum CaseFileEncryptionStatus
    Disabled = 0
    Enabled = 1
End Enum

Public Enum EnumSaveDestinations
    DMS = 0
    ELO = 1
End Enum

Public Enum DMSFileType
    Undefined = 0
    DDFile = 1
    ArchiveFile = 2
    ElseFile = 3
End Enum

Public Enum EnumProgrammMode
    EAkte = 0
End Enum
#End Region

''' <summary>Parts of the save format beside EAkteDocumentType's bits (the value is a guess: a bit EAkteDocumentType leaves free).</summary>
<Flags>
Public Enum DMSFileNameFields
    OriginalExtension = 256
End Enum
