Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Foko.UI
Imports selvolio.zv.Protokoll
Imports Galvolin.STM.clsAktenroutinen

Imports Selvolio.ZV.Core.ZvTypes
Imports Selvolio.ZV.UI

Namespace Foko
''' <summary>
''' This extends IFokoManagerIO, so implementations provide all loading and saving members as well.
''' LibFactory.GetFokoManager returns it built around the IO object of the chosen location. The
''' three-argument Load is declared Overloads and adds no aktenleseart. CreateFoko reports an error
''' when the account already exists, whereas LoadOrCreate creates it only when needed.
''' ErmittleFokoGesamtforderung opens the account for editing and closes it without saving, so it
''' never persists changes. It returns Double, while balances elsewhere in this interface are
''' Decimal. The inherited Obsolete members with the error flag still need implementations here.
''' </summary>
Public Interface IFokoManager
    Inherits IFokoManagerIO

#Region "Properties"

    ''' <summary>
    ''' This is a separate path from ZvDataPath, where the change log is kept.
    ''' </summary>
    ReadOnly Property ZvProtocolPath As String

#End Region

    ''' <summary>
    ''' Lädt ein Forderungskonto
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    Overloads Function Load(zvAktennummerString As String, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Lädt ein Forderungskonto, eternöigt es aber auch im Bedarfsfall
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function LoadOrCreate(zvAktennummerString As String, ByRef foko As Forderungskonto, aktenleseart As raEnumlleseart, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Lädt ein Forderungskonto, eternöigt es aber auch im Bedarfsfall
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    Function LoadOrCreate(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, aktenleseart As _
        raEnumlleseart, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Eternet ein Forderungskonto
    ''' Gibt beim Erstellen einen Fehler zurück, wenn das Forderungskonto bereits existiert
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function CreateFoko(zvAktennummerString As String, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Eternet ein Forderungskonto
    ''' Gibt beim Erstellen einen Fehler zurück, wenn das Forderungskonto bereits existiert
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    Function CreateFoko(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Eternet ein Forderungskonto
    ''' Gibt beim Erstellen einen Fehler zurück, wenn das Forderungskonto bereits existiert
    ''' </summary>
    ''' <param name="aktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    Function CreateFoko(aktennummer As Aktennummer, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Kopiert ein Forderungskonto in ein neues
    ''' </summary>
    ''' <param name="srcZvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    ''' <param name="destZvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0002)</param>
    Function CopyFoko(srcZvAktennummer As ZvAktennummer, destZvAktennummer As ZvAktennummer, ByRef errorText As _
            String) As Boolean

    ''' <summary>
    ''' Kopiert alle Buchungen eines Forderungskonten in ein neues
    ''' </summary>
    ''' <param name="srcZvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    ''' <param name="destZvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0002)</param>
    Function CopyBuchungen(srcZvAktennummer As ZvAktennummer, destZvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Results come back through the ByRef salden view. The FunctionResultType says whether the
    ''' list was completed.
    ''' </summary>
    Function CreateSaldenliste(cancelToken As Threading.CancellationToken35, filter As FokoSaldenFilter, _
            ByRef salden As SaldenView, ByRef errorText As String) As FunctionResultType

    ''' <summary>
    ''' The same as the previous overload, but it also fills a second view meant for export.
    ''' </summary>
    Function CreateSaldenliste(cancelToken As Threading.CancellationToken35, filter As FokoSaldenFilter, _
            ByRef salden As SaldenView, ByRef saldenExport As SaldenView, ByRef errorText As String) As FunctionResultType

    ''' <summary>
    ''' This works on accounts that are already loaded and does not load them again.
    ''' berechnungsdatum may be Nothing.
    ''' </summary>
    Function CreateSaldenlisteFromFokoList(cancelToken As Threading.CancellationToken35, fokos As IList(Of Forderungskonto), berechnungsdatum As Date?, ByRef salden As SaldenView, ByRef saldenExport As SaldenView, ByRef errorText As String) As FunctionResultType

    ''' <summary>
    ''' For a single account. The total comes back as Decimal through gesamtsaldo.
    ''' </summary>
    Function CreateSaldenlisteFromZvAktennummer(zvakte As ZvAktennummer, _
            berechnungsdatum As Date?, ByRef salden As SaldenView, ByRef gesamtsaldo As Decimal, ByRef _
            errorText As String) As FunctionResultType

    ''' <summary>
    ''' Protokoll is fully qualified because the imported namespace selvolio.zv.Protokoll makes the
    ''' bare name ambiguous. Unlike ISaldenManager, this overload takes no cancel token.
    ''' </summary>
    Function PerformSaldenexport(filter As FokoSaldenFilter, ByRef protokoll As Selvolio.ZV.UI.Protokoll, ByRef errorText As String) As SaldenResult

    ''' <summary>
    ''' Ermittelt die Gesamtforderung/Feststellungsbetrag aus einer Forderung.
    ''' Dazu wird das Foko im Editiermodus geöffnet. Um einen Schlechten Esstabellen-Index zu vermeiden.
    ''' Der Streitwert wird entweder per Rechenknopf aufgezeigt oder per ermittelt.
    ''' Zuletzt wird das Foko geschlossen (EXIT_FOKO) OHNE SICHERN wieder.
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    ''' <returns>double</returns>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function ErmittleFokoGesamtforderung(zvAktennummerString As String, ByRef errorText As String) As Double

    ''' <summary>
    ''' Ermittelt die Gesamtforderung/Feststellungsbetrag aus einer Forderung ohne Gründe
    ''' Dazu wird das Foko im Editiermodus geöffnet. Um einen Schlechten Esstabellen-Index zu vermeiden.
    ''' Der Streitwert wird entweder per Rechenknopf aufgezeigt oder per ermittelt.
    ''' Zuletzt wird das Foko geschlossen (EXIT_FOKO) OHNE SICHERN wieder.
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    ''' <returns>double</returns>
    Function ErmittleFokoGesamtforderung(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Double

    ''' <summary>
    ''' Ermittelt die Gesamtforderung/Feststellungsbetrag aus einer Forderung
    ''' Dazu wird das Foko im Editiermodus geöffnet. Um einen Schlechten Esstabellen-Index zu vermeiden.
    ''' Der Streitwert wird entweder per Rechenknopf aufgezeigt oder per ermittelt.
    ''' Zuletzt wird das Foko geschlossen (EXIT_FOKO) OHNE SICHERN wieder.
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    ''' <param name="inklusiveUnterkonten">Mitzählen der Forderung auf Unterkonten</param>
    ''' <returns>double</returns>
    Function ErmittleFokoGesamtforderung(zvAktennummer As ZvAktennummer, inklusiveUnterkonten As Boolean, ByRef errorText As String) As Double


    ''' <summary>
    ''' Ermittle das Eröffnungsbuchungsdatums als Visual Basic Date
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function ErmittleBuchungsdatumVb(zvAktennummerString As String, ByRef errorText As String) As Date?

    ''' <summary>
    ''' Ermittle das Eröffnungsbuchungsdatums als Visual Basic Date
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    Function ErmittleBuchungsdatumVb(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Date?

    ''' <summary>
    ''' Gibt die Finanzbuchhaltungskontonummer zurück
    ''' </summary>
    Function GetFinanzkonto() As Integer

    ''' <summary>
    ''' Ermittle die Adressnummer via RAM_AKTENBTLLIST
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function ErmittleAdressnummerGläubiger1(zvAktennummerString As String, ByRef errorText As String) As Integer

    ''' <summary>
    ''' Ermittle die Adressnummer via RAM_AKTENBTLLIST
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 2008-0001)</param>
    Function ErmittleAdressnummerGläubiger1(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Integer

    ''' <summary>
    ''' Schreibt einen Eintrag in das Protokoll
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 200801)</param>
    ''' <param name="vorgang">Protokollierter Vorgang</param>
    ''' <param name="errorText">Fehlermeldung</param>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function WriteProtokoll(zvAktennummerString As String, vorgang As ProtokollTypes.Aktion, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Schreibt einen Eintrag in das Protokoll
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 200801)</param>
    ''' <param name="vorgang">Protokollierter Vorgang</param>
    ''' <param name="errorText">Fehlermeldung</param>
    Function WriteProtokoll(zvAktennummer As ZvAktennummer, vorgang As ProtokollTypes.Aktion, ByRef errorText As _
            String) As Boolean

    ''' <summary>
    ''' Schreibt einen Eintrag in das Protokoll
    ''' </summary>
    ''' <param name="zvAktennummerString">Zeichenkette mit der Aktennummer (z.B. 200801)</param>
    ''' <param name="vorgang">Protokollierter Vorgang</param>
    ''' <param name="buchungen">Buchungen, für die ein Protokolleintrag geschrieben werden soll</param>
    ''' <param name="errorText">Fehlermeldung</param>
    <Obsolete("überladung mit ZvAktennummer verwenden", True)>
    Function WriteProtokoll(zvAktennummerString As String, vorgang As ProtokollTypes.Aktion, buchungen As _
            IList(Of ClsFokoBuchung), ByRef errorText As String) _
            As Boolean

    ''' <summary>
    ''' Schreibt einen Eintrag in das Protokoll
    ''' </summary>
    ''' <param name="zvAktennummer">Zeichenkette mit der Aktennummer (z.B. 200801)</param>
    ''' <param name="vorgang">Protokollierter Vorgang</param>
    ''' <param name="buchungen">Buchungen, für die ein Protokolleintrag geschrieben werden soll</param>
    ''' <param name="errorText">Fehlermeldung</param>
    Function WriteProtokoll(zvAktennummer As ZvAktennummer, vorgang As ProtokollTypes.Aktion, buchungen As _
            IList(Of ClsFokoBuchung), ByRef errorText As String) _
            As Boolean


End Interface
End Namespace
